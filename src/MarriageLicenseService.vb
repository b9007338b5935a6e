' Fronts marriage-license lookups and settings updates, handing every operation to one
' MarriageLicenseProcessor that Lazy creates on the first Value access and reuses for the life of
' the instance. Lookups that take criteria first check that at least one identifying value is
' usable. String inputs are guarded against blank values before they are forwarded. The
' initialization-info method combines two processor calls into a single object for callers.
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.Enums
Imports DocuProCommon.POCO.InitializationInfo
Imports Processors

Public Class MarriageLicenseService

    Private _marriageLicenseProcessor As Lazy(Of MarriageLicenseProcessor)

    Private ReadOnly _connectionString As String = String.Empty

    Public Sub New()
        _InitializeProcessors()
    End Sub

    Public Sub New(ByVal connectionString As String)
        MyBase.New()
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' Only the factory delegate is stored here, so no processor is created until a public method
    ''' first touches Value.
    ''' </summary>
    Private Sub _InitializeProcessors()
        _marriageLicenseProcessor = New Lazy(Of MarriageLicenseProcessor)(Function() _LoadMarriageLicenseProcessor())
    End Sub

    Private Function _LoadMarriageLicenseProcessor() As MarriageLicenseProcessor
        ' A null, empty or whitespace connection string selects the processor's parameterless
        ' constructor. This includes the String.Empty default left by the parameterless
        ' constructor.
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            Return New MarriageLicenseProcessor
        Else
            Return New MarriageLicenseProcessor(_connectionString)
        End If
    End Function

#Region " Public Methods "

    Public Function GetMarriageFieldsForState(marriageState As MarriageStates, ByVal context As FieldValidationContexts) As List(Of MarriageStateFieldEntity)
        Return _marriageLicenseProcessor.Value.GetMarriageFieldsForState(marriageState, context)
    End Function

    Public Function GetMarriageFieldValidationSettingsInitializationInfo(ByVal marriageState As MarriageStates) As MarriageFieldValidationInitializationInfo
        Dim returnvalue As New MarriageFieldValidationInitializationInfo
        returnvalue.MarriageFieldTypes = _marriageLicenseProcessor.Value.GetMarriageFieldTypes
        ' Fields are always requested with the InitialAdd context here, whatever context a caller
        ' might validate against later.
        returnvalue.MarriageFields = _marriageLicenseProcessor.Value.GetMarriageFieldsForState(marriageState, FieldValidationContexts.InitialAdd)
        Return returnvalue
    End Function

    Public Function GetMarriageEndReasonEntity(criteria As MarriageEndReasonCriteria) As MarriageEndReasonEntity
        ' Either identifier may locate the reason. A blank description with EndReasonId 4 takes
        ' the first branch, so the Id goes through the greater-than-zero guard. A non-blank
        ' description with no Id takes the second branch. When both are supplied, neither branch
        ' runs and the criteria go straight to the processor.
        If String.IsNullOrWhiteSpace(criteria.EndReasonDescription) Then
            DocuProCommon.Core.Argument.IsNumericAndGreaterThanZero(criteria.EndReasonId, "criteria.EndReasonId")
        ElseIf Not criteria.EndReasonId.HasValue Then
            DocuProCommon.Core.Argument.IsNotNullOrWhiteSpace(criteria.EndReasonDescription, "criteria.EndReasonDescription")
        End If
        Return _marriageLicenseProcessor.Value.GetMarriageEndReasonEntity(criteria)
    End Function

    Public Function GetMarriageStateEntity(criteria As MarriageStateCriteria) As MarriageStateEntity
        ' Same either-or rule as the end-reason lookup, keyed on StateAbbreviation or StateId.
        If String.IsNullOrWhiteSpace(criteria.StateAbbreviation) Then
            DocuProCommon.Core.Argument.IsNumericAndGreaterThanZero(criteria.StateId, "criteria.StateId")
        ElseIf Not criteria.StateId.HasValue Then
            DocuProCommon.Core.Argument.IsNotNullOrWhiteSpace(criteria.StateAbbreviation, "criteria.StateAbbreviation")
        End If
        Return _marriageLicenseProcessor.Value.GetMarriageStateEntity(criteria)
    End Function

    Public Function GetMarriageRaceEntity(criteria As MarriageRaceCriteria) As MarriageRaceEntity
        ' Same either-or rule, keyed on RaceDescription or MarriageRaceId.
        If String.IsNullOrWhiteSpace(criteria.RaceDescription) Then
            DocuProCommon.Core.Argument.IsNumericAndGreaterThanZero(criteria.MarriageRaceId, "criteria.MarriageRaceId")
        ElseIf Not criteria.MarriageRaceId.HasValue Then
            DocuProCommon.Core.Argument.IsNotNullOrWhiteSpace(criteria.RaceDescription, "criteria.RaceDescription")
        End If
        Return _marriageLicenseProcessor.Value.GetMarriageRaceEntity(criteria)
    End Function

    Public Function GetMarriageStateFromString(ByVal stateString As String) As MarriageStates
        DocuProCommon.Core.Argument.IsNotNullOrWhiteSpace(stateString, "stateString")
        Return _marriageLicenseProcessor.Value.GetMarriageStateFromString(stateString)
    End Function

    Public Function IsMasterControlNumberUsed(ByVal masterControlNumber As String) As Boolean
        DocuProCommon.Core.Argument.IsNotNullOrWhiteSpace(masterControlNumber, "masterControlNumber")
        Return _marriageLicenseProcessor.Value.IsMasterControlNumberUsed(masterControlNumber)
    End Function

    Public Sub UpdateMarriageLicenseSettings(ByVal marriageStateFieldEntities As List(Of MarriageStateFieldEntity))
        ' The list is forwarded without any check here.
        _marriageLicenseProcessor.Value.UpdateMarriageLicenseSettings(marriageStateFieldEntities)
    End Sub
#End Region

End Class
