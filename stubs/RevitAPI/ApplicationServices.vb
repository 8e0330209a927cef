' Stands in for Revit's API (Autodesk.Revit.ApplicationServices): the session's application, which
' opens documents and raises the application events.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI

Namespace Autodesk.Revit.ApplicationServices

    ''' One per session: made by New UIControlledApplication() (as a ControlledApplication) and handed to
    ''' UIApplication and to the event handlers as sender.
    Public Class Application
        Friend Shared Current As Application
        Friend ReadOnly OpenDocuments As New List(Of Document)
        Friend ActiveDocument As Document
        ' The UI side of the session (ribbon, panes, command bindings, UI event handlers).
        Friend ReadOnly RibbonPanels As New List(Of RibbonPanel)
        Friend ReadOnly DockablePanes As New List(Of DockablePane)
        Friend ReadOnly CommandBindings As New List(Of AddInCommandBinding)
        Friend ReadOnly UIHandlers As New Dictionary(Of String, [Delegate])

        Friend Sub New()
            Current = Me
        End Sub

        Public ReadOnly Property VersionNumber As String = "2026"
        ''' The signed-in Revit user (settable in the stand-in).
        Public Property Username As String = Environment.UserName

        Public Event ApplicationInitialized As EventHandler(Of ApplicationInitializedEventArgs)
        Public Event DocumentOpening As EventHandler(Of DocumentOpeningEventArgs)
        Public Event DocumentOpened As EventHandler(Of DocumentOpenedEventArgs)
        Public Event DocumentClosing As EventHandler(Of DocumentClosingEventArgs)
        Public Event DocumentSynchronizedWithCentral As EventHandler(Of DocumentSynchronizedWithCentralEventArgs)
        Public Event FamilyLoadedIntoDocument As EventHandler(Of FamilyLoadedIntoDocumentEventArgs)

        Public ReadOnly Property Documents As IList(Of Document)
            Get
                Return OpenDocuments.AsReadOnly()
            End Get
        End Property

        ' A new or opened document becomes the active one (the stand-in has no window to pick from).
        Private Function Add(doc As Document) As Document
            OpenDocuments.Add(doc)
            ActiveDocument = doc
            Return doc
        End Function

        Public Function NewProjectDocument(templateFileName As String) As Document
            Return Add(New Document(Me, "", False))
        End Function
        Public Function NewFamilyDocument(templateFileName As String) As Document
            Return Add(New Document(Me, "", True))
        End Function

        ''' Raises DocumentOpening and DocumentOpened; an open path returns its document.
        Public Function OpenDocumentFile(modelPathName As String) As Document
            Dim open = OpenDocuments.FirstOrDefault(Function(d) d.PathName = modelPathName)
            If open IsNot Nothing Then Return open
            RaiseEvent DocumentOpening(Me, New DocumentOpeningEventArgs())
            Dim doc = Add(New Document(Me, modelPathName, modelPathName.EndsWith(".rfa", StringComparison.OrdinalIgnoreCase)))
            RaiseEvent DocumentOpened(Me, New DocumentOpenedEventArgs(doc))
            Return doc
        End Function

        ''' Stand-in only: Revit raises this once its start-up is complete.
        Public Sub RaiseApplicationInitialized()
            RaiseEvent ApplicationInitialized(Me, New ApplicationInitializedEventArgs())
        End Sub

        Friend Sub OnFamilyLoaded(doc As Document, family As Family)
            RaiseEvent FamilyLoadedIntoDocument(Me, New FamilyLoadedIntoDocumentEventArgs(doc, family))
        End Sub

        Friend Sub OnSynchronized(doc As Document)
            RaiseEvent DocumentSynchronizedWithCentral(Me, New DocumentSynchronizedWithCentralEventArgs(doc))
        End Sub
    End Class

    ''' In the stand-in the controlled application is the session's Application itself.
    Public Class ControlledApplication
        Inherits Application
        Friend Sub New()
        End Sub
    End Class

End Namespace
