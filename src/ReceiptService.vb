Imports DocuProCommon.Arguments
Imports DocuProCommon.Core
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.ExportClasses.FeeStructures
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.InitializationInfo
Imports DocuProCommon.Reports.POCO
Imports Processors

''' <summary>
''' Single entry point for fee structures, fee inputs, payment and adjustment types, cash drawers,
''' and receipt adjustments and voids. Four processors share one connection string, and each is
''' built only when a method first needs it.
''' </summary>
Public Class ReceiptService

    Private _receiptProcessor As Lazy(Of ReceiptProcessor)
    Private _accountProcessor As Lazy(Of AccountProcessor)
    Private _securityProcessor As Lazy(Of SecurityProcessor)
    Private _utilitiesProcessor As Lazy(Of UtilitiesProcesor)

    ''' <summary>
    ''' Set only by the second constructor and ReadOnly afterwards, so every processor this instance
    ''' creates sees the same value; the parameterless constructor leaves it Nothing.
    ''' </summary>
    Private ReadOnly _connectionString As String

    ''' <summary>
    ''' With no connection string, each processor is later built through its own parameterless
    ''' constructor, because the loaders treat Nothing as missing.
    ''' </summary>
    Public Sub New()
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' A value that is Nothing, empty or only whitespace (for example "   ") behaves exactly like
    ''' the parameterless constructor, since every loader tests it with String.IsNullOrWhiteSpace.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)
        _connectionString = connectionString
        ' The lambdas created here read _connectionString only when a processor's Value is first
        ' read, so the assignment above is what they see, and being ReadOnly it cannot change in
        ' between.
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' A call that only touches receipt data never creates the account, security or utilities
    ''' processors.
    ''' </summary>
    Private Sub _InitializeProcessors()
        ' Each Lazy is built with a factory delegate only, so it uses ExecutionAndPublication
        ' thread safety: concurrent first reads create one processor, and if the factory throws,
        ' that exception is cached and rethrown on every later Value read.
        _receiptProcessor = New Lazy(Of ReceiptProcessor)(Function() _LoadReceiptProcessor())
        _accountProcessor = New Lazy(Of AccountProcessor)(Function() _LoadAccountProcessor())
        _utilitiesProcessor = New Lazy(Of UtilitiesProcesor)(Function() _LoadUtilitiesProcessor())
        _securityProcessor = New Lazy(Of SecurityProcessor)(Function() _LoadSecuirtyProcessor())
    End Sub

    ''' <summary>
    ''' All four loaders follow the same rule: a usable connection string goes to the processor's
    ''' string constructor, otherwise the parameterless constructor is used.
    ''' </summary>
    Private Function _LoadAccountProcessor() As AccountProcessor
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            Return New AccountProcessor
        Else
            Return New AccountProcessor(_connectionString)
        End If
    End Function

    Private Function _LoadReceiptProcessor() As ReceiptProcessor
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            Return New ReceiptProcessor
        Else
            Return New ReceiptProcessor(_connectionString)
        End If
    End Function

    ''' <summary>
    ''' Used only by the _securityProcessor factory; the name is referenced as spelled in
    ''' _InitializeProcessors, so a rename must change both places.
    ''' </summary>
    Private Function _LoadSecuirtyProcessor() As SecurityProcessor
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            Return New SecurityProcessor
        Else
            Return New SecurityProcessor(_connectionString)
        End If
    End Function

    ''' <summary>
    ''' Returns the UtilitiesProcesor type under that spelling, matching the field and Lazy
    ''' declarations.
    ''' </summary>
    Private Function _LoadUtilitiesProcessor() As UtilitiesProcesor
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            Return New UtilitiesProcesor
        Else
            Return New UtilitiesProcesor(_connectionString)
        End If
    End Function

