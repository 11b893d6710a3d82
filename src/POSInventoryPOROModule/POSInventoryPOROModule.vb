Imports POSMySQL.POSControl
Imports ClsWebInventory

Namespace POSInventoryPOROModule

    ' Packing batches: statuses -1 none, 1 working, 2 approved, 99 cancelled.
    ' Each method returns True on success, or False with the reason in resultText.
    Public Class POSInventoryPOROModule

        Private db As CDBUtil
        Private conn As MySqlConnection
        ''' <summary>
        ''' Kept for every call; this staffID is written as UpdateStaffID on save, while approve and
        ''' cancel take the staff as a parameter.
        ''' </summary>
        Private staffID As Integer
        ''' <summary>
        ''' Filled from the staff's role in the constructor; all three stay False when the join
        ''' finds no row.
        ''' </summary>
        Public StaffCanPODocument As Boolean
        Public StaffCanApproveDocument As Boolean
        Public StaffCanCancelDocument As Boolean

        Public Sub New(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            Me.db = db
            Me.conn = conn
            Me.staffID = staffID
            Dim dt As DataTable = db.List("SELECT r.CanPODocument, r.CanApproveDocument, r.CanCancelDocument FROM staffs s INNER JOIN staffrole r ON r.StaffRoleID = s.StaffRoleID WHERE s.StaffID = @p0", conn, staffID)
            If dt.Rows.Count > 0 Then
                StaffCanPODocument = CBool(dt.Rows(0)("CanPODocument"))
                StaffCanApproveDocument = CBool(dt.Rows(0)("CanApproveDocument"))
                StaffCanCancelDocument = CBool(dt.Rows(0)("CanCancelDocument"))
            End If
        End Sub

        ''' <summary>
        ''' Only status 1 passes; approved, cancelled and never-loaded batches (status -1) are
        ''' refused with the reason put in resultText.
        ''' </summary>
        Private Function IsWorking(ByVal batch As DocumentBatch_Data, ByRef resultText As String) As Boolean
            If batch.BatchStatus = 1 Then Return True
            resultText = "Batch " & batch.BatchNumber & " is not working: it cannot be changed"
            Return False
        End Function

        Public Function RequestPrepareBatch_NewDocumentBatch(ByVal documentTypeID As Integer, ByVal inventoryID As Integer, ByVal docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            ' The type must exist before anything is written.
            If db.List("SELECT DocumentTypeID FROM documenttype WHERE DocumentTypeID = @p0", conn, documentTypeID).Rows.Count = 0 Then
                resultText = "Unknown document type " & documentTypeID
                Return False
            End If
            ' The new batch starts working (status 1), with ShopID and InventoryID both set to
            ' inventoryID, so the pair DocumentBatchID and inventoryID is the key that every later
            ' query uses.
            db.Execute("INSERT INTO documentbatch (ShopID, DocumentTypeID, InventoryID, BatchDate, BatchStatus, InsertStaffID) VALUES (@p0, @p1, @p0, @p2, 1, @p3)", conn, inventoryID, documentTypeID, Today, staffID)
            ' LAST_INSERT_ID is per connection, so this must run on the same connection straight
            ' after the insert.
            Dim id As Integer = db.List("SELECT LAST_INSERT_ID()", conn).Rows(0)(0)
            ' The number needs the new id, hence this second statement: id 42 gives PK, the
            ' two-digit year and month, a dash and 00042; ids above 99999 just get more digits.
            db.Execute("UPDATE documentbatch SET BatchNumber = @p1 WHERE DocumentBatchID = @p0", conn, id, "PK" & Today.ToString("yyMM") & "-" & id.ToString("00000"))
            ' Only the two keys are set in docData; the status and every other field stay at their
            ' defaults (BatchStatus -1) until LoadDocumentBatchDetail reads the batch back, so
            ' edits made before that are refused by IsWorking.
            docData.RequestBatchData.DocumentBatchID = id
            docData.RequestBatchData.DocumentShopID = inventoryID
            Return True
        End Function

        ' The batch header and its request documents.
        Private Function LoadBatch(ByVal batch As DocumentBatch_Data, ByVal docID As Integer, ByVal shopID As Integer) As Boolean
            ' The header joins its document type; with no match the method returns False before
            ' touching batch, so fields left from an earlier load remain.
            Dim dt As DataTable = db.List("SELECT b.*, t.DocumentTypeName, t.DisplayCurrentStockInMatrix, t.DocumentDateAsCurrentDateWhenApproveDate FROM documentbatch b INNER JOIN documenttype t ON t.DocumentTypeID = b.DocumentTypeID WHERE b.DocumentBatchID = @p0 AND b.ShopID = @p1", conn, docID, shopID)
            If dt.Rows.Count = 0 Then Return False
            Dim r As DataRow = dt.Rows(0)
            batch.DocumentBatchID = docID
            batch.DocumentShopID = shopID
            batch.BatchNumber = r("BatchNumber")
            batch.BatchTypeName = r("DocumentTypeName")
            batch.BatchStatus = r("BatchStatus")
            batch.BatchDate = r("BatchDate")
            ' A NULL delivery date becomes Nothing, that is Date.MinValue, which SaveDocumentBatch
            ' turns back into NULL.
            batch.BatchDeliveryDate = If(IsDBNull(r("BatchDeliveryDate")), Nothing, r("BatchDeliveryDate"))
            batch.BatchInventoryID = r("InventoryID")
            batch.BatchNote = r("BatchNote")
            batch.InsertBatchStaffID = r("InsertStaffID")
            batch.UpdateBatchStaffID = r("UpdateStaffID")
            batch.ApproveBatchStaffID = r("ApproveStaffID")
            batch.CancelBatchStaffID = r("CancelStaffID")
            ' Both property fields point at this one object; ApproveBatch reads
            ' DocumentDateAsCurrentDateWhenApproveDate from it, so a batch must be loaded before
            ' it is approved.
            batch.BatchTransferProperty = New DocumentTypeProperty_Data With {.DisplayCurrentStockInMatrix = CBool(r("DisplayCurrentStockInMatrix")), .DocumentDateAsCurrentDateWhenApproveDate = CBool(r("DocumentDateAsCurrentDateWhenApproveDate"))}
            batch.BatchDocumentTypeProperty = batch.BatchTransferProperty
            ' Cleared first so that reloading into the same object does not repeat documents.
            batch.DocumentInBatchList.Clear()
            ' Only documents still linked to this batch key are listed, ordered by DocumentID and
            ' then ShopID.
            For Each d As DataRow In db.List("SELECT d.*, i.InventoryName FROM document d INNER JOIN inventory i ON i.InventoryID = d.ShopID WHERE d.BatchID = @p0 AND d.BatchShopID = @p1 ORDER BY d.DocumentID, d.ShopID", conn, docID, shopID).Rows
                batch.DocumentInBatchList.Add(New DocumentInBatch_Data With {.DocumentID = d("DocumentID"), .DocumentShopID = d("ShopID"), .DocumentNumber = d("DocumentNumber"), .DocumentDate = d("DocumentDate"), .DocumentInventoryName = d("InventoryName"), .DocumentDeliveryDate = If(IsDBNull(d("DeliveryDate")), Nothing, d("DeliveryDate")), .DocumentNote = d("DocumentNote")})
            Next
            Return True
        End Function

        Public Function RequestPrepareBatch_LoadDocumentBatchDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal oldDocID As Integer, ByVal oldShopID As Integer, ByVal docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            ' Loading the header also refreshes matrix.BatchData, which is the same object as
            ' RequestBatchData.
            If Not LoadBatch(docData.RequestBatchData, docID, shopID) Then
                resultText = "Batch " & docID & "-" & shopID & " not found"
                Return False
            End If
            Dim matrix As PrepareMatrixBatch_Data = docData.PrepareMatrixBatchData
            ' Both lists are cleared so the matrix is rebuilt from the database on every load.
            matrix.InventoryListInBatch.Clear()
            matrix.MaterialInMatrixList.Clear()
            ' Columns: one for each distinct inventory that has a request document in the batch,
            ' in InventoryID order.
            For Each r As DataRow In db.List("SELECT DISTINCT i.InventoryID, i.InventoryName FROM document d INNER JOIN inventory i ON i.InventoryID = d.ShopID WHERE d.BatchID = @p0 AND d.BatchShopID = @p1 ORDER BY i.InventoryID", conn, docID, shopID).Rows
                matrix.InventoryListInBatch.Add(New Shop_Data With {.InventoryID = r("InventoryID"), .InventoryName = r("InventoryName")})
            Next
            ' The batch inventory's stock as of today, read once and shared by all rows.
            Dim stock As DataTable = Documents.CurrentStock(db, conn, Today, Today, docData.RequestBatchData.BatchInventoryID)
            Dim row As MaterialInMatrix_Data = Nothing
            ' Ordering by MaterialCode and then MaterialID keeps all rows of one material
            ' together, which the grouping below relies on: a new matrix row starts whenever
            ' MaterialID changes.
            For Each r As DataRow In db.List("SELECT m.*, bd.InventoryID, bd.Amount FROM batchdetail bd INNER JOIN materials m ON m.MaterialID = bd.MaterialID WHERE bd.BatchID = @p0 AND bd.BatchShopID = @p1 ORDER BY m.MaterialCode, m.MaterialID", conn, docID, shopID).Rows
                If row Is Nothing OrElse row.MaterialData.MaterialID <> r("MaterialID") Then
                    row = New MaterialInMatrix_Data
                    row.MaterialData = New Material_Data With {.MaterialID = r("MaterialID"), .MaterialCode = r("MaterialCode"), .MaterialName = r("MaterialName"), .UnitLargeName = r("UnitLargeName"), .UnitLargeRatio = r("UnitLargeRatio"), .UnitSmallRatio = r("UnitSmallRatio")}
                    ' Every column gets a cell, so each row has one cell per inventory, left at
                    ' zero where nothing is asked.
                    For Each inv As Shop_Data In matrix.InventoryListInBatch
                        row.MaterialInInventoryList.Add(New MaterialInInventory_Data With {.MaterialID = r("MaterialID"), .UnitLargeID = r("UnitLargeID"), .InventoryID = inv.InventoryID})
                    Next
                    Dim inStock() As DataRow = stock.Select("productid=" & row.MaterialData.MaterialID)
                    ' Stock is kept in the small unit and shown in the large one: with
                    ' UnitLargeRatio 2 and UnitSmallRatio 5, 25 units show as 25 × 2 / 5 = 10. A
                    ' material with no movement keeps 0.
                    If inStock.Length > 0 Then row.CurrentDisplayAmount = inStock(0)("qty") * row.MaterialData.UnitLargeRatio / row.MaterialData.UnitSmallRatio
                    matrix.MaterialInMatrixList.Add(row)
                End If
                ' A batchdetail row whose inventory has no column finds no cell, so it is left out
                ' of the total.
                Dim cell As MaterialInInventory_Data = row.MaterialInInventoryList.Find(Function(c) c.InventoryID = r("InventoryID"))
                If cell IsNot Nothing Then
                    ' Cells of 2 and 3 give a TotalDisplayAmount of 5.
                    cell.DisplayAmount = r("Amount")
                    row.TotalDisplayAmount += cell.DisplayAmount
                End If
            Next
            Return True
        End Function

        ' The staff's newest working batch of that type, with its request documents.
        Public Function Batch_SearchWorkingBatchForThisStaff(ByVal staffID As Integer, ByVal documentTypeID As Integer, ByRef found As Boolean, ByRef batch As DocumentBatch_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = db.List("SELECT DocumentBatchID, ShopID FROM documentbatch WHERE InsertStaffID = @p0 AND DocumentTypeID = @p1 AND BatchStatus = 1 ORDER BY DocumentBatchID DESC LIMIT 1", conn, staffID, documentTypeID)
            ' Newest by DocumentBatchID. The return value only says whether a batch was found, and
            ' resultText is never set, so False here means none rather than an error.
            found = dt.Rows.Count > 0
            ' LoadBatch fills the caller's batch object, which must not be Nothing.
            If found Then LoadBatch(batch, dt.Rows(0)(0), dt.Rows(0)(1))
            Return found
        End Function

        Public Function RequestPrepareBatch_AddDocumentDataInToBatch(ByVal documentID As Integer, ByVal documentShopID As Integer, ByVal docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            Dim batch As DocumentBatch_Data = docData.RequestBatchData
            If Not IsWorking(batch, resultText) Then Return False
            ' Reads the document's current batch, if it has one, together with that batch's number
            ' and status.
            Dim dt As DataTable = db.List("SELECT d.BatchID, d.BatchShopID, b.BatchNumber, b.BatchStatus FROM document d LEFT JOIN documentbatch b ON b.DocumentBatchID = d.BatchID AND b.ShopID = d.BatchShopID WHERE d.DocumentID = @p0 AND d.ShopID = @p1", conn, documentID, documentShopID)
            If dt.Rows.Count = 0 Then
                resultText = "Request document " & documentID & "-" & documentShopID & " not found"
                Return False
            End If
            Dim r As DataRow = dt.Rows(0)
            If Not IsDBNull(r("BatchID")) Then
                ' Already in this batch: returns True with no change, so adding a document twice
                ' never counts its amounts twice.
                If r("BatchID") = batch.DocumentBatchID AndAlso r("BatchShopID") = batch.DocumentShopID Then Return True
                ' A document in another batch is refused unless that batch is cancelled (99);
                ' cancelling keeps the link, and this is how such a document can be taken again.
                If r("BatchStatus") <> 99 Then
                    resultText = "The request document is already in batch " & r("BatchNumber")
                    Return False
                End If
            End If
            db.Execute("UPDATE document SET BatchID = @p2, BatchShopID = @p3 WHERE DocumentID = @p0 AND ShopID = @p1", conn, documentID, documentShopID, batch.DocumentBatchID, batch.DocumentShopID)
            ' For each material, the document's lines are summed into the cell of the document's
            ' own inventory. Where the insert collides with an existing row's unique key, the sum
            ' is added to that row: lines of 2 and 1 on a cell holding 4 make 7.
            db.Execute("INSERT INTO batchdetail (BatchID, BatchShopID, MaterialID, InventoryID, Amount) SELECT @p2, @p3, MaterialID, @p1, SUM(Amount) FROM docdetail WHERE DocumentID = @p0 AND ShopID = @p1 GROUP BY MaterialID ON DUPLICATE KEY UPDATE Amount = batchdetail.Amount + VALUES(Amount)", conn, documentID, documentShopID, batch.DocumentBatchID, batch.DocumentShopID)
            Return True
        End Function

        Public Function RequestPrepareBatch_RemoveDocumentDataFromToBatch(ByVal docIDs() As Integer, ByVal docShopIDs() As Integer, ByVal docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            Dim batch As DocumentBatch_Data = docData.RequestBatchData
            If Not IsWorking(batch, resultText) Then Return False
            ' docIDs and docShopIDs are read as pairs at the same index, so docShopIDs must be at
            ' least as long as docIDs.
            For i As Integer = 0 To docIDs.Length - 1
                ' The unlink matches only a document that is in this batch; when it matches
                ' nothing, no amount is subtracted.
                If db.Execute("UPDATE document SET BatchID = NULL, BatchShopID = NULL WHERE DocumentID = @p0 AND ShopID = @p1 AND BatchID = @p2 AND BatchShopID = @p3", conn, docIDs(i), docShopIDs(i), batch.DocumentBatchID, batch.DocumentShopID) > 0 Then
                    ' Subtracts the document's current line sums from its inventory's cells,
                    ' floored at 0: a cell of 5 less a document of 3 leaves 2.
                    db.Execute("UPDATE batchdetail bd INNER JOIN (SELECT MaterialID, SUM(Amount) AS Amount FROM docdetail WHERE DocumentID = @p0 AND ShopID = @p1 GROUP BY MaterialID) d ON d.MaterialID = bd.MaterialID SET bd.Amount = GREATEST(bd.Amount - d.Amount, 0) WHERE bd.BatchID = @p2 AND bd.BatchShopID = @p3 AND bd.InventoryID = @p1", conn, docIDs(i), docShopIDs(i), batch.DocumentBatchID, batch.DocumentShopID)
                End If
            Next
            ' Then drops cells at 0 or below, and the cells of any inventory with no document left
            ' in the batch, including amounts set by hand for that inventory.
            db.Execute("DELETE FROM batchdetail WHERE BatchID = @p0 AND BatchShopID = @p1 AND (Amount <= 0 OR InventoryID NOT IN (SELECT ShopID FROM document WHERE BatchID = @p0 AND BatchShopID = @p1))", conn, batch.DocumentBatchID, batch.DocumentShopID)
            Return True
        End Function

        Public Function Batch_UpdateMaterialAmountInMatrix(ByVal materialIDs() As Integer, ByVal unitIDs() As Integer, ByVal inventoryIDs() As Integer, ByVal newAmounts() As Decimal, ByVal matrix As PrepareMatrixBatch_Data, ByRef resultText As String) As Boolean
            ' matrix.BatchData must be loaded; it is the same object whose status
            ' LoadDocumentBatchDetail reads.
            If Not IsWorking(matrix.BatchData, resultText) Then Return False
            For i As Integer = 0 To materialIDs.Length - 1
                ' Sets the cell to the new amount rather than adding to it. The SELECT yields a
                ' row only when unitIDs(i) is the material's large unit, so a mismatched unit
                ' writes nothing and the loop goes on without reporting it. A 0 amount is stored;
                ' approval skips it, and the next document removal deletes it.
                db.Execute("INSERT INTO batchdetail (BatchID, BatchShopID, MaterialID, InventoryID, Amount) SELECT @p0, @p1, MaterialID, @p4, @p5 FROM materials WHERE MaterialID = @p2 AND UnitLargeID = @p3 ON DUPLICATE KEY UPDATE Amount = VALUES(Amount)", conn, matrix.BatchData.DocumentBatchID, matrix.BatchData.DocumentShopID, materialIDs(i), unitIDs(i), inventoryIDs(i), newAmounts(i))
            Next
            Return True
        End Function

        Public Function RequestPrepareBatch_SaveDocumentBatch(ByVal docData As RequestAndPrepareBatch_Data, ByVal inventoryID As Integer, ByVal documentDate As Date, ByVal dueDate As Date, ByVal referText As String, ByVal note As String, ByRef resultText As String) As Boolean
            Dim batch As DocumentBatch_Data = docData.RequestBatchData
            If Not IsWorking(batch, resultText) Then Return False
            ' A dueDate of Nothing is stored as NULL. The batch fields in memory are not updated,
            ' so the caller must reload to see the saved values.
            db.Execute("UPDATE documentbatch SET BatchDate = @p2, BatchDeliveryDate = @p3, BatchNote = @p4, UpdateStaffID = @p5 WHERE DocumentBatchID = @p0 AND ShopID = @p1", conn, batch.DocumentBatchID, batch.DocumentShopID, documentDate, If(dueDate = Nothing, DBNull.Value, CObj(dueDate)), note, staffID)
            Return True
        End Function

        ' False, with the short materials in list, where the batch asks for more than the batch inventory holds.
        Public Function Batch_CheckMaterialInStockEnoughForPrepareDocumentBatch(ByVal matrix As PrepareMatrixBatch_Data, ByRef list As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
            ' Both amounts are in the large unit; equal amounts pass, so asking for exactly the
            ' stock held is enough.
            For Each row As MaterialInMatrix_Data In matrix.MaterialInMatrixList
                If row.TotalDisplayAmount > row.CurrentDisplayAmount Then
                    list.Add(New MaterialTransferAndCurrentAmount_Data With {.MaterialID = row.MaterialData.MaterialID, .MaterialName = row.MaterialData.MaterialName, .TransferAmount = row.TotalDisplayAmount, .CurrentAmount = row.CurrentDisplayAmount})
                End If
            Next
            ' list is appended to and never cleared, so a list passed in with entries makes this
            ' return False even when every material is covered.
            Return list.Count = 0
        End Function

        ' Approves a working batch and moves every non-zero cell from the batch inventory to the cell's inventory, in the small unit.
        Public Function RequestPrepareBatch_ApproveBatch(ByVal staffID As Integer, ByVal batch As DocumentBatch_Data, ByVal docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            If Not IsWorking(batch, resultText) Then Return False
            ' Types with DocumentDateAsCurrentDateWhenApproveDate set date the movements today;
            ' all others keep the batch's saved date.
            Dim batchDate As Date = If(batch.BatchDocumentTypeProperty.DocumentDateAsCurrentDateWhenApproveDate, Today, batch.BatchDate)
            Dim transaction As MySqlTransaction = conn.BeginTransaction()
            ' The staffID parameter, not the constructor's, is recorded as the approver.
            db.Execute("UPDATE documentbatch SET BatchStatus = 2, ApproveStaffID = @p2, BatchDate = @p3 WHERE DocumentBatchID = @p0 AND ShopID = @p1", conn, batch.DocumentBatchID, batch.DocumentShopID, staffID, batchDate)
            ' Each non-zero cell gives two movements, both tagged with the batch key so that
            ' cancelling can find them. The cell's large-unit amount times UnitSmallRatio /
            ' UnitLargeRatio leaves the batch inventory and enters the cell's inventory: with
            ' ratios 1 and 10, a cell of 3 moves 30, so a stock of 100 drops to 70 and the branch
            ' gains 30. Stock is not checked here.
            db.Execute("INSERT INTO stockmovement (InventoryID, MaterialID, MovementDate, Amount, BatchID, BatchShopID) " &
                       "SELECT @p2, m.MaterialID, @p3, -bd.Amount * m.UnitSmallRatio / m.UnitLargeRatio, @p0, @p1 FROM batchdetail bd INNER JOIN materials m ON m.MaterialID = bd.MaterialID WHERE bd.BatchID = @p0 AND bd.BatchShopID = @p1 AND bd.Amount <> 0 UNION ALL " &
                       "SELECT bd.InventoryID, m.MaterialID, @p3, bd.Amount * m.UnitSmallRatio / m.UnitLargeRatio, @p0, @p1 FROM batchdetail bd INNER JOIN materials m ON m.MaterialID = bd.MaterialID WHERE bd.BatchID = @p0 AND bd.BatchShopID = @p1 AND bd.Amount <> 0", conn, batch.DocumentBatchID, batch.DocumentShopID, batch.BatchInventoryID, batchDate)
            transaction.Commit()
            Return True
        End Function

        ' Cancels a batch; an approved batch's stock movement is undone.
        Public Function RequestPrepareBatch_CancelDocumentBatch(ByVal staffID As Integer, ByVal docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            Dim batch As DocumentBatch_Data = docData.RequestBatchData
            ' Only an already cancelled batch is refused, so working and approved batches can both
            ' be cancelled.
            If batch.BatchStatus = 99 Then
                resultText = "Batch " & batch.BatchNumber & " is cancelled already"
                Return False
            End If
            Dim transaction As MySqlTransaction = conn.BeginTransaction()
            db.Execute("UPDATE documentbatch SET BatchStatus = 99, CancelStaffID = @p2 WHERE DocumentBatchID = @p0 AND ShopID = @p1", conn, batch.DocumentBatchID, batch.DocumentShopID, staffID)
            ' Deleting every movement tagged with the batch undoes an approval exactly (70 back to
            ' 100, 30 back to 0) and changes nothing for a batch that was never approved. Request
            ' documents stay linked.
            db.Execute("DELETE FROM stockmovement WHERE BatchID = @p0 AND BatchShopID = @p1", conn, batch.DocumentBatchID, batch.DocumentShopID)
            transaction.Commit()
            Return True
        End Function

        ' The batch that the request document is in.
        Public Function Batch_GetReferFromBatchID(ByVal documentID As Integer, ByVal documentShopID As Integer, ByRef referDocID As Integer, ByRef referDocShopID As Integer) As Boolean
            ' There is no status filter, so a document still linked to a cancelled batch returns
            ' that batch.
            Dim dt As DataTable = db.List("SELECT BatchID, BatchShopID FROM document WHERE DocumentID = @p0 AND ShopID = @p1 AND BatchID IS NOT NULL", conn, documentID, documentShopID)
            If dt.Rows.Count = 0 Then Return False
            referDocID = dt.Rows(0)("BatchID")
            referDocShopID = dt.Rows(0)("BatchShopID")
            Return True
        End Function

    End Class

End Namespace
