''' <summary>
''' Tests cash drawer upkeep in ReceiptService on a new database. IncludeInactive lists all three
''' drawers sorted by name, while default criteria leave out the inactive Annex. The name check
''' ignores case but skips the drawer whose id is passed. Renaming Front to Lobby updates the same
''' row, deletion removes it, and Nothing criteria throw ArgumentNullException.
''' </summary>
Public Class CashDrawerTests
    Inherits DatabaseTests

    <Fact>
    Public Sub DrawersAreSavedListedSortedCheckedAndDeleted()
        Dim service As New ReceiptService(ConnectionString)
        Dim front As New CashDrawer With {.CashDrawerName = "Front", .IsActive = True}
        service.SaveCashDrawer(front)
        service.SaveCashDrawer(New CashDrawer With {.CashDrawerName = "Back", .IsActive = True})
        service.SaveCashDrawer(New CashDrawer With {.CashDrawerName = "Annex"})
        Assert.Equal({"Annex", "Back", "Front"}, service.GetCashDrawers(New CashDrawerCriteria With {.IncludeInactive = True}).Select(Function(d) d.CashDrawerName))
        Assert.True(service.IsCashDrawerNameUsed("FRONT", 0))
        Assert.False(service.IsCashDrawerNameUsed("Front", front.CashDrawerId))

        front.CashDrawerName = "Lobby"
        service.SaveCashDrawer(front)
        Assert.Equal({"Back", "Lobby"}, service.GetCashDrawers(New CashDrawerCriteria).Select(Function(d) d.CashDrawerName))
        service.DeleteCashDrawer(front.CashDrawerId)
        Assert.Equal("Back", service.GetCashDrawers(New CashDrawerCriteria).Single().CashDrawerName)
        Assert.ThrowsAny(Of ArgumentNullException)(Sub() service.GetCashDrawers(Nothing))
    End Sub

End Class
