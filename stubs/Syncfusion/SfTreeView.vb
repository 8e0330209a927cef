' Stands in for Syncfusion WPF tree view (Syncfusion.UI.Xaml.TreeView.SfTreeView) and its event
' arguments: the properties the add-in sets (ItemsSource bindable), its nodes, ExpandAll, and the
' events the add-in handles, declared only: the nodes and events come from the real control in
' Revit (WPF does not run here).
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Syncfusion.UI.Xaml.TreeView.Engine

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.UI.Xaml.TreeView")>

Namespace Syncfusion.UI.Xaml.TreeView

    Public Class ItemContextMenuInfo
        Public Property Node As TreeViewNode
    End Class

    Public Class ItemContextMenuOpeningEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property MenuInfo As ItemContextMenuInfo
    End Class

    Public Class ItemSelectionChangingEventArgs
        Inherits EventArgs
    End Class

    Public Class ItemSelectionChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property AddedItems As List(Of Object)
    End Class

    Public Class TreeViewItemDragStartedEventArgs
        Inherits EventArgs
        Public ReadOnly Property DraggingNodes As ObservableCollection(Of TreeViewNode)
    End Class

    Public Class TreeViewItemDroppedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>Asks the height of a node's row; Handled makes the tree use Height.</summary>
    Public Class QueryNodeSizeEventArgs
        Inherits EventArgs
        Public Property Height As Double = Double.NaN
        Public Property Handled As Boolean

        ''' <summary>No layout is measured here: Height as it stands (NaN, WPF's auto, until set).</summary>
        Public Function GetAutoFitNodeHeight() As Double
            Return Height
        End Function
    End Class

    Public Class ItemDoubleTappedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Node As TreeViewNode
    End Class

    Public Class SfTreeView
        Inherits Control

        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty =
            DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(SfTreeView))

        Public Event SelectionChanging As EventHandler(Of ItemSelectionChangingEventArgs)
        Public Event SelectionChanged As EventHandler(Of ItemSelectionChangedEventArgs)
        Public Event ItemContextMenuOpening As EventHandler(Of ItemContextMenuOpeningEventArgs)
        Public Event ItemDragStarted As EventHandler(Of TreeViewItemDragStartedEventArgs)
        Public Event ItemDropped As EventHandler(Of TreeViewItemDroppedEventArgs)
        Public Event QueryNodeSize As EventHandler(Of QueryNodeSizeEventArgs)
        Public Event ItemDoubleTapped As EventHandler(Of ItemDoubleTappedEventArgs)

        Public ReadOnly Property Nodes As New ObservableCollection(Of TreeViewNode)
        Public Property ItemContextMenu As ContextMenu
        Public Property AllowDragging As Boolean
        Public Property IsExpandedPropertyName As String
        Public Property ItemTemplate As DataTemplate
        Public Property DisplayMemberPath As String
        ''' <summary>Name of the data items' property holding their children.</summary>
        Public Property ChildPropertyName As String
        ''' <summary>The data item of the selected node.</summary>
        Public Property SelectedItem As Object

        Public Property ItemsSource As IEnumerable
            Get
                Return CType(GetValue(ItemsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        Public Sub ExpandAll()
            Expand(Nodes)
        End Sub

        Private Shared Sub Expand(nodes As IEnumerable(Of TreeViewNode))
            For Each n In nodes
                n.IsExpanded = True
                Expand(n.ChildNodes)
            Next
        End Sub
    End Class

End Namespace
