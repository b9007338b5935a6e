''' <summary>
''' Tests ReceiptService's adjustment receipts on a new database per test, seeding rows with Add so
''' adjustment type 1 points at revenue account 1, Fees. The first test saves 5.25 on March 2 and
''' 2.00 on each of March 31 and April 1, so the March total is 5.25 + 2 = 7.25: the end date counts
''' and April 1 does not. Voiding the 5.25 receipt drops that total to 2, leaves Fees at 2 in the
''' summary and marks its transaction void. Saving Nothing throws ArgumentNullException. The second
''' test shows option value "y" read as True and "0" as False, the lists giving two blank entries
''' and then only the active Front drawer, and void-own rights granted to user 1, who holds
''' adj_void_own, but not to user 2.
''' </summary>
Public Class AdjustmentTests
    Inherits DatabaseTests

    Private ReadOnly _service As New ReceiptService(ConnectionString)

    <Fact>
    Public Sub AdjustmentsDatedWithinTheCriteriaAreSummedUntilVoided()
        Add("RevenueAccount", New With {.AccountName = "Fees"})
        Add("ReceiptAdjustmentType", New With {.AdjustmentTypeName = "Over", .RevenueAccountId = 1})
        Dim adjustment As New AdjustmentReceipt With {.ReceiptAdjustmentTypeId = 1, .Amount = 5.25D, .ReceiptDate = #3/2/2026#}
        _service.SaveReceiptAdjustment(adjustment, 9, "WS1")
        For Each dated In {#3/31/2026#, #4/1/2026#}
            _service.SaveReceiptAdjustment(New AdjustmentReceipt With {.ReceiptAdjustmentTypeId = 1, .Amount = 2D, .ReceiptDate = dated}, 9, "WS1")
        Next
        Dim march As New TransactionCriteria With {.StartDate = #3/1/2026#, .EndDate = #3/31/2026#}

        Dim stored = _service.GetAdjustmentReceipt(adjustment.ReceiptId)
        Assert.Equal((5.25D, #3/2/2026#, 9, "WS1"), (stored.Amount, stored.ReceiptDate, stored.UserId, stored.Workstation))
        Assert.Equal(7.25D, _service.GetAdjustmentTotal(march))
        Assert.Equal(("Fees", 5.25D), _service.GetReceiptTransactionsInfo(adjustment.ReceiptId).Select(Function(t) (t.AccountName, t.Amount)).Single())
        Assert.Equal(5.25D, _service.GetVoidReceipt(adjustment.ReceiptId).VoidReceipt.Amount)

        _service.VoidAdjustmentAndRelatedTransactions(New VoidAdjustmentArgs With {.ReceiptId = adjustment.ReceiptId, .UserId = 9})
        Assert.Equal(2D, _service.GetAdjustmentTotal(march))
        Assert.Equal(("Fees", 2D), _service.GetAccountsWithAdjustmentsOnlySummary(march).Select(Function(i) (i.AccountName, i.AdjustmentTotal)).Single())
        Assert.True(_service.GetReceiptTransactionsInfo(adjustment.ReceiptId).Single().IsVoid)
        Assert.ThrowsAny(Of ArgumentNullException)(Sub() _service.SaveReceiptAdjustment(Nothing, 9, "WS1"))
    End Sub

    <Fact>
    Public Sub FormInitializationReadsTheOptionsAndTheUsersPermissions()
        Add("Options", New With {.OptionKey = "use_long_time_format", .OptionValue = "y"}, New With {.OptionKey = "receipttime_on_save", .OptionValue = "0"})
        Add("UserPermission", New With {.UserId = 1, .PermissionKey = "adj_void_own"})
        Add("CashDrawer", New With {.CashDrawerName = "Front", .IsActive = 1}, New With {.CashDrawerName = "Old", .IsActive = 0})

        Dim info = _service.GetReceiptAdjustmentInitializationInfo(1)
        Assert.Equal({"", "", "Front"}, info.AdjustmentTypes.Concat(info.PaymentTypes).Concat(info.CashDrawers).Select(Function(i) i.Text))
        Assert.Equal((True, False, True), (info.UseLongTimeFormat, info.SetReceiptDateTimeOnSave, info.LeaveReceiptDateTimeBlank))
        Assert.Equal((True, False), (info.CanVoidOwnAdjustment, info.CanVoidOthersAdjustment))
        Assert.False(_service.GetReceiptAdjustmentInitializationInfo(2).CanVoidOwnAdjustment)
    End Sub

End Class
