' Wraps adding, getting, updating and deleting receipt-item return-to records, each forwarding to
' a single ReceiptItemReturnToProcessor created lazily on first use. Records are addressed by
' receipt item Id for lookup and deletion. The add returns the processor's Integer result
' unchanged.
Imports DocuProCommon.Entities
Imports Processors

Public Class ReceiptItemReturnToService

    Private _receiptItemReturnToProcessor As Lazy(Of ReceiptItemReturnToProcessor)
    ''' <summary>
    ''' This field has no initializer, unlike the other services, so the parameterless constructor
    ''' leaves it Nothing. String.IsNullOrWhiteSpace treats that like empty and chooses the
    ''' processor's parameterless constructor.
    ''' </summary>
    Private ReadOnly _connectionString As String

    Public Sub New()
        _InitializeProcessors()
    End Sub

    Public Sub New(ByVal connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

    Private Sub _InitializeProcessors()
        _receiptItemReturnToProcessor = New Lazy(Of ReceiptItemReturnToProcessor)(Function() _LoadReceiptItemReturnToProcessor())
    End Sub

    Private Function _LoadReceiptItemReturnToProcessor() As ReceiptItemReturnToProcessor
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            Return New ReceiptItemReturnToProcessor
        Else
            Return New ReceiptItemReturnToProcessor(_connectionString)
        End If
    End Function

#Region " Methods "

    ''' <summary>
    ''' No argument checks are made in this class before forwarding, unlike the marriage-license
    ''' service.
    ''' </summary>
    Public Function AddReceiptItemReturnTo(ByVal returnEntity As ReceiptItemReturnToEntity) As Integer
        Return _receiptItemReturnToProcessor.Value.AddReceiptItemReturnTo(returnEntity)
    End Function

    Public Function GetByReceiptItemId(ByVal receiptItemId As Integer) As ReceiptItemReturnToEntity
        Return _receiptItemReturnToProcessor.Value.GetByReceiptItemId(receiptItemId)
    End Function

    Public Sub UpdateReceiptItemReturnTo(ByVal returnEntity As ReceiptItemReturnToEntity)
        _receiptItemReturnToProcessor.Value.UpdateReceiptItemReturnTo(returnEntity)
    End Sub

    Public Sub DeleteReceiptItemReturnTo(ByVal receiptItemId As Integer)
        _receiptItemReturnToProcessor.Value.DeleteReceiptItemReturnTo(receiptItemId)
    End Sub


#End Region

End Class
