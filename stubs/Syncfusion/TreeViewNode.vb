' Stands in for the Syncfusion WPF tree view engine (Syncfusion.UI.Xaml.TreeView.Engine): a node
' of SfTreeView, holding its data item, parent node, expanded state and child nodes.
Imports System.Collections.ObjectModel

Namespace Syncfusion.UI.Xaml.TreeView.Engine

    Public Class TreeViewNode
        Public ReadOnly Property Content As Object
        Public ReadOnly Property ParentNode As TreeViewNode
        Public ReadOnly Property ChildNodes As New ObservableCollection(Of TreeViewNode)
        Public Property IsExpanded As Boolean
    End Class

End Namespace
