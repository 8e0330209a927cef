' Stands in for Revit's API (Autodesk.Revit.UI.Events): arguments of the UI events.
Imports Autodesk.Revit.DB

Namespace Autodesk.Revit.UI.Events

    Public Class IdlingEventArgs
        Inherits EventArgs
        Friend Sub New()
        End Sub
    End Class

    ''' An add-in answers the dialog by OverrideResult; otherwise Revit shows it to the user.
    Public Class DialogBoxShowingEventArgs
        Inherits EventArgs
        Private vDialogId As String
        Friend OverriddenResult As Integer
        Friend Sub New(dialogId As String)
            vDialogId = dialogId
        End Sub
        Public ReadOnly Property DialogId As String
            Get
                Return vDialogId
            End Get
        End Property
        ''' <summary>
        ''' Always True here; Revit reports whether the object is still valid.
        ''' </summary>
        Public ReadOnly Property IsValidObject As Boolean
            Get
                Return True
            End Get
        End Property
        Public Function OverrideResult(resultCode As Integer) As Boolean
            OverriddenResult = resultCode
            Return True
        End Function
    End Class

    Public Class ViewActivatedEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Nothing sets these, so both properties stay Nothing here, unlike Revit, which supplies
        ''' the document and the prior view.
        ''' </summary>
        Private vDocument As Document
        Private vPrevious As View
        Public ReadOnly Property Document As Document
            Get
                Return vDocument
            End Get
        End Property
        Public ReadOnly Property PreviousActiveView As View
            Get
                Return vPrevious
            End Get
        End Property
    End Class

    Public Class ThemeChangedEventArgs
        Inherits EventArgs
        Friend Sub New()
        End Sub
    End Class

    Public Class CommandEventArgs
        Inherits EventArgs
        Private vDocument As Document
        Public ReadOnly Property ActiveDocument As Document
            Get
                Return vDocument
            End Get
        End Property
    End Class

    Public Class BeforeExecutedEventArgs
        Inherits CommandEventArgs
        Public Property Cancel As Boolean
    End Class

    Public Class CanExecuteEventArgs
        Inherits CommandEventArgs
        Public Property CanExecute As Boolean = True
    End Class

End Namespace
