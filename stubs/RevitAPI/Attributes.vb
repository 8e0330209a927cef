' Stands in for Revit's API (Autodesk.Revit.Attributes): attributes on external commands.
Namespace Autodesk.Revit.Attributes

    Public Enum TransactionMode
        Manual = 1
    End Enum

    Public Enum RegenerationOption
        Manual = 1
    End Enum

    <AttributeUsage(AttributeTargets.Class)>
    Public Class TransactionAttribute
        Inherits Attribute
        ''' <summary>
        ''' Mode is discarded; Revit exposes it as Mode.
        ''' </summary>
        Public Sub New(mode As TransactionMode)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class RegenerationAttribute
        Inherits Attribute
        Public Sub New(regenerationOption As RegenerationOption)
        End Sub
    End Class

End Namespace
