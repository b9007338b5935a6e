Imports DocuProCommon.Enums

Namespace Entities

    ''' <summary>
    ''' Subdivisions starts as an empty list and stays so unless GetCityEntities is asked to fill
    ''' it, which it does by matching CityId.
    ''' </summary>
    Public Class CityEntity
        Public Property CityId As Integer
        Public Property CityName As String
        Public Property Subdivisions As New List(Of SubdivisionEntity)
    End Class

    Public Class SubdivisionEntity
        Public Property SubdivisionId As Integer
        Public Property CityId As Integer
        Public Property SubdivisionName As String
    End Class

    Public Class MarriageFieldTypeEntity
        Public Property MarriageFieldTypeId As Integer
        Public Property FieldName As String
    End Class

    ''' <summary>
    ''' One row per state, field type and context; UpdateMarriageLicenseSettings writes only
    ''' IsRequired, finding the row by MarriageStateFieldId.
    ''' </summary>
    Public Class MarriageStateFieldEntity
        Public Property MarriageStateFieldId As Integer
        Public Property MarriageState As MarriageStates
        Public Property MarriageFieldTypeId As Integer
        Public Property Context As FieldValidationContexts
        Public Property IsRequired As Boolean
    End Class

    Public Class MarriageEndReasonEntity
        Public Property EndReasonId As Integer
        Public Property EndReasonDescription As String
    End Class

    Public Class MarriageStateEntity
        Public Property StateId As Integer
        Public Property StateAbbreviation As String
        Public Property StateName As String
    End Class

    Public Class MarriageRaceEntity
        Public Property MarriageRaceId As Integer
        Public Property RaceDescription As String
    End Class

    ''' <summary>
    ''' ReceiptItemReturnToId comes from the insert; the other properties are bound by name in
    ''' ReceiptItemReturnToProcessor's SQL.
    ''' </summary>
    Public Class ReceiptItemReturnToEntity
        Public Property ReceiptItemReturnToId As Integer
        Public Property ReceiptItemId As Integer
        Public Property ReturnToName As String
        Public Property Address As String
        Public Property City As String
        Public Property State As String
        Public Property ZipCode As String
    End Class

    ''' <summary>
    ''' FeeItems is filled for export by GetFeeStructuresForExport; on import
    ''' AddFeeStructureEntities inserts the structure and each of its items, writing the new ids
    ''' back.
    ''' </summary>
    Public Class FeeStructureEntity
        Public Property FeeStructureId As Integer
        Public Property FeeStructureName As String
        Public Property FeeItems As New List(Of FeeItemEntity)
    End Class

    Public Class FeeItemEntity
        Public Property FeeItemId As Integer
        Public Property FeeStructureId As Integer
        Public Property FeeItemName As String
        ''' <summary>
        ''' Ties the item to a FeeInput; GetFeeInputsForExport uses it to pick which inputs go out
        ''' with the chosen structures.
        ''' </summary>
        Public Property FeeInputCode As String
        Public Property Amount As Decimal
        ''' <summary>
        ''' Can be flipped on its own through UpdateFeeItemActiveStatus without rewriting the rest
        ''' of the item.
        ''' </summary>
        Public Property IsActive As Boolean
    End Class

End Namespace
