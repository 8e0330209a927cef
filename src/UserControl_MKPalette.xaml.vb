' Code-behind for the keynote palette: it reacts to tree selection, context-menu, toolbar and drag
' events and routes each change through the view model. Edits, soft deletes and reinstates act on
' the node held in _rmcNode and pass through modifyKeynote. New keynotes come from placeholder
' rows named "Add Keynote" or "Add Custom Note", which open the EditKeynote form and then call
' addKeynote. Exports walk MkNodeInfo_SpecDetail four levels deep and write tab-separated rows.
' Work that must touch the Revit model is raised through shared external events or IDropEvent
' rather than done here. The view model is reached two ways: as the "MyViewModelInstance" resource
' and as SharedCode.SharedVM.
Imports Autodesk.Revit.UI
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Diagnostics
Imports System.Text
Imports Syncfusion.UI.Xaml.TreeView
Imports Syncfusion.UI.Xaml.TreeView.Engine
Imports System.Collections.Generic
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32

Partial Public Class MKPalette
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Walks the tree from the root to find a node for a keynote or clause number, matching in turn
    ''' a chapter, a section and a clause, and for keynotes one more subclause level. Callers must
    ''' pass a number whose nodes exist at every level and which contains at least one ".", because
    ''' no lookup result is checked before it is used. If knNumber is Nothing the result is Nothing.
    ''' </summary>
    Private Function findKeynoteNodeinTreeView(knNumber As String, clause As Boolean) As TreeViewNode
        'this will find and return the parent node of the keynote
        Dim ParentNode As TreeViewNode
        If knNumber IsNot Nothing Then
            ' The chapter is matched by the first character only, so "7_12.3" looks for a
            ' top-level title starting with "7".
            Dim chapterNumber = knNumber.Substring(0, 1)
            Dim sectionNumber As String
            'Masterclause Node is out firsy node.  It's the first layer below main root node..
            If Not clause Then
                ' Keynote numbers use "_" and clause numbers use a space after the section, so the
                ' section is taken from text up to the matching separator. "7_12.3.1" and "7 12.3"
                ' both give section "7".
                sectionNumber = knNumber.Split("_")(0)
            Else
                sectionNumber = knNumber.Split(" ")(0)
            End If

            Dim masterClauseNode = Me.treeView_SpecDetail.Nodes.FirstOrDefault(Function(n) CType(n.Content, NodeData_SpecDetail).Title.StartsWith(chapterNumber))

            'function finds the parent node for the clicked element

            'get the section node
            Dim sectionNode = masterClauseNode.ChildNodes.FirstOrDefault(Function(n) CType(n.Content, NodeData_SpecDetail).Number = sectionNumber)
            ' Rebuilds the clause number in its space-separated form from the first two
            ' dot-separated parts. "7_12.3.1" gives "7 12.3", and "7 12.3" gives "7 12.3"
            ' unchanged.
            Dim ClauseText As String = knNumber.Split(".")(0).Replace("_", " ") + "." + knNumber.Split(".")(1) 'contains clause and partial clasue number e.g. 7.12

            ' The clause node is compared by Number, while the chapter and subclause levels are
            ' compared by the start of Title.
            Dim clauseNode = sectionNode.ChildNodes.FirstOrDefault(Function(n) CType(n.Content, NodeData_SpecDetail).Number = ClauseText)

            If clause Then
                ' When clause is True the search stops at the clause level, which is how the
                ' add-keynote path gets the clause that will own the new keynote.
                ParentNode = clauseNode
            Else
                'if an element on LineTwoText is selected 
                Dim subClauseNode = clauseNode.ChildNodes.FirstOrDefault(Function(n) CType(n.Content, NodeData_SpecDetail).Title.StartsWith(knNumber))

                ParentNode = subClauseNode
            End If

        Else
            'if keyote number is misisng, this should never, ever happen
        End If

        ' ParentNode stays unassigned and is returned as Nothing when knNumber is Nothing.
        Return ParentNode

    End Function

    Private Sub treeView_SpecDetail_SelectionChanging(sender As Object, e As ItemSelectionChangingEventArgs)
    End Sub

    ''' <summary>
    ''' Opens the edit form for the node in _rmcNode and passes any confirmed change to
    ''' modifyKeynote. The branch taken depends on the exact runtime type of the node's raw data.
    ''' </summary>
    Private Sub mi_Edit_Click(sender As Object, e As RoutedEventArgs)

        Dim editFrm = New EditKeynote
        ' The view model is looked up as a resource on this control. If the lookup gives Nothing,
        ' the edit form is created but never shown.
        Dim vm = Me.FindResource("MyViewModelInstance")

        If vm IsNot Nothing Then

            Dim mkViewModel = TryCast(vm, VM_Main)

            Dim rNodeData = CType(_rmcNode.Content, NodeData_SpecDetail)
            'populate Frm

            If _rmcNode.Content.MkRawNodeData.GetType Is GetType(NS_SpecData.Keynotes) Then
                Dim thisKeynote = CType(_rmcNode.Content.MkRawNodeData, NS_SpecData.Keynotes)
                Dim EditData = New EditKeynoteData With {.isCustomKN = False,
                                                      .KeynoteNumber = rNodeData.Number,
                                                      .KeynoteText = rNodeData.Title,
                                                        .KeynoteText2 = rNodeData.LineTwoText}
                ' editKeynote returns Nothing when the user does not confirm, and in that case
                ' nothing is written.
                Dim data = editFrm.editKeynote(EditData)

                If data IsNot Nothing Then
                    ' Standard keynotes keep their stored identifier, so only the text can change.
                    ' The False, False arguments match those used by the reinstate path for a
                    ' standard keynote.
                    mkViewModel.modifyKeynote(_rmcNode, thisKeynote.keynoteGUID, thisKeynote.keynoteID_Dortedex, SharedCode.formatCaseString(data.KeynoteText), SharedCode.formatCaseString(data.KeynoteText2), False, False)
                End If

            ElseIf _rmcNode.Content.MkRawNodeData.GetType Is GetType(NS_SpecData.Claus) Then

                Dim thisKeynote = CType(_rmcNode.Content.MkRawNodeData, NS_SpecData.Claus)

                ' isClaus tells the form it is editing a clause, not a keynote.
                Dim EditData = New EditKeynoteData With {.isCustomKN = False,
                                                           .KeynoteNumber = rNodeData.Number,
                                                           .KeynoteText = rNodeData.Title,
                                                            .KeynoteText2 = rNodeData.LineTwoText,
                                                            .isClaus = True}
                Dim data = editFrm.editKeynote(EditData)
                If data IsNot Nothing Then
                    mkViewModel.modifyKeynote(_rmcNode, thisKeynote.clauseGUID, thisKeynote.clauseNumber, SharedCode.formatCaseString(data.KeynoteText), SharedCode.formatCaseString(data.KeynoteText2), False, False)
                End If

            Else
                ' Any raw data that is neither Keynotes nor Claus is cast as a custom keynote, and
                ' any other type throws here.
                Dim thisKeynote = CType(_rmcNode.Content.MkRawNodeData, NS_SpecData.Keynotes_Custom)

                Dim EditData = New EditKeynoteData With {.isCustomKN = True,
                                                                  .KeynoteNumber = rNodeData.Number,
                                                                  .KeynoteText = rNodeData.Title,
                                                                   .KeynoteText2 = rNodeData.LineTwoText}
                ' The numbers of all siblings under the same parent are collected so the form can
                ' check or choose a keynote number against them.
                Dim pNode = _rmcNode.ParentNode
                Dim pKNList = New List(Of String)
                For Each subnode In pNode.ChildNodes
                    Dim kn = CType(subnode.Content, NodeData_SpecDetail)
                    pKNList.Add(kn.Number)
                Next
                EditData.pKeynoteNumbers = pKNList

                Dim data = editFrm.editKeynote(EditData)
                If data IsNot Nothing Then
                    ' Only custom keynotes take their number from the form, so this is the one
                    ' branch where an edit can renumber. The last argument is True only for custom
                    ' keynotes, in this handler and in the delete and reinstate handlers.
                    mkViewModel.modifyKeynote(_rmcNode, thisKeynote.keynoteGUID_Custom, data.KeynoteNumber, SharedCode.formatCaseString(data.KeynoteText), SharedCode.formatCaseString(data.KeynoteText2), False, True)
                End If

            End If
            ' Assigns Nothing and then the same collection back, so the property actually changes
            ' twice and the bound tree is given the edited data again. Assigning the same
            ' reference once would not be a change.
            Dim copyofnodes = mkViewModel.MkNodeInfo_SpecDetail
            mkViewModel.MkNodeInfo_SpecDetail = Nothing
            mkViewModel.MkNodeInfo_SpecDetail = copyofnodes
        End If
    End Sub


    ''' <summary>
    ''' Marks a standard or custom keynote as soft-deleted by calling modifyKeynote with its current
    ''' stored text and identifier and True in the sixth argument. Clause nodes and other types fall
    ''' through both branches and are left unchanged.
    ''' </summary>
    Private Sub mi_Delete_Click(sender As Object, e As RoutedEventArgs)
        'turn on isSoftDelete and re-write text to indicate deletion
        Dim rNodeData = CType(_rmcNode.Content, NodeData_SpecDetail)

        ' As in the edit handler, the exact runtime type decides the branch.
        If rNodeData.MkRawNodeData.GetType Is GetType(NS_SpecData.Keynotes) Then
            'if keynote type

            Dim thisKeynote = CType(rNodeData.MkRawNodeData, NS_SpecData.Keynotes)

            'inverse soft delete properties
            Dim vm = Me.FindResource("MyViewModelInstance")

            If vm IsNot Nothing Then

                Dim mkViewModel = TryCast(vm, VM_Main)

                ' The text is passed through formatCaseString again, so a delete can also
                ' normalise the case of the stored text.
                mkViewModel.modifyKeynote(_rmcNode, thisKeynote.keynoteGUID, thisKeynote.keynoteID_Dortedex, SharedCode.formatCaseString(thisKeynote.keynoteText), SharedCode.formatCaseString(thisKeynote.keynoteText2), True, False)

            End If
        ElseIf rNodeData.MkRawNodeData.GetType Is GetType(NS_SpecData.Keynotes_Custom) Then
            'if custom keynote type

            Dim thisKeynote = CType(rNodeData.MkRawNodeData, NS_SpecData.Keynotes_Custom)

            'inverse soft delete properties
            Dim vm = Me.FindResource("MyViewModelInstance")

            If vm IsNot Nothing Then

                Dim mkViewModel = TryCast(vm, VM_Main)

                ' The True, True pair marks this as a soft delete of a custom keynote.
                mkViewModel.modifyKeynote(_rmcNode, thisKeynote.keynoteGUID_Custom, thisKeynote.keynoteID_Custom, SharedCode.formatCaseString(thisKeynote.keynoteText_Custom), SharedCode.formatCaseString(thisKeynote.keynoteText2_Custom), True, True)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the delete handler, but passes False for the soft-delete argument so the keynote is
    ''' shown as active again. It keeps the same stored text and identifiers.
    ''' </summary>
    Private Sub mi_Reinstate_Click(sender As Object, e As RoutedEventArgs)
        'turn off isSoftDelete
        Dim rNodeData = CType(_rmcNode.Content, NodeData_SpecDetail)
        ' Only Keynotes and Keynotes_Custom can be reinstated, matching the types the delete
        ' handler can soft-delete.
        If rNodeData.MkRawNodeData.GetType Is GetType(NS_SpecData.Keynotes) Then
            Dim thisKeynote = CType(rNodeData.MkRawNodeData, NS_SpecData.Keynotes)

            'inverse soft delete properties
            Dim vm = Me.FindResource("MyViewModelInstance")

            If vm IsNot Nothing Then

                Dim mkViewModel = TryCast(vm, VM_Main)

                mkViewModel.modifyKeynote(_rmcNode, thisKeynote.keynoteGUID, thisKeynote.keynoteID_Dortedex, SharedCode.formatCaseString(thisKeynote.keynoteText), SharedCode.formatCaseString(thisKeynote.keynoteText2), False, False)

            End If
        ElseIf rNodeData.MkRawNodeData.GetType Is GetType(NS_SpecData.Keynotes_Custom) Then
            Dim thisKeynote = CType(rNodeData.MkRawNodeData, NS_SpecData.Keynotes_Custom)
            'inverse soft delete properties
            Dim vm = Me.FindResource("MyViewModelInstance")

            If vm IsNot Nothing Then

                Dim mkViewModel = TryCast(vm, VM_Main)

                mkViewModel.modifyKeynote(_rmcNode, thisKeynote.keynoteGUID_Custom, thisKeynote.keynoteID_Custom, SharedCode.formatCaseString(thisKeynote.keynoteText_Custom), SharedCode.formatCaseString(thisKeynote.keynoteText2_Custom), False, True)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Placeholder rows act as buttons: selecting one opens a blank add form and adds a keynote
    ''' under the right parent. Selecting any other node does nothing here.
    ''' </summary>
    Private Sub treeView_SpecDetail_SelectionChanged(sender As Object, e As ItemSelectionChangedEventArgs) Handles treeView_SpecDetail.SelectionChanged
        ' A selection change that only removed items has nothing to act on.
        Dim thisNode = CType(e.AddedItems.FirstOrDefault, NodeData_SpecDetail)
        If thisNode Is Nothing Then Exit Sub

        'if an Add Keynote is selected, add to Keynote, and update ui
        If thisNode.Number = "Add Keynote" Or thisNode.Number = "Add Custom Note" Then
            ' Placeholders carry their owner's number in pNodeNumber. "ProjectKeynote" marks the
            ' custom-note placeholder; any other value is a clause number.
            If thisNode.pNodeNumber <> "ProjectKeynote" Then
                ' Passing True makes the lookup stop at the clause node that owns the placeholder.
                Dim thisParentNode = findKeynoteNodeinTreeView(thisNode.pNodeNumber, True)

                Dim thisParentNodeData = CType(thisParentNode.Content, NodeData_SpecDetail)
                Dim thisParentRawNodeData = thisParentNodeData.MkRawNodeData

                ' A standard keynote is only added when the owner's raw data is a clause. Any
                ' other owner leaves the selection with no action.
                If thisParentRawNodeData.GetType Is GetType(NS_SpecData.Claus) Then

                    Dim editFrm = New EditKeynote
                    Dim EditData = New EditKeynoteData With {.isCustomKN = False,
                                                              .KeynoteNumber = "",
                                                              .KeynoteText = "",
                                                                .KeynoteText2 = "",
                                                                .isClaus = False,
                                                                .isAddKeynote = True}
                    Dim data = editFrm.editKeynote(EditData)

                    'Add Keynote to existing Clause
                    If data IsNot Nothing Then
                        ' The number is passed as Nothing, so addKeynote must assign the new
                        ' standard keynote's number itself. False marks it as not custom.
                        SharedCode.SharedVM.addKeynote(thisParentNode, Nothing, SharedCode.formatCaseString(data.KeynoteText), SharedCode.formatCaseString(data.KeynoteText2), False)
                    End If
                End If
            Else
                Dim editFrm = New EditKeynote
                Dim EditData = New EditKeynoteData With {.isCustomKN = True,
                                                              .KeynoteNumber = "",
                                                              .KeynoteText = "",
                                                                .KeynoteText2 = "",
                                                                .isClaus = False,
                                                                .isAddKeynote = True}

                'get list of all Keynotes and pass to editFrm for Append Logic
                Dim pNode = treeView_SpecDetail.Nodes.LastOrDefault
                Dim pKNList = New List(Of String)
                ' Every existing number under that node, placeholders included, is handed to the
                ' form for its append logic.
                For Each subnode In pNode.ChildNodes
                    Dim kn = CType(subnode.Content, NodeData_SpecDetail)
                    pKNList.Add(kn.Number)
                Next
                EditData.pKeynoteNumbers = pKNList

                Dim data = editFrm.editKeynote(EditData)
                'Add Keynote to Project Keynotes
                If data IsNot Nothing Then
                    ' For custom notes the number typed in the form is kept, after case
                    ' formatting, and True marks the note as custom.
                    SharedCode.SharedVM.addKeynote(pNode, SharedCode.formatCaseString(data.KeynoteNumber), SharedCode.formatCaseString(data.KeynoteText), SharedCode.formatCaseString(data.KeynoteText2), True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the whole keynote tree to a UTF-16 text file that the user picks, overwriting any
    ''' existing file, then reports the path. Each row is Number, tab, Title, tab, parent Number;
    ''' chapter rows have no parent column. For example, clause "7 12.3" in section "7" is written
    ''' as "7 12.3&lt;tab&gt;Title&lt;tab&gt;7", and its second line of text as "7
    ''' 12.3.&lt;tab&gt;LineTwo&lt;tab&gt;7".
    ''' </summary>
    Private Sub exporttoTxtFile()
        Dim saveFileDialog1 As New SaveFileDialog With {.Filter = "Txt Files (*.txt)|*.txt", .Title = "Select Path and name to Export Keynote File."}
        ' The WPF dialog returns a nullable Boolean. A cancel gives False and an undecided result
        ' converts to False, so both leave the method before any file is opened.
        Dim oPath As Boolean = saveFileDialog1.ShowDialog()
        Dim pPath As String = Nothing
        If oPath Then
            pPath = saveFileDialog1.FileName
            'if all else fails set extension to default
            If Not pPath.ToLower.EndsWith(".txt") Then
                pPath = pPath + ".txt"
            End If

        Else
            'export cancelled...do nothing
            Return
        End If
        ' Encoding.Unicode writes UTF-16 little-endian with a byte-order mark.
        Dim sw As New IO.StreamWriter(pPath, False, Encoding.Unicode)

        For Each ChapterNode In SharedCode.SharedVM.MkNodeInfo_SpecDetail
            sw.WriteLine(ChapterNode.Number + Chr(9) + ChapterNode.Title)
            ' Chapter SubNodes is read without a Nothing check, unlike the deeper levels, so every
            ' chapter must have a SubNodes collection.
            If ChapterNode.SubNodes.Count > 0 Then

                For Each SectionNode In ChapterNode.SubNodes
                    ' Placeholder rows and soft-deleted sections are skipped. When a section is
                    ' skipped, all of its clauses and notes are skipped with it.
                    If SectionNode.Number <> "Add Keynote" Then
                        If SectionNode.Number <> "Add Custom Note" Then
                            If SectionNode.IsSoftDeleted = False Then
                                sw.WriteLine(SectionNode.Number + Chr(9) + SectionNode.Title + Chr(9) + ChapterNode.Number)

                                If Not SectionNode.SubNodes Is Nothing Then
                                    For Each ClauseNode In SectionNode.SubNodes
                                        ' Clauses are written without checking IsSoftDeleted or
                                        ' the placeholder names. Only sections and subnotes are
                                        ' filtered.
                                        sw.WriteLine(ClauseNode.Number + Chr(9) + ClauseNode.Title + Chr(9) + SectionNode.Number)
                                        If Not ClauseNode.LineTwoText Is Nothing Then
                                            If ClauseNode.LineTwoText <> "" Then
                                                ' Second-line text gets its own row, marked by a
                                                ' trailing "." on the number, and the row is written
                                                ' only when the text is neither Nothing nor empty.
                                                sw.WriteLine(ClauseNode.Number + "." + Chr(9) + ClauseNode.LineTwoText + Chr(9) + SectionNode.Number)
                                            End If
                                        End If
                                        'check for sub notes
                                        If Not ClauseNode.SubNodes Is Nothing Then
                                            For Each SubNode In ClauseNode.SubNodes
                                                ' Subnotes are filtered in the same way as sections:
                                                ' soft-deleted ones and both placeholder names are
                                                ' left out.
                                                If SubNode.IsSoftDeleted = False Then
                                                    If SubNode.Number <> "Add Keynote" Then
                                                        If SubNode.Number <> "Add Custom Note" Then

                                                            sw.WriteLine(SubNode.Number + Chr(9) + SubNode.Title + Chr(9) + ClauseNode.Number)
                                                            If Not SubNode.LineTwoText Is Nothing Then
                                                                If SubNode.LineTwoText <> "" Then
                                                                    sw.WriteLine(SubNode.Number + "." + Chr(9) + SubNode.LineTwoText + Chr(9) + ClauseNode.Number)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If

                Next
            End If
        Next

        ' The file is closed and flushed before the confirmation message appears.
        sw.Close()
        System.Windows.Forms.MessageBox.Show("Exported Keynotes to:" + vbCrLf + vbCrLf + pPath, "Export Keynotes", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub


    ''' <summary>
    ''' Records text as the last export type, so the split button repeats it next time, then runs
    ''' the export. The export runs even if the view model is not found.
    ''' </summary>
    Private Sub BarButtonItem_ItemClick_3(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Dim vm = Me.FindResource("MyViewModelInstance")

        If vm IsNot Nothing Then

            Dim mkViewModel = TryCast(vm, VM_Main)

            mkViewModel.ExportTypeSelected = 0

        End If

        exporttoTxtFile()
    End Sub

    ''' <summary>
    ''' Produces exactly the same tab-separated UTF-16 rows as the text export. Only the dialog
    ''' filter and the forced ".xls" extension differ, so the file is text saved under an .xls name
    ''' and no spreadsheet format is written.
    ''' </summary>
    Private Sub exportToExcelFile()
        Dim saveFileDialog1 As New SaveFileDialog With {.Filter = "Excel Files (*.xls)|*.xls", .Title = "Select Path and name to Export Keynote File."}
        Dim oPath As Boolean = saveFileDialog1.ShowDialog()
        Dim pPath As String = Nothing
        If oPath Then
            pPath = saveFileDialog1.FileName
            'if all else fails set extension to default
            If Not pPath.ToLower.EndsWith(".xls") Then
                pPath = pPath + ".xls"
            End If

        Else
            'export cancelled...do nothing
            Return
        End If
        Dim sw As New IO.StreamWriter(pPath, False, Encoding.Unicode)

        For Each ChapterNode In SharedCode.SharedVM.MkNodeInfo_SpecDetail
            sw.WriteLine(ChapterNode.Number + Chr(9) + ChapterNode.Title)
            If ChapterNode.SubNodes.Count > 0 Then

                For Each SectionNode In ChapterNode.SubNodes
                    If SectionNode.Number <> "Add Keynote" Then
                        If SectionNode.Number <> "Add Custom Note" Then
                            If SectionNode.IsSoftDeleted = False Then
                                sw.WriteLine(SectionNode.Number + Chr(9) + SectionNode.Title + Chr(9) + ChapterNode.Number)

                                If Not SectionNode.SubNodes Is Nothing Then
                                    For Each ClauseNode In SectionNode.SubNodes
                                        sw.WriteLine(ClauseNode.Number + Chr(9) + ClauseNode.Title + Chr(9) + SectionNode.Number)
                                        If Not ClauseNode.LineTwoText Is Nothing Then
                                            If ClauseNode.LineTwoText <> "" Then
                                                sw.WriteLine(ClauseNode.Number + "." + Chr(9) + ClauseNode.LineTwoText + Chr(9) + SectionNode.Number)
                                            End If
                                        End If
                                        'check for sub notes
                                        If Not ClauseNode.SubNodes Is Nothing Then
                                            For Each SubNode In ClauseNode.SubNodes
                                                If SubNode.IsSoftDeleted = False Then
                                                    If SubNode.Number <> "Add Keynote" Then
                                                        If SubNode.Number <> "Add Custom Note" Then

                                                            sw.WriteLine(SubNode.Number + Chr(9) + SubNode.Title + Chr(9) + ClauseNode.Number)
                                                            If Not SubNode.LineTwoText Is Nothing Then
                                                                If SubNode.LineTwoText <> "" Then
                                                                    sw.WriteLine(SubNode.Number + "." + Chr(9) + SubNode.LineTwoText + Chr(9) + ClauseNode.Number)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If

                Next
            End If
        Next

        sw.Close()
        System.Windows.Forms.MessageBox.Show("Exported Keynotes to:" + vbCrLf + vbCrLf + pPath, "Export Keynotes", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Records Excel as the last export type, with value 1, before exporting, in the same way as
    ''' the text menu item records 0.
    ''' </summary>
    Private Sub BarButtonItem_ItemClick_4(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Dim vm = Me.FindResource("MyViewModelInstance")

        If vm IsNot Nothing Then

            Dim mkViewModel = TryCast(vm, VM_Main)

            mkViewModel.ExportTypeSelected = 1

        End If
        exportToExcelFile()
    End Sub


    ''' <summary>
    ''' Reacts only while the shared view model reports that it is out of date; otherwise a click on
    ''' the status bar does nothing.
    ''' </summary>
    Private Sub txtBox_StatusBar_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles txtBox_StatusBar.MouseDown
        If SharedCode.SharedVM.IsUpToDate = False Then
            MsgBox("Need to show message box here")
        End If
    End Sub

    Private Sub Btn_Snapshot_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Dim CloudDialog = New Frm_CloudIssue
        ' The success window is shown only when run returns exactly True.
        If CloudDialog.run = True Then
            'show sucess 
            Dim successWindow = New Frm_SnapShotSucess
            successWindow.ShowDialog()
        End If

    End Sub

    Private Sub Btn_Settings_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Dim settingsWindow = New Settings
        settingsWindow.ShowDialog()
    End Sub

    ''' <summary>
    ''' On a double click in the standards tree, opens the selected item's Url through
    ''' SharedCode.RunProcess. If there is no Url, the event is marked handled and goes no further.
    ''' </summary>
    Private Sub treeViewNZBC_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            Dim nzbcTree = CType(sender, Syncfusion.UI.Xaml.TreeView.SfTreeView)
            ' With nothing selected, thisNode is Nothing and reading Url throws; the Catch below
            ' then only marks the event handled.
            Dim thisNode = CType(nzbcTree.SelectedItem, NodeData_NZStandards)
            If thisNode.Url IsNot Nothing Then
                SharedCode.RunProcess(thisNode.Url)
            Else
                'prevent bubbling when clicks on Link, may sure we do not effect parent control such as ribbon
                e.Handled = True
            End If

        Catch ex As Exception
            ' Any failure, including a failed cast of the sender or the selection, is swallowed so
            ' that the double click does not reach parent controls.
            e.Handled = True
        End Try
    End Sub

    Private Sub treeView_MouseDoubleClick_1(sender As Object, e As MouseButtonEventArgs)

    End Sub
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub
    Private Sub treeView_SpecDetail_ItemDropped(sender As Object, e As TreeViewItemDroppedEventArgs)

    End Sub

    ''' <summary>
    ''' Starts placing a keynote in Revit as soon as a tree drag begins, not on drop. The first
    ''' dragged node and a drop flag are kept in SharedCode, where other code can read them.
    ''' </summary>
    Private Sub treeView_SpecDetail_ItemDragStarted(sender As Object, e As TreeViewItemDragStartedEventArgs)
        Try
            ' If several nodes are dragged, only the first one is used.
            SharedCode.DraggedDropedNode = e.DraggingNodes.FirstOrDefault

            Dim IntiateDropEvent = New IDropEvent


            ' Only the left-hand modifier keys are checked. Left Shift sets the short mode and
            ' Left Ctrl the long mode; holding both sets both flags.
            If Keyboard.IsKeyDown(Key.LeftShift) Then
                IntiateDropEvent.ShortKeynoteMode = True
            End If

            If Keyboard.IsKeyDown(Key.LeftCtrl) Then
                IntiateDropEvent.LongKeyNoteMode = True
            End If

            ' The flag is set before Execute, so code that runs during Execute already sees a drop
            ' in progress.
            SharedCode.isKeynoteBeingDropped = True
            IntiateDropEvent.Execute(SharedCode.SharedUIApplication.ActiveUIDocument, SharedCode.DraggedDropedNode)
        Catch ex As Exception
            ' Any error is shown to the user with its stack trace, and the drag itself is not
            ' cancelled here.
            MsgBox(ex.Message + vbCrLf + ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Refuses to audit while the view model reports that it is out of sync with Revit. If the view
    ''' model cannot be found, the audit is raised without that check.
    ''' </summary>
    Private Sub Btn_Audit_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Dim vm = Me.FindResource("MyViewModelInstance")

        If vm IsNot Nothing Then

            Dim mkViewModel = TryCast(vm, VM_Main)

            If mkViewModel Is Nothing = False Then
                If mkViewModel.IsUpToDate = False Then
                    System.Windows.Forms.MessageBox.Show("MasterKey and Revit are out of Sync.  Please refresh MasterKey before running the Audit function.", "MasterKey and Revit are out of sync", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    Return
                End If
            End If
        End If
        ' Raise only queues the audit; the handler runs later, when Revit calls it in API context,
        ' so this method returns before the audit finishes.
        SharedCode.extEventAudit.Raise()
    End Sub

    ''' <summary>
    ''' Reloads the keynote table from the linked specification in Revit's API context.
    ''' </summary>
    Private Sub Btn_Refresh_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' Raise returns at once and the reload runs later, so code that follows a refresh must not
        ' assume the tree has already been reloaded.
        SharedCode.extEventReloadSpec.Raise()
    End Sub

    ''' <summary>
    ''' Repeats the export type last chosen from the menu. 0 means text, and any other value,
    ''' including 1, means the .xls export. Nothing happens if the view model resource is not found.
    ''' </summary>
    Private Sub Btn_ExportSplit_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Dim vm = Me.FindResource("MyViewModelInstance")

        If vm IsNot Nothing Then

            Dim mkViewModel = TryCast(vm, VM_Main)

            If mkViewModel.ExportTypeSelected = 0 Then
                exporttoTxtFile()
            Else
                exportToExcelFile()
            End If
        End If
    End Sub

End Class
