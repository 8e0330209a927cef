' Stands in for Revit's API (Autodesk.Revit.DB.Events): arguments of the application's document events.
Namespace Autodesk.Revit.DB.Events

    Public Enum RevitAPIEventStatus
        Failed = -1
        Succeeded = 0
        Cancelled = 1
    End Enum

    Public Class RevitAPIEventArgs
        Inherits EventArgs
        Protected vCancelled As Boolean
        Friend Sub New()
        End Sub
        Public Function IsCancelled() As Boolean
            Return vCancelled
        End Function
    End Class

    Public Class RevitAPIPreEventArgs
        Inherits RevitAPIEventArgs
        Public Sub Cancel()
            vCancelled = True
        End Sub
    End Class

    Public Class RevitAPIPostEventArgs
        Inherits RevitAPIEventArgs
        Private vStatus As RevitAPIEventStatus
        Friend Sub New(status As RevitAPIEventStatus)
            vStatus = status
        End Sub
        Public ReadOnly Property Status As RevitAPIEventStatus
            Get
                Return vStatus
            End Get
        End Property
    End Class

    Public Class ApplicationInitializedEventArgs
        Inherits RevitAPIEventArgs
    End Class

    Public Class DocumentOpeningEventArgs
        Inherits RevitAPIPreEventArgs
        Private vPathName As String
        Friend Sub New(pathName As String)
            vPathName = pathName
        End Sub
        Public ReadOnly Property PathName As String
            Get
                Return vPathName
            End Get
        End Property
    End Class

    Public Class RevitAPIPreDocEventArgs
        Inherits RevitAPIPreEventArgs
        Private vDocument As Document
        Friend Sub New(document As Document)
            vDocument = document
        End Sub
        Public ReadOnly Property Document As Document
            Get
                Return vDocument
            End Get
        End Property
    End Class

    Public Class RevitAPIPostDocEventArgs
        Inherits RevitAPIPostEventArgs
        Private vDocument As Document
        Friend Sub New(document As Document)
            MyBase.New(RevitAPIEventStatus.Succeeded)
            vDocument = document
        End Sub
        Public ReadOnly Property Document As Document
            Get
                Return vDocument
            End Get
        End Property
    End Class

    Public Class DocumentOpenedEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(document As Document)
            MyBase.New(document)
        End Sub
    End Class

    Public Class DocumentClosingEventArgs
        Inherits RevitAPIPreDocEventArgs
        Friend Sub New(document As Document)
            MyBase.New(document)
        End Sub
    End Class

    Public Class DocumentSynchronizedWithCentralEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(document As Document)
            MyBase.New(document)
        End Sub
    End Class

    Public Class FamilyLoadedIntoDocumentEventArgs
        Inherits RevitAPIPostDocEventArgs
        Private vFamily As Family
        Friend Sub New(document As Document, family As Family)
            MyBase.New(document)
            vFamily = family
        End Sub
        Public ReadOnly Property FamilyName As String
            Get
                Return vFamily.Name
            End Get
        End Property
        Public ReadOnly Property NewFamilyId As ElementId
            Get
                Return vFamily.Id
            End Get
        End Property
    End Class

End Namespace
