Imports DocuProCommon.Entities

Namespace ExportClasses.FeeStructures

    Public Class FeeInputExport
        Public Property FeeInputCode As String
        Public Property FeeInputName As String
    End Class

    ''' <summary>
    ''' Bundles what an export carries: the inputs whose codes the chosen structures' items use, and
    ''' those structures with their items.
    ''' </summary>
    Public Class FeeSetupExport
        Public Property FeeInputs As List(Of FeeInputExport)
        Public Property FeeStructures As List(Of FeeStructureEntity)
    End Class

End Namespace

Namespace Reports.POCO

    ''' <summary>
    ''' One row per revenue account, with AdjustmentTotal summing its non-void adjustment
    ''' transactions in the date range.
    ''' </summary>
    Public Class RevenueAccountAdjustmentReportItem
        Public Property AccountId As Integer
        Public Property AccountName As String
        Public Property AdjustmentTotal As Decimal
    End Class

End Namespace

Namespace Arguments

    Public Class VoidAdjustmentArgs
        Public Property ReceiptId As Long
        Public Property UserId As Integer
        Public Property VoidReason As String
    End Class

End Namespace
