Imports Autodesk.Revit.DB
Imports Masterkey2026Revit

Public Class ReconcileTests

    <Fact>
    Public Sub ElementsWithKeynoteDataCarryTheirOwner()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        LoadSpec()
        Dim wall As New ElementType(doc, "Wall 1", BuiltInCategory.OST_Walls)
        ' Material.Create returns an ElementId, so the element is fetched to set its keynote.
        Dim brick = doc.GetElement(Material.Create(doc, "Brick"))
        ' Wall 2 gets no keynote and so has no data entity; it is not expected among the found
        ' elements.
        Dim unkeyed As New ElementType(doc, "Wall 2", BuiltInCategory.OST_Walls)
        SetKeynote(wall, "A1_7.12")
        SetKeynote(brick, "A1_7.12.")

        ' The found elements come in the order wall, then brick, and each carries its name, owner,
        ' clause GUID and category.
        Dim found = New ExtEvent_ReloadSpec().GetElementsWithSchema(doc, SharedCode.DataSchemaGuid)
        Assert.Equal({"Wall 1", "Brick"}, found.Select(Function(f) f.ElementName))
        ' Before worksharing is enabled, every found element reports the current user as its
        ' owner.
        Assert.All(found, Sub(f) Assert.Equal(doc.Application.Username, f.OwnerName))
        Assert.Equal("g-712", found(0).KeynoteClauseGUID)
        Assert.Equal("Materials", found(1).Cat)

        ' Once worksharing is on, an element owned by another user reports that user's name, and
        ' the rest still report the current user.
        doc.EnableWorksharing("Shared Levels and Grids", "Workset1")
        doc.SetElementOwner(brick.Id, "someone else")
        found = New ExtEvent_ReloadSpec().GetElementsWithSchema(doc, SharedCode.DataSchemaGuid)
        Assert.Equal(doc.Application.Username, found(0).OwnerName)
        Assert.Equal("someone else", found(1).OwnerName)
    End Sub

    <Fact>
    Public Sub ReconcilingRenumbersOrOrphansAndLeavesAnotherUsersElements()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        LoadSpec()
        ' The row for A1_7.13 lets Wall 2 and Wall 3 take keynote data when their keynote is set.
        SharedCode.kn_NextGenDoc.Add(Row("A1_7.13", "A1 7.12"))
        Dim renumbered As New ElementType(doc, "Wall 1", BuiltInCategory.OST_Walls)
        Dim gone As New ElementType(doc, "Wall 2", BuiltInCategory.OST_Walls)
        Dim others As New ElementType(doc, "Wall 3", BuiltInCategory.OST_Walls)
        SetKeynote(renumbered, "A1_7.12")
        SetKeynote(gone, "A1_7.13")
        SetKeynote(others, "A1_7.13")
        doc.EnableWorksharing("Shared Levels and Grids", "Workset1")
        ' Wall 3 now belongs to another user, so reconciling must leave it untouched.
        doc.SetElementOwner(others.Id, "someone else")

        ' The reloaded specification: clause keynote g-712 renumbered, A1_7.13 removed.
        SharedCode.kn_NextGenDoc.Clear()
        ' The keynote row keeps GUID g-712 but is numbered A1_7.20, so an element holding g-712 is
        ' matched by its GUID. A1_7.13 has no row at all.
        SharedCode.kn_NextGenDoc.AddRange({Row("A", "Root"), Row("A1", "A"), Row("A1 7.12", "A1"), Row("A1_7.20", "A1 7.12", "g-712")})
        ' Wall 1 follows its GUID to A1_7.20 in both the parameter and the data; Wall 2 becomes
        ' "Orphaned" and loses its data; Wall 3 keeps "A1_7.13".
        SharedCode.reconcileElements(doc)

        Assert.Equal("A1_7.20", renumbered.LookupParameter("Keynote").AsString())
        Assert.Equal("A1_7.20", KeynoteData(renumbered, "Cluase_KeyValue"))
        Assert.Equal("Orphaned", gone.LookupParameter("Keynote").AsString())
        Assert.Null(KeynoteData(gone, "Cluase_KeyValue"))
        Assert.Equal("A1_7.13", others.LookupParameter("Keynote").AsString())
        Assert.False(SharedCode.ManRefresh)
    End Sub

End Class
