Imports POSInventoryPOROModule
Imports POSMySQL.POSControl

' A batch's life on the page: create, open, save, approve, cancel, open from a request document,
' and the rules under them.
<TestFixture>
Public Class BatchTests

    ''' <summary>
    ''' Reads the batch row straight from the database; Rows(0) throws when the id does not exist.
    ''' </summary>
    Private Shared Function Batch(ByVal id As Integer) As DataRow
        Return Site.Query("SELECT * FROM documentbatch WHERE DocumentBatchID = @p0", id).Rows(0)
    End Function

    <Test>
    Public Sub CreatesABatch()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        browser.Open(Site.PageUrl(staff))
        browser.Click("btnCreateDocument")
        ' Creating a batch lands on Action 1 for the new batch, keyed with shop 1, and shows
        ' Working and the number stored by RequestPrepareBatch_NewDocumentBatch.
        StringAssert.Contains("Action=1&DocumentID=" & browser.BatchID() & "&DocumentShopID=1", browser.Location)
        StringAssert.Contains("<span id=""lbDocumentStatus"">Working</span>", browser.Html)
        StringAssert.Contains("<span id=""lbDocumentNumber"">" & Batch(browser.BatchID())("BatchNumber") & "</span>", browser.Html)
        ' The day list preselects today's day.
        StringAssert.Contains("<option selected=""selected"" value=""" & Today.Day & """>", browser.Html)
        ' Action 4 carries a document type in DocumentID and ends on Action 2 for a batch inserted
        ' by this staff.
        browser.Open(Site.PageUrl(staff, "&Action=4&DocumentID=3"))
        StringAssert.Contains("Action=2&DocumentID=" & browser.BatchID(), browser.Location)
        Assert.That(Batch(browser.BatchID())("InsertStaffID"), [Is].EqualTo(staff))
    End Sub

    <Test>
    Public Sub RefusesAnUnknownDocumentType()
        Dim browser As New Site()
        browser.Open(Site.PageUrl(Site.NewStaff(), "&Action=4&DocumentID=4444"))
        ' The page shows the refusal text that RequestPrepareBatch_NewDocumentBatch puts in
        ' resultText.
        StringAssert.Contains("Unknown document type 4444", browser.Html)
    End Sub

    <Test>
    Public Sub OpensABatchWithItsMatrix()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim material As Integer = Site.NewMaterial()
        Dim branch As Integer = Site.NewBranch()
        Dim request As Integer = Site.NewRequest(branch, material, 2)
        ' Ten units at inventory 1 dated today count, because CurrentStock takes movements up to
        ' and including that day.
        Site.Query("INSERT INTO stockmovement (InventoryID, MaterialID, MovementDate, Amount) VALUES (1, @p0, @p1, 10)", material, Today)
        Dim id As Integer = browser.NewBatch(staff, request)
        ' For a working batch, every one of these actions must show the same matrix: one record,
        ' the branch column, the editable cell, and 2.00 asked, 10.00 in stock and 8.00 left.
        For Each action As String In {"1", "2", "3&ModeEdit=1", "99"}
            browser.Open(Site.PageUrl(staff, "&Action=" & action & "&DocumentID=" & id & "&DocumentShopID=1"))
            StringAssert.Contains("Found 1  record(s)", browser.Html, action)
            StringAssert.Contains("<th nowrap=""nowrap"" >Branch " & branch & "</th>", browser.Html, action)
            StringAssert.Contains("name=""txt_" & material & "_7_" & branch & "_2.0000""", browser.Html, action)
            StringAssert.Contains("<td style=""text-align:center;"">2.00</td><td style=""text-align:center;"">10.00</td><td style=""text-align:center;"">8.00</td>", browser.Html, action)
        Next
        ' The short-stock window link for this batch is on the page.
        StringAssert.Contains("window.open('MaterialInSockForTransfer.aspx?Action=2&DocumentID=" & id & "&DocumentShopID=1&LangID=1", browser.Html)
        ' Sets the status by SQL alone, with no stock movement, to check only the approved view.
        Site.Query("UPDATE documentbatch SET BatchStatus = 2 WHERE DocumentBatchID = @p0", id)
        browser.Open(Site.PageUrl(staff, "&Action=2&DocumentID=" & id & "&DocumentShopID=1"))
        ' An approved batch shows no amount inputs and lays out its columns differently.
        StringAssert.DoesNotContain("class=""txtMV""", browser.Html)
        StringAssert.Contains("<td style=""text-align:center;"">2.00</td><td style=""text-align:center;"">2.00</td><td style=""text-align:center;"">10.00</td>", browser.Html)
    End Sub

    <Test>
    Public Sub ShowsCurrentStockOnBothPaths()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        ' Stock of 25 small units must show as 10.00 on both the type 3 path and the type 1002
        ' path, that is 25 × 2 / 5 with UnitLargeRatio 2 and UnitSmallRatio 5; 1 asked leaves
        ' 9.00.
        Dim material As Integer = Site.NewMaterial(2, 5)
        Site.Query("INSERT INTO stockmovement (InventoryID, MaterialID, MovementDate, Amount) VALUES (1, @p0, @p1, 25)", material, Today.AddDays(-1))
        For Each type As Integer In {3, 1002}
            ' A fresh branch and request for each type, so each batch has its own column.
            Dim branch As Integer = Site.NewBranch()
            Dim request As Integer = Site.NewRequest(branch, material, 1)
            Dim url As String = Site.PageUrl(staff).Replace("DocumentTypeID=3", "DocumentTypeID=" & type)
            browser.Open(url & "&Action=4&DocumentID=" & type)
            ' Action 7, with chk naming the request and its branch, must put that request into the
            ' matrix of the batch just created.
            browser.Open(url & "&Action=7&DocumentID=" & browser.BatchID() & "&DocumentShopID=1&chk=" & request & "," & branch)
            StringAssert.Contains("<td style=""text-align:center;"">1.00</td><td style=""text-align:center;"">10.00</td><td style=""text-align:center;"">9.00</td>", browser.Html, "type " & type)
        Next
    End Sub

    <Test>
    Public Sub SavesDateDueDateAndNote()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim id As Integer = browser.NewBatch(staff)
        Dim due As Date = Today.AddDays(1)
        ' Saving tomorrow's due date with a note returns to Action 2 and stores the date, the note
        ' and the saving staff.
        browser.Click("btnSave", Site.Fields("RdoDues_DdlDay", due.Day, "RdoDues_DdlMonth", due.Month, "RdoDues_DdlYear", due.Year, "txtNote", "Fragile"))
        StringAssert.Contains("Action=2&DocumentID=" & id, browser.Location)
        StringAssert.Contains("Fragile</textarea>", browser.Html)
        Assert.That(Batch(id)("BatchDeliveryDate"), [Is].EqualTo(due))
        Assert.That(Batch(id)("UpdateStaffID"), [Is].EqualTo(staff))
        ' 31 February is refused before anything is saved, so even the note stays Fragile.
        browser.Click("btnSave", Site.Fields("RdoDues_DdlDay", "31", "RdoDues_DdlMonth", "2", "RdoDues_DdlYear", due.Year, "txtNote", "Never"))
        Assert.That(Batch(id)("BatchNote"), [Is].EqualTo("Fragile"), "31 February saves nothing")
        ' All three lists at -1 still save the note and store a NULL delivery date.
        browser.Click("btnSave", Site.Fields("RdoDues_DdlDay", "-1", "RdoDues_DdlMonth", "-1", "RdoDues_DdlYear", "-1", "txtNote", "No due date"))
        Assert.That(Batch(id)("BatchNote"), [Is].EqualTo("No due date"))
        Assert.That(Batch(id)("BatchDeliveryDate"), [Is].EqualTo(DBNull.Value))
    End Sub

    ' 1 box = 10 pieces; HQ holds 100 pieces; a branch asks for 3 boxes.
    <Test>
    Public Sub ApprovesMovingStockThenCancelUndoesIt()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim material As Integer = Site.NewMaterial(1, 10)
        Dim branch As Integer = Site.NewBranch()
        Site.Query("INSERT INTO stockmovement (InventoryID, MaterialID, MovementDate, Amount) VALUES (1, @p0, @p1, 100)", material, Today.AddDays(-1))
        Dim id As Integer = browser.NewBatch(staff, Site.NewRequest(branch, material, 3))
        ' Approval moves 3 boxes × 10 = 30 pieces: HQ goes from 100 to 70 and the branch from 0 to
        ' 30.
        browser.Click("btnAppove")
        StringAssert.Contains("<span id=""lbDocumentStatus"">Approved</span>", browser.Html)
        StringAssert.Contains("Approve by: </span><span>Staff" & staff & "  Tester</span>", browser.Html)
        Assert.That(Site.Stock(1, material), [Is].EqualTo(70D))
        Assert.That(Site.Stock(branch, material), [Is].EqualTo(30D))
        ' Cancelling deletes the batch's movements, so both stocks return to where they were.
        browser.Click("btnCancelDocment")
        StringAssert.Contains("<span id=""lbDocumentStatus"">Cancelled</span>", browser.Html)
        Assert.That(Batch(id)("CancelStaffID"), [Is].EqualTo(staff))
        Assert.That(Site.Stock(1, material), [Is].EqualTo(100D))
        Assert.That(Site.Stock(branch, material), [Is].EqualTo(0D))
        ' A second cancel is refused.
        browser.Click("btnCancelDocment")
        StringAssert.Contains("is cancelled already", browser.Html)
    End Sub

    <Test>
    Public Sub ShortStockApprovesOnlyWhereThePropertyAllowsIt()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim material As Integer = Site.NewMaterial()
        Dim branch As Integer = Site.NewBranch()
        ' 1 unit in stock against 4 asked.
        Site.Query("INSERT INTO stockmovement (InventoryID, MaterialID, MovementDate, Amount) VALUES (1, @p0, @p1, 1)", material, Today)
        Dim id As Integer = browser.NewBatch(staff, Site.NewRequest(branch, material, 4))
        ' Without the property, approval opens the short-stock window and leaves the batch
        ' working.
        browser.Click("btnAppove")
        StringAssert.Contains("window.open('MaterialInSockForTransfer.aspx?Action=2&DocumentID=" & id, browser.Html)
        Assert.That(Batch(id)("BatchStatus"), [Is].EqualTo(1))
        Try
            ' With the property set, approval goes through despite the shortage; Finally resets it
            ' so that later tests see the default.
            Site.Query("UPDATE property SET AllowTranferWhenNoMaterialInStock = 1")
            browser.Open(browser.Location.Substring(Site.Url.Length))
            browser.Click("btnAppove")
        Finally
            Site.Query("UPDATE property SET AllowTranferWhenNoMaterialInStock = 0")
        End Try
        Assert.That(Batch(id)("BatchStatus"), [Is].EqualTo(2))
        ' All 4 leave inventory 1, so 1 − 4 = −3 and stock goes negative.
        Assert.That(Site.Stock(1, material), [Is].EqualTo(-3D))
    End Sub

    <Test>
    Public Sub OpensTheBatchOfARequestDocument()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim branch As Integer = Site.NewBranch()
        Dim request As Integer = Site.NewRequest(branch, Site.NewMaterial(), 1)
        Dim id As Integer = browser.NewBatch(staff, request)
        ' A different staff opening Action 6 for the request document reaches its batch, shown by
        ' its number with a link to the request.
        browser.Open(Site.PageUrl(Site.NewStaff(), "&Action=6&DocumentID=" & request & "&DocumentShopID=" & branch))
        StringAssert.Contains("<span id=""lbDocumentNumber"">" & Batch(id)("BatchNumber") & "</span>", browser.Html)
        StringAssert.Contains(">RQ" & request & "</a>", browser.Html)
    End Sub

    <Test>
    Public Sub OnlyAWorkingBatchIsSavedOrApproved()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim id As Integer = browser.NewBatch(staff)
        ' Sets the status straight to approved, then drives the module directly rather than
        ' through the page.
        Site.Query("UPDATE documentbatch SET BatchStatus = 2 WHERE DocumentBatchID = @p0", id)
        Using conn As MySqlConnection = Site.Connect()
            Dim inv As New POSInventoryPOROModule.POSInventoryPOROModule(New CDBUtil, conn, staff, 1, 1)
            Dim data As New RequestAndPrepareBatch_Data
            Dim reason As String = ""
            ' Loading still works for an approved batch; only changes are refused.
            Assert.That(inv.RequestPrepareBatch_LoadDocumentBatchDetail(id, 1, 0, 0, data, reason), [Is].True)
            ' Save and approve both pass through IsWorking and fail.
            Assert.That(inv.RequestPrepareBatch_SaveDocumentBatch(data, 1, Today, Nothing, "", "x", reason), [Is].False)
            StringAssert.Contains("is not working", reason)
            Assert.That(inv.RequestPrepareBatch_ApproveBatch(staff, data.RequestBatchData, data, reason), [Is].False)
            ' An unknown batch id reports not found.
            Assert.That(inv.RequestPrepareBatch_LoadDocumentBatchDetail(id + 1000, 1, 0, 0, data, reason), [Is].False)
            StringAssert.Contains("not found", reason)
        End Using
    End Sub

End Class
