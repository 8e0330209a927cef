' Stands in for DevExpress WPF Editors (DevExpress.Xpf.Editors): editors holding an EditValue
' that raise EditValueChanged, a combo box editor taking comma-separated tokens, and the token
' behaviour that raises TokensChanged with the added and removed tokens.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Mvvm.UI.Interactivity

Namespace DevExpress.Xpf.Editors

    Public Class EditValueChangedEventArgs
        Inherits RoutedEventArgs
        Public Sub New(oldValue As Object, newValue As Object)
            Me.OldValue = oldValue
            Me.NewValue = newValue
        End Sub
        Public ReadOnly Property OldValue As Object
        Public ReadOnly Property NewValue As Object
    End Class

    Public Delegate Sub EditValueChangedEventHandler(sender As Object, e As EditValueChangedEventArgs)

    ''' <summary>
    ''' A text box whose EditValue follows its Text (and the other way round).
    ''' </summary>
    Public Class TextEdit
        Inherits TextBox

        Public Shared ReadOnly EditValueProperty As DependencyProperty =
            DependencyProperty.Register("EditValue", GetType(Object), GetType(TextEdit),
                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    Sub(d, e) CType(d, TextEdit).OnEditValueChanged(e)))

        Public Event EditValueChanged As EditValueChangedEventHandler

        Public Property EditValue As Object
            Get
                Return GetValue(EditValueProperty)
            End Get
            Set(value As Object)
                SetValue(EditValueProperty, value)
            End Set
        End Property

        Private Sub OnEditValueChanged(e As DependencyPropertyChangedEventArgs)
            Dim txt = If(e.NewValue Is Nothing, "", e.NewValue.ToString())
            If Text <> txt Then Text = txt
            RaiseEvent EditValueChanged(Me, New EditValueChangedEventArgs(e.OldValue, e.NewValue))
        End Sub

        ' The text box takes left presses for itself; this MouseDown reports every press.
        Public Shadows Event MouseDown As MouseButtonEventHandler

        Protected Overrides Sub OnPreviewMouseDown(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseDown(e)
            RaiseEvent MouseDown(Me, e)
        End Sub

        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            If EditValue Is Nothing OrElse EditValue.ToString() <> Text Then EditValue = Text
        End Sub
    End Class

    ''' <summary>
    ''' An editable combo box in token mode: the typed text, split at commas, becomes the list of
    ''' tokens held in EditValue when Enter is pressed or the editor loses focus (Nothing when the
    ''' text is empty).
    ''' </summary>
    Public Class ComboBoxEdit
        Inherits ComboBox

        Public Shared ReadOnly EditValueProperty As DependencyProperty =
            DependencyProperty.Register("EditValue", GetType(Object), GetType(ComboBoxEdit),
                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    Sub(d, e) CType(d, ComboBoxEdit).OnEditValueChanged(e)))

        Public Event EditValueChanged As EditValueChangedEventHandler

        Public Sub New()
            IsEditable = True
        End Sub

        Public Property EditValue As Object
            Get
                Return GetValue(EditValueProperty)
            End Get
            Set(value As Object)
                SetValue(EditValueProperty, value)
            End Set
        End Property

        Private Sub OnEditValueChanged(e As DependencyPropertyChangedEventArgs)
            Dim tokens = TryCast(e.NewValue, IEnumerable(Of Object))
            Text = If(tokens Is Nothing, If(e.NewValue Is Nothing, "", e.NewValue.ToString()), String.Join(", ", tokens))
            RaiseEvent EditValueChanged(Me, New EditValueChangedEventArgs(e.OldValue, e.NewValue))
        End Sub

        Private Sub CommitText()
            Dim tokens As List(Of Object) = Text.Split(","c).Select(Function(t) t.Trim()).Where(Function(t) t <> "").Cast(Of Object).ToList()
            Dim current = TryCast(EditValue, IEnumerable(Of Object))
            If tokens.Count = 0 Then
                If EditValue IsNot Nothing Then EditValue = Nothing
            ElseIf current Is Nothing OrElse Not current.SequenceEqual(tokens) Then
                EditValue = tokens
            End If
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
            MyBase.OnPreviewKeyDown(e)
            If e.Key = Key.Enter Then CommitText()
        End Sub

        Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
            MyBase.OnLostKeyboardFocus(e)
            CommitText()
        End Sub
    End Class

    Public Class ProgressBarEdit
        Inherits ProgressBar
    End Class

    Public Class TokensChangedEventArgs
        Inherits EventArgs
        Public Sub New(added As List(Of Object), removed As List(Of Object))
            AddedTokens = added
            RemovedTokens = removed
        End Sub
        Public ReadOnly Property AddedTokens As List(Of Object)
        Public ReadOnly Property RemovedTokens As List(Of Object)
    End Class

    Public Delegate Sub TokensChangedEventHandler(sender As Object, e As TokensChangedEventArgs)

    ''' <summary>
    ''' Attached to a ComboBoxEdit: when its EditValue (a list of tokens) changes, raises
    ''' TokensChanged with the tokens added and removed.
    ''' </summary>
    Public Class TokenEditorBehavior
        Inherits Behavior

        Public Event TokensChanged As TokensChangedEventHandler

        Protected Overrides Sub OnAttached()
            Dim editor = TryCast(AssociatedObject, ComboBoxEdit)
            If editor IsNot Nothing Then AddHandler editor.EditValueChanged, AddressOf Editor_EditValueChanged
        End Sub

        Private Sub Editor_EditValueChanged(sender As Object, e As EditValueChangedEventArgs)
            Dim oldTokens = Tokens(e.OldValue)
            Dim newTokens = Tokens(e.NewValue)
            Dim added = newTokens.Where(Function(t) Not oldTokens.Contains(t)).ToList()
            Dim removed = oldTokens.Where(Function(t) Not newTokens.Contains(t)).ToList()
            If added.Count > 0 OrElse removed.Count > 0 Then RaiseEvent TokensChanged(Me, New TokensChangedEventArgs(added, removed))
        End Sub

        Private Shared Function Tokens(value As Object) As List(Of Object)
            If value Is Nothing Then Return New List(Of Object)
            If TypeOf value Is String Then Return New List(Of Object) From {value}
            Dim list = TryCast(value, System.Collections.IEnumerable)
            Return If(list Is Nothing, New List(Of Object) From {value}, list.Cast(Of Object).ToList())
        End Function
    End Class

End Namespace
