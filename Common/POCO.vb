Imports DocuProCommon.Entities

Namespace POCO

    ''' <summary>
    ''' An id of 0 marks a new structure: SaveFeeStructure inserts it and writes the new id back,
    ''' otherwise it updates the existing row.
    ''' </summary>
    Public Class FeeStructure
        Public Property FeeStructureId As Integer
        Public Property FeeStructureName As String
    End Class

    ''' <summary>
    ''' Adds nothing to FeeItemEntity, so SaveFeeItem binds the same FeeItemColumns whichever of the
    ''' two types it is given.
    ''' </summary>
    Public Class FeeItem
        Inherits FeeItemEntity
    End Class

    Public Class FeeInput
        Public Property FeeInputId As Integer
        Public Property FeeInputCode As String
        Public Property FeeInputName As String
        ''' <summary>
        ''' Nothing is stored as a null column, leaving the input without a custom field.
        ''' </summary>
        Public Property CustomFieldId As Integer?
    End Class

    Public Class CashDrawer
        Public Property CashDrawerId As Integer
        Public Property CashDrawerName As String
        Public Property IsActive As Boolean
    End Class

    Public Class PaymentType
        Public Property PaymentTypeId As Integer
        Public Property PaymentTypeName As String
        Public Property IsCash As Boolean
        Public Property IsRefund As Boolean
        ''' <summary>
        ''' DoPaymentTypesHaveDefaultRefundTypeSet and DoPaymentTypesHaveNonChargeDefaultSet look
        ''' for other types holding these two flags, leaving out the one being edited.
        ''' </summary>
        Public Property IsDefaultRefund As Boolean
        Public Property IsNonChargeDefault As Boolean
        Public Property IsReferenceRequired As Boolean
    End Class

    Public Class ReceiptAdjustmentType
        Public Property ReceiptAdjustmentTypeId As Integer
        Public Property AdjustmentTypeName As String
        ''' <summary>
        ''' A Nothing RevenueAccountId gives the adjustment's transaction a null AccountId, which
        ''' the per-account report's inner join then drops.
        ''' </summary>
        Public Property RevenueAccountId As Integer?
        Public Property PaymentTypeId As Integer?
    End Class

    Public Class AdjustmentReceipt
        ''' <summary>
        ''' ReceiptId is 0 until SaveReceiptAdjustment assigns the inserted row id; UserId and
        ''' Workstation are overwritten there from its arguments.
        ''' </summary>
        Public Property ReceiptId As Long
        Public Property OriginalReceiptId As Long?
        Public Property ReceiptAdjustmentTypeId As Integer
        Public Property PaymentTypeId As Integer
        Public Property CashDrawerId As Integer
        Public Property Amount As Decimal
        Public Property ReceiptDate As DateTime
        Public Property Comment As String
        Public Property UserId As Integer
        Public Property Workstation As String
        ''' <summary>
        ''' Set by VoidAdjustmentAndRelatedTransactions; void receipts drop out of the adjustment
        ''' totals.
        ''' </summary>
        Public Property IsVoid As Boolean
    End Class

    Public Class VoidTransactionInfo
        Public Property TransactionId As Long
        Public Property ReceiptId As Long
        ''' <summary>
        ''' Nothing when the transaction has no matching account, since the lookup uses a left join.
        ''' </summary>
        Public Property AccountName As String
        Public Property Amount As Decimal
        Public Property IsVoid As Boolean
    End Class

    Public Class ValidationItem
        Public Property Message As String
    End Class

    Public Class DeleteFeeStructureValidationResult
        ''' <summary>
        ''' DeleteFeeStructure sets WasDeleted only when ValidationItems stays empty.
        ''' </summary>
        Public Property WasDeleted As Boolean
        Public Property ValidationItems As New List(Of ValidationItem)
    End Class

    Public Class SelectionItem
        Public Property Id As Integer
        Public Property Text As String
    End Class

End Namespace
