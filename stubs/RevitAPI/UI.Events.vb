' Stands in for Revit's API (Autodesk.Revit.UI.Events): arguments of the UI events.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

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
        Private vDocument As Document
        Private vCurrent As View, vPrevious As View
        Friend Sub New(document As Document, current As View, previous As View)
            vDocument = document
            vCurrent = current
            vPrevious = previous
        End Sub
        Public ReadOnly Property Document As Document
            Get
                Return vDocument
            End Get
        End Property
        Public ReadOnly Property CurrentActiveView As View
            Get
                Return vCurrent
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
        Private vCommandId As RevitCommandId
        Friend Sub New(document As Document, commandId As RevitCommandId)
            vDocument = document
            vCommandId = commandId
        End Sub
        Public ReadOnly Property ActiveDocument As Document
            Get
                Return vDocument
            End Get
        End Property
        Public ReadOnly Property CommandId As RevitCommandId
            Get
                Return vCommandId
            End Get
        End Property
    End Class

    Public Class BeforeExecutedEventArgs
        Inherits CommandEventArgs
        Friend Sub New(document As Document, commandId As RevitCommandId)
            MyBase.New(document, commandId)
        End Sub
        Public Property Cancel As Boolean
    End Class

    Public Class CanExecuteEventArgs
        Inherits CommandEventArgs
        Friend Sub New(document As Document, commandId As RevitCommandId)
            MyBase.New(document, commandId)
        End Sub
        Public Property CanExecute As Boolean = True
    End Class

End Namespace
