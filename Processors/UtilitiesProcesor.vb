Public Class UtilitiesProcesor
    Inherits ProcessorBase

    Public Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>True when the option's value is 1, Y or True in any case; False when the option is missing.</summary>
    Public Function GetBooleanOption(criteria As OptionCriteria) As Boolean
        Dim value = Scalar(Of String)("SELECT OptionValue FROM Options WHERE OptionKey = @OptionKey", criteria)
        Return {"1", "Y", "TRUE"}.Contains(If(value, "").ToUpperInvariant())
    End Function

End Class
