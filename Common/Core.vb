Namespace Core

    ''' <summary>
    ''' Guard helpers that throw at once when an argument breaks its rule, naming the argument
    ''' through name.
    ''' </summary>
    Public Class Argument

        Public Shared Sub IsNotNull(value As Object, name As String)
            If value Is Nothing Then Throw New ArgumentNullException(name)
        End Sub

        Public Shared Sub IsNotNullOrWhiteSpace(value As String, name As String)
            If String.IsNullOrWhiteSpace(value) Then Throw New ArgumentException("A value is required.", name)
        End Sub

        ''' <summary>
        ''' OrElse keeps non-numbers away from CDec: "abc" and Nothing throw, as do "0" and -1,
        ''' while "2.5" passes.
        ''' </summary>
        Public Shared Sub IsNumericAndGreaterThanZero(value As Object, name As String)
            If Not IsNumeric(value) OrElse CDec(value) <= 0 Then Throw New ArgumentOutOfRangeException(name, value, "A number greater than zero is required.")
        End Sub

    End Class

End Namespace
