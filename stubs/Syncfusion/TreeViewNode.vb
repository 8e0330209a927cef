' Stands in for the Syncfusion WPF tree view engine (Syncfusion.UI.Xaml.TreeView.Engine): the
' nodes SfTreeView builds from its ItemsSource, each holding its data item, parent, level,
' expanded state and child nodes.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Syncfusion.UI.Xaml.TreeView.Engine

    Public Class TreeViewNode
        Implements INotifyPropertyChanged

        Private vIsExpanded As Boolean

        ' Set by the owning tree: the watched child collection and the handlers it hooked.
        Friend ChildSource As IEnumerable
        Friend ChildHandler As NotifyCollectionChangedEventHandler
        Friend ContentHandler As PropertyChangedEventHandler

        Friend Sub New(content As Object, parentNode As TreeViewNode, level As Integer)
            Me.Content = content
            Me.ParentNode = parentNode
            Me.Level = level
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public ReadOnly Property Content As Object
        Public ReadOnly Property ParentNode As TreeViewNode
        Public ReadOnly Property Level As Integer
        Public ReadOnly Property ChildNodes As New TreeViewNodeCollection

        Public Property IsExpanded As Boolean
            Get
                Return vIsExpanded
            End Get
            Set(value As Boolean)
                If vIsExpanded <> value Then
                    vIsExpanded = value
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsExpanded)))
                End If
            End Set
        End Property
    End Class

    Public Class TreeViewNodeCollection
        Inherits ObservableCollection(Of TreeViewNode)
    End Class

End Namespace
