''' <summary>
''' Tests payment types and adjustment types in ReceiptService. Only Check comes back for the refund
''' filter, so Cash being the default refund does not flag it as a refund type. HasDefaultRefund is
''' True when editing Check, because Cash holds the default, and False when editing Cash itself.
''' Deleting Cash, which a Receipt row names, returns one message and keeps it; deleting Check
''' returns none and removes it. Nothing criteria throw here, yet GetReceiptAdjustmentTypes accepts
''' Nothing. The adjustment setup offers a blank entry and Refund, and a blank entry and Fees,
''' leaving out the inactive Old and the type 1 Trust. Over has revenue account 1 set up; Short, the
''' next id, has none. Refund cannot be deleted while Over names it, and GetReceiptTypes(True) gives
''' a blank entry before Recording.
''' </summary>
Public Class PaymentTypeTests
    Inherits DatabaseTests

    Private ReadOnly _service As New ReceiptService(ConnectionString)

    <Fact>
    Public Sub PaymentTypesAreFilteredFlaggedAndDeletedOnlyWhenNoReceiptNamesThem()
        Dim cash As New PaymentType With {.PaymentTypeName = "Cash", .IsCash = True, .IsDefaultRefund = True}
        Dim check As New PaymentType With {.PaymentTypeName = "Check", .IsRefund = True, .IsReferenceRequired = True}
        _service.SavePaymentType(cash)
        _service.SavePaymentType(check)
        Add("Receipt", New With {cash.PaymentTypeId})

        Assert.Equal("Check", _service.GetPaymentTypes(New PaymentTypeCriteria With {.OnlyIncludeFlaggedAsRefund = True}).Single().PaymentTypeName)
        Assert.Equal(cash.PaymentTypeId, _service.GetCashPaymentTypeID())
        Assert.True(_service.IsReferenceRequiredForPaymentType(check.PaymentTypeId))
        Assert.True(_service.IsPaymentTypeNameUsed("CASH", check.PaymentTypeId))
        Assert.True(_service.GetEditPaymentTypeInitializationInfo(check.PaymentTypeId).HasDefaultRefund)
        Assert.False(_service.GetEditPaymentTypeInitializationInfo(cash.PaymentTypeId).HasDefaultRefund)
        Assert.Single(_service.DeletePaymentType(cash.PaymentTypeId))
        Assert.Empty(_service.DeletePaymentType(check.PaymentTypeId))
        Assert.Equal("Cash", _service.GetPaymentTypes(New PaymentTypeCriteria).Single().PaymentTypeName)
        Assert.ThrowsAny(Of ArgumentNullException)(Sub() _service.GetPaymentTypes(Nothing))
    End Sub

    <Fact>
    Public Sub AdjustmentTypesOfferRefundTypesAndActiveRevenueAccounts()
        Add("RevenueAccount", New With {.AccountName = "Fees", .AccountType = 0, .IsActive = 1},
            New With {.AccountName = "Old", .AccountType = 0, .IsActive = 0}, New With {.AccountName = "Trust", .AccountType = 1, .IsActive = 1})
        Add("ReceiptType", New With {.ReceiptTypeName = "Recording"})
        Dim refund As New PaymentType With {.PaymentTypeName = "Refund", .IsRefund = True}
        _service.SavePaymentType(refund)
        Dim over As New ReceiptAdjustmentType With {.AdjustmentTypeName = "Over", .RevenueAccountId = 1, .PaymentTypeId = refund.PaymentTypeId}
        _service.SaveReceiptAdjustmentType(over)
        _service.SaveReceiptAdjustmentType(New ReceiptAdjustmentType With {.AdjustmentTypeName = "Short"})

        Dim info = _service.GetEditReceiptAdjustmentTypeInitializationInfo()
        Assert.Equal({"", "Refund", "", "Fees"}, info.PaymentTypes.Concat(info.RevenueAccounts).Select(Function(i) i.Text))
        Assert.True(_service.IsRevenueAccountSetupForAdjustmentType(over.ReceiptAdjustmentTypeId))
        Assert.False(_service.IsRevenueAccountSetupForAdjustmentType(over.ReceiptAdjustmentTypeId + 1))
        Assert.True(_service.IsReceiptAdjustmentTypeNameUsed("short", over.ReceiptAdjustmentTypeId))
        Assert.Single(_service.DeletePaymentType(refund.PaymentTypeId))
        _service.DeleteReceiptAdjustmentType(over.ReceiptAdjustmentTypeId)
        Assert.Equal("Short", _service.GetReceiptAdjustmentTypes(Nothing).Single().AdjustmentTypeName)
        Assert.Equal({"", "Recording"}, _service.GetReceiptTypes(True))
    End Sub

End Class
