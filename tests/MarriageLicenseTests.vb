Public Class MarriageLicenseTests
    Inherits DatabaseTests

    <Fact>
    Public Sub FieldsComeForTheStateAndContextAndTheirSettingsAreStored()
        Add("MarriageFieldType", New With {.MarriageFieldTypeId = 1, .FieldName = "Witness"}, New With {.MarriageFieldTypeId = 2, .FieldName = "Birthplace"})
        Add("MarriageStateField", New With {.MarriageFieldTypeId = 1, .MarriageState = 1, .Context = FieldValidationContexts.InitialAdd},
            New With {.MarriageFieldTypeId = 2, .MarriageState = 1, .Context = FieldValidationContexts.Edit},
            New With {.MarriageFieldTypeId = 2, .MarriageState = 2, .Context = FieldValidationContexts.InitialAdd})
        Dim service As New MarriageLicenseService(ConnectionString)

        Dim editFields = service.GetMarriageFieldsForState(MarriageStates.Texas, FieldValidationContexts.Edit)
        Assert.Equal(2, editFields.Single().MarriageFieldTypeId)
        Dim info = service.GetMarriageFieldValidationSettingsInitializationInfo(MarriageStates.Texas)
        Assert.Equal({"Birthplace", "Witness"}, info.MarriageFieldTypes.Select(Function(t) t.FieldName))
        Assert.Equal(1, info.MarriageFields.Single().MarriageFieldTypeId)

        editFields(0).IsRequired = True
        service.UpdateMarriageLicenseSettings(editFields)
        Assert.True(service.GetMarriageFieldsForState(MarriageStates.Texas, FieldValidationContexts.Edit).Single().IsRequired)
    End Sub

    <Fact>
    Public Sub LookupsFindByIdOrTextIgnoringCaseAndNothingWhenNoneFits()
        Add("MarriageEndReason", New With {.EndReasonId = 3, .EndReasonDescription = "Divorce"})
        Add("MarriageRace", New With {.MarriageRaceId = 5, .RaceDescription = "Other"})
        Dim service As New MarriageLicenseService(ConnectionString)

        Assert.Equal("Divorce", service.GetMarriageEndReasonEntity(New MarriageEndReasonCriteria With {.EndReasonId = 3}).EndReasonDescription)
        Assert.Null(service.GetMarriageEndReasonEntity(New MarriageEndReasonCriteria With {.EndReasonDescription = "Death"}))
        Assert.Equal("Texas", service.GetMarriageStateEntity(New MarriageStateCriteria With {.StateAbbreviation = "tx"}).StateName)
        Assert.Equal(5, service.GetMarriageRaceEntity(New MarriageRaceCriteria With {.RaceDescription = "OTHER"}).MarriageRaceId)
        Assert.Null(service.GetMarriageRaceEntity(New MarriageRaceCriteria With {.MarriageRaceId = 6}))
        Assert.Equal(MarriageStates.NewMexico, service.GetMarriageStateFromString("nm"))
        Assert.Equal(MarriageStates.Louisiana, service.GetMarriageStateFromString("LOUISIANA"))
        Assert.Equal(MarriageStates.None, service.GetMarriageStateFromString("Ohio"))
    End Sub

    <Fact>
    Public Sub MasterControlNumberIsUsedWhenALicenseHoldsIt()
        Add("MarriageLicense", New With {.MasterControlNumber = "2026-0001"})
        Dim service As New MarriageLicenseService(ConnectionString)
        Assert.True(service.IsMasterControlNumberUsed("2026-0001"))
        Assert.False(service.IsMasterControlNumberUsed("2026-0002"))
    End Sub

    <Fact>
    Public Sub BlankInputAndIdsNotAboveZeroThrow()
        Dim service As New MarriageLicenseService(ConnectionString)
        Assert.ThrowsAny(Of ArgumentException)(Sub() service.GetMarriageEndReasonEntity(New MarriageEndReasonCriteria))
        Assert.ThrowsAny(Of ArgumentException)(Sub() service.GetMarriageStateEntity(New MarriageStateCriteria With {.StateId = 0}))
        Assert.ThrowsAny(Of ArgumentException)(Sub() service.IsMasterControlNumberUsed(" "))
    End Sub

End Class
