Imports DocuProCommon.Entities

Namespace POCO.InitializationInfo

    ''' <summary>
    ''' Pairs the field types with the per-state field rows that point at them through
    ''' MarriageFieldTypeId.
    ''' </summary>
    Public Class MarriageFieldValidationInitializationInfo
        Public Property MarriageFieldTypes As List(Of MarriageFieldTypeEntity)
        Public Property MarriageFields As List(Of MarriageStateFieldEntity)
    End Class

    Public Class EditPaymentTypeInitializationInfo
        Public Property HasDefaultRefund As Boolean
        Public Property HasNonChargeDefault As Boolean
    End Class

    ''' <summary>
    ''' These SelectionItem lists may start with the Id 0 entry that ForSelection adds when
    ''' IncludeInitialEntry is set, so consumers should expect an entry of Id 0.
    ''' </summary>
    Public Class EditReceiptAdjustmentTypeInitializationInfo
        Public Property PaymentTypes As List(Of SelectionItem)
        Public Property RevenueAccounts As List(Of SelectionItem)
    End Class

    Public Class EditFeeInputInitializationInfo
        Public Property CustomFields As List(Of SelectionItem)
    End Class

    ''' <summary>
    ''' FeeInputs and FeeStructures hold the POCO types, not the export entities, so the structures
    ''' here carry no items.
    ''' </summary>
    Public Class FeeStructuresListInitializationInfo
        Public Property FeeInputInputInitializationInfo As EditFeeInputInitializationInfo
        Public Property FeeInputs As List(Of FeeInput)
        Public Property FeeStructures As List(Of FeeStructure)
    End Class

    ''' <summary>
    ''' Lists for the adjustment form's three pickers, plus display and permission flags that are
    ''' simply passed along as given.
    ''' </summary>
    Public Class ReceiptAdjustmentFormInitializationInfo
        Public Property AdjustmentTypes As List(Of SelectionItem)
        Public Property CashDrawers As List(Of SelectionItem)
        Public Property PaymentTypes As List(Of SelectionItem)
        Public Property UseLongTimeFormat As Boolean
        Public Property SetReceiptDateTimeOnSave As Boolean
        Public Property SetReceiptDateTimeOnOpen As Boolean
        Public Property LeaveReceiptDateTimeBlank As Boolean
        Public Property LeaveReceiptTimeBlank As Boolean
        Public Property CanVoidOwnAdjustment As Boolean
        Public Property CanVoidOthersAdjustment As Boolean
    End Class

    Public Class VoidAdjustmentInitializationInfo
        Public Property VoidReceipt As AdjustmentReceipt
    End Class

End Namespace
