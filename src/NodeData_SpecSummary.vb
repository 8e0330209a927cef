Imports System.Collections.ObjectModel

''' <summary>
''' One row of the specification list tree: level 0 root, 1 status group, 2 project, 3 specification
''' (only level 3 carries MkData). ParentNode is the parent's Id.
''' </summary>
Public Class NodeData_SpecSummary
    Public Property Id As String
    Public Property Title As String
    Public Property ParentNode As String
    Public Property Level As Integer
    Public Property MkData As NS_SpecSummary.SpecData
    Public Property SubNodes As ObservableCollection(Of NodeData_SpecSummary)
End Class
