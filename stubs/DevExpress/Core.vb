' Stands in for DevExpress WPF Core (DevExpress.Xpf.Core): the tab control with its old/new
' selection event (declared only), tab items, and the theme registry and theme-name calls the
' add-in makes.
Imports System.Windows
Imports System.Windows.Controls

Namespace DevExpress.Xpf.Core

    Public Class TabControlSelectionChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property OldSelectedIndex As Integer
        Public ReadOnly Property NewSelectedIndex As Integer
        Public ReadOnly Property OldSelectedItem As Object
        Public ReadOnly Property NewSelectedItem As Object
    End Class

    Public Delegate Sub TabControlSelectionChangedEventHandler(sender As Object, e As TabControlSelectionChangedEventArgs)

    ''' <summary>A TabControl whose SelectionChanged carries the old and new index and item.</summary>
    Public Class DXTabControl
        Inherits TabControl

        Public Shadows Event SelectionChanged As TabControlSelectionChangedEventHandler
    End Class

    Public Class DXTabItem
        Inherits TabItem
    End Class

    ''' <summary>A named theme; registered themes can be found again by name.</summary>
    Public Class Theme
        Private Shared ReadOnly vThemes As New List(Of Theme)

        Public Sub New(name As String, fullName As String, category As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public Property AssemblyName As String

        Public Shared Function FindTheme(name As String) As Theme
            Return vThemes.FirstOrDefault(Function(t) t.Name = name)
        End Function

        Public Shared Sub RegisterTheme(theme As Theme)
            vThemes.Add(theme)
        End Sub
    End Class

    ''' <summary>Holds the theme name given to an element.</summary>
    Public NotInheritable Class ThemeManager
        Private Shared ReadOnly ThemeNameProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ThemeName", GetType(String), GetType(ThemeManager))

        Public Shared Sub SetThemeName(element As DependencyObject, value As String)
            element.SetValue(ThemeNameProperty, value)
        End Sub
    End Class

    ''' <summary>Holds the application-wide theme name.</summary>
    Public NotInheritable Class ApplicationThemeHelper
        Public Shared Property ApplicationThemeName As String
    End Class

End Namespace
