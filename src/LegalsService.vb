' Exposes city and survey-name lookups by forwarding each call to one LegalsProcessor that is
' built lazily on first use and then reused. The constructor chosen only decides which connection
' string, if any, that processor will receive.
Imports DocuProCommon.Entities
Imports DocuProCommon.POCO.InitializationInfo
Imports Processors

Public Class LegalsService

    Private _legalsProcessor As Lazy(Of LegalsProcessor)

    Private ReadOnly _connectionString As String = String.Empty


    Public Sub New()
        _InitializeProcessors()
    End Sub

    Public Sub New(ByVal connectionString As String)
        MyBase.New()
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

    Private Sub _InitializeProcessors()
        _legalsProcessor = New Lazy(Of LegalsProcessor)(Function() _LoadLegalsProcessor())
    End Sub

    Private Function _LoadLegalsProcessor() As LegalsProcessor
        ' Without a usable connection string, including the String.Empty left by the parameterless
        ' constructor, the processor is built with its own parameterless constructor.
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            Return New LegalsProcessor
        Else
            Return New LegalsProcessor(_connectionString)
        End If
    End Function

#Region " Public Methods "

    Public Function GetCityEntities(ByVal includeSubdivisions As Boolean) As List(Of CityEntity)
        Return _legalsProcessor.Value.GetCityEntities(includeSubdivisions)
    End Function

    Public Function GetSurveyNamesForDropDown() As List(Of String)
        Return _legalsProcessor.Value.GetSurveyNamesForDropDown()

    End Function

#End Region

End Class
