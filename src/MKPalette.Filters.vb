' Filters the palette's spec trees held by the VM_Main resource "MyViewModelInstance" and handles
' the related clicks and menus. A token change rebuilds the spec summary tree from an unfiltered
' snapshot that the view model keeps. filterSubNodes collects matching copies and a flat list of
' every node. The chain-building loop then hangs each match under copies of its ancestors, and
' getParentNode reuses ancestor copies already placed. filterSpecDetailSubNodes and
' getParentSpecDetailNode do the same work for NodeData_SpecDetail keyed on Number, and
' getExpandedNodes with autoexpandNodes records and restores which tree nodes are open. The
' remaining handlers set context-menu flags, the keynote type and the up-to-date flag on the same
' view model, or pass a clicked keynote to its modifyKeynote.
Imports System.Windows.Controls
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports DevExpress.Data.Utils
Imports DevExpress.Mvvm
Imports DevExpress.Pdf
Imports DevExpress.Pdf.Internal.Interop
Imports DevExpress.Printing.Core
Imports DevExpress.UI.Xaml.Internal.ItemTreeWalker
Imports DevExpress.Utils
Imports DevExpress.Utils.CommonDialogs.Internal
Imports DevExpress.Utils.MVVM
Imports DevExpress.Utils.Navigation
Imports DevExpress.Xpf.Controls
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpo.DB.Helpers
Imports Masterkey2026Revit.NS_SpecData
Imports Microsoft.AspNetCore.SignalR.Client
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Syncfusion.UI.Xaml.TreeView
Imports Syncfusion.UI.Xaml.TreeView.Engine
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.DirectoryServices
Imports System.Net.Http.Json
Imports System.Runtime.ExceptionServices
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports An = Masterkey2026Revit.NS_Annotations
Imports dvt = DevExpress.Xpf.Docking.VisualElements
Imports Midp = Masterkey2026Revit.NS_Midp
Imports mtrl = Masterkey2026Revit.NS_Materials
Imports rvt = Autodesk.Revit
Imports rvtdetail = Masterkey2026Revit.NS_RevitDetailLib
Imports rvtsheet = Masterkey2026Revit.NS_RevitSheetLib
Imports Sh = Masterkey2026Revit.NS_Sheets
Imports sp = Masterkey2026Revit.NS_SpecData
Imports SpecSheet = Masterkey2026Revit.NS_RevitSheetLib
Imports Window = System.Windows.Window


