Imports Autodesk.Revit.DB
Imports Masterkey2026Revit

Public Class UpdaterTests

    <Fact>
    Public Sub SpecificationKeynoteGivesTheElementItsKeynoteData()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        LoadSpec()
        Dim wall As New ElementType(doc, "Wall 1", BuiltInCategory.OST_Walls)

        ' Setting the keynote in a transaction runs the updater that NewSession registered, and
        ' the updater writes the element's keynote data.
        SetKeynote(wall, "A1_7.12")

        Assert.Equal("A1_7.12", KeynoteData(wall, "Cluase_KeyValue"))
        Assert.Equal("g-712", KeynoteData(wall, "Cluase_GUID"))
        ' WS_GUID is the GUID of the section two levels up: A1_7.12 has parent "A1 7.12", whose
        ' parent "A1" has GUID "g-A1".
        Assert.Equal("g-A1", KeynoteData(wall, "WS_GUID"))
        Assert.Equal("Text of A1_7.12", KeynoteData(wall, "Cluase_KeyText"))
    End Sub

    <Fact>
    Public Sub OtherKeynotesLoseTheDataAndTheAddInsOwnWritesAreLeftAlone()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        LoadSpec()
        Dim wall As New ElementType(doc, "Wall 1", BuiltInCategory.OST_Walls)
        Dim brick = doc.GetElement(Material.Create(doc, "Brick"))
        SetKeynote(wall, "A1_7.12")
        SetKeynote(brick, "A1_7.12.")
        Assert.Equal("A1_7.12.", KeynoteData(brick, "Cluase_KeyValue"))

        ' A keynote that has no row in the specification removes the element's data.
        SetKeynote(wall, "Z9 not in the specification")
        Assert.Null(KeynoteData(wall, "Cluase_KeyValue"))

        ' While ManRefresh is True, the updater passes over the change, so the wall keeps the
        ' empty data left by the earlier step.
        SharedCode.ManRefresh = True
        SetKeynote(wall, "A1_7.12")
        SharedCode.ManRefresh = False
        Assert.Null(KeynoteData(wall, "Cluase_KeyValue"))
    End Sub

End Class
