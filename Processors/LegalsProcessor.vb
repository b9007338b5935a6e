''' <summary>
''' Reads the legal-description lookups: cities in name order, optionally each with its subdivisions
''' attached, and the survey names for a drop-down.
''' </summary>
Public Class LegalsProcessor
    Inherits ProcessorBase

    Public Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function GetCityEntities(includeSubdivisions As Boolean) As List(Of CityEntity)
        Dim returnValue = Query(Of CityEntity)("SELECT CityId, CityName FROM City ORDER BY CityName")
        If includeSubdivisions Then
            ' One query loads all subdivisions, then each city takes those with its CityId, still
            ' in name order; a subdivision whose city is not in the list is left out.
            Dim subdivisions = Query(Of SubdivisionEntity)("SELECT * FROM Subdivision ORDER BY SubdivisionName")
            For Each city In returnValue
                city.Subdivisions = subdivisions.Where(Function(s) s.CityId = city.CityId).ToList()
            Next
        End If
        Return returnValue
    End Function

    Public Function GetSurveyNamesForDropDown() As List(Of String)
        Return Query(Of String)("SELECT SurveyName FROM Survey ORDER BY SurveyName")
    End Function

End Class
