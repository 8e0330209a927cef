Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.UI
Imports Masterkey2026Revit

' The add-in keeps its state in shared members (as in Revit, one session a process), so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A new Revit session on the stand-in with the add-in's server and updater registered as OnStartup
''' registers them, and the add-in's flags and keynotes cleared.
''' </summary>
Module RevitSession

    Public Function NewSession() As UIControlledApplication
        Dim uiApp As New UIControlledApplication()
        SharedCode.kn_NextGenDoc.Clear()
        SharedCode.ManRefresh = False
        SharedCode.isKeynoteBeingDropped = False
        SharedCode.ProcessedIdle = False
        TaskDialog.AutoAnswer = Nothing
        TaskDialog.LastShown = Nothing

        If SharedCode.mkServer Is Nothing Then SharedCode.mkServer = New ExtKNServer()
        If Not KeynoteService().IsRegisteredServerId(SharedCode.mkServer.GetServerId()) Then KeynoteService().AddServer(SharedCode.mkServer)

        Dim kpUpdater As New KNParmUpdater()
        SharedCode.updaterId = kpUpdater.GetUpdaterId()
        If Not UpdaterRegistry.IsUpdaterRegistered(SharedCode.updaterId) Then
            UpdaterRegistry.RegisterUpdater(kpUpdater, True)
            SharedCode.setUpdaterTriggers()
        End If
        Return uiApp
    End Function

    Public Function KeynoteService() As ExternalService.ExternalService
        Return ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
    End Function

    Public Function NewProject() As Document
        Return NewSession().ControlledApplication.NewProjectDocument("")
    End Function

    Public Function Project(guid As String) As Cl_SelectedProject
        Return New Cl_SelectedProject With {.ProjectGUID = guid, .ProjectName = "Harbour House - Main Spec", .CompanyGUID = "c1", .CompanyName = "Practice"}
    End Function

    ''' <summary>Links doc to the specification as the palette's link does.</summary>
    Public Sub Link(doc As Document, guid As String)
        ExtEvent_ChangeSpec.linkSpecification(doc, Project(guid))
    End Sub

    Public Function Row(no As String, parent As String, Optional guid As String = Nothing, Optional text As String = Nothing) As cl_kn_NextGenDoc
        Return New cl_kn_NextGenDoc With {.KeynoteNo = no, .KeynoteParant = parent, .KeynoteGUID = If(guid, "g-" & no), .KeynoteText = If(text, "Text of " & no)}
    End Function

    ''' <summary>A small specification: chapter A, section A1, clause A1 7.12, its keynote and long keynote.</summary>
    Public Sub LoadSpec()
        SharedCode.kn_NextGenDoc.AddRange({Row("A", "Root"), Row("A1", "A"), Row("A1 7.12", "A1"),
                                           Row("A1_7.12", "A1 7.12", "g-712"), Row("A1_7.12.", "A1 7.12", "g-712", "Long text")})
    End Sub

    Public Sub SetKeynote(el As Element, value As String)
        Dim t As New Transaction(el.Document, "Set Keynote")
        t.Start()
        el.LookupParameter("Keynote").Set(value)
        t.Commit()
    End Sub

    Public Function KeynoteData(el As Element, field As String) As String
        Dim schema = ExtensibleStorage.Schema.Lookup(SharedCode.DataSchemaGuid)
        Dim ent = el.GetEntity(schema)
        If ent Is Nothing OrElse Not ent.IsValid() Then Return Nothing
        Return ent.Get(Of String)(schema.GetField(field))
    End Function

End Module
