''' <summary>
''' Reads and updates marriage-license lookup data through the ProcessorBase helpers: which fields
''' each state requires in each context, the field types, and the end-reason, state and race tables.
''' The single-row lookups take criteria objects whose properties bind by name to the SQL
''' parameters, while GetMarriageStateFromString turns free text into a MarriageStates value. It
''' also checks whether a master control number already appears on a license and saves required
''' flags the caller has edited.
''' </summary>
Public Class MarriageLicenseProcessor
    Inherits ProcessorBase

    Public Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function GetMarriageFieldsForState(marriageState As MarriageStates, context As FieldValidationContexts) As List(Of MarriageStateFieldEntity)
        ' Enums bind as their numbers, so MarriageStates.Texas matches MarriageState 1 and
        ' InitialAdd matches Context 0.
        Return Query(Of MarriageStateFieldEntity)("SELECT * FROM MarriageStateField WHERE MarriageState = @marriageState AND Context = @context
            ORDER BY MarriageFieldTypeId", New With {marriageState, context})
    End Function

    Public Function GetMarriageFieldTypes() As List(Of MarriageFieldTypeEntity)
        Return Query(Of MarriageFieldTypeEntity)("SELECT * FROM MarriageFieldType ORDER BY FieldName")
    End Function

    ''' <summary>
    ''' By id when the criteria has one, else by description ignoring case; Nothing when none fits.
    ''' The state and race lookups below work the same way.
    ''' </summary>
    Public Function GetMarriageEndReasonEntity(criteria As MarriageEndReasonCriteria) As MarriageEndReasonEntity
        ' A set id that matches no row returns Nothing without trying the description, since the
        ' description branch needs @EndReasonId to be NULL.
        Return Query(Of MarriageEndReasonEntity)("SELECT * FROM MarriageEndReason WHERE EndReasonId = @EndReasonId
            OR (@EndReasonId IS NULL AND EndReasonDescription = @EndReasonDescription COLLATE NOCASE)", criteria).FirstOrDefault()
    End Function

    Public Function GetMarriageStateEntity(criteria As MarriageStateCriteria) As MarriageStateEntity
        Return Query(Of MarriageStateEntity)("SELECT * FROM MarriageState WHERE StateId = @StateId
            OR (@StateId IS NULL AND StateAbbreviation = @StateAbbreviation COLLATE NOCASE)", criteria).FirstOrDefault()
    End Function

    Public Function GetMarriageRaceEntity(criteria As MarriageRaceCriteria) As MarriageRaceEntity
        Return Query(Of MarriageRaceEntity)("SELECT * FROM MarriageRace WHERE MarriageRaceId = @MarriageRaceId
            OR (@MarriageRaceId IS NULL AND RaceDescription = @RaceDescription COLLATE NOCASE)", criteria).FirstOrDefault()
    End Function

    ''' <summary>The state whose abbreviation or name is the given text, ignoring case; None when none fits.</summary>
    Public Function GetMarriageStateFromString(stateString As String) As MarriageStates
        ' FirstOrDefault yields 0 on no match, which casts to None; a match returns its StateId
        ' cast straight to the enum, even when no member has that value.
        Return CType(Query(Of Integer)("SELECT StateId FROM MarriageState WHERE StateAbbreviation = @stateString COLLATE NOCASE
            OR StateName = @stateString COLLATE NOCASE", New With {stateString}).FirstOrDefault(), MarriageStates)
    End Function

    Public Function IsMasterControlNumberUsed(masterControlNumber As String) As Boolean
        ' Wrapped by Exists, so the result is True as soon as one license carries the number.
        Return Exists("SELECT 1 FROM MarriageLicense WHERE MasterControlNumber = @masterControlNumber", New With {masterControlNumber})
    End Function

    Public Sub UpdateMarriageLicenseSettings(marriageStateFieldEntities As List(Of MarriageStateFieldEntity))
        ' The list binds as a sequence, so the update runs once per entity; only IsRequired
        ' changes and the other properties are ignored.
        Execute("UPDATE MarriageStateField SET IsRequired = @IsRequired WHERE MarriageStateFieldId = @MarriageStateFieldId", marriageStateFieldEntities)
    End Sub

End Class
