''' <summary>
''' Adds, reads, updates and deletes the return-to address rows attached to receipt items, binding
''' entity properties to the SQL by name through the ProcessorBase helpers.
''' </summary>
Public Class ReceiptItemReturnToProcessor
    Inherits ProcessorBase

    Public Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function AddReceiptItemReturnTo(returnEntity As ReceiptItemReturnToEntity) As Integer
        ' Returns the new row id; CInt throws OverflowException when the rowid is beyond Integer
        ' range.
        Return CInt(Insert("INSERT INTO ReceiptItemReturnTo (ReceiptItemId, ReturnToName, Address, City, State, ZipCode)
            VALUES (@ReceiptItemId, @ReturnToName, @Address, @City, @State, @ZipCode)", returnEntity))
    End Function

    Public Function GetByReceiptItemId(receiptItemId As Integer) As ReceiptItemReturnToEntity
        ' Only the first row for the item, or Nothing when it has none.
        Return Query(Of ReceiptItemReturnToEntity)("SELECT * FROM ReceiptItemReturnTo WHERE ReceiptItemId = @receiptItemId", New With {receiptItemId}).FirstOrDefault()
    End Function

    Public Sub UpdateReceiptItemReturnTo(returnEntity As ReceiptItemReturnToEntity)
        ' Matches on ReceiptItemReturnToId, so the entity must carry the id its insert returned.
        Execute("UPDATE ReceiptItemReturnTo SET ReceiptItemId = @ReceiptItemId, ReturnToName = @ReturnToName, Address = @Address,
            City = @City, State = @State, ZipCode = @ZipCode WHERE ReceiptItemReturnToId = @ReceiptItemReturnToId", returnEntity)
    End Sub

    Public Sub DeleteReceiptItemReturnTo(receiptItemId As Integer)
        ' Deletes by receipt item, so every return-to row for that item goes, not just a single
        ' id.
        Execute("DELETE FROM ReceiptItemReturnTo WHERE ReceiptItemId = @receiptItemId", New With {receiptItemId})
    End Sub

End Class
