''' <summary>
''' Tests the legal-description lookups and the return-to records on a new database. Cities come
''' back sorted by name, so Austin comes before Waco. They carry their subdivisions only when
''' GetCityEntities gets True, and otherwise an empty list that is not Nothing. Survey names are
''' also sorted. A return-to record is added, with the returned id stored back on the entity, then
''' updated through that entity, and read and deleted by receipt item id 7. After deletion the read
''' gives Nothing.
''' </summary>
Public Class LegalsTests
    Inherits DatabaseTests

    <Fact>
    Public Sub CitiesComeSortedWithSubdivisionsOnlyWhenAsked()
        Add("City", New With {.CityId = 1, .CityName = "Waco"}, New With {.CityId = 2, .CityName = "Austin"})
        Add("Subdivision", New With {.CityId = 1, .SubdivisionName = "Oak Hill"})
        Dim service As New LegalsService(ConnectionString)

        Dim cities = service.GetCityEntities(True)
        Assert.Equal({"Austin", "Waco"}, cities.Select(Function(c) c.CityName))
        Assert.Empty(cities(0).Subdivisions)
        Assert.Equal("Oak Hill", cities(1).Subdivisions.Single().SubdivisionName)
        Assert.All(service.GetCityEntities(False), Sub(c) Assert.Empty(c.Subdivisions))
    End Sub

    <Fact>
    Public Sub SurveyNamesComeSorted()
        Add("Survey", New With {.SurveyName = "Smith"}, New With {.SurveyName = "Jones"})
        Assert.Equal({"Jones", "Smith"}, New LegalsService(ConnectionString).GetSurveyNamesForDropDown())
    End Sub

    <Fact>
    Public Sub ReturnToIsAddedReadUpdatedAndDeletedByReceiptItemId()
        Dim service As New ReceiptItemReturnToService(ConnectionString)
        Dim returnTo As New ReceiptItemReturnToEntity With {.ReceiptItemId = 7, .ReturnToName = "Ann Lee", .ZipCode = "78701"}
        returnTo.ReceiptItemReturnToId = service.AddReceiptItemReturnTo(returnTo)

        returnTo.ReturnToName = "Ann Green"
        service.UpdateReceiptItemReturnTo(returnTo)
        Dim stored = service.GetByReceiptItemId(7)
        Assert.Equal((returnTo.ReceiptItemReturnToId, "Ann Green", "78701"), (stored.ReceiptItemReturnToId, stored.ReturnToName, stored.ZipCode))

        service.DeleteReceiptItemReturnTo(7)
        Assert.Null(service.GetByReceiptItemId(7))
    End Sub

End Class
