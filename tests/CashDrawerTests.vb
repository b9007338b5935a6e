Public Class CashDrawerTests

    Private ReadOnly _connectionString As String = TestDatabase.Create()
    Private ReadOnly _service As New ReceiptService(_connectionString)

    <Fact>
    Public Sub SavedDrawersAreListedSortedAndInactiveOnesOnlyWhenAsked()
        Dim front As New CashDrawer With {.CashDrawerName = "Front", .IsActive = True}
        _service.SaveCashDrawer(front)
        _service.SaveCashDrawer(New CashDrawer With {.CashDrawerName = "Back", .IsActive = True})
        _service.SaveCashDrawer(New CashDrawer With {.CashDrawerName = "Annex", .IsActive = False})

        Assert.Equal({"Back", "Front"}, _service.GetCashDrawers(New CashDrawerCriteria).Select(Function(d) d.CashDrawerName))
        Assert.Equal({"Annex", "Back", "Front"}, _service.GetCashDrawers(New CashDrawerCriteria With {.IncludeInactive = True}).Select(Function(d) d.CashDrawerName))

        front.CashDrawerName = "Lobby"
        _service.SaveCashDrawer(front)
        Assert.Equal({"Back", "Lobby"}, _service.GetCashDrawers(New CashDrawerCriteria).Select(Function(d) d.CashDrawerName))

        _service.DeleteCashDrawer(front.CashDrawerId)
        Assert.Equal({"Back"}, _service.GetCashDrawers(New CashDrawerCriteria).Select(Function(d) d.CashDrawerName))
    End Sub

    <Fact>
    Public Sub NameIsUsedByAnotherDrawerIgnoringCaseButNotByTheExcludedOne()
        Dim front As New CashDrawer With {.CashDrawerName = "Front", .IsActive = True}
        _service.SaveCashDrawer(front)

        Assert.True(_service.IsCashDrawerNameUsed("FRONT", 0))
        Assert.False(_service.IsCashDrawerNameUsed("Front", front.CashDrawerId))
        Assert.False(_service.IsCashDrawerNameUsed("Back", 0))
    End Sub

    <Fact>
    Public Sub NothingCriteriaThrows()
        Assert.Throws(Of ArgumentNullException)(Sub() _service.GetCashDrawers(Nothing))
    End Sub

End Class
