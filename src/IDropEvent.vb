' Handles a keynote dropped from the tree view into Revit. It decides whether the short or long
' keynote text is used, then posts the Revit keynote command that matches
' SharedVM.UserSelectedKNType. State is passed through shared flags (isKeynoteBeingDropped,
' ShortKeynote, ProcessedUpdaterOnce) rather than return values.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Public Class IDropEvent : Implements IDropHandler
    Public user As Boolean = False
    Public editMode As Boolean = False
    Public ShortKeynoteMode As Boolean = False
    Public LongKeyNoteMode As Boolean = False
    Private processIdle As Boolean = False
    Public doc As UIDocument = Nothing

    Public Sub Execute(document As UIDocument, data As Object) Implements IDropHandler.Execute
        isKeynoteBeingDropped = True
        Dim v As Syncfusion.UI.Xaml.TreeView.Engine.TreeViewNode
        v = data
        Dim NodeData As NodeData_SpecDetail
        NodeData = v.Content
        ' Without a second line there is nothing to choose, so the short form is forced. With one,
        ' a set mode skips the KeynoteChoice dialog, and if both modes are set the long form wins
        ' because it is assigned last.
        If NodeData.LineTwoText <> "" Then
            If LongKeyNoteMode = False And ShortKeynoteMode = False Then

                Dim frm = New KeynoteChoice(NodeData.Title, NodeData.LineTwoText)
                frm.ShowDialog()
            Else
                If ShortKeynoteMode = True Then ShortKeynote = True
                If LongKeyNoteMode = True Then ShortKeynote = False
            End If
        Else
            ShortKeynote = True
        End If

        ProcessedUpdaterOnce = False

        doc = document

        If SharedVM.UserSelectedKNType = "Element" Then
            Dim cmdId2 = RevitCommandId.LookupPostableCommandId(PostableCommand.ElementKeynote)
            document.Application.PostCommand(cmdId2)
        ElseIf SharedVM.UserSelectedKNType = "Material" Then
            Dim cmdId2 = RevitCommandId.LookupPostableCommandId(PostableCommand.MaterialKeynote)
            document.Application.PostCommand(cmdId2)
        ElseIf SharedVM.UserSelectedKNType = "User" Then
            Dim cmdId2 = RevitCommandId.LookupPostableCommandId(PostableCommand.UserKeynote)
            document.Application.PostCommand(cmdId2)
        End If


    End Sub
End Class
