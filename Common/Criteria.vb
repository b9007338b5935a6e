Imports DocuProCommon.Enums

Namespace Criteria

    Public Class MarriageEndReasonCriteria
        Public Property EndReasonId As Integer?
        Public Property EndReasonDescription As String
    End Class

    Public Class MarriageStateCriteria
        Public Property StateId As Integer?
        Public Property StateAbbreviation As String
    End Class

    Public Class MarriageRaceCriteria
        Public Property MarriageRaceId As Integer?
        Public Property RaceDescription As String
    End Class

    ''' <summary>With IncludeInitialEntry, a selection list is headed by an entry of Id 0 and this text.</summary>
    Public Class SelectionCriteria
        Public Property IncludeInitialEntry As Boolean
        Public Property InitialEntryText As String
    End Class

    ''' <summary>
    ''' When OnlyIncludeFlaggedAsRefund is true, only payment types with IsRefund come back; when
    ''' false, all of them do.
    ''' </summary>
    Public Class PaymentTypeCriteria
        Inherits SelectionCriteria
        Public Property OnlyIncludeFlaggedAsRefund As Boolean
    End Class

    Public Class AccountCriteria
        Inherits SelectionCriteria
        Public Property IncludeInactive As Boolean
        ''' <summary>
        ''' Nothing matches every account type; otherwise the enum is compared with AccountType as
        ''' its number, Revenue 0 and Escrow 1.
        ''' </summary>
        Public Property RevenueAccountTypeFilter As RevenueAccountTypes?
    End Class

    Public Class CashDrawerCriteria
        Inherits SelectionCriteria
        Public Property IncludeInactive As Boolean
    End Class

    Public Class ReceiptAdjustmentTypeCriteria
        Inherits SelectionCriteria
    End Class

    ''' <summary>
    ''' Both bounds are inclusive in the adjustment queries' BETWEEN.
    ''' </summary>
    Public Class TransactionCriteria
        Public Property StartDate As DateTime
        Public Property EndDate As DateTime
    End Class

    Public Class OptionCriteria
        Public Property OptionKey As String
    End Class

End Namespace
