' Stands in for Revit's API (Autodesk.Revit.DB.Events): arguments of the application's document events.
Namespace Autodesk.Revit.DB.Events

    Public Class ApplicationInitializedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Empty here; Revit's arguments give the path being opened.
    ''' </summary>
    Public Class DocumentOpeningEventArgs
        Inherits EventArgs
    End Class

    Public Class RevitAPIPostDocEventArgs
        Inherits EventArgs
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

    Public Class DocumentOpenedEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(document As Document)
            MyBase.New(document)
        End Sub
    End Class

    ''' <summary>
    ''' Empty here, unlike Revit, whose arguments carry the closing Document.
    ''' </summary>
    Public Class DocumentClosingEventArgs
        Inherits EventArgs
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
        Public ReadOnly Property NewFamilyId As ElementId
            Get
                Return vFamily.Id
            End Get
        End Property
    End Class

End Namespace
