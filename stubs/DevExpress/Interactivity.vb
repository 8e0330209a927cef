' Stands in for DevExpress MVVM interactivity (DevExpress.Mvvm.UI.Interactivity): behaviours and
' the per-element behaviour collection the add-in adds them to.
Imports System.Collections.ObjectModel
Imports System.Windows

Namespace DevExpress.Mvvm.UI.Interactivity

    Public MustInherit Class Behavior
    End Class

    ''' <summary>
    ''' Adding a behaviour here never attaches it to the element, unlike DevExpress.
    ''' </summary>
    Public Class BehaviorCollection
        Inherits Collection(Of Behavior)
    End Class

    Public NotInheritable Class Interaction
        Private Shared ReadOnly BehaviorsProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Behaviors", GetType(BehaviorCollection), GetType(Interaction))

        Public Shared Function GetBehaviors(element As DependencyObject) As BehaviorCollection
            Dim behaviors = CType(element.GetValue(BehaviorsProperty), BehaviorCollection)
            If behaviors Is Nothing Then
                behaviors = New BehaviorCollection()
                element.SetValue(BehaviorsProperty, behaviors)
            End If
            Return behaviors
        End Function
    End Class

End Namespace
