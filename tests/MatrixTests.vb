' Work inside a batch: add and remove request documents, save the matrix's amounts, export, print
' and search links, and the rules under them.
<TestFixture>
Public Class MatrixTests

    ''' <summary>
    ''' Reads one cell of a batch directly from batchdetail. It returns Nothing when no row exists,
    ''' so a test can tell a missing cell from a zero amount, and it takes only the first row.
    ''' </summary>
    Private Shared Function Cell(ByVal batchID As Integer, ByVal material As Integer, ByVal inventory As Integer) As Object
        Dim dt As DataTable = Site.Query("SELECT Amount FROM batchdetail WHERE BatchID = @p0 AND MaterialID = @p1 AND InventoryID = @p2", batchID, material, inventory)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
    End Function

    ' What the saveallmaterial script sends: every matrix input as name|value; new values by "material_inventory".
    Private Shared Function SaveAll(ByVal browser As Site, ByVal staff As Integer, ByVal id As Integer, ByVal amounts As Dictionary(Of String, String)) As String
        Dim parts As New List(Of String)
        ' Group 1 is the full input name, groups 2 and 3 are the material and inventory ids, and
        ' group 4 is the value written into the name when the page was rendered; the middle number
        ' is skipped.
        For Each m As Match In Regex.Matches(browser.Html, "class=""txtMV"" name=""(txt_(\d+)_\d+_(\d+)_([\d.]+))""")
            ' The key has the "material_inventory" form, so it matches the keys of the amounts
            ' dictionary.
            Dim key As String = m.Groups(2).Value & "_" & m.Groups(3).Value
            ' An input with no new amount resends its rendered value. An amount whose key has no
            ' input on the page is never sent.
            parts.Add(m.Groups(1).Value & "|" & If(amounts.ContainsKey(key), amounts(key), m.Groups(4).Value))
        Next
        ' The list is escaped because the names and values contain dots and pipes, and the list is
        ' joined with commas.
        Return browser.Open(Site.PageUrl(staff, "&Action=8&DocumentID=" & id & "&DocumentShopID=1&id=" & Uri.EscapeDataString(String.Join(",", parts))))
    End Function

    <Test>
    Public Sub AddsARequestDocumentOnce()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim material As Integer = Site.NewMaterial()
        Dim branch As Integer = Site.NewBranch()
        ' The request gets two lines for the same material, 2 and 1, so its cell for this material
        ' and branch should hold 3.
        Dim request As Integer = Site.NewRequest(branch, material, 2, material, 1)
        ' The note holds markup so the page can be checked for showing it as escaped text rather
        ' than as HTML.
        Site.Query("UPDATE document SET DocumentNote = '<b>Urgent</b>' WHERE DocumentID = @p0", request)
        ' The same request is passed twice, so Action=7 runs twice for it; one record and an
        ' amount of 3, not 6, show that the second add was ignored.
        Dim id As Integer = browser.NewBatch(staff, request, request)
        StringAssert.Contains("Action=2&DocumentID=" & id, browser.Location)
        StringAssert.Contains(">RQ" & request & "</a>", browser.Html)
        StringAssert.Contains("Found 1  record(s)", browser.Html)
        StringAssert.Contains("&lt;b&gt;Urgent&lt;/b&gt;</td>", browser.Html, "the note is text")
        Assert.That(Cell(id, material, branch), [Is].EqualTo(3D), "added twice, counted once")
        Dim branchB As Integer = Site.NewBranch()
        Dim second As Integer = Site.NewRequest(branchB, material, 4)
        ' chk carries document,shop pairs joined by commas; it resends the first request together
        ' with the new one, and two records means the one already there was not duplicated.
        browser.Open(Site.PageUrl(staff, "&Action=7&DocumentID=" & id & "&DocumentShopID=1&chk=" & request & "," & branch & "," & second & "," & branchB))
        StringAssert.Contains("Found 2  record(s)", browser.Html, "two documents in one call")
        Assert.That(Cell(id, material, branchB), [Is].EqualTo(4D))
        Dim stranger As Integer = Site.NewStaff()
        Dim other As Integer = browser.NewBatch(stranger)
        Dim third As Integer = Site.NewRequest(branch, material, 1)
        browser.Open(Site.PageUrl(stranger, "&Action=7&DocumentID=" & other & "&DocumentShopID=1&chk=" & request & "," & branch & "," & third & "," & branch))
        ' NewBatch returns the DocumentBatchID, so the batch number in the message is read from
        ' documentbatch by that id.
        StringAssert.Contains("already in batch " & Site.Query("SELECT BatchNumber FROM documentbatch WHERE DocumentBatchID = @p0", id).Rows(0)(0), browser.Html, "a refused document is not hidden by the next one")
        ' The stranger's batch must have no cell for this material and branch, so the third
        ' request's line was not added either.
        Assert.That(Cell(other, material, branch), [Is].Null)
    End Sub

    <Test>
    Public Sub RemovesRequestDocumentsAndTheirAmounts()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim material As Integer = Site.NewMaterial()
        Dim branch As Integer = Site.NewBranch()
        Dim first As Integer = Site.NewRequest(branch, material, 2)
        Dim second As Integer = Site.NewRequest(branch, material, 5)
        Dim id As Integer = browser.NewBatch(staff, first, second)
        ' Both requests are for the same branch and material, so the cell holds 2 + 5 = 7.
        Assert.That(Cell(id, material, branch), [Is].EqualTo(7D))
        ' btnDelete takes document-shop pairs joined by a hyphen, unlike the comma pairs that
        ' Action=7 takes.
        browser.Click("btnDelete", Site.Fields("chk", first & "-" & branch))
        StringAssert.DoesNotContain(">RQ" & first & "</a>", browser.Html)
        StringAssert.Contains(">RQ" & second & "</a>", browser.Html)
        ' Removing the first request takes its 2 back out of the cell: 7 - 2 = 5.
        Assert.That(Cell(id, material, branch), [Is].EqualTo(5D))
        browser.Click("btnDelete", Site.Fields("chk", second & "-" & branch))
        StringAssert.Contains("Found 0  record(s)", browser.Html)
        ' Once the last document is gone, the cell row is removed rather than left at zero.
        Assert.That(Cell(id, material, branch), [Is].Null)
    End Sub

    <Test>
    Public Sub SavesAllMaterialAmountsAndExportsThem()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim material As Integer = Site.NewMaterial()
        Dim other As Integer = Site.NewMaterial()
        Dim branchA As Integer = Site.NewBranch()
        Dim branchB As Integer = Site.NewBranch()
        ' material starts with a cell only at branchA, and other only at branchB, so material has
        ' no cell at branchB before the save.
        Dim id As Integer = browser.NewBatch(staff, Site.NewRequest(branchA, material, 2), Site.NewRequest(branchB, other, 1))
        SaveAll(browser, staff, id, Site.Fields(material & "_" & branchA, "6", material & "_" & branchB, "4"))
        Assert.That(Cell(id, material, branchA), [Is].EqualTo(6D))
        Assert.That(Cell(id, material, branchB), [Is].EqualTo(4D), "a cell that had none")
        ' The save is expected to have written today's log file in the src tree. Only its
        ' StartTime entry is checked.
        StringAssert.Contains("StartTime: ", IO.File.ReadAllText(IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../src/LogFiles/PackingDocument/SaveAllMaterials_" & Today.ToString("yyyyMMdd") & ".txt")))
        browser.Open(Site.PageUrl(staff, "&Action=2&DocumentID=" & id & "&DocumentShopID=1"))
        ' After a reload, material's input at branchB carries the saved 4 in its name, and the
        ' cell before it shows 6.00.
        StringAssert.Contains("value=""6.00"" ></td><td style=""text-align:center;""><input style=""width:100px;"" class=""txtMV"" name=""txt_" & material & "_7_" & branchB & "_4.0000""", browser.Html)
        ' The row total is 6 + 4 = 10.
        StringAssert.Contains("<td style=""text-align:center;"">10.00</td>", browser.Html, "the total follows")
        Dim page As String = browser.Html
        For Each export As String In {"btnExprotToExcel", "ddlPrint"}
            ' Each export posts the same saved page, because Click replaces Html with the
            ' response.
            browser.Html = page
            ' ddlPrint=4 is sent for both controls; each is expected to return an .xls attachment
            ' holding the same amounts and total.
            browser.Click(export, Site.Fields("ddlPrint", "4"))
            StringAssert.EndsWith(".xls", browser.Response.Content.Headers.ContentDisposition.FileName, export)
            StringAssert.Contains("<td style=""text-align:center;"">6.00</td><td style=""text-align:center;"">4.00</td><td style=""text-align:center;"">10.00</td>", browser.Html, export)
        Next
    End Sub

    <Test>
    Public Sub PrintAndSearchLinksCarryTheBatch()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim id As Integer = browser.NewBatch(staff)
        Dim page As String = browser.Html
        ' Every link must carry these values, which are PageUrl's values plus the batch, the shop
        ' and headHQOrBranch=0.
        Dim ids As String = "DocumentID=" & id & "&DocumentShopID=1&LangID=1&StaffID=" & staff & "&StaffRoleID=1&DocumentTypeID=3&RequestDocumentTypeID=17&InvenID=1&headHQOrBranch=0"
        ' Maps each ddlPrint choice to the window.open script the postback should return.
        Dim expected As New Dictionary(Of String, String) From {
            {"1", "window.open('SearchTranferOrRequestDocument.aspx?Action=10&RequestFormID=PackingManagement&" & ids & "&selInvID=1'"},
            {"2", "window.open('Report/CRReportPrepareDocument.aspx?exAction=1&" & ids & "&selInvID=1'"},
            {"3", "window.open('PackingManagementSummary.aspx?" & ids & "&selInvID=1'"}}
        For Each choice In expected
            browser.Html = page
            StringAssert.Contains(choice.Value, browser.Click("ddlPrint", Site.Fields("ddlPrint", choice.Key)), "print " & choice.Key)
        Next
        browser.Html = page
        ' btnPrint is expected to give the same script as print choice 1.
        StringAssert.Contains(expected("1"), browser.Click("btnPrint"))
        browser.Html = page
        StringAssert.Contains("window.open('SearchTranferOrRequestDocument.aspx?Action=6&RequestFormID=PackingManagement&" & ids & "&selInvID=1'", browser.Click("btnSeachDocument"))
        browser.Html = page
        ' Search for request documents redirects rather than returning a script, so the check is
        ' made on Location after the redirect has been followed.
        browser.Click("btnSearchRequestDocument")
        StringAssert.Contains("/Inventory/SearchRequestDocumentForAddInBatch.aspx?Action=5&RequestFormID=PackingManagement&" & ids & "&selInvID=1", browser.Location)
    End Sub

End Class
