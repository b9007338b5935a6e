''' <summary>
''' Tests MarriageLicenseService lookups and field settings. Of the three seeded state fields, only
''' type 2 in state 1, context 1 comes back for Texas editing, and only type 1 in state 1, context 0
''' comes back in the settings info. Field types are sorted by name. Setting IsRequired on a fetched
''' field and passing the list to UpdateMarriageLicenseSettings persists it. Lookups work by id or
''' by text in any case: "tx" finds Texas, "OTHER" finds race 5, and an unmatched description or id
''' 6 gives Nothing. GetMarriageStateFromString takes an abbreviation or a full name and gives None
''' for Ohio. Empty criteria, an id of 0 and a whitespace control number each throw an
''' ArgumentException or a derived type.
''' </summary>
Public Class MarriageLicenseTests
    Inherits DatabaseTests

    Private ReadOnly _service As New MarriageLicenseService(ConnectionString)

    <Fact>
    Public Sub FieldsComeForTheStateAndContextAndTheirSettingsAreStored()
        Add("MarriageFieldType", New With {.FieldName = "Witness"}, New With {.FieldName = "Birthplace"})
        Add("MarriageStateField", New With {.MarriageFieldTypeId = 1, .MarriageState = 1, .Context = 0},
            New With {.MarriageFieldTypeId = 2, .MarriageState = 1, .Context = 1}, New With {.MarriageFieldTypeId = 2, .MarriageState = 2, .Context = 0})

        Dim editFields = _service.GetMarriageFieldsForState(MarriageStates.Texas, FieldValidationContexts.Edit)
        Assert.Equal(2, editFields.Single().MarriageFieldTypeId)
        Dim info = _service.GetMarriageFieldValidationSettingsInitializationInfo(MarriageStates.Texas)
        Assert.Equal({"Birthplace", "Witness"}, info.MarriageFieldTypes.Select(Function(t) t.FieldName))
        Assert.Equal(1, info.MarriageFields.Single().MarriageFieldTypeId)

        editFields(0).IsRequired = True
        _service.UpdateMarriageLicenseSettings(editFields)
        Assert.True(_service.GetMarriageFieldsForState(MarriageStates.Texas, FieldValidationContexts.Edit)(0).IsRequired)
    End Sub

    <Fact>
    Public Sub LookupsFindByIdOrTextIgnoringCaseAndNothingWhenNoneFits()
        Add("MarriageEndReason", New With {.EndReasonId = 3, .EndReasonDescription = "Divorce"})
        Add("MarriageRace", New With {.MarriageRaceId = 5, .RaceDescription = "Other"})
        Add("MarriageLicense", New With {.MasterControlNumber = "M1"})

        Assert.Equal("Divorce", _service.GetMarriageEndReasonEntity(New MarriageEndReasonCriteria With {.EndReasonId = 3}).EndReasonDescription)
        Assert.Null(_service.GetMarriageEndReasonEntity(New MarriageEndReasonCriteria With {.EndReasonDescription = "Death"}))
        Assert.Equal("Texas", _service.GetMarriageStateEntity(New MarriageStateCriteria With {.StateAbbreviation = "tx"}).StateName)
        Assert.Equal(5, _service.GetMarriageRaceEntity(New MarriageRaceCriteria With {.RaceDescription = "OTHER"}).MarriageRaceId)
        Assert.Null(_service.GetMarriageRaceEntity(New MarriageRaceCriteria With {.MarriageRaceId = 6}))
        Assert.Equal(MarriageStates.NewMexico, _service.GetMarriageStateFromString("nm"))
        Assert.Equal(MarriageStates.Louisiana, _service.GetMarriageStateFromString("LOUISIANA"))
        Assert.Equal(MarriageStates.None, _service.GetMarriageStateFromString("Ohio"))
        Assert.True(_service.IsMasterControlNumberUsed("M1"))
        Assert.False(_service.IsMasterControlNumberUsed("M2"))
    End Sub

    <Fact>
    Public Sub BlankInputAndIdsNotAboveZeroThrow()
        Assert.ThrowsAny(Of ArgumentException)(Sub() _service.GetMarriageEndReasonEntity(New MarriageEndReasonCriteria))
        Assert.ThrowsAny(Of ArgumentException)(Sub() _service.GetMarriageStateEntity(New MarriageStateCriteria With {.StateId = 0}))
        Assert.ThrowsAny(Of ArgumentException)(Sub() _service.IsMasterControlNumberUsed(" "))
    End Sub

End Class
