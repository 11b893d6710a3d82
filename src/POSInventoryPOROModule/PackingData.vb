Imports ClsWebInventory

Namespace POSInventoryPOROModule

    Public Class RequestAndPrepareBatch_Data
        Public RequestBatchData As New DocumentBatch_Data
        ''' <summary>
        ''' Field initializers run in order, so RequestBatchData already exists here and the matrix
        ''' shares the same batch object: the keys and status loaded into one are seen by the other.
        ''' </summary>
        Public PrepareMatrixBatchData As New PrepareMatrixBatch_Data With {.BatchData = RequestBatchData}
    End Class

    Public Class DocumentBatch_Data
        Public DocumentBatchID As Integer
        Public DocumentShopID As Integer
        Public BatchNumber As String = ""
        Public BatchTypeName As String = ""
        ''' <summary>
        ''' Stays -1 until a load, and IsWorking refuses it.
        ''' </summary>
        Public BatchStatus As Integer = -1
        Public BatchDate As Date
        ''' <summary>
        ''' Nothing (Date.MinValue) means there is no delivery date and is saved as NULL.
        ''' </summary>
        Public BatchDeliveryDate As Date
        Public BatchInventoryID As Integer
        Public BatchNote As String = ""
        Public InsertBatchStaffID As Integer
        Public UpdateBatchStaffID As Integer
        Public ApproveBatchStaffID As Integer
        Public CancelBatchStaffID As Integer
        Public DocumentInBatchList As New List(Of DocumentInBatch_Data)
        ''' <summary>
        ''' Nothing until LoadBatch sets both fields to one shared object.
        ''' </summary>
        Public BatchTransferProperty As DocumentTypeProperty_Data
        Public BatchDocumentTypeProperty As DocumentTypeProperty_Data
    End Class

    Public Class DocumentTypeProperty_Data
        Public DisplayCurrentStockInMatrix As Boolean
        Public DocumentDateAsCurrentDateWhenApproveDate As Boolean
    End Class

    Public Class DocumentInBatch_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentNumber As String
        Public DocumentDate As Date
        Public DocumentInventoryName As String
        Public DocumentDeliveryDate As Date
        Public DocumentNote As String
    End Class

    ' The matrix: one row a material, one cell a requesting inventory, amounts in the large unit.
    Public Class PrepareMatrixBatch_Data
        Public BatchData As DocumentBatch_Data
        Public InventoryListInBatch As New List(Of Shop_Data)
        Public MaterialInMatrixList As New List(Of MaterialInMatrix_Data)
    End Class

    Public Class MaterialInMatrix_Data
        Public MaterialData As New Material_Data
        Public MaterialInInventoryList As New List(Of MaterialInInventory_Data)
        ''' <summary>
        ''' TotalDisplayAmount is the sum of the row's cells and CurrentDisplayAmount is the batch
        ''' inventory's stock, both in the large unit; the stock check compares the two.
        ''' </summary>
        Public TotalDisplayAmount As Decimal
        Public CurrentDisplayAmount As Decimal
    End Class

    Public Class Material_Data
        Public MaterialID As Integer
        Public MaterialCode As String
        Public MaterialName As String
        Public UnitLargeName As String
        ''' <summary>
        ''' A large-unit amount times UnitSmallRatio / UnitLargeRatio gives small units, the unit
        ''' that stock movements are kept in.
        ''' </summary>
        Public UnitLargeRatio As Decimal
        Public UnitSmallRatio As Decimal
    End Class

    Public Class MaterialInInventory_Data
        Public MaterialID As Integer
        Public UnitLargeID As Integer
        Public InventoryID As Integer
        Public DisplayAmount As Decimal
    End Class

    ''' <summary>
    ''' One shortage found by the stock check, with both amounts in the large unit.
    ''' </summary>
    Public Class MaterialTransferAndCurrentAmount_Data
        Public MaterialID As Integer
        Public MaterialName As String
        Public TransferAmount As Decimal
        Public CurrentAmount As Decimal
    End Class

End Namespace
