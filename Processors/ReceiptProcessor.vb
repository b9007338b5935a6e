''' <summary>
''' Maintains the receipt setup tables (cash drawers, fee structures and their items, fee inputs,
''' payment types, receipt adjustment types) plus adjustment receipts and their transactions. Most
''' saves route through the private Save, which chooses insert or update from the id and then writes
''' the id back onto the object; IsUsed and Delete build SQL with the same rule, so each table's key
''' column must be named the table plus Id. Deletes that can be refused return validation messages
''' instead of throwing. Fee setup can be exported by structure id and imported again, with inputs
''' matched by code and structures always added as new rows.
''' </summary>
Public Class ReceiptProcessor
    Inherits ProcessorBase

    ''' <summary>
    ''' Shared by SaveFeeItem and AddFeeStructureEntities so both write the same columns; FeeItemId
    ''' is left out because Save binds it only in the update's WHERE.
    ''' </summary>
    Private Shared ReadOnly FeeItemColumns As String() = {"FeeStructureId", "FeeItemName", "FeeInputCode", "Amount", "IsActive"}
    ''' <summary>
    ''' Appended after a select list; with IncludeInactive false, only active drawers remain.
    ''' </summary>
    Private Const CashDrawerFilter As String = " FROM CashDrawer WHERE @IncludeInactive OR IsActive ORDER BY CashDrawerName"
    ''' <summary>
    ''' NOT binds tighter than OR: a false flag keeps every type, and a true one keeps only IsRefund
    ''' rows.
    ''' </summary>
    Private Const PaymentTypeFilter As String = " FROM PaymentType WHERE NOT @OnlyIncludeFlaggedAsRefund OR IsRefund ORDER BY PaymentTypeName"
    ''' <summary>
    ''' Starts with WHERE, so callers put joins before it and further conditions after it with AND;
    ''' both date bounds are inclusive and void receipts are left out.
    ''' </summary>
    Private Const AdjustmentFilter As String = " WHERE r.ReceiptType = 'Adjustment' AND r.IsVoid = 0 AND r.ReceiptDate BETWEEN @StartDate AND @EndDate"

    Public Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>Inserts the item when id is 0 and returns the new id; else updates the row of that id.</summary>
    Private Function Save(table As String, id As Integer, item As Object, ParamArray columns As String()) As Integer
        ' Example: table FeeStructure and column FeeStructureName give INSERT INTO FeeStructure
        ' (FeeStructureName) VALUES (@FeeStructureName); the item needs a property per column, and
        ' CInt throws when the rowid is beyond Integer range.
        If id = 0 Then
            Return CInt(Insert($"INSERT INTO {table} ({String.Join(", ", columns)}) VALUES (@{String.Join(", @", columns)})", item))
        End If
        ' The same example as an update gives SET FeeStructureName = @FeeStructureName WHERE
        ' FeeStructureId = @FeeStructureId, so the item must also carry the table-plus-Id
        ' property; an id that matches no row updates nothing and is still returned.
        Execute($"UPDATE {table} SET {String.Join(", ", columns.Select(Function(c) $"{c} = @{c}"))} WHERE {table}Id = @{table}Id", item)
        Return id
    End Function

    ''' <summary>True when a row other than the excluded one has the value in the column, ignoring case.</summary>
    Private Function IsUsed(table As String, column As String, value As String, idToExclude As Integer) As Boolean
        ' Pass 0 as idToExclude for a new item and the edited row's id otherwise, so an item is
        ' not reported as clashing with its own name.
        Return Exists($"SELECT 1 FROM {table} WHERE {column} = @value COLLATE NOCASE AND {table}Id <> @idToExclude", New With {value, idToExclude})
    End Function

    Private Sub Delete(table As String, id As Integer)
        ' No reference check happens here; DeletePaymentType does its own checks before calling
        ' it.
        Execute($"DELETE FROM {table} WHERE {table}Id = @id", New With {id})
    End Sub

    Public Sub SaveCashDrawer(cashDrawer As CashDrawer)
        ' The returned id is written back, so a new drawer holds its row id after saving.
        cashDrawer.CashDrawerId = Save("CashDrawer", cashDrawer.CashDrawerId, cashDrawer, "CashDrawerName", "IsActive")
    End Sub

    Public Function GetCashDrawers(criteria As CashDrawerCriteria) As List(Of CashDrawer)
        Return Query(Of CashDrawer)("SELECT *" & CashDrawerFilter, criteria)
    End Function

    Public Function GetCashDrawersForSelection(criteria As CashDrawerCriteria) As List(Of SelectionItem)
        ' Same filter as GetCashDrawers, with the columns renamed to Id and Text.
        Return ForSelection("SELECT CashDrawerId AS Id, CashDrawerName AS Text" & CashDrawerFilter, criteria)
    End Function

    Public Function IsCashDrawerNameUsed(name As String, idToExclude As Integer) As Boolean
        Return IsUsed("CashDrawer", "CashDrawerName", name, idToExclude)
    End Function

    Public Sub DeleteCashDrawer(cashDrawerId As Integer)
        Delete("CashDrawer", cashDrawerId)
    End Sub

    Public Sub SaveFeeStructure(feeStructure As FeeStructure)
        feeStructure.FeeStructureId = Save("FeeStructure", feeStructure.FeeStructureId, feeStructure, "FeeStructureName")
    End Sub

    Public Function GetFeeStructures() As List(Of FeeStructure)
        Return Query(Of FeeStructure)("SELECT * FROM FeeStructure ORDER BY FeeStructureName")
    End Function

    Public Function IsFeeStructureNameUsed(name As String, idToExclude As Integer) As Boolean
        Return IsUsed("FeeStructure", "FeeStructureName", name, idToExclude)
    End Function

    Public Function IsFeeStructureAssociatedWithDepartmentInstruments(feeStructureId As Integer) As Boolean
        ' True while any department instrument row names the structure, which is when
        ' DeleteFeeStructure refuses.
        Return Exists("SELECT 1 FROM DepartmentInstrument WHERE FeeStructureId = @feeStructureId", New With {feeStructureId})
    End Function

    ''' <summary>Refused while a department instrument uses the structure; else the structure and its items go.</summary>
    Public Function DeleteFeeStructure(feeStructureId As Integer) As DeleteFeeStructureValidationResult
        Dim returnValue As New DeleteFeeStructureValidationResult
        If IsFeeStructureAssociatedWithDepartmentInstruments(feeStructureId) Then
            returnValue.ValidationItems.Add(New ValidationItem With {.Message = "Department instruments use the fee structure."})
        Else
            ' Items are deleted before their structure so none is left pointing at a removed row;
            ' both statements run in one command.
            Execute("DELETE FROM FeeItem WHERE FeeStructureId = @feeStructureId; DELETE FROM FeeStructure WHERE FeeStructureId = @feeStructureId", New With {feeStructureId})
            returnValue.WasDeleted = True
        End If
        Return returnValue
    End Function

    Public Sub SaveFeeItem(feeItem As FeeItem)
        ' Writes the new id back when the item was inserted.
        feeItem.FeeItemId = Save("FeeItem", feeItem.FeeItemId, feeItem, FeeItemColumns)
    End Sub

    Public Function GetFeeItemEntitiesForFeeStructure(feeStructureId As Integer) As List(Of FeeItemEntity)
        ' Sorted by item name; GetFeeStructuresForExport reuses this for each structure.
        Return Query(Of FeeItemEntity)("SELECT * FROM FeeItem WHERE FeeStructureId = @feeStructureId ORDER BY FeeItemName", New With {feeStructureId})
    End Function

    Public Function IsFeeItemNameUsedWithinFeeStructure(name As String, idToExclude As Integer, feeStructureId As Integer) As Boolean
        ' Names clash only inside one structure, so the same name in another structure is allowed;
        ' pass 0 as idToExclude for a new item.
        Return Exists("SELECT 1 FROM FeeItem WHERE FeeItemName = @name COLLATE NOCASE AND FeeItemId <> @idToExclude AND FeeStructureId = @feeStructureId", New With {name, idToExclude, feeStructureId})
    End Function

    Public Sub UpdateFeeItemActiveStatus(feeItemId As Integer, isActive As Boolean)
        ' Changes only IsActive and leaves the other columns as they are.
        Execute("UPDATE FeeItem SET IsActive = @isActive WHERE FeeItemId = @feeItemId", New With {feeItemId, isActive})
    End Sub

    Public Sub DeleteFeeItem(feeItemId As Integer)
        Delete("FeeItem", feeItemId)
    End Sub

    Public Sub SaveFeeInput(feeInput As FeeInput)
        feeInput.FeeInputId = Save("FeeInput", feeInput.FeeInputId, feeInput, "FeeInputCode", "FeeInputName", "CustomFieldId")
    End Sub

    Public Function GetFeeInputs() As List(Of FeeInput)
        Return Query(Of FeeInput)("SELECT * FROM FeeInput ORDER BY FeeInputName")
    End Function

    Public Function GetCustomFieldsForSelection(includeInitialEntry As Boolean) As List(Of SelectionItem)
        ' ORDER BY Text sorts on the alias; no initial text is set, so the header entry, when
        ' asked for, is blank.
        Return ForSelection("SELECT CustomFieldId AS Id, CustomFieldName AS Text FROM CustomField ORDER BY Text",
            New SelectionCriteria With {.IncludeInitialEntry = includeInitialEntry})
    End Function

    Public Function IsFeeInputCodeUsed(code As String, idToExclude As Integer) As Boolean
        Return IsUsed("FeeInput", "FeeInputCode", code, idToExclude)
    End Function

    Public Function IsFeeInputNameUsed(name As String, idToExclude As Integer) As Boolean
        Return IsUsed("FeeInput", "FeeInputName", name, idToExclude)
    End Function

    Public Function ConvertFeeInputCodeToName(feeInputCode As Char) As String
        ' The Char is sent as a one-letter string and matched ignoring case; the result is Nothing
        ' when no input has that code.
        Return Scalar(Of String)("SELECT FeeInputName FROM FeeInput WHERE FeeInputCode = @code COLLATE NOCASE", New With {.code = feeInputCode.ToString()})
    End Function

    Public Sub DeleteFeeInput(feeInputId As Integer)
        Delete("FeeInput", feeInputId)
    End Sub

    Public Function GetFeeInputsForExport(feeStructureIds As List(Of Integer)) As List(Of FeeInputExport)
        ' The id list expands into one parameter per id; each input row appears once, however many
        ' items use its code.
        Return Query(Of FeeInputExport)("SELECT FeeInputCode, FeeInputName FROM FeeInput WHERE FeeInputCode IN
            (SELECT FeeInputCode FROM FeeItem WHERE FeeStructureId IN @feeStructureIds) ORDER BY FeeInputName", New With {feeStructureIds})
    End Function

    Public Function GetFeeStructuresForExport(feeStructureIds As List(Of Integer)) As List(Of FeeStructureEntity)
        Dim returnValue = Query(Of FeeStructureEntity)("SELECT * FROM FeeStructure WHERE FeeStructureId IN @feeStructureIds ORDER BY FeeStructureName", New With {feeStructureIds})
        ' One extra query per structure attaches its items, ordered by item name.
        For Each feeStructure In returnValue
            feeStructure.FeeItems = GetFeeItemEntitiesForFeeStructure(feeStructure.FeeStructureId)
        Next
        Return returnValue
    End Function

    Public Function GetMatchingFeeStructures(feeStructureNamesToFind As List(Of String)) As List(Of String)
        Dim names = Query(Of String)("SELECT FeeStructureName FROM FeeStructure")
        ' Loads every name once and filters in memory, keeping the caller's spelling and order:
        ' with Standard stored, the inputs standard and Other give just standard.
        Return feeStructureNamesToFind.Where(Function(n) names.Contains(n, StringComparer.OrdinalIgnoreCase)).ToList()
    End Function

    Public Function GetUnmatchedFeeInputs(feeInputCodesToCheck As List(Of String)) As List(Of String)
        Dim codes = Query(Of String)("SELECT FeeInputCode FROM FeeInput")
        ' The reverse test: with code A stored, the inputs a and B give just B, since stored codes
        ' are matched in any case.
        Return feeInputCodesToCheck.Where(Function(c) Not codes.Contains(c, StringComparer.OrdinalIgnoreCase)).ToList()
    End Function

    Public Sub AddMissingFeeInputsFromFeeStructureImport(feeInputsToAdd As List(Of FeeInputExport))
        ' Example: with A stored, importing A and B leaves B missing, so only B's export row is
        ' inserted.
        Dim missing = GetUnmatchedFeeInputs(feeInputsToAdd.Select(Function(i) i.FeeInputCode).ToList())
        ' The filtered sequence binds as a list, so the insert runs once per missing input;
        ' CustomFieldId is not set on these rows.
        Execute("INSERT INTO FeeInput (FeeInputCode, FeeInputName) VALUES (@FeeInputCode, @FeeInputName)",
            feeInputsToAdd.Where(Function(i) missing.Contains(i.FeeInputCode)))
    End Sub

    Public Sub AddFeeStructureEntities(feeStructureEntities As List(Of FeeStructureEntity))
        For Each feeStructure In feeStructureEntities
            ' Id 0 forces an insert, so an imported structure is always added as a new row, even
            ' when one of the same name exists.
            feeStructure.FeeStructureId = Save("FeeStructure", 0, feeStructure, "FeeStructureName")
            For Each feeItem In feeStructure.FeeItems
                ' Each item is pointed at its structure's new id before its insert; any imported
                ' item ids are replaced.
                feeItem.FeeStructureId = feeStructure.FeeStructureId
                feeItem.FeeItemId = Save("FeeItem", 0, feeItem, FeeItemColumns)
            Next
        Next
    End Sub

    Public Sub SavePaymentType(paymentType As PaymentType)
        ' All six flags are written on every save, whether it inserts or updates.
        paymentType.PaymentTypeId = Save("PaymentType", paymentType.PaymentTypeId, paymentType, "PaymentTypeName", "IsCash", "IsRefund",
            "IsDefaultRefund", "IsNonChargeDefault", "IsReferenceRequired")
    End Sub

    Public Function GetPaymentTypes(criteria As PaymentTypeCriteria) As List(Of PaymentType)
        Return Query(Of PaymentType)("SELECT *" & PaymentTypeFilter, criteria)
    End Function

    Public Function GetPaymentTypesForSelection(criteria As PaymentTypeCriteria) As List(Of SelectionItem)
        Return ForSelection("SELECT PaymentTypeId AS Id, PaymentTypeName AS Text" & PaymentTypeFilter, criteria)
    End Function

    Public Function IsPaymentTypeNameUsed(name As String, idToExclude As Integer) As Boolean
        Return IsUsed("PaymentType", "PaymentTypeName", name, idToExclude)
    End Function

    Public Function IsReferenceRequiredForPaymentType(paymentTypeId As Integer) As Boolean
        ' False for an unknown id as well as for a type without the flag.
        Return Exists("SELECT 1 FROM PaymentType WHERE PaymentTypeId = @paymentTypeId AND IsReferenceRequired", New With {paymentTypeId})
    End Function

    Public Function GetCashPaymentTypeID() As Integer
        ' The lowest id among cash types, or 0 when no type is cash.
        Return Scalar(Of Integer)("SELECT COALESCE(MIN(PaymentTypeId), 0) FROM PaymentType WHERE IsCash")
    End Function

    ''' <summary>True when a payment type other than the given one holds the flag; the same for the next.</summary>
    Public Function DoPaymentTypesHaveDefaultRefundTypeSet(paymentTypeId As Integer) As Boolean
        ' Pass 0 for a new type so that every holder of the flag counts.
        Return Exists("SELECT 1 FROM PaymentType WHERE IsDefaultRefund AND PaymentTypeId <> @paymentTypeId", New With {paymentTypeId})
    End Function

    Public Function DoPaymentTypesHaveNonChargeDefaultSet(paymentTypeId As Integer) As Boolean
        Return Exists("SELECT 1 FROM PaymentType WHERE IsNonChargeDefault AND PaymentTypeId <> @paymentTypeId", New With {paymentTypeId})
    End Function

    ''' <summary>Refused while an adjustment type or a receipt names the payment type; the list says why.</summary>
    Public Function DeletePaymentType(paymentTypeId As Integer) As List(Of ValidationItem)
        Dim returnValue As New List(Of ValidationItem)
        Dim param = New With {paymentTypeId}
        ' Both checks always run, so the list can hold one message or two, and the type is deleted
        ' only when the list is empty.
        If Exists("SELECT 1 FROM ReceiptAdjustmentType WHERE PaymentTypeId = @paymentTypeId", param) Then
            returnValue.Add(New ValidationItem With {.Message = "Receipt adjustment types use the payment type."})
        End If
        If Exists("SELECT 1 FROM Receipt WHERE PaymentTypeId = @paymentTypeId", param) Then
            returnValue.Add(New ValidationItem With {.Message = "Receipts use the payment type."})
        End If
        If returnValue.Count = 0 Then Delete("PaymentType", paymentTypeId)
        Return returnValue
    End Function

    Public Sub SaveReceiptAdjustmentType(receiptAdjustmentType As ReceiptAdjustmentType)
        ' Either nullable id is stored as null when it is Nothing.
        receiptAdjustmentType.ReceiptAdjustmentTypeId = Save("ReceiptAdjustmentType", receiptAdjustmentType.ReceiptAdjustmentTypeId,
            receiptAdjustmentType, "AdjustmentTypeName", "RevenueAccountId", "PaymentTypeId")
    End Sub

    Public Function GetReceiptAdjustmentTypes(criteria As ReceiptAdjustmentTypeCriteria) As List(Of ReceiptAdjustmentType)
        Return Query(Of ReceiptAdjustmentType)("SELECT * FROM ReceiptAdjustmentType ORDER BY AdjustmentTypeName")
    End Function

    Public Function GetReceiptAdjustmentTypesForSelection(criteria As ReceiptAdjustmentTypeCriteria) As List(Of SelectionItem)
        ' ORDER BY Text sorts on the alias; the criteria only decides the header entry.
        Return ForSelection("SELECT ReceiptAdjustmentTypeId AS Id, AdjustmentTypeName AS Text FROM ReceiptAdjustmentType ORDER BY Text", criteria)
    End Function

    Public Function IsReceiptAdjustmentTypeNameUsed(name As String, idToExclude As Integer) As Boolean
        Return IsUsed("ReceiptAdjustmentType", "AdjustmentTypeName", name, idToExclude)
    End Function

    Public Function IsRevenueAccountSetupForAdjustmentType(adjustmentTypeId As Integer) As Boolean
        ' Inner join: false when the type has no RevenueAccountId or when it points at no existing
        ' account.
        Return Exists("SELECT 1 FROM ReceiptAdjustmentType t JOIN RevenueAccount a ON a.AccountId = t.RevenueAccountId
            WHERE t.ReceiptAdjustmentTypeId = @adjustmentTypeId", New With {adjustmentTypeId})
    End Function

    Public Sub DeleteReceiptAdjustmentType(receiptAdjustmentTypeId As Integer)
        Delete("ReceiptAdjustmentType", receiptAdjustmentTypeId)
    End Sub

    Public Function GetReceiptTypes(includeBlankEntryFirst As Boolean) As List(Of String)
        Dim returnValue = Query(Of String)("SELECT ReceiptTypeName FROM ReceiptType ORDER BY ReceiptTypeName")
        ' A blank string heads the list when asked for, ahead of the sorted names.
        If includeBlankEntryFirst Then returnValue.Insert(0, "")
        Return returnValue
    End Function

    ''' <summary>Stores the receipt and one transaction of its amount for the type's revenue account.</summary>
    Public Sub SaveReceiptAdjustment(adjustment As AdjustmentReceipt, userId As Integer, workstation As String)
        ' The caller's user and workstation replace whatever the receipt carried before it is
        ' bound.
        adjustment.UserId = userId
        adjustment.Workstation = workstation
        ' One connection and transaction cover both inserts; leaving the Using block without
        ' Commit rolls both back.
        Using connection = Open(), transaction = connection.BeginTransaction()
            ' The id is written onto the receipt before the next statement, which binds @ReceiptId
            ' from it.
            adjustment.ReceiptId = connection.ExecuteScalar(Of Long)("INSERT INTO Receipt (OriginalReceiptId, ReceiptAdjustmentTypeId,
                PaymentTypeId, CashDrawerId, Amount, ReceiptDate, Comment, UserId, Workstation, ReceiptType) VALUES (@OriginalReceiptId,
                @ReceiptAdjustmentTypeId, @PaymentTypeId, @CashDrawerId, @Amount, @ReceiptDate, @Comment, @UserId, @Workstation, 'Adjustment');
                SELECT last_insert_rowid()", adjustment, transaction)
            ' INSERT ... SELECT copies the type's RevenueAccountId; if no type has that id, no
            ' transaction row is written, yet the receipt still commits.
            connection.Execute("INSERT INTO ReceiptTransaction (ReceiptId, AccountId, Amount) SELECT @ReceiptId, RevenueAccountId, @Amount
                FROM ReceiptAdjustmentType WHERE ReceiptAdjustmentTypeId = @ReceiptAdjustmentTypeId", adjustment, transaction)
            transaction.Commit()
        End Using
    End Sub

    Public Function GetAdjustmentReceipt(receiptId As Long) As AdjustmentReceipt
        ' Returns any receipt with that id, whatever its ReceiptType; Nothing when absent.
        Return Query(Of AdjustmentReceipt)("SELECT * FROM Receipt WHERE ReceiptId = @receiptId", New With {receiptId}).FirstOrDefault()
    End Function

    Public Function GetVoidReceipt(receiptId As Long) As AdjustmentReceipt
        ' Same lookup, so a receipt that is already void is returned too.
        Return GetAdjustmentReceipt(receiptId)
    End Function

    Public Function GetAdjustmentTotal(criteria As TransactionCriteria) As Decimal
        ' Sums receipt amounts rather than transactions, and gives 0 when none fall in the range.
        Return Scalar(Of Decimal)("SELECT COALESCE(SUM(r.Amount), 0) FROM Receipt r" & AdjustmentFilter, criteria)
    End Function

    Public Function GetAccountsWithAdjustmentsOnlySummary(criteria As TransactionCriteria) As List(Of RevenueAccountAdjustmentReportItem)
        ' Inner joins drop transactions that have no account; each account's total counts only
        ' non-void transactions of non-void adjustment receipts.
        Return Query(Of RevenueAccountAdjustmentReportItem)("SELECT a.AccountId, a.AccountName, SUM(t.Amount) AS AdjustmentTotal
            FROM ReceiptTransaction t JOIN Receipt r ON r.ReceiptId = t.ReceiptId JOIN RevenueAccount a ON a.AccountId = t.AccountId" &
            AdjustmentFilter & " AND t.IsVoid = 0 GROUP BY a.AccountId, a.AccountName ORDER BY a.AccountName", criteria)
    End Function

    Public Function GetReceiptTransactionsInfo(receiptId As Long) As List(Of VoidTransactionInfo)
        ' The left join keeps transactions whose account is missing, with a Nothing AccountName;
        ' void transactions are included.
        Return Query(Of VoidTransactionInfo)("SELECT t.TransactionId, t.ReceiptId, a.AccountName, t.Amount, t.IsVoid FROM ReceiptTransaction t
            LEFT JOIN RevenueAccount a ON a.AccountId = t.AccountId WHERE t.ReceiptId = @receiptId ORDER BY t.TransactionId", New With {receiptId})
    End Function

    Public Sub VoidAdjustmentAndRelatedTransactions(args As VoidAdjustmentArgs)
        ' Both updates run in one command; afterwards the receipt and its transactions fall out of
        ' the adjustment totals.
        Execute("UPDATE Receipt SET IsVoid = 1, VoidUserId = @UserId, VoidReason = @VoidReason WHERE ReceiptId = @ReceiptId;
            UPDATE ReceiptTransaction SET IsVoid = 1 WHERE ReceiptId = @ReceiptId", args)
    End Sub

End Class
