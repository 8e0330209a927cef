Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Raised by the palette after a specification is double-clicked: links the active project to
''' SharedVM.SelectedProjectInfo and leaves the palette ready to load that specification.
''' </summary>
Public Class ExtEvent_ChangeSpec
    Implements IExternalEventHandler

    Public Sub Execute(app As UIApplication) Implements IExternalEventHandler.Execute
        Dim project As Cl_SelectedProject = SharedVM.SelectedProjectInfo
        Try
            linkSpecification(app.ActiveUIDocument.Document, project)
        Catch ex As Exception
            Logger(ex.Message & vbCrLf & ex.StackTrace)
        End Try

        ' Moving from the list (tab 1) to the detail (tab 2) loads the new specification.
        SharedVM.UseCache = False
        SpecGUIDHasChanged = True
        SharedVM.TopLabel = project.ProjectName
        SharedVM.SelectedTabIndex = 2
    End Sub

    ''' <summary>
    ''' Writes the project data and points the keynote table at ExtKNServer for the specification.
    ''' Another specification orphans the previous keynotes first, and the previous specification's
    ''' entries stay out of the table; the new ones reach it when the palette has loaded them and the
    ''' user refreshes.
    ''' </summary>
    Public Shared Sub linkSpecification(doc As Document, project As Cl_SelectedProject)
        Dim previous As Cl_SelectedProject = readPGUIDData(doc)
        ManRefresh = True
        Try
            Dim t As New Transaction(doc, "Link MasterKey Specification")
            t.Start()
            If previous Is Nothing OrElse previous.ProjectGUID <> project.ProjectGUID Then
                orphanKeynotes(doc)
                kn_NextGenDoc.Clear()
            End If
            writePGUIDData(doc, project)

            Dim refInfo As New Dictionary(Of String, String) From {{"SpecGUID", project.ProjectGUID}, {"SpecName", project.ProjectName}}
            Dim specRef As New ExternalResourceReference(ExtKNServer.ServerGuid, refInfo, KeynotesDatabase.CurrentVersion, ExtKNServer.InSessionPathFor(project.ProjectName))
            KeynoteTable.GetKeynoteTable(doc).LoadFrom(specRef, New KeyBasedTreeEntriesLoadResults())
            t.Commit()
        Finally
            ManRefresh = False
        End Try
    End Sub

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return "Change MasterKey Specification"
    End Function
End Class
