' Stands in for DevExpress WPF Editors (DevExpress.Xpf.Editors): a text editor with a bindable
' EditValue, a combo box editor, a progress bar editor and the token behaviour, with their
' EditValueChanged and TokensChanged events (declared only).
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Mvvm.UI.Interactivity

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors")>

Namespace DevExpress.Xpf.Editors

    Public Class EditValueChangedEventArgs
        Inherits RoutedEventArgs
        Public ReadOnly Property NewValue As Object
    End Class

    Public Delegate Sub EditValueChangedEventHandler(sender As Object, e As EditValueChangedEventArgs)

    Public Class TextEdit
        Inherits TextBox

        Public Shared ReadOnly EditValueProperty As DependencyProperty =
            DependencyProperty.Register("EditValue", GetType(Object), GetType(TextEdit))

        ''' <summary>
        ''' Never raised in this stub, and EditValue is kept apart from Text, unlike DevExpress,
        ''' whose TextEdit keeps them in step and raises EditValueChanged on each change.
        ''' </summary>
        Public Event EditValueChanged As EditValueChangedEventHandler

        Public Property EditValue As Object
            Get
                Return GetValue(EditValueProperty)
            End Get
            Set(value As Object)
                SetValue(EditValueProperty, value)
            End Set
        End Property
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox

        Public Event EditValueChanged As EditValueChangedEventHandler
    End Class

    Public Class ProgressBarEdit
        Inherits ProgressBar
    End Class

    Public Class TokensChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property AddedTokens As List(Of Object)
        Public ReadOnly Property RemovedTokens As List(Of Object)
    End Class

    Public Delegate Sub TokensChangedEventHandler(sender As Object, e As TokensChangedEventArgs)

    Public Class TokenEditorBehavior
        Inherits Behavior

        Public Event TokensChanged As TokensChangedEventHandler
    End Class

End Namespace
