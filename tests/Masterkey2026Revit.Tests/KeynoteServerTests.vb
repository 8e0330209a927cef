Imports Autodesk.Revit.DB
Imports Masterkey2026Revit

Public Class KeynoteServerTests

    <Fact>
    Public Sub ReloadedKeynoteTableHoldsTheSpecificationKeynotes()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        LoadSpec()
        ' Rows marked DuplicateWS or KeynoteDeleted are added to the loaded specification, and the
        ' expected keys leave out both "B" and "A1_7.13".
        Dim duplicate = Row("B", "Root") : duplicate.KeynoteStatus = "DuplicateWS"
        Dim deleted = Row("A1_7.13", "A1 7.12") : deleted.KeynoteDeleted = True
        SharedCode.kn_NextGenDoc.AddRange({duplicate, deleted})

        Dim table = KeynoteTable.GetKeynoteTable(doc)
        ' Reload is called inside a started transaction.
        Dim t As New Transaction(doc, "Reload")
        t.Start()
        Assert.Equal(ExternalResourceLoadStatus.Success, table.Reload(New KeyBasedTreeEntriesLoadResults()))
        t.Commit()

        Dim entries = table.GetKeyBasedTreeEntries().Cast(Of KeynoteEntry)().ToList()
        ' The keys come back in the order the specification rows were loaded: chapter, section,
        ' clause, keynote, long keynote.
        Assert.Equal({"A", "A1", "A1 7.12", "A1_7.12", "A1_7.12."}, entries.Select(Function(e) e.Key))
        ' The chapter row's parent "Root" becomes an empty ParentKey, which puts it at the top of
        ' the tree.
        Assert.Equal("", entries.First().ParentKey)
        ' The long keynote "A1_7.12." hangs under the clause and carries its own text instead of
        ' the generated "Text of" text.
        Assert.Equal("A1 7.12", entries.Last().ParentKey)
        Assert.Equal("Long text", entries.Last().KeynoteText)

        Dim reference = table.GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
        Assert.Equal("MasterKey ver 3://Harbour House - Main Spec.txt", reference.InSessionPath)
    End Sub

    <Fact>
    Public Sub LinkIsReadBackFromTheProjectAndAnUnlinkedProjectHasNone()
        Dim doc = NewProject()
        ' Before any link, readPGUIDData returns Nothing.
        Assert.Null(SharedCode.readPGUIDData(doc))

        Link(doc, "spec-1")
        Dim linked = SharedCode.readPGUIDData(doc)
        ' The values read back are the ones Project built for this GUID, so the link is stored in
        ' the document and read back from it.
        Assert.Equal("spec-1", linked.ProjectGUID)
        Assert.Equal("Harbour House - Main Spec", linked.ProjectName)
        Assert.Equal("c1", linked.CompanyGUID)
    End Sub

    <Fact>
    Public Sub LinkingAnotherSpecificationOrphansThePreviousKeynotes()
        Dim doc = NewProject()
        Link(doc, "spec-1")
        LoadSpec()
        Dim wall As New ElementType(doc, "Wall 1", BuiltInCategory.OST_Walls)
        SetKeynote(wall, "A1_7.12")

        ' Linking again to the same specification GUID leaves existing keynotes as they are.
        Link(doc, "spec-1")
        Assert.Equal("A1_7.12", wall.LookupParameter("Keynote").AsString())

        ' Linking a different GUID sets the keynote to "Orphaned" and removes the element's
        ' keynote data.
        Link(doc, "spec-2")
        Assert.Equal("Orphaned", wall.LookupParameter("Keynote").AsString())
        Assert.Null(KeynoteData(wall, "Cluase_KeyValue"))
    End Sub

    <Fact>
    Public Sub OpeningRemovesTheServerAndOpenedRegistersItAgain()
        Dim uiApp = NewSession()
        Dim app = uiApp.ControlledApplication
        Dim ext As New ExtApp()
        ' The flag starts True, so the assertion only passes if the lambda ran and found the
        ' server unregistered.
        Dim registeredWhileOpening As Boolean = True
        AddHandler app.DocumentOpening, AddressOf ext.Application_DocumentOpening
        ' Handlers run in the order they were added, so this one sees the registry as ExtApp's
        ' DocumentOpening handler left it.
        AddHandler app.DocumentOpening, Sub(s, e) registeredWhileOpening = KeynoteService().IsRegisteredServerId(ExtKNServer.ServerGuid)
        AddHandler app.DocumentOpened, AddressOf ext.Application_DocumentOpened

        app.OpenDocumentFile("Project.rvt")

        Assert.False(registeredWhileOpening)
        Assert.True(KeynoteService().IsRegisteredServerId(ExtKNServer.ServerGuid))
    End Sub

    <Fact>
    Public Sub LoadServerEventRegistersTheAddInsServerAgain()
        Dim uiApp As New Autodesk.Revit.UI.UIApplication(NewSession().ControlledApplication)
        ' earlier is the server that NewSession registered.
        Dim earlier = KeynoteService().GetServer(ExtKNServer.ServerGuid)
        SharedCode.mkServer = New ExtKNServer()

        Autodesk.Revit.UI.ExternalEvent.Create(New ExtEvent_LoadMKServer()).Raise()

        ' After the event, the registry holds the object now in mkServer under ServerGuid, and not
        ' the earlier one.
        Assert.NotSame(earlier, SharedCode.mkServer)
        Assert.Same(SharedCode.mkServer, KeynoteService().GetServer(ExtKNServer.ServerGuid))
    End Sub

End Class
