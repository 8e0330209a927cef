Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService

''' <summary>
''' External resource server for the keynote table: hands Revit the keynotes of the specification
''' linked to the project (kn_NextGenDoc). A reference names the specification by its GUID
''' ("SpecGUID") and its "project - specification" display name ("SpecName").
''' </summary>
Public Class ExtKNServer
    Implements IExternalResourceServer

    ''' <summary>
    ''' Fixed server id. ExtEvent_ChangeSpec builds its keynote table reference with it, and
    ''' IsResourceWellFormed rejects any reference carrying another id.
    ''' </summary>
    Public Shared ReadOnly ServerGuid As New Guid("04190abc-c4df-4048-8404-4529343ea5cb")
    ''' <summary>
    ''' One constant serves as the server name, its short name and the prefix of every in-session
    ''' path, so changing it changes all three.
    ''' </summary>
    Public Const ShortName As String = "MasterKey ver 3"

    ''' <summary>
    ''' The in-session path of a specification: "MasterKey ver 3://project - specification.txt".
    ''' </summary>
    Public Shared Function InSessionPathFor(specName As String) As String
        Return ShortName & "://" & specName & ".txt"
    End Function

    Public Function GetServerId() As Guid Implements IExternalServer.GetServerId
        Return ServerGuid
    End Function

    Public Function GetServiceId() As ExternalServiceId Implements IExternalServer.GetServiceId
        Return ExternalServices.BuiltInExternalServices.ExternalResourceService
    End Function

    Public Function GetName() As String Implements IExternalServer.GetName
        Return ShortName
    End Function

    Public Function GetVendorId() As String Implements IExternalServer.GetVendorId
        Return "Dortedex"
    End Function

    Public Function GetDescription() As String Implements IExternalServer.GetDescription
        Return "Keynotes of the specification linked to the project."
    End Function

    Public Function GetShortName() As String Implements IExternalResourceServer.GetShortName
        Return ShortName
    End Function

    Public Function GetIconPath() As String Implements IExternalResourceServer.GetIconPath
        Return ""
    End Function

    Public Function GetInformationLink() As String Implements IExternalResourceServer.GetInformationLink
        Return ""
    End Function

    Public Function SupportsExternalResourceType(resourceType As ExternalResourceType) As Boolean Implements IExternalResourceServer.SupportsExternalResourceType
        ' Only keynote tables are offered to this server; requests for any other resource type are
        ' declined.
        Return resourceType.Equals(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
    End Function

    ' Specifications are linked from the palette, not browsed in Revit's dialog.
    Public Sub SetupBrowserData(browseData As ExternalResourceBrowserData) Implements IExternalResourceServer.SetupBrowserData
    End Sub

    Public Sub GetTypeSpecificServerOperations(extensions As ExternalResourceServerExtensions) Implements IExternalResourceServer.GetTypeSpecificServerOperations
    End Sub

    Public Function IsResourceWellFormed(extRef As ExternalResourceReference) As Boolean Implements IExternalResourceServer.IsResourceWellFormed
        ' Only the server id and a SpecGUID key are required here. SpecName, which
        ' GetInSessionPath reads, is not checked.
        Return extRef.ServerId = ServerGuid AndAlso extRef.GetReferenceInformation().ContainsKey("SpecGUID")
    End Function

    Public Function AreSameResources(reference1 As IDictionary(Of String, String), reference2 As IDictionary(Of String, String)) As Boolean Implements IExternalResourceServer.AreSameResources
        ' Identity is the specification GUID alone, so two references to one specification count
        ' as the same resource even when their SpecName differs.
        Return reference1("SpecGUID") = reference2("SpecGUID")
    End Function

    Public Function GetInSessionPath(reference As ExternalResourceReference, originalDisplayPath As String) As String Implements IExternalResourceServer.GetInSessionPath
        ' The path comes from SpecName and ignores originalDisplayPath, so the shown path follows
        ' the name stored in the reference.
        Return InSessionPathFor(reference.GetReferenceInformation()("SpecName"))
    End Function

    ' kn_NextGenDoc can change at any time and KeynotesDatabase.CurrentVersion is the clock, so a
    ' loaded table is never known to be current.
    Public Function GetResourceVersionStatus(extRef As ExternalResourceReference) As ResourceVersionStatus Implements IExternalResourceServer.GetResourceVersionStatus
        Return ResourceVersionStatus.OutOfDate
    End Function

    Public Sub LoadResource(loadRequestId As Guid, resourceType As ExternalResourceType, resourceReference As ExternalResourceReference, loadContext As ExternalResourceLoadContext, loadContent As ExternalResourceLoadContent) Implements IExternalResourceServer.LoadResource
        ' The cast assumes Revit hands keynote-table content as key-based tree entries; any other
        ' content object throws InvalidCastException here.
        Dim kdrlc As KeyBasedTreeEntriesLoadContent = CType(loadContent, KeyBasedTreeEntriesLoadContent)
        ' Entries for the specification are added from KeynotesDatabase, then BuildEntries
        ' assembles them. Both must finish before the version and the success status are set
        ' below.
        KeynotesDatabase.LoadKeynoteEntries(resourceReference.GetReferenceInformation()("SpecGUID"), kdrlc)
        kdrlc.BuildEntries()
        ' If loading or building throws, these lines are not reached and no success status is
        ' reported.
        loadContent.Version = KeynotesDatabase.CurrentVersion
        loadContent.LoadStatus = ExternalResourceLoadStatus.Success
    End Sub

End Class
