' Stands in for DevExpress WPF Bars (DevExpress.Xpf.Bars): a main menu bar holding bar buttons,
' split buttons with a popup menu, and the ItemClick event those buttons raise when clicked.
Imports System.Windows
Imports System.Windows.Controls

Namespace DevExpress.Xpf.Bars

    Public Class ItemClickEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    ''' <summary>A button that raises ItemClick when clicked.</summary>
    Public MustInherit Class BarItem
        Inherits Button

        Public Event ItemClick As ItemClickEventHandler

        Protected Overrides Sub OnClick()
            MyBase.OnClick()
            PerformClick()
        End Sub

        Protected Friend Overridable Sub PerformClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs())
        End Sub

        Protected ReadOnly Property HasItemClickHandlers As Boolean
            Get
                Return ItemClickEvent IsNot Nothing
            End Get
        End Property
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>
    ''' A button with a popup menu. A click raises ItemClick; without an ItemClick handler it
    ''' opens the menu instead. The menu also opens on right-click.
    ''' </summary>
    Public Class BarSplitButtonItem
        Inherits BarButtonItem

        Private vPopupControl As PopupMenu

        Public Property PopupControl As PopupMenu
            Get
                Return vPopupControl
            End Get
            Set(value As PopupMenu)
                vPopupControl = value
                ContextMenu = value
            End Set
        End Property

        Protected Friend Overrides Sub PerformClick()
            If HasItemClickHandlers OrElse vPopupControl Is Nothing Then
                MyBase.PerformClick()
            Else
                vPopupControl.PlacementTarget = Me
                vPopupControl.Placement = Primitives.PlacementMode.Bottom
                vPopupControl.IsOpen = True
            End If
        End Sub
    End Class

    ''' <summary>A menu bar; its Items hold the bar items.</summary>
    Public Class MainMenuControl
        Inherits ToolBar
    End Class

    ''' <summary>
    ''' A popup menu; each bar item in Items is shown as a menu entry whose click raises the bar
    ''' item's ItemClick.
    ''' </summary>
    Public Class PopupMenu
        Inherits ContextMenu

        Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
            MyBase.PrepareContainerForItemOverride(element, item)
            Dim barItem = TryCast(item, BarItem)
            Dim entry = TryCast(element, MenuItem)
            If barItem IsNot Nothing AndAlso entry IsNot Nothing AndAlso entry IsNot item Then
                entry.Header = barItem.Content
                AddHandler entry.Click, Sub(s, e) barItem.PerformClick()
            End If
        End Sub
    End Class

End Namespace
