Imports Autodesk.Revit.DB

''' <summary>
''' During a keynote drop, the first tag added gives the dropped keynote's short or long value to
''' what the tag reads (element type, material, or the tag itself for a user keynote), once; the
''' next idle tick then ends the drop.
''' </summary>
Public Class KNTagsUpdater
    Implements IUpdater

    Private ReadOnly vUpdaterId As New UpdaterId(SharedCode.MKAddInId, New Guid("138c61e1-06d9-4927-9d61-a7c6152fb05b"))

    Public Sub Execute(data As UpdaterData) Implements IUpdater.Execute
        If Not isKeynoteBeingDropped OrElse ProcessedUpdaterOnce Then Return
        Dim doc As Document = data.GetDocument()
        For Each id As ElementId In data.GetAddedElementIds()
            Dim tag As IndependentTag = TryCast(doc.GetElement(id), IndependentTag)
            If tag Is Nothing Then Continue For
            Dim holder As Element = keynoteHolder(doc, tag, SharedVM.UserSelectedKNType)
            If keynoteParameter(holder) Is Nothing Then Continue For

            ' Long keynotes are the "number." rows of the keynote table.
            Dim node As NodeData_SpecDetail = DraggedDropedNode.Content
            keynoteParameter(holder).Set(If(ShortKeynote, node.Number, node.Number & "."))
            syncKeynoteEntity(holder)

            ProcessedUpdaterOnce = True
            ProcessedIdle = True
            Exit For
        Next
    End Sub

    Private Function keynoteHolder(doc As Document, tag As IndependentTag, knType As String) As Element
        If knType = "User" Then Return tag
        Dim tagged As Element = doc.GetElement(tag.GetTaggedLocalElementIds().FirstOrDefault())
        If tagged Is Nothing Then Return Nothing
        If knType = "Material" Then
            If TypeOf tagged Is Material Then Return tagged
            Return doc.GetElement(tagged.GetMaterialIds(False).FirstOrDefault())
        End If
        Return doc.GetElement(tagged.GetTypeId())
    End Function

    Public Function GetUpdaterId() As UpdaterId Implements IUpdater.GetUpdaterId
        Return vUpdaterId
    End Function

    Public Function GetChangePriority() As ChangePriority Implements IUpdater.GetChangePriority
        Return ChangePriority.Annotations
    End Function

    Public Function GetUpdaterName() As String Implements IUpdater.GetUpdaterName
        Return "MasterKey Keynote Tag Updater"
    End Function

    Public Function GetAdditionalInformation() As String Implements IUpdater.GetAdditionalInformation
        Return "Gives a dropped MasterKey keynote to the element a new keynote tag reads."
    End Function
End Class
