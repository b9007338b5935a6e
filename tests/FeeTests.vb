''' <summary>
''' Tests fee structures, fee items and fee inputs in ReceiptService. AddStructure saves a structure
''' first, then stamps its new id on each item before saving the item, and returns that id. A
''' structure named by a DepartmentInstrument row is refused on delete with one validation item,
''' while Deed is deleted along with its items. Saving Plat again with its id renames it to Plats in
''' place. Name checks ignore case, skip the id passed, and for items count only names within the
''' given structure. DeleteFeeItem on Page's id plus one removes Copy, the item saved right after
''' it, leaving the deactivated Page. Fee input codes also match in any case. The export test builds
''' a second FeeTests instance, so it gets its own database holding Plat and input N. Matching
''' returns only Plat, and only P is reported as unmatched. Importing adds P but not a second N, and
''' the unused X input never reaches the target. Deed lands as structure 2 after Plat and exports
''' again with its Page item, code P and amount 1.5.
''' </summary>
Public Class FeeTests
    Inherits DatabaseTests

    Private ReadOnly _service As New ReceiptService(ConnectionString)

    Private Function AddStructure(name As String, ParamArray items As FeeItem()) As Integer
        Dim feeStructure As New FeeStructure With {.FeeStructureName = name}
        _service.SaveFeeStructure(feeStructure)
        For Each item In items
            item.FeeStructureId = feeStructure.FeeStructureId
            _service.SaveFeeItem(item)
        Next
        Return feeStructure.FeeStructureId
    End Function

    <Fact>
    Public Sub StructureIsDeletedWithItsItemsUnlessAnInstrumentUsesIt()
        Dim deed = AddStructure("Deed", New FeeItem With {.FeeItemName = "Page"})
        Dim plat As New FeeStructure With {.FeeStructureId = AddStructure("Plat"), .FeeStructureName = "Plats"}
        _service.SaveFeeStructure(plat)
        Add("DepartmentInstrument", New With {plat.FeeStructureId})
        Add("CustomField", New With {.CustomFieldName = "Acres"})

        Dim info = _service.GetFeeStructuresListInitializationInfo()
        Assert.Equal({"", "Acres"}, info.FeeInputInputInitializationInfo.CustomFields.Select(Function(f) f.Text))
        Assert.Equal({"Deed", "Plats"}, info.FeeStructures.Select(Function(s) s.FeeStructureName))
        Assert.True(_service.IsFeeStructureNameUsed("deed", plat.FeeStructureId))
        Assert.False(_service.IsFeeStructureNameUsed("Deed", deed))
        Assert.Single(_service.DeleteFeeStructure(plat.FeeStructureId).ValidationItems)
        Assert.True(_service.DeleteFeeStructure(deed).WasDeleted)
        Assert.Equal("Plats", _service.GetFeeStructures().Single().FeeStructureName)
        Assert.Empty(_service.GetFeeItemEntitiesForFeeStructure(deed))
    End Sub

    <Fact>
    Public Sub ItemNamesAreUsedWithinTheirStructureAndInputsByCodeOrName()
        Dim page As New FeeItem With {.FeeItemName = "Page", .IsActive = True}
        Dim deed = AddStructure("Deed", page, New FeeItem With {.FeeItemName = "Copy"})
        Assert.True(_service.IsFeeItemNameUsedWithinFeeStructure("PAGE", 0, deed))
        Assert.False(_service.IsFeeItemNameUsedWithinFeeStructure("Page", page.FeeItemId, deed))
        Assert.False(_service.IsFeeItemNameUsedWithinFeeStructure("Page", 0, AddStructure("Plat")))
        _service.UpdateFeeItemActiveStatus(page.FeeItemId, False)
        _service.DeleteFeeItem(page.FeeItemId + 1)
        Assert.False(_service.GetFeeItemEntitiesForFeeStructure(deed).Single().IsActive)

        Dim pages As New FeeInput With {.FeeInputCode = "P", .FeeInputName = "Pages"}
        _service.SaveFeeInput(pages)
        _service.SaveFeeInput(New FeeInput With {.FeeInputCode = "N", .FeeInputName = "Names"})
        Assert.Equal("Pages", _service.ConvertFeeInputCodeToName("P"c))
        Assert.True(_service.IsFeeInputCodeUsed("n", pages.FeeInputId))
        Assert.False(_service.IsFeeInputNameUsed("Pages", pages.FeeInputId))
        _service.DeleteFeeInput(pages.FeeInputId)
        Assert.Equal("Names", _service.GetFeeInputs().Single().FeeInputName)
    End Sub

    <Fact>
    Public Sub ExportedSetupImportsIntoAnotherDatabaseAddingOnlyWhatIsMissing()
        _service.SaveFeeInput(New FeeInput With {.FeeInputCode = "P", .FeeInputName = "Pages"})
        _service.SaveFeeInput(New FeeInput With {.FeeInputCode = "X", .FeeInputName = "Unused"})
        AddStructure("Plat")
        Dim export = _service.GetFeeInputSetupDataForExport(New List(Of Integer) From {AddStructure("Deed", New FeeItem With {.FeeItemName = "Page", .FeeInputCode = "P", .Amount = 1.5D})})

        Dim target As New FeeTests()
        target.AddStructure("Plat")
        target._service.SaveFeeInput(New FeeInput With {.FeeInputCode = "N", .FeeInputName = "Names"})
        Assert.Equal({"Plat"}, target._service.GetMatchingFeeStructures(New List(Of String) From {"Deed", "Plat"}))
        Assert.Equal({"P"}, target._service.GetUnmatchedFeeInputs(New List(Of String) From {"P", "N"}))
        export.FeeInputs.Add(New FeeInputExport With {.FeeInputCode = "N"})
        target._service.AddMissingFeeInputsFromFeeStructureImport(export.FeeInputs)
        target._service.AddFeeStructureEntities(export.FeeStructures)

        Assert.Equal({"Names", "Pages"}, target._service.GetFeeInputs().Select(Function(i) i.FeeInputName))
        Dim imported = target._service.GetFeeInputSetupDataForExport(New List(Of Integer) From {2}).FeeStructures.Single()
        Assert.Equal(("Deed", "Page", "P", 1.5D), (imported.FeeStructureName, imported.FeeItems(0).FeeItemName, imported.FeeItems(0).FeeInputCode, imported.FeeItems(0).Amount))
    End Sub

End Class
