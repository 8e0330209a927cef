Imports Autodesk.Revit.DB

''' <summary>
''' When the Keynote of an element type or material changes, the element carries the keynote data
''' of the specification keynote it now names, or loses it. The add-in's own writes (ManRefresh)
''' are left alone.
''' </summary>
Public Class KNParmUpdater
    Implements IUpdater

    Private ReadOnly vUpdaterId As New UpdaterId(SharedCode.MKAddInId, New Guid("04e1af08-ac55-4916-8bd8-139cb644879e"))

    Public Sub Execute(data As UpdaterData) Implements IUpdater.Execute
        If ManRefresh Then Return
        Dim doc As Document = data.GetDocument()
        For Each id As ElementId In data.GetModifiedElementIds()
            syncKeynoteEntity(doc.GetElement(id))
        Next
    End Sub

    Public Function GetUpdaterId() As UpdaterId Implements IUpdater.GetUpdaterId
        Return vUpdaterId
    End Function

    Public Function GetChangePriority() As ChangePriority Implements IUpdater.GetChangePriority
        Return ChangePriority.Annotations
    End Function

    Public Function GetUpdaterName() As String Implements IUpdater.GetUpdaterName
        Return "MasterKey Keynote Parameter Updater"
    End Function

    Public Function GetAdditionalInformation() As String Implements IUpdater.GetAdditionalInformation
        Return "Keeps the MasterKey keynote data of element types and materials in line with their Keynote."
    End Function
End Class
