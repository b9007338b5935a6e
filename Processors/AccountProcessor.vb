''' <summary>
''' Reads revenue accounts as sorted Id and Text selection rows through the shared ProcessorBase
''' helpers, filtered by active flag and account type.
''' </summary>
Public Class AccountProcessor
    Inherits ProcessorBase

    Public Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function GetAccountsForSelection(criteria As AccountCriteria) As List(Of SelectionItem)
        ' A false IncludeInactive keeps only active rows; a Nothing type filter matches every
        ' account type.
        Return ForSelection("SELECT AccountId AS Id, AccountName AS Text FROM RevenueAccount WHERE (@IncludeInactive OR IsActive)
            AND (@RevenueAccountTypeFilter IS NULL OR AccountType = @RevenueAccountTypeFilter) ORDER BY AccountName", criteria)
    End Function

End Class
