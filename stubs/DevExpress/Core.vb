' Stands in for DevExpress WPF Core (DevExpress.Xpf.Core): the tab control with its old/new
' selection event, tab items, and the theme registry and theme-name calls the add-in makes.
Imports System.Windows
Imports System.Windows.Controls

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/core", "DevExpress.Xpf.Core")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/bars", "DevExpress.Xpf.Bars")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors")>

Namespace DevExpress.Xpf.Core

    Public Class TabControlSelectionChangedEventArgs
        Inherits EventArgs
        Public Sub New(oldIndex As Integer, newIndex As Integer, oldItem As Object, newItem As Object)
            OldSelectedIndex = oldIndex
            NewSelectedIndex = newIndex
            OldSelectedItem = oldItem
            NewSelectedItem = newItem
        End Sub
        Public ReadOnly Property OldSelectedIndex As Integer
        Public ReadOnly Property NewSelectedIndex As Integer
        Public ReadOnly Property OldSelectedItem As Object
        Public ReadOnly Property NewSelectedItem As Object
    End Class

    Public Delegate Sub TabControlSelectionChangedEventHandler(sender As Object, e As TabControlSelectionChangedEventArgs)

    ''' <summary>A TabControl whose SelectionChanged carries the old and new index and item.</summary>
    Public Class DXTabControl
        Inherits TabControl

        Private vLastIndex As Integer = -1
        Private vLastItem As Object

        Public Shadows Event SelectionChanged As TabControlSelectionChangedEventHandler

        Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
            MyBase.OnSelectionChanged(e)
            Dim args As New TabControlSelectionChangedEventArgs(vLastIndex, SelectedIndex, vLastItem, SelectedItem)
            vLastIndex = SelectedIndex
            vLastItem = SelectedItem
            RaiseEvent SelectionChanged(Me, args)
        End Sub
    End Class

    Public Class DXTabItem
        Inherits TabItem
    End Class

    ''' <summary>A named theme; registered themes can be found again by name.</summary>
    Public Class Theme
        Private Shared ReadOnly vThemes As New List(Of Theme)

        Public Sub New(name As String, fullName As String, category As String)
            Me.Name = name
            Me.FullName = fullName
            Me.Category = category
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Category As String
        Public Property AssemblyName As String

        Public Shared Function FindTheme(name As String) As Theme
            SyncLock vThemes
                Return vThemes.FirstOrDefault(Function(t) t.Name = name)
            End SyncLock
        End Function

        Public Shared Sub RegisterTheme(theme As Theme)
            SyncLock vThemes
                vThemes.Add(theme)
            End SyncLock
        End Sub
    End Class

    ''' <summary>Holds the theme name given to an element.</summary>
    Public NotInheritable Class ThemeManager
        Public Shared ReadOnly ThemeNameProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ThemeName", GetType(String), GetType(ThemeManager),
                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))

        Public Shared Sub SetThemeName(element As DependencyObject, value As String)
            element.SetValue(ThemeNameProperty, value)
        End Sub
    End Class

    ''' <summary>Holds the application-wide theme name.</summary>
    Public NotInheritable Class ApplicationThemeHelper
        Public Shared Property ApplicationThemeName As String
    End Class

End Namespace
