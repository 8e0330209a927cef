' Builds and filters the palette's specification trees and links a chosen specification to the
' open Revit model. The summary tree is built from the view model's spec data. Double-clicking one
' of its leaf nodes checks worksharing rights and confirms replacing an existing MasterKey keynote
' link. It then stores the choice on SharedVM and raises an external event that carries out the
' change. The token editors filter the detail tree by case-insensitive substring, and when cleared
' they restore the trees from unfiltered copies kept on the "MyViewModelInstance" view model
' resource.
Imports System.Collections.ObjectModel
Imports Autodesk.Revit.DB
Imports Masterkey2026Revit.SharedCode
Imports DevExpress.Xpf.Editors
Imports Syncfusion.UI.Xaml.TreeView

Partial Public Class MKPalette
    Inherits System.Windows.Controls.UserControl


    'SpecSummary methods
    Private Sub populateCompanySpecTree(ByVal myViewModel As VM_Main)
        'SpecSummary

        Try
            ' Builds a tree with a root, the three headings Being Edited, Completed and Shared,
            ' then project groups, then spec leaves that carry their SpecData in MkData; under
            ' Shared a practice level sits above the projects. Only leaves get MkData, and the
            ' double-click handler keys on that. Any exception is swallowed, so a failure before
            ' the final assignment leaves the view model's previous tree in place.
            Dim myNodeCollection As ObservableCollection(Of NodeData_SpecSummary) = New ObservableCollection(Of NodeData_SpecSummary)

            'Editing
            Dim myGroupedList As IEnumerable(Of IGrouping(Of String, NS_SpecSummary.SpecData)) = myViewModel.Mk_SpecSummary.data.specData.Where(Function(x) x.spectype = "Internal" AndAlso x.specStatus = "Editing").OrderBy(Function(v) v.projectName).GroupBy(Function(v) v.projectName)

            'Completed
            Dim myGroupedList_Done As IEnumerable(Of IGrouping(Of String, NS_SpecSummary.SpecData)) = myViewModel.Mk_SpecSummary.data.specData.Where(Function(x) x.spectype = "Internal" AndAlso x.specStatus = "Complete").OrderBy(Function(v) v.projectName).GroupBy(Function(v) v.projectName)

            ' The first Internal spec supplies the practice name. With no Internal spec the name
            ' is empty and the tree, shared specs included, is still built.
            Dim myCompanyName As String

            'pick up first internal instance to get private data (Practice Name)
            myCompanyName = myViewModel.Mk_SpecSummary.data.specData.FirstOrDefault(Function(x) x.spectype = "Internal")?.practiceName

            ' The label is set before the tree is built, so it changes even if building fails
            ' later.
            myViewModel.TopLabel = myCompanyName & " - Specifications"

            ' Ids are fresh GUIDs on every rebuild, so ParentNode links only hold within one
            ' build; Level counts from 0 at the root.
            Dim myNodeData_level1 As New NodeData_SpecSummary() With {.Id = Guid.NewGuid.ToString, .Title = "Specifications (Double click to select and Link Specifications)", .SubNodes = New ObservableCollection(Of NodeData_SpecSummary), .ParentNode = Nothing, .Level = 0}

            myNodeCollection.Add(myNodeData_level1)

            Dim myNodeData_level2P As New NodeData_SpecSummary With {.Id = Guid.NewGuid.ToString, .Title = "Being Edited", .SubNodes = New ObservableCollection(Of NodeData_SpecSummary), .ParentNode = myNodeData_level1.Id, .Level = 1}

            myNodeData_level1.SubNodes.Add(myNodeData_level2P)

            Dim myNodeData_level2P_Done As NodeData_SpecSummary = New NodeData_SpecSummary With {.Id = Guid.NewGuid.ToString, .Title = "Completed", .SubNodes = New ObservableCollection(Of NodeData_SpecSummary), .ParentNode = myNodeData_level1.Id, .Level = 1}

            myNodeData_level1.SubNodes.Add(myNodeData_level2P_Done)

            Dim myNodeData_level2S As NodeData_SpecSummary = New NodeData_SpecSummary With {.Id = Guid.NewGuid.ToString, .Title = "Shared", .SubNodes = New ObservableCollection(Of NodeData_SpecSummary), .ParentNode = myNodeData_level1.Id, .Level = 1}
            myNodeData_level1.SubNodes.Add(myNodeData_level2S)

            ' Projects appear in name order because OrderBy runs before GroupBy, and since OrderBy
            ' is stable, specs inside a project keep their order from specData.
            For Each item In myGroupedList
                Dim myNodeData_level3 As New NodeData_SpecSummary With {.Id = Guid.NewGuid.ToString, .Title = item.Key.ToString, .SubNodes = New ObservableCollection(Of NodeData_SpecSummary), .ParentNode = myNodeData_level2P.Id, .Level = 2}

                For Each itemChild In item
                    ' Leaves get no SubNodes collection; MkData is what marks them as selectable
                    ' specs.
                    Dim myNodeData_level4 As NodeData_SpecSummary = New NodeData_SpecSummary With {.Id = Guid.NewGuid.ToString, .Title = itemChild.specificationName, .MkData = itemChild, .ParentNode = myNodeData_level3.Id, .Level = 3}
                    myNodeData_level3.SubNodes.Add(myNodeData_level4)
                Next

                myNodeData_level2P.SubNodes.Add(myNodeData_level3)
            Next

            'Add completed specs
            For Each item In myGroupedList_Done
                Dim myNodeData_level3 As New NodeData_SpecSummary With {.Id = Guid.NewGuid.ToString, .Title = item.Key.ToString, .SubNodes = New ObservableCollection(Of NodeData_SpecSummary), .ParentNode = myNodeData_level2P_Done.Id, .Level = 2}

                For Each itemChild In item
                    Dim myNodeData_level4 As NodeData_SpecSummary = New NodeData_SpecSummary With {.Id = Guid.NewGuid.ToString, .Title = itemChild.specificationName, .MkData = itemChild, .ParentNode = myNodeData_level3.Id, .Level = 3}
                    myNodeData_level3.SubNodes.Add(myNodeData_level4)
                Next

                myNodeData_level2P_Done.SubNodes.Add(myNodeData_level3)
            Next

            'Shared 
            ' Shared lists only External specs that are still Editing, grouped by practice and
            ' then by project.
            Dim myGroupedList01S As IEnumerable(Of IGrouping(Of String, NS_SpecSummary.SpecData)) = myViewModel.Mk_SpecSummary.data.specData.Where(Function(x) x.spectype = "External" AndAlso x.specStatus = "Editing").OrderBy(Function(v) v.practiceName).GroupBy(Function(v) v.practiceName)

            For Each Item In myGroupedList01S
                Dim myCompany1 As NodeData_SpecSummary = New NodeData_SpecSummary With {.Title = Item.Key.ToString, .SubNodes = New ObservableCollection(Of NodeData_SpecSummary)}
                myNodeData_level2S.SubNodes.Add(myCompany1)

                ' Finds the current practice's group again by key and regroups its specs by
                ' project; grouping keys are unique, so this is the same set of specs as Item.
                Dim myGroupedList03S As IEnumerable(Of IGrouping(Of String, NS_SpecSummary.SpecData)) = myGroupedList01S.Where(Function(x) x.Key = Item.Key).FirstOrDefault.ToList.GroupBy(Function(v) v.projectName)

                ' Project groups under a practice are sorted by name, while the practice order
                ' comes from the OrderBy on practiceName above.
                For Each Item2 In myGroupedList03S.OrderBy(Function(j) j.Key)
                    Dim myLvl3_2 As New NodeData_SpecSummary With {.Title = Item2.Key.ToString, .Level = 2, .SubNodes = New ObservableCollection(Of NodeData_SpecSummary)}

                    For Each itemChild In Item2
                        Dim myLvl4_2 As New NodeData_SpecSummary With {.Title = itemChild.specificationName, .MkData = itemChild, .ParentNode = myLvl3_2.Id, .Level = 3}

                        myLvl3_2.SubNodes.Add(myLvl4_2)
                    Next

                    myCompany1.SubNodes.Add(myLvl3_2)
                Next

            Next

            ' Assigning the new collection lets the bound tree show it, and ExpandAll then opens
            ' every level.
            myViewModel.MkNodeInfo_SpecSummary = myNodeCollection

            'expand nodes
            Me.treeView.ExpandAll()

        Catch ex As Exception

        End Try

    End Sub

    'SpecDetail methods
    Private Sub devExpress_Tokin_Initialized(sender As Object, e As EventArgs)

    End Sub

    Private Sub txtBox_StatusBar_Initialized(sender As Object, e As EventArgs)

    End Sub

    'SpecSummary
    'Command -- Changes Specification and links it to Project
    Private Sub treeView_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

        ' Acts only on leaf nodes, the ones with MkData; headings and group nodes just set
        ' e.Handled. With nothing selected, reading MkData throws a NullReferenceException, and
        ' the catch also turns that into e.Handled.
        Try
            'get sender
            Dim myTreeView As SfTreeView = CType(sender, SfTreeView)

            'get node data
            Dim treeNodeData As NodeData_SpecSummary
            treeNodeData = CType(myTreeView.SelectedItem, NodeData_SpecSummary)

            'cast to internal class
            If treeNodeData.MkData IsNot Nothing Then

                'NodeInfo 
                Dim myResource As Object = FindResource("MyViewModelInstance")

                ' Both checks return before anything changes: a missing view model resource, or
                ' Project Information held by another user.
                If myResource Is Nothing Then Return

                If doYouHavePermissiontoEditPInfo() = False Then Return

                ' For example, projectName "Tower A" and specificationName "Stage 2" give "Tower A
                ' - Stage 2", which is compared with the keynote table's linked name below and
                ' stored as ProjectName.
                Dim mySpecDBInfo As String = treeNodeData.MkData.projectName & " - " & treeNodeData.MkData.specificationName

                'Change spec db scenario
                Dim pmyKeynoteTable As Autodesk.Revit.DB.KeynoteTable =
                        Autodesk.Revit.DB.KeynoteTable.GetKeynoteTable(SharedUIApplication.ActiveUIDocument.Document)
                Dim refDoc As ExternalResourceReference =
                        pmyKeynoteTable.GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)

                ' The warning appears only when the keynote table is already linked to a MasterKey
                ' source under either prefix and the linked name differs from the chosen one.
                ' Picking the same spec again, or a table with any other path, goes straight to
                ' the link step.
                If refDoc.InSessionPath.StartsWith("MasterKey ver 2://") Then

                    ' Replace removes every ".txt", so "Tower A - Stage 2.txt" compares equal to
                    ' "Tower A - Stage 2".
                    If refDoc.GetResourceShortDisplayName.Replace(".txt", "") <> mySpecDBInfo Then

                        Dim myResults As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show("This will Orphan all previous MasterKey Keynotes.  Are you sure you want to contine?", "Change Masterspec Specification.", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Warning)
                        If myResults = System.Windows.Forms.DialogResult.Cancel Then
                            'Cancel
                            Exit Sub

                        End If

                    End If

                ElseIf refDoc.InSessionPath.StartsWith("MasterKey ver 3://") Then

                    If refDoc.GetResourceShortDisplayName.Replace(".txt", "") <> mySpecDBInfo Then

                        Dim myResults As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show("This will Orphan all previous MasterKey Keynotes.  Are you sure you want to contine?", "Change Masterspec Specification.", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Warning)
                        If myResults = System.Windows.Forms.DialogResult.Cancel Then
                            'Cancel
                            Exit Sub

                        End If

                    End If

                End If

                ' The spec GUID is stored here and also as ProjectGUID of the selected project,
                ' while the practice fields fill the company fields.
                SharedVM.SelectedSpecGUID = treeNodeData.MkData.specGUID

                Dim myNewSelectedProject As Cl_SelectedProject = New Cl_SelectedProject With {.ProjectName = mySpecDBInfo, .CompanyGUID = treeNodeData.MkData.practiceGUID, .CompanyName = treeNodeData.MkData.practiceName, .ProjectGUID = treeNodeData.MkData.specGUID}
                SharedVM.SelectedProjectInfo = myNewSelectedProject

                ' This handler only records the choice on SharedVM; the model change itself
                ' happens in the handler of the raised event.
                SharedCode.extEventChangeSpec.Raise()

            Else
                e.Handled = True

            End If

        Catch ex As Exception
            e.Handled = True

        End Try

    End Sub

    ''' <summary>
    ''' Linking a specification writes the project information. Without worksharing anyone may;
    ''' when another user has ProjectInformation checked out, this user may not.
    ''' </summary>
    Private Function doYouHavePermissiontoEditPInfo() As Boolean
        ' GetCheckoutStatus fills OwnerName through its ByRef argument. Only OwnedByOtherUser
        ' blocks the edit; elements that are not owned, or are owned by the current user, pass.
        Dim doc As Document = SharedUIApplication.ActiveUIDocument.Document
        If Not doc.IsWorkshared Then Return True
        Dim OwnerName As String = ""
        If WorksharingUtils.GetCheckoutStatus(doc, doc.ProjectInformation.Id, OwnerName) = CheckoutStatus.OwnedByOtherUser Then
            System.Windows.Forms.MessageBox.Show("The Project Information is currently checked out by " & OwnerName & ". Please try again later.", "Project Information Checked Out", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs when the detail token editor's value becomes Nothing, meaning all tokens were cleared.
    ''' The token list is emptied and the detail tree is put back from the unfiltered snapshot taken
    ''' in tokenEditorBehavior2_TokensChanged.
    ''' </summary>
    Private Sub devExpress_Tokin2_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles devExpress_Tokin2.EditValueChanged
        If e.NewValue Is Nothing Then
            tokenList.Clear()

            'NodeInfo 
            Dim myResource As Object = FindResource("MyViewModelInstance")

            If myResource IsNot Nothing Then
                Dim myVM As VM_Main = TryCast(myResource, VM_Main)

                myVM.MkNodeInfo_SpecDetail = myVM.MkNodeInfo_SpecDetailUnFiltered
            End If

        End If
    End Sub

    ''' <summary>
    ''' Only the first added and the first removed token of each event are handled. Tokens are
    ''' lowercased and compared with lowercased titles, so matching ignores case. Indexing an empty
    ''' AddedTokens or RemovedTokens throws, and the two separate Try blocks absorb that, so an
    ''' add-only event still reaches the removal step and the filter.
    ''' </summary>
    Private Sub tokenEditorBehavior2_TokensChanged(sender As Object, e As TokensChangedEventArgs) Handles tokenEditorBehavior2.TokensChanged

        Try
            tokenList.Add(e.AddedTokens(0).ToString.ToLower)
        Catch ex As Exception
            ' if there is a problem ignore
        End Try
        Try
            tokenList.Remove(e.RemovedTokens(0).ToString.ToLower)
        Catch ex As Exception
            'I the remove a token if there are no tokens it's ok
        End Try

        'NodeInfo 
        Dim myResource As Object = FindResource("MyViewModelInstance")

        If myResource IsNot Nothing Then

            Dim myVM As VM_Main = TryCast(myResource, VM_Main)

            ' The first filtering stores the full tree. Every later call restarts from it, so
            ' removing a token re-applies the remaining tokens from scratch.
            If myVM.MkNodeInfo_SpecDetailUnFiltered Is Nothing Then
                myVM.MkNodeInfo_SpecDetailUnFiltered = myVM.MkNodeInfo_SpecDetail
            End If

            myVM.MkNodeInfo_SpecDetail = myVM.MkNodeInfo_SpecDetailUnFiltered

            If tokenList.Count > 0 Then

                ' Each pass reads MkNodeInfo_SpecDetail, which the previous pass replaced with its
                ' result, so several tokens narrow the tree. With "wall" then "paint", only nodes
                ' kept by "wall" are searched for "paint".
                For Each item In tokenList

                    'get items that match the token
                    Dim Matches As List(Of NodeData_SpecDetail) = New List(Of NodeData_SpecDetail)

                    Dim lstAdded As List(Of NodeData_SpecDetail) = New List(Of NodeData_SpecDetail)

                    For Each itemB In myVM.MkNodeInfo_SpecDetail
                        ' Matching is by substring: "Concrete Walls" lowercased contains "wall".
                        If itemB.Title.ToString.ToLower.Contains(item) Then
                            'lvl1 Title Match
                            ' A title match keeps a copy of the top-level node without its
                            ' children; the node itself, shared with the unfiltered tree, keeps them.
                            Dim lvl01 As NodeData_SpecDetail = New NodeData_SpecDetail With {.cl_kn_NextGenDoc = itemB.cl_kn_NextGenDoc, .LineTwoText = itemB.LineTwoText, .IsSoftDeleted = itemB.IsSoftDeleted,
                                .IsExpanded = itemB.IsExpanded, .DetailNoteViz = itemB.DetailNoteViz, .MkRawNodeData = itemB.MkRawNodeData, .NodeStyle = itemB.NodeStyle, .Number = itemB.Number,
                                .pNodeNumber = itemB.pNodeNumber, .Title = itemB.Title, .SubNodes = New ObservableCollection(Of NodeData_SpecDetail), .UpToDate = itemB.UpToDate}
                            Matches.Add(lvl01)

                        End If

                        ' Every top-level node is searched below and added to lstAdded whether or
                        ' not its own title matched, so lstAdded serves as the lookup table for
                        ' parents.
                        filterSpecDetailSubNodes(item, itemB, Matches, lstAdded)
                        lstAdded.Add(itemB)
                    Next

                    Dim myNodeCollection As ObservableCollection(Of NodeData_SpecDetail) = New ObservableCollection(Of NodeData_SpecDetail)

                    'sort matches into a new nodedata node
                    For Each itemB In Matches

                        ' Matches are regrouped under a copy of their parent. A match whose
                        ' pNodeNumber is Nothing, or names no node in lstAdded, is dropped.
                        If itemB.pNodeNumber IsNot Nothing Then

                            Dim myPNodeNumber As String = itemB.pNodeNumber
                            If itemB.pNodeNumber = "ProjectKeynote" Then

                                myPNodeNumber = formatCaseString("Project Keynotes")
                            End If

                            ' "ProjectKeynote" parents are looked up by the number
                            ' formatCaseString gives for "Project Keynotes" rather than by the raw
                            ' value.
                            Dim x As NodeData_SpecDetail = lstAdded.Where(Function(v) v.Number = myPNodeNumber).FirstOrDefault()

                            If x IsNot Nothing Then

                                'Find parent lvl2 Node
                                Dim myPNode As NodeData_SpecDetail = getParentSpecDetailNode(x.Number, myNodeCollection)

                                ' The first match for a parent creates a copy holding only Number,
                                ' Title and pNodeNumber. Later matches with the same parent Number
                                ' are found through getParentSpecDetailNode and appended to it.
                                If myPNode Is Nothing Then

                                    'Create a new Parent lvl 2 node
                                    Dim mylvl2Node As NodeData_SpecDetail = New NodeData_SpecDetail With {.Number = x.Number, .Title = x.Title, .pNodeNumber = x.pNodeNumber}
                                    mylvl2Node.SubNodes = New ObservableCollection(Of NodeData_SpecDetail)

                                    'add lvl3 item
                                    mylvl2Node.SubNodes.Add(itemB)
                                    myNodeCollection.Add(mylvl2Node)
                                Else

                                    'add lvl3 item
                                    If myPNode.SubNodes Is Nothing Then
                                        myPNode.SubNodes = New ObservableCollection(Of NodeData_SpecDetail)
                                        myPNode.SubNodes.Add(itemB)
                                    Else
                                        myPNode.SubNodes.Add(itemB)
                                    End If

                                End If
                            End If

                        End If
                    Next

                    ' The result becomes the input for the next token. ExpandAll is wrapped in its
                    ' own Try so that a failure there does not stop the filtering.
                    myVM.MkNodeInfo_SpecDetail = myNodeCollection
                    Try

                        treeView_SpecDetail.ExpandAll()
                    Catch ex As Exception

                    End Try
                Next

            Else
                ' With no tokens left, the full tree is shown again.
                myVM.MkNodeInfo_SpecDetail = myVM.MkNodeInfo_SpecDetailUnFiltered
            End If

        End If

    End Sub

    ''' <summary>
    ''' Clearing the summary token editor empties its token list, restores the summary tree from its
    ''' unfiltered copy and expands it again, as populateCompanySpecTree does after a build.
    ''' </summary>
    Private Sub devExpress_Tokin_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles devExpress_Tokin.EditValueChanged

        If e.NewValue Is Nothing Then
            tokenListSpecLst.Clear()

            Dim myResource As Object = FindResource("MyViewModelInstance")

            If myResource IsNot Nothing Then
                Dim myVM As VM_Main = TryCast(myResource, VM_Main)

                myVM.MkNodeInfo_SpecSummary = myVM.MkNodeInfo_SpecSummaryUnFiltered

                Me.treeView.ExpandAll()

            End If
        End If
    End Sub

End Class
