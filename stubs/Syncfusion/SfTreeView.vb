' Stands in for Syncfusion WPF tree view (Syncfusion.UI.Xaml.TreeView.SfTreeView) and its event
' arguments: a WPF TreeView that builds TreeViewNodes from ItemsSource and ChildPropertyName,
' shows each node's data with ItemTemplate or DisplayMemberPath, and raises the selection,
' drag, drop, context-menu, node-size and double-tap events from the matching WPF input.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports Syncfusion.UI.Xaml.TreeView.Engine

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.UI.Xaml.TreeView")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.UI.Xaml.TreeView.Engine")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.UI.Xaml.Grid")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/treeview", "Syncfusion.UI.Xaml.TreeView")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/treeview", "Syncfusion.UI.Xaml.TreeView.Engine")>

Namespace Syncfusion.UI.Xaml.TreeView

    Public Enum DropPosition
        None
        DropAbove
        DropBelow
        DropAsChild
    End Enum

    Public Class ItemContextMenuInfo
        Public Property Node As TreeViewNode
    End Class

    Public Class ItemContextMenuOpeningEventArgs
        Inherits CancelEventArgs
        Public Sub New(menuInfo As ItemContextMenuInfo)
            Me.MenuInfo = menuInfo
        End Sub
        Public ReadOnly Property MenuInfo As ItemContextMenuInfo
    End Class

    Public Class ItemSelectionChangingEventArgs
        Inherits EventArgs
        Public Sub New(added As List(Of Object))
            AddedItems = added
        End Sub
        Public ReadOnly Property AddedItems As List(Of Object)
    End Class

    Public Class ItemSelectionChangedEventArgs
        Inherits ItemSelectionChangingEventArgs
        Public Sub New(added As List(Of Object))
            MyBase.New(added)
        End Sub
    End Class

    Public Class TreeViewItemDragStartedEventArgs
        Inherits EventArgs
        Public Sub New(draggingNodes As ObservableCollection(Of TreeViewNode))
            Me.DraggingNodes = draggingNodes
        End Sub
        Public ReadOnly Property DraggingNodes As ObservableCollection(Of TreeViewNode)
    End Class

    Public Class TreeViewItemDroppedEventArgs
        Inherits EventArgs
        Public Sub New(draggingNodes As ObservableCollection(Of TreeViewNode), targetNode As TreeViewNode, dropPosition As DropPosition)
            Me.DraggingNodes = draggingNodes
            Me.TargetNode = targetNode
            Me.DropPosition = dropPosition
        End Sub
        Public ReadOnly Property DraggingNodes As ObservableCollection(Of TreeViewNode)
        Public ReadOnly Property TargetNode As TreeViewNode
        Public ReadOnly Property DropPosition As DropPosition
    End Class

    ''' <summary>Asks the height of a node's row; Handled makes the tree use Height.</summary>
    Public Class QueryNodeSizeEventArgs
        Inherits EventArgs
        Private ReadOnly vTree As SfTreeView
        Friend Sub New(tree As SfTreeView, node As TreeViewNode)
            vTree = tree
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As TreeViewNode
        Public Property Height As Double = Double.NaN
        Public Property Handled As Boolean

        ''' <summary>The height the node's content needs at the tree's width.</summary>
        Public Function GetAutoFitNodeHeight() As Double
            Return vTree.MeasureNodeHeight(Node)
        End Function
    End Class

    Public Class ItemDoubleTappedEventArgs
        Inherits EventArgs
        Public Sub New(node As TreeViewNode)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As TreeViewNode
    End Class

    Public Class SfTreeView
        Inherits System.Windows.Controls.TreeView

        Private Const DragFormat As String = "SfTreeViewNodes"

        Public Shared Shadows ReadOnly ItemsSourceProperty As DependencyProperty =
            DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(SfTreeView),
                New PropertyMetadata(Nothing, Sub(d, e) CType(d, SfTreeView).OnSourceChanged(e)))
        Public Shared Shadows ReadOnly ItemTemplateProperty As DependencyProperty =
            DependencyProperty.Register("ItemTemplate", GetType(DataTemplate), GetType(SfTreeView),
                New PropertyMetadata(Nothing, Sub(d, e) CType(d, SfTreeView).OnNodeTemplateChanged()))
        Public Shared Shadows ReadOnly DisplayMemberPathProperty As DependencyProperty =
            DependencyProperty.Register("DisplayMemberPath", GetType(String), GetType(SfTreeView),
                New PropertyMetadata(Nothing, Sub(d, e) CType(d, SfTreeView).OnNodeTemplateChanged()))

        Private vChildPropertyName As String
        Private vDisplayTemplate As DataTemplate
        Private vDragItem As SfTreeViewItem
        Private vDragStart As Point

        Public Event SelectionChanging As EventHandler(Of ItemSelectionChangingEventArgs)
        Public Event SelectionChanged As EventHandler(Of ItemSelectionChangedEventArgs)
        Public Event ItemContextMenuOpening As EventHandler(Of ItemContextMenuOpeningEventArgs)
        Public Event ItemDragStarted As EventHandler(Of TreeViewItemDragStartedEventArgs)
        Public Event ItemDropped As EventHandler(Of TreeViewItemDroppedEventArgs)
        Public Event QueryNodeSize As EventHandler(Of QueryNodeSizeEventArgs)
        Public Event ItemDoubleTapped As EventHandler(Of ItemDoubleTappedEventArgs)

        Public Sub New()
            MyBase.ItemsSource = Nodes
            AllowDrop = True
        End Sub

        Public ReadOnly Property Nodes As New TreeViewNodeCollection
        Public Property ItemContextMenu As ContextMenu
        Public Property AllowDragging As Boolean
        Public Property IsExpandedPropertyName As String

        Public Shadows Property ItemsSource As IEnumerable
            Get
                Return CType(GetValue(ItemsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        Public Shadows Property ItemTemplate As DataTemplate
            Get
                Return CType(GetValue(ItemTemplateProperty), DataTemplate)
            End Get
            Set(value As DataTemplate)
                SetValue(ItemTemplateProperty, value)
            End Set
        End Property

        Public Shadows Property DisplayMemberPath As String
            Get
                Return CStr(GetValue(DisplayMemberPathProperty))
            End Get
            Set(value As String)
                SetValue(DisplayMemberPathProperty, value)
            End Set
        End Property

        ''' <summary>Name of the data items' property holding their children.</summary>
        Public Property ChildPropertyName As String
            Get
                Return vChildPropertyName
            End Get
            Set(value As String)
                vChildPropertyName = value
                Rebuild()
            End Set
        End Property

        ''' <summary>The data item of the selected node.</summary>
        Public Shadows ReadOnly Property SelectedItem As Object
            Get
                Dim node = TryCast(MyBase.SelectedItem, TreeViewNode)
                Return If(node Is Nothing, Nothing, node.Content)
            End Get
        End Property

        Public Sub ExpandAll()
            SetExpanded(Nodes, True)
        End Sub

        Private Shared Sub SetExpanded(nodes As TreeViewNodeCollection, value As Boolean)
            For Each n In nodes
                n.IsExpanded = value
                SetExpanded(n.ChildNodes, value)
            Next
        End Sub

#Region "Nodes from ItemsSource"
        Private Sub OnSourceChanged(e As DependencyPropertyChangedEventArgs)
            Dim oldSource = TryCast(e.OldValue, INotifyCollectionChanged)
            If oldSource IsNot Nothing Then RemoveHandler oldSource.CollectionChanged, AddressOf Source_CollectionChanged
            Dim newSource = TryCast(e.NewValue, INotifyCollectionChanged)
            If newSource IsNot Nothing Then AddHandler newSource.CollectionChanged, AddressOf Source_CollectionChanged
            Rebuild()
        End Sub

        Private Sub Source_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            Populate(Nothing, Nodes, ItemsSource)
        End Sub

        Private Sub Rebuild()
            For Each n In Nodes
                Detach(n)
            Next
            Nodes.Clear()
            Populate(Nothing, Nodes, ItemsSource)
        End Sub

        ''' <summary>Fills target from source, keeping the nodes whose data item is still there.</summary>
        Private Sub Populate(owner As TreeViewNode, target As TreeViewNodeCollection, source As IEnumerable)
            Dim oldNodes = target.ToList()
            target.Clear()
            If source IsNot Nothing Then
                For Each item In source.Cast(Of Object).ToList()
                    Dim node = oldNodes.FirstOrDefault(Function(n) n.Content Is item)
                    If node Is Nothing Then
                        node = New TreeViewNode(item, owner, If(owner Is Nothing, 0, owner.Level + 1))
                        Attach(node)
                    Else
                        oldNodes.Remove(node)
                    End If
                    target.Add(node)
                Next
            End If
            For Each n In oldNodes
                Detach(n)
            Next
        End Sub

        Private Sub Attach(node As TreeViewNode)
            Dim notifier = TryCast(node.Content, INotifyPropertyChanged)
            If notifier IsNot Nothing Then
                node.ContentHandler = Sub(s, e)
                                          If String.IsNullOrEmpty(e.PropertyName) OrElse e.PropertyName = ChildPropertyName Then LoadChildren(node)
                                      End Sub
                AddHandler notifier.PropertyChanged, node.ContentHandler
            End If
            LoadChildren(node)
        End Sub

        Private Sub LoadChildren(node As TreeViewNode)
            Dim source As IEnumerable = Nothing
            If Not String.IsNullOrEmpty(ChildPropertyName) AndAlso node.Content IsNot Nothing Then
                Dim prop = node.Content.GetType().GetProperty(ChildPropertyName)
                If prop IsNot Nothing Then source = TryCast(prop.GetValue(node.Content), IEnumerable)
            End If
            If source IsNot node.ChildSource Then
                Unwatch(node)
                node.ChildSource = source
                Dim notifier = TryCast(source, INotifyCollectionChanged)
                If notifier IsNot Nothing Then
                    node.ChildHandler = Sub(s, e) Populate(node, node.ChildNodes, node.ChildSource)
                    AddHandler notifier.CollectionChanged, node.ChildHandler
                End If
            End If
            Populate(node, node.ChildNodes, source)
        End Sub

        Private Shared Sub Unwatch(node As TreeViewNode)
            Dim notifier = TryCast(node.ChildSource, INotifyCollectionChanged)
            If notifier IsNot Nothing AndAlso node.ChildHandler IsNot Nothing Then RemoveHandler notifier.CollectionChanged, node.ChildHandler
            node.ChildHandler = Nothing
            node.ChildSource = Nothing
        End Sub

        Private Shared Sub Detach(node As TreeViewNode)
            Dim notifier = TryCast(node.Content, INotifyPropertyChanged)
            If notifier IsNot Nothing AndAlso node.ContentHandler IsNot Nothing Then RemoveHandler notifier.PropertyChanged, node.ContentHandler
            node.ContentHandler = Nothing
            Unwatch(node)
            For Each n In node.ChildNodes
                Detach(n)
            Next
        End Sub
#End Region

#Region "Containers"
        Private Sub OnNodeTemplateChanged()
            vDisplayTemplate = Nothing
            Items.Refresh()
        End Sub

        ''' <summary>ItemTemplate, else a text block showing DisplayMemberPath, else Nothing.</summary>
        Friend Function NodeTemplate() As DataTemplate
            If ItemTemplate IsNot Nothing Then Return ItemTemplate
            If String.IsNullOrEmpty(DisplayMemberPath) Then Return Nothing
            If vDisplayTemplate Is Nothing Then
                Dim text As New FrameworkElementFactory(GetType(TextBlock))
                text.SetBinding(TextBlock.TextProperty, New Binding(DisplayMemberPath))
                vDisplayTemplate = New DataTemplate With {.VisualTree = text}
            End If
            Return vDisplayTemplate
        End Function

        Friend Function MeasureNodeHeight(node As TreeViewNode) As Double
            Dim presenter As New ContentPresenter With {.Content = node.Content, .ContentTemplate = NodeTemplate()}
            ' Each level is indented by one 19-pixel expander column.
            Dim width = ActualWidth - 19 * (node.Level + 1)
            presenter.Measure(New Size(If(width > 0, width, Double.PositiveInfinity), Double.PositiveInfinity))
            Return presenter.DesiredSize.Height
        End Function

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New SfTreeViewItem(Me)
        End Function

        Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
            MyBase.PrepareContainerForItemOverride(element, item)
            PrepareNodeContainer(CType(element, SfTreeViewItem), CType(item, TreeViewNode))
        End Sub

        ''' <summary>Shows the node's data as the row header and its child nodes below it.</summary>
        Friend Sub PrepareNodeContainer(container As SfTreeViewItem, node As TreeViewNode)
            container.Node = node
            Dim header As New ContentPresenter With {.Content = node.Content, .ContentTemplate = NodeTemplate()}
            Dim args As New QueryNodeSizeEventArgs(Me, node)
            RaiseEvent QueryNodeSize(Me, args)
            If args.Handled Then header.Height = args.Height
            container.Header = header
            container.ItemsSource = node.ChildNodes
            container.SetBinding(TreeViewItem.IsExpandedProperty, New Binding(NameOf(TreeViewNode.IsExpanded)) With {.Source = node, .Mode = BindingMode.TwoWay})
        End Sub

        Private Function ContainerAt(source As Object) As SfTreeViewItem
            Dim d = TryCast(source, DependencyObject)
            While d IsNot Nothing AndAlso d IsNot Me AndAlso Not TypeOf d Is SfTreeViewItem
                d = If(TypeOf d Is Visual, VisualTreeHelper.GetParent(d), LogicalTreeHelper.GetParent(d))
            End While
            Return TryCast(d, SfTreeViewItem)
        End Function
#End Region

#Region "Events from WPF input"
        Protected Overrides Sub OnSelectedItemChanged(e As RoutedPropertyChangedEventArgs(Of Object))
            MyBase.OnSelectedItemChanged(e)
            Dim newNode = TryCast(e.NewValue, TreeViewNode)
            ' A selection cleared because its node was removed is not a user's selection.
            If newNode Is Nothing Then Return
            Dim added As New List(Of Object) From {newNode.Content}
            RaiseEvent SelectionChanging(Me, New ItemSelectionChangingEventArgs(added))
            RaiseEvent SelectionChanged(Me, New ItemSelectionChangedEventArgs(added))
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim container = ContainerAt(e.OriginalSource)
            If container IsNot Nothing Then RaiseEvent ItemDoubleTapped(Me, New ItemDoubleTappedEventArgs(container.Node))
        End Sub

        Protected Overrides Sub OnMouseRightButtonUp(e As MouseButtonEventArgs)
            Dim container = ContainerAt(e.OriginalSource)
            If container IsNot Nothing AndAlso ItemContextMenu IsNot Nothing Then
                Dim info As New ItemContextMenuInfo With {.Node = container.Node}
                Dim args As New ItemContextMenuOpeningEventArgs(info)
                RaiseEvent ItemContextMenuOpening(Me, args)
                If Not args.Cancel Then
                    ItemContextMenu.DataContext = info
                    ItemContextMenu.PlacementTarget = container
                    ItemContextMenu.IsOpen = True
                End If
                e.Handled = True
            End If
            MyBase.OnMouseRightButtonUp(e)
        End Sub

        Protected Overrides Sub OnPreviewMouseLeftButtonDown(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseLeftButtonDown(e)
            vDragItem = ContainerAt(e.OriginalSource)
            vDragStart = e.GetPosition(Me)
        End Sub

        Protected Overrides Sub OnPreviewMouseMove(e As MouseEventArgs)
            MyBase.OnPreviewMouseMove(e)
            If vDragItem Is Nothing OrElse e.LeftButton <> MouseButtonState.Pressed Then Return
            Dim moved = e.GetPosition(Me) - vDragStart
            If Math.Abs(moved.X) < SystemParameters.MinimumHorizontalDragDistance AndAlso
               Math.Abs(moved.Y) < SystemParameters.MinimumVerticalDragDistance Then Return
            Dim source = vDragItem
            vDragItem = Nothing
            Dim nodes As New ObservableCollection(Of TreeViewNode) From {source.Node}
            RaiseEvent ItemDragStarted(Me, New TreeViewItemDragStartedEventArgs(nodes))
            DragDrop.DoDragDrop(source, New DataObject(DragFormat, nodes), DragDropEffects.Move Or DragDropEffects.Copy)
        End Sub

        Protected Overrides Sub OnDrop(e As DragEventArgs)
            MyBase.OnDrop(e)
            Dim nodes = TryCast(e.Data.GetData(DragFormat), ObservableCollection(Of TreeViewNode))
            If nodes Is Nothing Then Return
            Dim target = ContainerAt(e.OriginalSource)
            Dim position = DropPosition.None
            If target IsNot Nothing Then
                Dim header = CType(target.Header, FrameworkElement)
                Dim y = e.GetPosition(header).Y
                position = If(y < header.ActualHeight / 4, DropPosition.DropAbove,
                              If(y > header.ActualHeight * 3 / 4, DropPosition.DropBelow, DropPosition.DropAsChild))
            End If
            RaiseEvent ItemDropped(Me, New TreeViewItemDroppedEventArgs(nodes, If(target Is Nothing, Nothing, target.Node), position))
            e.Handled = True
        End Sub
#End Region
    End Class

    ''' <summary>The row of one node; its child rows are prepared by the same tree.</summary>
    Friend Class SfTreeViewItem
        Inherits TreeViewItem

        Private ReadOnly vTree As SfTreeView
        Friend Node As TreeViewNode

        Friend Sub New(tree As SfTreeView)
            vTree = tree
        End Sub

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New SfTreeViewItem(vTree)
        End Function

        Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
            MyBase.PrepareContainerForItemOverride(element, item)
            vTree.PrepareNodeContainer(CType(element, SfTreeViewItem), CType(item, TreeViewNode))
        End Sub
    End Class

End Namespace