Partial Public Class MKPalette
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Keeps tokenListSpecLst in step with the editor, then rebuilds MkNodeInfo_SpecSummary. Only
    ''' the first added and the first removed token of each event are applied; when an event carries
    ''' none, indexing throws and the empty Catch skips that step. Tokens are stored lowercased, so
    ''' matching ignores case.
    ''' </summary>
    Private Sub tokenEditorBehavior_TokensChanged(sender As Object, e As DevExpress.Xpf.Editors.TokensChangedEventArgs) Handles tokenEditorBehavior.TokensChanged

        'Add token to compare list
        Try
            tokenListSpecLst.Add(e.AddedTokens(0).ToString.ToLower)
        Catch ex As Exception

        End Try

        'Remove deleted tokens from compare list
        Try
            tokenListSpecLst.Remove(e.RemovedTokens(0).ToString.ToLower)
        Catch ex As Exception

        End Try

        ' Any exception during filtering, including one thrown from filterSubNodes, lands in the
        ' Catch below, which puts the unfiltered snapshot back.
        Try

            Dim myResource As Object = Me.FindResource("MyViewModelInstance")

            If myResource IsNot Nothing Then
                Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)


                ' The snapshot is taken once, on the first change, from whatever tree is shown at
                ' that moment. Every later change starts from it, so removing a token widens the
                ' result again.
                If myViewModel.MkNodeInfo_SpecSummaryUnFiltered Is Nothing Then
                    myViewModel.MkNodeInfo_SpecSummaryUnFiltered = myViewModel.MkNodeInfo_SpecSummary

                End If

                myViewModel.MkNodeInfo_SpecSummary = myViewModel.MkNodeInfo_SpecSummaryUnFiltered

                If tokenListSpecLst.Count > 0 Then


                    ' Each pass writes its result back to MkNodeInfo_SpecSummary, so later tokens
                    ' search only what earlier tokens left. With "brick" and "wall", a node must
                    ' survive both passes.
                    For Each strItem As String In tokenListSpecLst

                        ' tmpNodeLst gathers matching copies in tree order, each parent before its
                        ' descendants. fullTmpNodeLst gathers every node of the searched tree so
                        ' ancestors can be looked up by Id.
                        Dim tmpNodeLst As New List(Of NodeData_SpecSummary)

                        Dim fullTmpNodeLst As New List(Of NodeData_SpecSummary)

                        For Each node As NodeData_SpecSummary In myViewModel.MkNodeInfo_SpecSummary
                            If node.Title.ToString.ToLower.Contains(strItem.ToLower) Then
                                ' A copy without children: the node itself, shared with the
                                ' snapshot, keeps them.
                                Dim parentNode As New NodeData_SpecSummary With {.Id = node.Id, .Title = node.Title, .ParentNode = node.ParentNode, .MkData = node.MkData,
                                    .SubNodes = New ObservableCollection(Of NodeData_SpecSummary), .Level = node.Level}
                                tmpNodeLst.Add(parentNode)
                            End If
                            ' filterSubNodes runs for every top-level node, matching or not, so a
                            ' match deep inside a non-matching branch is still found. The
                            ' top-level node joins the flat list after its descendants.
                            filterSubNodes(strItem.ToLower, node, tmpNodeLst, fullTmpNodeLst)
                            fullTmpNodeLst.Add(node)
                        Next

                        Dim filteredLst As New ObservableCollection(Of NodeData_SpecSummary)

                        ' Each match is hung under copies of up to three ancestor levels, found by
                        ' ParentNode in fullTmpNodeLst. Copies get their own empty SubNodes, so
                        ' the snapshot's children are not altered when matches are added. The
                        ' topmost node of a chain, or a match without a parent, enters the result.
                        For Each filteredListItem As NodeData_SpecSummary In tmpNodeLst

                            ' Example: a matching top-level heading enters the result here.
                            ' Because tmpNodeLst holds it before its descendants, their chains
                            ' later find its copy through getParentNode and attach to it instead
                            ' of making a second copy.
                            If filteredListItem.ParentNode Is Nothing Then
                                filteredLst.Add(filteredListItem)
                            Else
                                Dim pNode As NodeData_SpecSummary
                                ' ParentNode is compared with Id. A match whose parent is not in
                                ' fullTmpNodeLst is left out of the result.
                                pNode = fullTmpNodeLst.Where(Function(x) x.Id = filteredListItem.ParentNode).FirstOrDefault

                                If pNode IsNot Nothing Then
                                    ' Example: with two matches under one parent P, the first
                                    ' creates a copy of P holding it. The second finds that copy
                                    ' here and is added to it, so P appears once.
                                    Dim pNodeInFinalList As NodeData_SpecSummary = getParentNode(pNode.Id, filteredLst)
                                    If pNodeInFinalList Is Nothing Then

                                        Dim ppNode As New NodeData_SpecSummary With {
                                            .Id = pNode.Id,
                                            .Title = pNode.Title,
                                            .ParentNode = pNode.ParentNode,
                                            .MkData = pNode.MkData,
                                            .SubNodes = New ObservableCollection(Of NodeData_SpecSummary),
                                            .Level = pNode.Level
                                        }
                                        ppNode.SubNodes.Add(filteredListItem)

                                        If ppNode.ParentNode Is Nothing Then
                                            filteredLst.Add(ppNode)
                                        Else
                                            Dim pNode_lvTwo As NodeData_SpecSummary
                                            pNode_lvTwo = fullTmpNodeLst.Where(Function(x) x.Id = ppNode.ParentNode).FirstOrDefault

                                            ' If the grandparent is not found, the parent copy
                                            ' built above is attached nowhere and the match does
                                            ' not appear.
                                            If pNode_lvTwo IsNot Nothing Then

                                                Dim pNodeInFinalList_lvTwo As NodeData_SpecSummary = getParentNode(pNode_lvTwo.Id, filteredLst)

                                                If pNodeInFinalList_lvTwo Is Nothing Then

                                                    Dim ppNode_lvTwo As New NodeData_SpecSummary With {
                                                        .Id = pNode_lvTwo.Id,
                                                        .Title = pNode_lvTwo.Title,
                                                        .ParentNode = pNode_lvTwo.ParentNode,
                                                        .MkData = pNode_lvTwo.MkData,
                                                        .Level = pNode_lvTwo.Level,
                                                        .SubNodes = New ObservableCollection(Of NodeData_SpecSummary)
                                                    }
                                                    ppNode_lvTwo.SubNodes.Add(ppNode)

                                                    If ppNode_lvTwo.ParentNode Is Nothing Then
                                                        filteredLst.Add(ppNode_lvTwo)
                                                    Else
                                                        Dim pNode_lvThree As NodeData_SpecSummary

                                                        pNode_lvThree = fullTmpNodeLst.Where(Function(x) x.Id = ppNode_lvTwo.ParentNode).FirstOrDefault

                                                        If pNode_lvThree IsNot Nothing Then
                                                            ' An ancestor already in the result, such as the
                                                            ' root, takes the chain instead of a second copy.
                                                            Dim ppNode_lvThree As NodeData_SpecSummary = getParentNode(pNode_lvThree.Id, filteredLst)
                                                            If ppNode_lvThree Is Nothing Then
                                                                ' This copy goes to the top level whatever its own
                                                                ' ParentNode, so a match more than three levels
                                                                ' below a root shows under its great-grandparent as
                                                                ' a top entry.
                                                                ppNode_lvThree = New NodeData_SpecSummary With {
                                                                    .Id = pNode_lvThree.Id,
                                                                    .Title = pNode_lvThree.Title,
                                                                    .ParentNode = pNode_lvThree.ParentNode,
                                                                    .MkData = pNode_lvThree.MkData,
                                                                    .Level = pNode_lvThree.Level,
                                                                    .SubNodes = New ObservableCollection(Of NodeData_SpecSummary)
                                                                }
                                                                filteredLst.Add(ppNode_lvThree)
                                                            End If
                                                            ppNode_lvThree.SubNodes.Add(ppNode_lvTwo)
                                                        End If
                                                    End If

                                                Else
                                                    ' A grandparent copy already in the result takes the
                                                    ' new parent copy.
                                                    pNodeInFinalList_lvTwo.SubNodes.Add(ppNode)

                                                End If

                                            End If

                                        End If

                                    Else
                                        ' A parent copy already in the result takes the match
                                        ' directly, with no further ancestors built.
                                        pNodeInFinalList.SubNodes.Add(filteredListItem)

                                    End If
                                End If
                            End If


                        Next

                        ' This pass's result is the tree the next token's pass searches.
                        myViewModel.MkNodeInfo_SpecSummary = filteredLst


                    Next

                Else
                    myViewModel.MkNodeInfo_SpecSummary = myViewModel.MkNodeInfo_SpecSummaryUnFiltered
                End If

            End If


        Catch ex As Exception
            ' If the snapshot was never taken, the tree is left as the failed pass left it.
            Dim myResource As Object = Me.FindResource("MyViewModelInstance")

            If myResource IsNot Nothing Then
                Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)

                If myViewModel.MkNodeInfo_SpecSummaryUnFiltered IsNot Nothing Then

                    myViewModel.MkNodeInfo_SpecSummary = myViewModel.MkNodeInfo_SpecSummaryUnFiltered

                End If

            End If
        End Try
        ' Opens every node so each match is visible without expanding its ancestors by hand.
        treeView.ExpandAll()
    End Sub

    ''' <summary>
    ''' Works like getParentNode over NodeData_SpecDetail, keyed on Number. It returns the first
    ''' node, depth-first, whose Number equals pNodeNumber, and looks only four levels deep, so
    ''' deeper nodes are never found. Nothing is returned when none matches.
    ''' </summary>
    Private Function getParentSpecDetailNode(pNodeNumber As String, finalFilteredNodes As ObservableCollection(Of NodeData_SpecDetail)) As NodeData_SpecDetail

        'Start with top-level
        For Each n As NodeData_SpecDetail In finalFilteredNodes
            If n.Number = pNodeNumber Then
                Return n
            End If

            If n.SubNodes IsNot Nothing Then

                'Check level-two
                For Each n2 As NodeData_SpecDetail In n.SubNodes
                    If n2.Number = pNodeNumber Then
                        Return n2
                    End If

                    If n2.SubNodes IsNot Nothing Then

                        'Check level-three
                        For Each n3 As NodeData_SpecDetail In n2.SubNodes
                            If n3.Number = pNodeNumber Then
                                Return n3
                            End If

                            If n3.SubNodes IsNot Nothing Then

                                'Check level-four
                                For Each n4 As NodeData_SpecDetail In n3.SubNodes
                                    If n4.Number = pNodeNumber Then
                                        Return n4
                                    End If
                                Next


                            End If

                        Next

                    End If

                Next

            End If

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Searches the filtered result depth-first for a node whose Id is pNodeID, visiting each node
    ''' before its children. The nested loops stop at four levels (the top level plus three), so
    ''' deeper copies are not seen. Nothing tells the caller that no copy of that node is in the
    ''' result yet, so it creates one.
    ''' </summary>
    Private Function getParentNode(pNodeID As String, finalFilteredNodes As ObservableCollection(Of NodeData_SpecSummary)) As NodeData_SpecSummary

        'Start with top-level
        For Each n As NodeData_SpecSummary In finalFilteredNodes
            If n.Id = pNodeID Then
                Return n
            End If

            If n.SubNodes IsNot Nothing Then

                'Check level-two
                For Each n2 As NodeData_SpecSummary In n.SubNodes
                    If n2.Id = pNodeID Then
                        Return n2
                    End If

                    If n2.SubNodes IsNot Nothing Then

                        'Check level-three
                        For Each n3 As NodeData_SpecSummary In n2.SubNodes
                            If n3.Id = pNodeID Then
                                Return n3
                            End If

                            If n3.SubNodes IsNot Nothing Then

                                'Check level-four
                                For Each n4 As NodeData_SpecSummary In n3.SubNodes
                                    If n4.Id = pNodeID Then
                                        Return n4
                                    End If
                                Next


                            End If

                        Next

                    End If

                Next

            End If

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Collects matches below n for the spec detail tree. Each sub-node whose Title or LineTwoText
    ''' contains searchTxt is copied with SubNodes set to Nothing, so copies carry no children.
    ''' searchTxt is compared with lowercased text but not lowercased here, so callers must pass it
    ''' lowercased. Every sub-node with a Title joins flatListOfNodes after its own descendants.
    ''' </summary>
    Private Sub filterSpecDetailSubNodes(searchTxt As String, n As NodeData_SpecDetail, filteredNodes As List(Of NodeData_SpecDetail), flatListOfNodes As List(Of NodeData_SpecDetail))

        ' The outer Try swallows any other failure, leaving both lists filled only up to that
        ' point.
        Try
            'filter subnodes
            If n.SubNodes IsNot Nothing Then
                For Each subNode As NodeData_SpecDetail In n.SubNodes
                    ' A sub-node without a Title is skipped together with its whole branch.
                    If subNode.Title IsNot Nothing Then

                        Try
                            ' Or does not short-circuit, so a LineTwoText of Nothing throws here
                            ' even when Title matches.
                            If subNode.Title.ToString.ToLower.Contains(searchTxt) Or subNode.LineTwoText.ToString.ToLower.Contains(searchTxt) Then
                                Dim newNode As New NodeData_SpecDetail With {
                                    .cl_kn_NextGenDoc = subNode.cl_kn_NextGenDoc,
                                    .LineTwoText = subNode.LineTwoText,
                                    .IsSoftDeleted = subNode.IsSoftDeleted,
                                    .IsExpanded = subNode.IsExpanded,
                                    .DetailNoteViz = subNode.DetailNoteViz,
                                    .MkRawNodeData = subNode.MkRawNodeData,
                                    .NodeStyle = subNode.NodeStyle,
                                    .Number = subNode.Number,
                                    .pNodeNumber = subNode.pNodeNumber,
                                    .Title = subNode.Title,
                                    .SubNodes = Nothing,
                                    .UpToDate = subNode.UpToDate
                                }


                                filteredNodes.Add(newNode)
                            End If


                        Catch ex As Exception
                            ' Reached when LineTwoText is Nothing. The test is repeated on Title
                            ' alone, so such nodes can still match.
                            If subNode.Title.ToString.ToLower.Contains(searchTxt) Then
                                Dim newNode As New NodeData_SpecDetail With {
                                    .cl_kn_NextGenDoc = subNode.cl_kn_NextGenDoc,
                                    .LineTwoText = subNode.LineTwoText,
                                    .IsSoftDeleted = subNode.IsSoftDeleted,
                                    .IsExpanded = subNode.IsExpanded,
                                    .DetailNoteViz = subNode.DetailNoteViz,
                                    .MkRawNodeData = subNode.MkRawNodeData,
                                    .NodeStyle = subNode.NodeStyle,
                                    .Number = subNode.Number,
                                    .pNodeNumber = subNode.pNodeNumber,
                                    .Title = subNode.Title,
                                    .SubNodes = Nothing,
                                    .UpToDate = subNode.UpToDate
                                }


                                filteredNodes.Add(newNode)
                            End If
                        End Try


                        filterSpecDetailSubNodes(searchTxt, subNode, filteredNodes, flatListOfNodes)
                        flatListOfNodes.Add(subNode)


                    End If

                Next



            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Walks every descendant of n for the spec summary filter. searchTxt must already be
    ''' lowercased. Title has no null check, so a node whose Title is Nothing throws out of this
    ''' method to the caller's Catch. Each sub-node joins flatListOfNodes after its own descendants.
    ''' </summary>
    Private Sub filterSubNodes(searchTxt As String, n As NodeData_SpecSummary, filteredNodes As List(Of NodeData_SpecSummary), flatListOfNodes As List(Of NodeData_SpecSummary))

        'filter subnodes
        If n.SubNodes IsNot Nothing Then
            For Each subNode As NodeData_SpecSummary In n.SubNodes

                If subNode.Title.ToString.ToLower.Contains(searchTxt) Then

                    ' A matching node with MkData gets a copy whose SubNodes starts empty, so the
                    ' original's children are not carried into the result.
                    If subNode.MkData IsNot Nothing Then
                        Dim newNode As New NodeData_SpecSummary With {
                                .Title = subNode.Title,
                                .ParentNode = subNode.ParentNode,
                                .MkData = subNode.MkData,
                                .Level = subNode.Level,
                                .SubNodes = New ObservableCollection(Of NodeData_SpecSummary)
                            }

                        filteredNodes.Add(newNode)
                    Else
                        'there are children nodes. Add their child nodes.
                        If subNode.SubNodes.Count > 0 Then
                            Dim sbnode As NodeData_SpecSummary
                            sbnode = CType(subNode.SubNodes.FirstOrDefault, NodeData_SpecSummary)
                            If sbnode.MkData IsNot Nothing Then

                                For Each childNode As NodeData_SpecSummary In subNode.SubNodes
                                    If Not childNode.Title.ToString.ToLower.Contains(searchTxt) Then
                                        filteredNodes.Add(childNode)
                                    End If
                                Next

                            End If
                        End If
                    End If

                End If

                ' Recursion runs for every sub-node, matching or not, so matches at any depth are
                ' found.
                filterSubNodes(searchTxt, subNode, filteredNodes, flatListOfNodes)
                flatListOfNodes.Add(subNode)

            Next

        End If

    End Sub
    ''' <summary>
    ''' Sizes each spec detail row to fit its content, and Handled makes the tree use this height.
    ''' </summary>
    Private Sub treeView_SpecDetail_QueryNodeSize(sender As Object, e As Syncfusion.UI.Xaml.TreeView.QueryNodeSizeEventArgs)
        e.Height = e.GetAutoFitNodeHeight()
        e.Handled = True
    End Sub


    ''' <summary>
    ''' Decides whether the spec detail context menu opens and which commands it enables, through
    ''' RMC_Edit, RMC_Delete and RMC_Reinstate on the view model. Types are compared exactly with
    ''' GetType, so a subclass of a listed type falls to the last branch and cancels the menu.
    ''' </summary>
    Private Sub treeView_SpecDetail_ItemContextMenuOpening(sender As Object, e As ItemContextMenuOpeningEventArgs)

        Dim nodeInfo As NodeData_SpecDetail
        nodeInfo = e.MenuInfo.Node.Content

        ' A node without MkRawNodeData gets no menu.
        If nodeInfo.MkRawNodeData Is Nothing Then
            e.Cancel = True
            Exit Sub


        Else

            'Always include this, that way we can use it to append/prepend nodes directly from the context menu
            _rmcNode = e.MenuInfo.Node


            ' _rmcNode is already set by now, so it holds this node even when the last branch
            ' below cancels the menu. If the resource is missing, the menu opens with the flags
            ' left from an earlier node.
            Dim myResource As Object = Me.FindResource("MyViewModelInstance")

            If myResource IsNot Nothing Then
                Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)

                ' A clause can be edited but neither deleted nor reinstated.
                If nodeInfo.MkRawNodeData.GetType = GetType(Masterkey2026Revit.NS_SpecData.Claus) Then
                    'Clause

                    myViewModel.RMC_Edit = True
                    myViewModel.RMC_Delete = False
                    myViewModel.RMC_Reinstate = False


                ElseIf nodeInfo.MkRawNodeData.GetType = GetType(Masterkey2026Revit.NS_SpecData.Keynotes) Then
                    'Keynote
                    ' A soft-deleted keynote can only be reinstated. A live one can be edited or
                    ' deleted but not reinstated.
                    If nodeInfo.IsSoftDeleted Then

                        myViewModel.RMC_Edit = False
                        myViewModel.RMC_Delete = False
                        myViewModel.RMC_Reinstate = True

                    Else
                        myViewModel.RMC_Edit = True
                        myViewModel.RMC_Delete = True
                        myViewModel.RMC_Reinstate = False
                    End If


                ElseIf nodeInfo.MkRawNodeData.GetType = GetType(Masterkey2026Revit.NS_SpecData.Keynotes_Custom) Then
                    'Custom keynote


                    If nodeInfo.IsSoftDeleted Then

                        myViewModel.RMC_Edit = False
                        myViewModel.RMC_Delete = False
                        myViewModel.RMC_Reinstate = True

                    Else
                        myViewModel.RMC_Edit = True
                        myViewModel.RMC_Delete = True
                        myViewModel.RMC_Reinstate = False
                    End If


                Else
                    e.Cancel = True
                    Exit Sub
                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Clears only the view model's IsUpToDate flag.
    ''' </summary>
    Private Sub Btn_Link_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Dim myResource As Object = Me.FindResource("MyViewModelInstance")

        If myResource IsNot Nothing Then
            Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)
            myViewModel.IsUpToDate = False
        End If

    End Sub
    ''' <summary>
    ''' Reopens top-level nodes of treeView_SpecDetail whose content Number matches the content
    ''' Number of a node in ExNodeLst, then does the same below them. Matching is by Number, not by
    ''' TreeViewNode identity, so the list still applies after the nodes are recreated with the same
    ''' Numbers. Only matched nodes are descended into, so a listed node under an unlisted parent is
    ''' not reached.
    ''' </summary>
    Private Sub autoexpandNodes(ExNodeLst As List(Of TreeViewNode))

        For Each node As TreeViewNode In Me.treeView_SpecDetail.Nodes

            Dim n As NodeData_SpecDetail = CType(node.Content, NodeData_SpecDetail)

            For Each fnode As TreeViewNode In ExNodeLst
                Dim n2 As NodeData_SpecDetail = CType(fnode.Content, NodeData_SpecDetail)
                ' No loop exit follows a match, so a Number listed twice expands and recurses
                ' twice, with the same outcome.
                If n.Number = n2.Number Then
                    node.IsExpanded = True
                    'Check if subnodes are expanded via ExNodeLst
                    autoexpandSubNodes(node, ExNodeLst)

                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Applies the same Number matching to the children of node, recursing only into children that
    ''' matched.
    ''' </summary>
    Private Sub autoexpandSubNodes(node As TreeViewNode, ExNodeLst As List(Of TreeViewNode))
        For Each node2 As TreeViewNode In node.ChildNodes
            Dim n As NodeData_SpecDetail = CType(node2.Content, NodeData_SpecDetail)

            For Each fnode As TreeViewNode In ExNodeLst
                Dim n2 As NodeData_SpecDetail = CType(fnode.Content, NodeData_SpecDetail)
                If n.Number = n2.Number Then
                    node2.IsExpanded = True
                    'Check if subnodes are expanded via ExNodeLst
                    autoexpandSubNodes(node2, ExNodeLst)

                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns the expanded nodes of treeView in pre-order, each parent before its expanded
    ''' children. A node is included only if all its ancestors are expanded too. Off the UI thread,
    ''' the control reference is fetched through its Dispatcher. On an exception, a message box
    ''' shows the error and the function returns Nothing, so callers must handle that.
    ''' </summary>
    Private Function getExpandedNodes() As List(Of TreeViewNode)
        Try
            Dim ExNodeLst As New List(Of TreeViewNode)
            Dim myTree As SfTreeView = Nothing

            If Me.treeView.Dispatcher.CheckAccess() Then
                myTree = Me.treeView
            Else
                Me.treeView.Dispatcher.Invoke(
                                Sub()
                                    myTree = Me.treeView

                                End Sub
                                )
            End If

            For Each n As TreeViewNode In myTree.Nodes
                If n.IsExpanded Then
                    ExNodeLst.Add(n)
                    getSubNodes(ExNodeLst, n)
                End If
            Next

            Return ExNodeLst

        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' A collapsed child ends the descent on its branch. An error shows a message box and leaves
    ''' expNodes filled only up to that point.
    ''' </summary>
    Private Sub getSubNodes(expNodes As List(Of TreeViewNode), node As TreeViewNode)
        Try
            For Each n As TreeViewNode In node.ChildNodes
                If n.IsExpanded Then
                    expNodes.Add(n)
                    getSubNodes(expNodes, n)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Sets UserSelectedKNType to "Element". The next two handlers differ only in the string they
    ''' set.
    ''' </summary>
    Private Sub BarButtonItem_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Dim myResource As Object = Me.FindResource("MyViewModelInstance")

        If myResource IsNot Nothing Then
            Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)

            myViewModel.UserSelectedKNType = "Element"

        End If

    End Sub

    ''' <summary>
    ''' Sets UserSelectedKNType to "Material".
    ''' </summary>
    Private Sub BarButtonItem_ItemClick_1(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Dim myResource As Object = Me.FindResource("MyViewModelInstance")

        If myResource IsNot Nothing Then
            Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)

            myViewModel.UserSelectedKNType = "Material"

        End If

    End Sub

    ''' <summary>
    ''' Sets UserSelectedKNType to "User".
    ''' </summary>
    Private Sub BarButtonItem_ItemClick_2(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Dim myResource As Object = Me.FindResource("MyViewModelInstance")

        If myResource IsNot Nothing Then
            Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)

            myViewModel.UserSelectedKNType = "User"

        End If

    End Sub

    ''' <summary>
    ''' Passes the keynote stored in the clicked TextBlock's Tag to modifyKeynote, with both texts
    ''' run through SharedCode.formatCaseString. The exact Tag type picks the branch, and a Tag of
    ''' any other type does nothing.
    ''' </summary>
    Private Sub TextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim txtBlk As TextBlock = CType(sender, TextBlock)


        If txtBlk.Tag.GetType = GetType(Masterkey2026Revit.NS_SpecData.Keynotes) Then

            Dim knVr As Masterkey2026Revit.NS_SpecData.Keynotes = txtBlk.Tag

            Dim myResource As Object = Me.FindResource("MyViewModelInstance")

            If myResource IsNot Nothing Then
                Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)
                ' A standard keynote is located in the tree by keynoteID_Dortedex before editing.
                Dim varNode As TreeViewNode = findKeynoteNodeinTreeView(knVr.keynoteID_Dortedex, False)


                myViewModel.modifyKeynote(varNode, knVr.keynoteGUID, knVr.keynoteID_Dortedex, SharedCode.formatCaseString(knVr.keynoteText), SharedCode.formatCaseString(knVr.keynoteText2), False, False)

            End If

        ElseIf txtBlk.Tag.GetType = GetType(Masterkey2026Revit.NS_SpecData.Keynotes_Custom) Then


            Dim knVr As Masterkey2026Revit.NS_SpecData.Keynotes_Custom = txtBlk.Tag


            Dim myResource As Object = Me.FindResource("MyViewModelInstance")

            If myResource IsNot Nothing Then
                Dim myViewModel As VM_Main = TryCast(myResource, VM_Main)


                ' Unlike the standard branch, no tree node is looked up: Nothing is passed as the
                ' node and True as the last argument.
                myViewModel.modifyKeynote(Nothing, knVr.keynoteGUID_Custom, knVr.keynoteID_Custom, SharedCode.formatCaseString(knVr.keynoteText_Custom), SharedCode.formatCaseString(knVr.keynoteText2_Custom), False, True)

            End If

        End If
    End Sub


End Class