#Region " Methods "

    Public Sub AddFeeStructureEntities(ByVal feeStructureEntities As List(Of FeeStructureEntity))
        ' Like most members below, this only forwards to the receipt processor; the first such
        ' call on an instance creates that processor.
        _receiptProcessor.Value.AddFeeStructureEntities(feeStructureEntities)
    End Sub

    Public Sub AddMissingFeeInputsFromFeeStructureImport(ByVal feeInputsToAdd As List(Of FeeInputExport))
        _receiptProcessor.Value.AddMissingFeeInputsFromFeeStructureImport(feeInputsToAdd)
    End Sub


    ''' <summary>
    ''' Takes the code as a single Char, while IsFeeInputCodeUsed and GetUnmatchedFeeInputs take
    ''' codes as strings.
    ''' </summary>
    Public Function ConvertFeeInputCodeToName(ByVal feeInputCode As Char) As String
        Return _receiptProcessor.Value.ConvertFeeInputCodeToName(feeInputCode)
    End Function

    Public Sub DeleteCashDrawer(ByVal cashDrawerId As Integer)
        _receiptProcessor.Value.DeleteCashDrawer(cashDrawerId)
    End Sub

    Public Sub DeleteFeeInput(ByVal feeInputId As Integer)
        _receiptProcessor.Value.DeleteFeeInput(feeInputId)
    End Sub

    Public Sub DeleteFeeItem(ByVal feeItemId As Integer)
        _receiptProcessor.Value.DeleteFeeItem(feeItemId)
    End Sub

    ''' <summary>
    ''' Returns a validation result that the caller must inspect to learn whether the delete went
    ''' through.
    ''' </summary>
    Public Function DeleteFeeStructure(feeStructureId As Integer) As DeleteFeeStructureValidationResult
        ' The result is returned unchanged, so any decision on whether the delete happened is left
        ' to the caller.
        Return _receiptProcessor.Value.DeleteFeeStructure(feeStructureId)
    End Function

    ''' <summary>
    ''' Returns validation items rather than nothing, so the caller can show why a delete was
    ''' refused.
    ''' </summary>
    Public Function DeletePaymentType(ByVal paymentTypeID As Integer) As List(Of ValidationItem)
        Return _receiptProcessor.Value.DeletePaymentType(paymentTypeID)
    End Function

    Public Sub DeleteReceiptAdjustmentType(ByVal receiptAdjustmentTypeID As Integer)
        _receiptProcessor.Value.DeleteReceiptAdjustmentType(receiptAdjustmentTypeID)
    End Sub

    Public Function GetCashDrawers(ByVal criteria As CashDrawerCriteria) As List(Of CashDrawer)
        ' A Nothing criteria throws here, before the receipt processor is created.
        Argument.IsNotNull(criteria, "criteria")
        Return _receiptProcessor.Value.GetCashDrawers(criteria)
    End Function

    Public Function GetCashPaymentTypeID() As Integer
        ' No criteria or argument; the id comes straight from the receipt processor each time it
        ' is called.
        Return _receiptProcessor.Value.GetCashPaymentTypeID
    End Function

    Public Function GetEditPaymentTypeInitializationInfo(paymentTypeID As Integer) As EditPaymentTypeInitializationInfo
        ' Built fresh on every call, so the two flags reflect the data at the moment of the call.
        Dim returnValue As New EditPaymentTypeInitializationInfo

        ' Both flags are queried with the payment type being edited.
        returnValue.HasDefaultRefund = _receiptProcessor.Value.DoPaymentTypesHaveDefaultRefundTypeSet(paymentTypeID)
        returnValue.HasNonChargeDefault = _receiptProcessor.Value.DoPaymentTypesHaveNonChargeDefaultSet(paymentTypeID)

        Return returnValue
    End Function

    Public Function GetEditReceiptAdjustmentTypeInitializationInfo() As EditReceiptAdjustmentTypeInitializationInfo
        ' This method is the only place that reads _accountProcessor.Value, so it alone creates
        ' the account processor.
        Dim returnValue As New EditReceiptAdjustmentTypeInitializationInfo
        Dim paymentTypeCriteria As New PaymentTypeCriteria
        Dim revenueAccountCriteria As New AccountCriteria

        ' Lists only refund-flagged payment types, headed by a blank entry.
        With paymentTypeCriteria
            .IncludeInitialEntry = True
            ' The blank entry text is set explicitly here, while
            ' GetReceiptAdjustmentInitializationInfo leaves InitialEntryText at the criteria's
            ' default.
            .InitialEntryText = ""
            .OnlyIncludeFlaggedAsRefund = True
        End With
        
        ' Lists only active accounts of the Revenue type, also headed by a blank entry.
        With revenueAccountCriteria
            .IncludeInactive = False
            .RevenueAccountTypeFilter = DocuProCommon.Enums.RevenueAccountTypes.Revenue
            .IncludeInitialEntry = True
            .InitialEntryText = ""
        End With

        ' Payment types come from the receipt processor and revenue accounts from the account
        ' processor, so both are created by this call if not yet built.
        returnValue.PaymentTypes = _receiptProcessor.Value.GetPaymentTypesForSelection(paymentTypeCriteria)
        returnValue.RevenueAccounts = _accountProcessor.Value.GetAccountsForSelection(revenueAccountCriteria)

        Return returnValue
    End Function

    Public Function GetFeeInputs() As List(Of FeeInput)
        Return _receiptProcessor.Value.GetFeeInputs()
    End Function

    Public Function GetFeeItemEntitiesForFeeStructure(ByVal feeStructureId As Integer) As List(Of FeeItemEntity)
        Return _receiptProcessor.Value.GetFeeItemEntitiesForFeeStructure(feeStructureId)
    End Function

    Public Function GetFeeStructures() As List(Of FeeStructure)
        Return _receiptProcessor.Value.GetFeeStructures
    End Function

    Public Function GetFeeStructuresListInitializationInfo() As FeeStructuresListInitializationInfo
        ' Three separate receipt-processor calls fill this object, each a query of its own.
        Dim returnValue As New FeeStructuresListInitializationInfo

        ' The nested info object must exist before CustomFields is set on it, or the next line
        ' throws NullReferenceException.
        returnValue.FeeInputInputInitializationInfo = New EditFeeInputInitializationInfo
        returnValue.FeeInputInputInitializationInfo.CustomFields = _receiptProcessor.Value.GetCustomFieldsForSelection(True)
        ' These two lines make the same processor calls as GetFeeInputs and GetFeeStructures, so
        ' the list screen gets the same data those methods return.
        returnValue.FeeInputs = _receiptProcessor.Value.GetFeeInputs()
        returnValue.FeeStructures = _receiptProcessor.Value.GetFeeStructures()

        Return returnValue
    End Function

    ''' <summary>
    ''' One id list drives both queries, so the exported inputs and structures come from the same
    ''' selection.
    ''' </summary>
    Public Function GetFeeInputSetupDataForExport(ByVal feeStructureIds As List(Of Integer)) As FeeSetupExport
        ' Nothing here checks feeStructureIds for Nothing; the list is handed to both processor
        ' calls as given.
        Dim returnValue As New FeeSetupExport()

        returnValue.FeeInputs = _receiptProcessor.Value.GetFeeInputsForExport(feeStructureIds)
        returnValue.FeeStructures = _receiptProcessor.Value.GetFeeStructuresForExport(feeStructureIds)

        Return returnValue
    End Function

    ''' <summary>
    ''' Takes names to look for and returns a list of strings, the reverse of GetUnmatchedFeeInputs,
    ''' which returns the codes not found.
    ''' </summary>
    Public Function GetMatchingFeeStructures(ByVal feeStructureNamesToFind As List(Of String)) As List(Of String)
        Return _receiptProcessor.Value.GetMatchingFeeStructures(feeStructureNamesToFind)
    End Function

    Public Function GetAccountsWithAdjustmentsOnlySummary(ByVal criteria As TransactionCriteria) As List(Of RevenueAccountAdjustmentReportItem)
        ' Guards criteria the same way GetCashDrawers does, so a Nothing value fails here before
        ' the processor is created.
        Argument.IsNotNull(criteria, "criteria")
        Return _receiptProcessor.Value.GetAccountsWithAdjustmentsOnlySummary(criteria)
    End Function

    ''' <summary>
    ''' The receipt id is a Long here, while GetReceiptTransactionsInfo and GetVoidReceipt take an
    ''' Integer; an id above 2,147,483,647 can only be passed to this method.
    ''' </summary>
    Public Function GetAdjustmentReceipt(receiptId As Long) As AdjustmentReceipt
        Return _receiptProcessor.Value.GetAdjustmentReceipt(receiptId)
    End Function

    ''' <summary>
    ''' The total comes back as a Decimal from the processor.
    ''' </summary>
    Public Function GetAdjustmentTotal(ByVal criteria As TransactionCriteria) As Decimal
        Argument.IsNotNull(criteria, "criteria")
        Return _receiptProcessor.Value.GetAdjustmentTotal(criteria)
    End Function

    Public Function GetPaymentTypes(ByVal criteria As PaymentTypeCriteria) As List(Of PaymentType)
        Argument.IsNotNull(criteria, "criteria")
        Return _receiptProcessor.Value.GetPaymentTypes(criteria)
    End Function

    Public Function GetReceiptAdjustmentInitializationInfo(userId As Integer) As ReceiptAdjustmentFormInitializationInfo
        ' This method touches three processors: receipt for the lists, utilities for the options
        ' and security for the permissions, so a first call can create all three.
        Dim returnValue As New ReceiptAdjustmentFormInitializationInfo
        Dim adjustmentTypeCriteria As New ReceiptAdjustmentTypeCriteria
        Dim paymentTypeCriteria As New PaymentTypeCriteria
        Dim cashDrawerCriteria As New CashDrawerCriteria

        ' Adjustment types and refund-flagged payment types get a blank first entry. Inactive cash
        ' drawers are left out.
        adjustmentTypeCriteria.IncludeInitialEntry = True
        paymentTypeCriteria.IncludeInitialEntry = True
        paymentTypeCriteria.OnlyIncludeFlaggedAsRefund = True
        ' Only the cash drawer criteria sets IncludeInactive; the other two criteria keep their
        ' defaults for every property not set above.
        cashDrawerCriteria.IncludeInactive = False

        ' The three lists are requested one after another from the same receipt processor.
        returnValue.AdjustmentTypes = _receiptProcessor.Value.GetReceiptAdjustmentTypesForSelection(adjustmentTypeCriteria)
        returnValue.CashDrawers = _receiptProcessor.Value.GetCashDrawersForSelection(cashDrawerCriteria)
        returnValue.PaymentTypes = _receiptProcessor.Value.GetPaymentTypesForSelection(paymentTypeCriteria)
        ' These option keys are literal strings and must match the stored option names exactly.
        returnValue.UseLongTimeFormat = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.OptionKey = "use_long_time_format"})
        returnValue.SetReceiptDateTimeOnSave = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.OptionKey = "receipttime_on_save"})
        returnValue.SetReceiptDateTimeOnOpen = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.OptionKey = "default_receipttime"})
        ' Must follow the two lines above, since it reads both flags. If either on-save or on-open
        ' is True, this is False.
        returnValue.LeaveReceiptDateTimeBlank = Not (returnValue.SetReceiptDateTimeOnSave OrElse returnValue.SetReceiptDateTimeOnOpen OrElse returnValue.LeaveReceiptDateTimeBlank)
        ' Read from its own option key, independent of the three date and time flags above.
        returnValue.LeaveReceiptTimeBlank = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.OptionKey = "default_receiptdate"})
        ' Voiding one's own adjustments and voiding another user's are checked as separate
        ' permissions.
        returnValue.CanVoidOwnAdjustment = _securityProcessor.Value.IsUserAuthorized(userId, "adj_void_own")
        returnValue.CanVoidOthersAdjustment = _securityProcessor.Value.IsUserAuthorized(userId, "adj_void_otheruser")

        Return returnValue
    End Function

    Public Function GetReceiptAdjustmentTypes(ByVal criteria As ReceiptAdjustmentTypeCriteria) As List(Of ReceiptAdjustmentType)
        ' Unlike GetPaymentTypes, this passes criteria on without an Argument.IsNotNull check, so
        ' how a Nothing value is handled depends on the processor.
        Return _receiptProcessor.Value.GetReceiptAdjustmentTypes(criteria)
    End Function

    ''' <summary>
    ''' Returns the transactions tied to a receipt as VoidTransactionInfo items, the shape used by
    ''' the void screens.
    ''' </summary>
    Public Function GetReceiptTransactionsInfo(receiptId As Integer) As List(Of VoidTransactionInfo)
        Return _receiptProcessor.Value.GetReceiptTransactionsInfo(receiptId)
    End Function

    ''' <summary>
    ''' The Boolean is forwarded unchanged; the blank first entry, when asked for, is added by the
    ''' processor.
    ''' </summary>
    Public Function GetReceiptTypes(ByVal includeBlankEntryFirst As Boolean) As List(Of String)
        Return _receiptProcessor.Value.GetReceiptTypes(includeBlankEntryFirst)
    End Function

    ''' <summary>
    ''' Returns a list of strings from the given codes, as produced by the processor.
    ''' </summary>
    Public Function GetUnmatchedFeeInputs(ByVal feeInputCodesToCheck As List(Of String)) As List(Of String)
        Return _receiptProcessor.Value.GetUnmatchedFeeInputs(feeInputCodesToCheck)
    End Function

    ''' <summary>
    ''' Only VoidReceipt is filled on the returned info object.
    ''' </summary>
    Public Function GetVoidReceipt(ByVal receiptId As Integer) As VoidAdjustmentInitializationInfo
        Dim returnValue As New VoidAdjustmentInitializationInfo
        ' The processor result is stored as is; the other members of the info object keep their
        ' defaults.
        returnValue.VoidReceipt = _receiptProcessor.Value.GetVoidReceipt(receiptId)
        Return returnValue
    End Function

    ''' <summary>
    ''' The exclusion id is left out of the name check, so an existing drawer keeps its own name
    ''' without matching itself. The checks below follow the same pattern.
    ''' </summary>
    Public Function IsCashDrawerNameUsed(ByVal cashDrawerNameToCheck As String, ByVal cashDrawerIdToExclude As Integer) As Boolean
        Return _receiptProcessor.Value.IsCashDrawerNameUsed(cashDrawerNameToCheck, cashDrawerIdToExclude)
    End Function

    ''' <summary>
    ''' Follows the exclusion-id pattern described on IsCashDrawerNameUsed, applied to fee input
    ''' codes.
    ''' </summary>
    Public Function IsFeeInputCodeUsed(ByVal codeToCheck As String, ByVal feeInputIdToExclude As Integer) As Boolean
        Return _receiptProcessor.Value.IsFeeInputCodeUsed(codeToCheck, feeInputIdToExclude)
    End Function

    Public Function IsFeeInputNameUsed(ByVal feeInputNameToCheck As String, ByVal feeInputIdToExclude As Integer) As Boolean
        Return _receiptProcessor.Value.IsFeeInputNameUsed(feeInputNameToCheck, feeInputIdToExclude)
    End Function

    ''' <summary>
    ''' Besides the name and the exclusion id, this check also takes the fee structure id as a third
    ''' argument, which the other name checks do not.
    ''' </summary>
    Public Function IsFeeItemNameUsedWithinFeeStructure(ByVal feeItemNameToCheck As String, ByVal feeItemIdToExclude As Integer, ByVal feeStructureId As Integer) As Boolean
        Return _receiptProcessor.Value.IsFeeItemNameUsedWithinFeeStructure(feeItemNameToCheck, feeItemIdToExclude, feeStructureId)
    End Function

    ''' <summary>
    ''' A pure query on the fee structure id; nothing is changed.
    ''' </summary>
    Public Function IsFeeStructureAssociatedWithDepartmentInstruments(ByVal feeStructureId As Integer) As Boolean
        Return _receiptProcessor.Value.IsFeeStructureAssociatedWithDepartmentInstruments(feeStructureId)
    End Function

    Public Function IsFeeStructureNameUsed(ByVal feeStructureNameToCheck As String, ByVal feeStructureIdToExclude As Integer) As Boolean
        Return _receiptProcessor.Value.IsFeeStructureNameUsed(feeStructureNameToCheck, feeStructureIdToExclude)
    End Function

    Public Function IsPaymentTypeNameUsed(ByVal paymentTypeNameToCheck As String, ByVal paymentTypeIDToExclude As Integer) As Boolean
        Return _receiptProcessor.Value.IsPaymentTypeNameUsed(paymentTypeNameToCheck, paymentTypeIDToExclude)
    End Function

    Public Function IsReceiptAdjustmentTypeNameUsed(ByVal adjustmentTypeNameToCheck As String, ByVal adjustmentTypeIDToExclude As Integer) As Boolean
        Return _receiptProcessor.Value.IsReceiptAdjustmentTypeNameUsed(adjustmentTypeNameToCheck, adjustmentTypeIDToExclude)
    End Function

    ''' <summary>
    ''' Answers per payment type id, so the caller asks again whenever the selected payment type
    ''' changes.
    ''' </summary>
    Public Function IsReferenceRequiredForPaymentType(ByVal paymentTypeId As Integer) As Boolean
        Return _receiptProcessor.Value.IsReferenceRequiredForPaymentType(paymentTypeId)
    End Function

    Public Function IsRevenueAccountSetupForAdjustmentType(ByVal adjustmentTypeId As Integer) As Boolean
        Return _receiptProcessor.Value.IsRevenueAccountSetupForAdjustmentType(adjustmentTypeId)
    End Function

    ''' <summary>
    ''' The save methods return nothing, so failures reach the caller only as exceptions from the
    ''' processor.
    ''' </summary>
    Public Sub SaveCashDrawer(ByVal cashDrawer As CashDrawer)
        _receiptProcessor.Value.SaveCashDrawer(cashDrawer)
    End Sub

    Public Sub SaveFeeInput(ByVal feeInput As FeeInput)
        _receiptProcessor.Value.SaveFeeInput(feeInput)
    End Sub

    Public Sub SaveFeeItem(ByVal feeItem As FeeItem)
        _receiptProcessor.Value.SaveFeeItem(feeItem)
    End Sub

    Public Sub SaveFeeStructure(ByVal feeStructure As FeeStructure)
        _receiptProcessor.Value.SaveFeeStructure(feeStructure)
    End Sub

    Public Sub SavePaymentType(ByVal paymentType As PaymentType)
        _receiptProcessor.Value.SavePaymentType(paymentType)
    End Sub

    ''' <summary>
    ''' Unlike the other save methods, this one takes the acting user and workstation, and passes
    ''' both with the adjustment.
    ''' </summary>
    Public Sub SaveReceiptAdjustment(ByVal adjustment As AdjustmentReceipt, userId As Integer, workstation As String)
        ' Only the adjustment is guarded. The userId and workstation values go to the processor
        ' unchecked.
        Argument.IsNotNull(adjustment, "Adjustment")

        _receiptProcessor.Value.SaveReceiptAdjustment(adjustment, userId, workstation)
    End Sub

    Public Sub SaveReceiptAdjustmentType(ByVal receiptAdjustmentType As ReceiptAdjustmentType)
        _receiptProcessor.Value.SaveReceiptAdjustmentType(receiptAdjustmentType)
    End Sub

    Public Sub UpdateFeeItemActiveStatus(ByVal feeItemId As Integer, ByVal isActive As Boolean)
        ' Changes only the active flag of one fee item, by id, without a full SaveFeeItem call.
        _receiptProcessor.Value.UpdateFeeItemActiveStatus(feeItemId, isActive)
    End Sub

    ''' <summary>
    ''' The args value reaches the processor without a Nothing check.
    ''' </summary>
    Public Sub VoidAdjustmentAndRelatedTransactions(args As VoidAdjustmentArgs)
        ' The whole args object is handed over in one call; which transactions count as related is
        ' up to the processor.
        _receiptProcessor.Value.VoidAdjustmentAndRelatedTransactions(args)
    End Sub

#End Region

End Class
