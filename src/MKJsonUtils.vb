' Persists and restores tree expansion state per spec. ExportSnapFile writes the whole SharedVM
' node tree as indented JSON, and the read methods parse that file back and flatten its expanded
' nodes into ExpandedNode records. RefreshTreeViewExpandData reapplies that expansion to a view
' model by matching Number at any depth, while GetTreeViewExpandData just returns the list.
' ExportSignalRMsgFile separately logs each SignalR message as its own timestamped file.
Imports System.IO
Imports System.IO.Pipes
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Reads and writes per-spec cache files under LocalApplicationData\Dortedex\MK3\Cache.
''' </summary>
Public Class MKJsonUtils
    Public Sub ExportSnapFile(specGUID As String)
        ' Overwrites any earlier snapshot for the spec. The Cache folder must already exist, and
        ' errors here reach the caller.
        Using sw As New StreamWriter(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Cache\" & specGUID & ".snap", False)
            sw.Write(JsonConvert.SerializeObject(SharedVM.MkNodeInfo_SpecDetail, Formatting.Indented))
            sw.Close()
        End Using
    End Sub
    Public Sub ExportSignalRMsgFile(retMsg As SignalRMsg)
        Try
            If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Cache\Msg\" & retMsg.SpecGUID) Then
                Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Cache\Msg\" & retMsg.SpecGUID)
            End If
            ' The timestamp goes down to the millisecond, so each message gets its own file name;
            ' failures are ignored, so logging never interrupts the caller.
            Using sw As New StreamWriter(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Cache\Msg\" & retMsg.SpecGUID & "\" & Date.Now.ToString("yyyyMMdd_HHmmss_fff") & ".msg", False)
                sw.Write(JsonConvert.SerializeObject(retMsg, Formatting.Indented))
                sw.Close()
            End Using
        Catch ex As Exception

        End Try
    End Sub
    Public Sub RefreshTreeViewExpandData(specGUID As String, vm As VM_Main)
        Dim jsonString As String
        Dim jsonObject As JArray
        ' A missing or unreadable snapshot leaves the view model untouched, or partly updated,
        ' without raising any error.
        Try
            ' Load the JSON file
            Using reader = New StreamReader(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Cache\" & specGUID & ".snap")
                jsonString = reader.ReadToEnd()
            End Using
            jsonObject = JArray.Parse(jsonString)

            ' Filter for expanded nodes with simplified structure, including nested nodes
            Dim filteredExpandedNodes = FilterExpandedNodes(jsonObject)

            ' Matching is by Number only, and the flat list covers all depths, so a node is
            ' expanded if any snapshot node at any level had the same Number. Nodes are only ever
            ' set expanded, never collapsed.
            For Each nodeD In vm.MkNodeInfo_SpecDetail
                For Each node In filteredExpandedNodes
                    If node.Number = nodeD.Number Then
                        Try
                            nodeD.IsExpanded = True
                        Catch ex As Exception

                        End Try
                        Exit For
                    End If
                Next
                If nodeD.SubNodes IsNot Nothing Then
                    reExpandNodes(filteredExpandedNodes, nodeD.SubNodes)
                End If

            Next


        Catch ex As Exception

        End Try
    End Sub
    Public Function GetTreeViewExpandData(specGUID As String) As List(Of ExpandedNode)
        Try
            Dim jsonString As String = ""
            ' Load the JSON file
            Using reader = New StreamReader(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Cache\" & specGUID & ".snap")
                jsonString = reader.ReadToEnd()
            End Using

            Dim jsonObject As JArray

            jsonObject = JArray.Parse(jsonString)

            ' Filter for expanded nodes with simplified structure, including nested nodes
            Dim filteredExpandedNodes = FilterExpandedNodes(jsonObject)

            Return filteredExpandedNodes


        Catch ex As Exception
            ' Nothing, not an empty list, signals failure; an empty list means the snapshot had no
            ' expanded nodes.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Applies the same matching as the top-level loop in RefreshTreeViewExpandData, depth-first,
    ''' to each nested collection.
    ''' </summary>
    Private Sub reExpandNodes(expandedNodes As List(Of ExpandedNode), node As System.Collections.ObjectModel.ObservableCollection(Of NodeData_SpecDetail))
        For Each nodeC In node
            For Each nodeD In expandedNodes
                If nodeD.Number = nodeC.Number Then
                    nodeC.IsExpanded = True
                    Exit For
                End If
            Next
            If nodeC.SubNodes IsNot Nothing Then
                reExpandNodes(expandedNodes, nodeC.SubNodes)
            End If

        Next

    End Sub
    Private Function FilterExpandedNodes(nodes As JArray) As List(Of ExpandedNode)
        Dim expandedNodes As New List(Of ExpandedNode)()
        For Each node As JObject In nodes
            If node("IsExpanded").Value(Of Boolean)() Then
                Dim expandedNode As New ExpandedNode() With {
                .Number = node("Number").ToString(),
                .Title = node("Title").ToString()
            }
                expandedNodes.Add(expandedNode)
                ' Recursively check subnodes if they exist and are expanded
                Dim subNodes As JArray = node("SubNodes")
                ' Only children of expanded nodes are visited, so an expanded child under a
                ' collapsed parent is dropped. If A and its child B are both expanded, the result
                ' is [A, B]; if A is collapsed, the result is [] whatever B's state.
                If subNodes IsNot Nothing AndAlso subNodes.HasValues Then
                    expandedNodes.AddRange(FilterExpandedNodes(subNodes))
                End If
            End If
        Next
        Return expandedNodes
    End Function

End Class
