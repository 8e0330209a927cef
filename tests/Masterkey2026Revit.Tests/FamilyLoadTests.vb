Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Masterkey2026Revit

Public Class FamilyLoadTests

    ''' <summary>A family with a keynoted type and a type without a keynote, loaded into doc with ExtApp listening.</summary>
    Private Function LoadFamily(doc As Document) As FamilySymbol()
        ' A new ExtApp and handler are attached on each call, and the handler is attached before
        ' the family is loaded so that the family-loaded event reaches it.
        Dim ext As New ExtApp()
        AddHandler doc.Application.FamilyLoadedIntoDocument, AddressOf ext.Application_FamilyLoadedIntoDocument
        Dim family As New Family(doc, "Door", BuiltInCategory.OST_Doors)
        Dim keynoted As New FamilySymbol(family, "910 x 2100")
        ' Only the first type gets a keynote; the second stays unset, so the tests can check that
        ' a type without a keynote is left as it was.
        SetKeynote(keynoted, "08 11 00")
        Dim plain As New FamilySymbol(family, "810 x 2100")
        ' Loading raises FamilyLoadedIntoDocument, so any dialog and any keynote change have
        ' already happened when the two types are returned.
        doc.LoadFamily(family)
        Return {keynoted, plain}
    End Function

    <Fact>
    Public Sub AnsweredYesOrphansTheFamilysKeynotes()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        TaskDialog.AutoAnswer = TaskDialogResult.Yes

        Dim types = LoadFamily(doc)

        ' LastShown keeps the last dialog shown, so its id and its text, which names the keynote
        ' found, can be checked.
        Assert.Equal("TaskDialog_MK4_Imported_Keynote", TaskDialog.LastShown.Id)
        Assert.Contains("08 11 00", TaskDialog.LastShown.MainContent)
        Assert.Equal("Orphaned", types(0).LookupParameter("Keynote").AsString())
        Assert.Null(types(1).LookupParameter("Keynote").AsString())
        Assert.False(SharedCode.ManRefresh)
    End Sub

    <Fact>
    Public Sub AnsweredNoOrNotAskedLeavesTheKeynotes()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        TaskDialog.AutoAnswer = TaskDialogResult.No
        Assert.Equal("08 11 00", LoadFamily(doc)(0).LookupParameter("Keynote").AsString())
        ' Answering No still shows the dialog; the answer alone decides whether the keynotes stay.
        Assert.NotNull(TaskDialog.LastShown)

        ' A project without a specification link, and a family document, are not asked.
        TaskDialog.AutoAnswer = TaskDialogResult.Yes
        ' Neither document is linked to a specification: the first is a new project with no link,
        ' and the second is a family document.
        For Each unlinked In {NewProject(), NewSession().ControlledApplication.NewFamilyDocument("")}
            ' LastShown is cleared on each pass so that a dialog from an earlier pass cannot
            ' satisfy the Null check.
            TaskDialog.LastShown = Nothing
            Assert.Equal("08 11 00", LoadFamily(unlinked)(0).LookupParameter("Keynote").AsString())
            Assert.Null(TaskDialog.LastShown)
        Next
    End Sub

End Class
