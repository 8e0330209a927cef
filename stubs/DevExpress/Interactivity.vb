' Stands in for DevExpress MVVM interactivity (DevExpress.Mvvm.UI.Interactivity): behaviours and
' the per-element behaviour collection whose Add attaches the behaviour to the element.
Imports System.Collections.ObjectModel
Imports System.Windows

Namespace DevExpress.Mvvm.UI.Interactivity

    Public MustInherit Class Behavior
        Public Property AssociatedObject As DependencyObject

        Friend Sub Attach(obj As DependencyObject)
            AssociatedObject = obj
            OnAttached()
        End Sub

        Protected Overridable Sub OnAttached()
        End Sub
    End Class

    Public Class BehaviorCollection
        Inherits Collection(Of Behavior)

        Private ReadOnly vOwner As DependencyObject

        Friend Sub New(owner As DependencyObject)
            vOwner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Behavior)
            MyBase.InsertItem(index, item)
            item.Attach(vOwner)
        End Sub
    End Class

    Public NotInheritable Class Interaction
        Private Shared ReadOnly BehaviorsProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Behaviors", GetType(BehaviorCollection), GetType(Interaction))

        Public Shared Function GetBehaviors(element As DependencyObject) As BehaviorCollection
            Dim behaviors = CType(element.GetValue(BehaviorsProperty), BehaviorCollection)
            If behaviors Is Nothing Then
                behaviors = New BehaviorCollection(element)
                element.SetValue(BehaviorsProperty, behaviors)
            End If
            Return behaviors
        End Function
    End Class

End Namespace
