Imports Autodesk.Revit.DB
Imports Masterkey2026Revit

Public Class AuditTests

    <Fact>
    Public Sub ListsTheTypesAndMaterialsWithoutASpecificationKeynote()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        LoadSpec()
        Dim keynoted As New ElementType(doc, "Wall 1", BuiltInCategory.OST_Walls)
        Dim empty As New ElementType(doc, "Wall 2", BuiltInCategory.OST_Walls)
        Dim foreign As New ElementType(doc, "Door 1", BuiltInCategory.OST_Doors)
        Dim brick = doc.GetElement(Material.Create(doc, "Brick"))
        Dim glass = doc.GetElement(Material.Create(doc, "Glass"))
        ' Wall 1 and Glass get spec keynotes; Door 1 gets one expected not to match the spec; Wall
        ' 2, Brick and W1 get none.
        SetKeynote(keynoted, "A1_7.12")
        SetKeynote(foreign, "08 11 00")
        SetKeynote(glass, "A1_7.12.")
        ' Only the symbol W1 is expected among the rows, not the placed instance.
        Dim instance As New FamilyInstance(New FamilySymbol(New Family(doc, "Window", BuiltInCategory.OST_Windows), "W1"))

        Dim audit As New VM_Audit(doc)

        Dim rows = audit.ElementAssignments.ToDictionary(Function(r) r.ElementName)
        ' Both sides are sorted, so only which rows appear is tested, not their order.
        Assert.Equal({"Wall 2", "Door 1", "Brick", "W1"}.OrderBy(Function(n) n), rows.Keys.OrderBy(Function(n) n))
        Assert.Equal("08 11 00", rows("Door 1").ExistingKeynote)
        Assert.Equal(empty.Id.Value.ToString(), rows("Wall 2").ElementID)
        Assert.Equal(doc.Application.Username, rows("Brick").Owner)

        Dim chapter = Assert.Single(audit.KeyNotes)
        Assert.Equal("A", chapter.KeyNoteNo)
        ' Both keynotes sit under one chapter, one node below it and one clause; the clause lists
        ' A1_7.12 and A1_7.12. as distinct entries, in that order.
        Dim clause = chapter.SubNodes.Single().SubNodes.Single()
        Assert.Equal({"A1_7.12", "A1_7.12."}, clause.SubNodes.Select(Function(k) k.KeyNoteNo))
    End Sub

End Class
