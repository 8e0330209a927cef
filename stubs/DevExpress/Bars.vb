' Stands in for DevExpress WPF Bars (DevExpress.Xpf.Bars): a main menu bar holding bar buttons,
' split buttons holding a popup menu, and the ItemClick event of bar items (declared only).
Imports System.Windows
Imports System.Windows.Controls

Namespace DevExpress.Xpf.Bars

    Public Class ItemClickEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public MustInherit Class BarItem
        Inherits Button

        Public Event ItemClick As ItemClickEventHandler
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarSplitButtonItem
        Inherits BarButtonItem

        Public Property PopupControl As PopupMenu
    End Class

    ''' <summary>A menu bar; its Items hold the bar items.</summary>
    Public Class MainMenuControl
        Inherits ToolBar
    End Class

    ''' <summary>A popup menu; its Items hold the bar items.</summary>
    Public Class PopupMenu
        Inherits ContextMenu
    End Class

End Namespace
