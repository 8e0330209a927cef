' Stands in for Revit's API (Autodesk.Revit.DB): external resources and the keynote table, which asks
' the registered external resource server to load its entries.
Imports Autodesk.Revit.DB.ExternalService

Namespace Autodesk.Revit.DB

    Public Class ExternalResourceType
        Inherits GuidEnum
        Public Sub New(guid As Guid)
            MyBase.New(guid)
        End Sub
    End Class

    Public Class ExternalResourceTypes
        Public Class BuiltInExternalResourceTypes
            Public Shared ReadOnly Property KeynoteTable As New ExternalResourceType(New Guid("4b0e2f6a-9d1c-4a7e-8f3b-2c6d5e7a9b01"))
        End Class
    End Class

    Public Enum ExternalResourceLoadStatus
        Uninitialized = 0
        Success = 1
        Failure = 2
        ResourceAlreadyCurrent = 3
    End Enum

    Public Enum ResourceVersionStatus
        Current = 0
        OutOfDate = 1
    End Enum

    Public Class ExternalResourceReference
        Private vServerId As Guid
        Private vInfo As Dictionary(Of String, String)
        Private vVersion As String
        Private vInSessionPath As String
        Public Sub New(serverId As Guid, referenceMap As IDictionary(Of String, String), version As String, inSessionPath As String)
            vServerId = serverId
            vInfo = New Dictionary(Of String, String)(If(referenceMap, New Dictionary(Of String, String)))
            vVersion = If(version, "")
            vInSessionPath = If(inSessionPath, "")
        End Sub
        Public ReadOnly Property ServerId As Guid
            Get
                Return vServerId
            End Get
        End Property
        Public ReadOnly Property Version As String
            Get
                Return vVersion
            End Get
        End Property
        Public ReadOnly Property InSessionPath As String
            Get
                Return vInSessionPath
            End Get
        End Property
        Public Function GetReferenceInformation() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String)(vInfo)
        End Function
        ''' The last part of the in-session path, e.g. "name.txt" of "Server://folder/name.txt".
        Public Function GetResourceShortDisplayName() As String
            Return vInSessionPath.Substring(vInSessionPath.LastIndexOfAny({"/"c, "\"c}) + 1)
        End Function
    End Class

    Public Class ExternalResourceLoadContext
        Friend Sub New()
        End Sub
    End Class

    Public Class ExternalResourceLoadContent
        Private vStatus As ExternalResourceLoadStatus = ExternalResourceLoadStatus.Uninitialized
        Public Property Version As String = ""
        Public Property LoadStatus As ExternalResourceLoadStatus
            Get
                Return vStatus
            End Get
            Set(value As ExternalResourceLoadStatus)
                If value = ExternalResourceLoadStatus.Success AndAlso Not IsComplete() Then
                    Throw New ArgumentException("The ExternalResourceLoadContent does not contain all the necessary data.")
                End If
                vStatus = value
            End Set
        End Property
        Friend Overridable Function IsComplete() As Boolean
            Return True
        End Function
    End Class

    Public Class KeyBasedTreeEntry
        Private vKey As String, vParentKey As String
        Protected Sub New(key As String, parentKey As String)
            vKey = If(key, "")
            vParentKey = If(parentKey, "")
        End Sub
        Public ReadOnly Property Key As String
            Get
                Return vKey
            End Get
        End Property
        Public ReadOnly Property ParentKey As String
            Get
                Return vParentKey
            End Get
        End Property
    End Class

    Public Class KeynoteEntry
        Inherits KeyBasedTreeEntry
        Private vText As String
        Public Sub New(key As String, keynoteText As String)
            Me.New(key, "", keynoteText)
        End Sub
        Public Sub New(key As String, parentKey As String, keynoteText As String)
            MyBase.New(key, parentKey)
            vText = If(keynoteText, "")
        End Sub
        Public ReadOnly Property KeynoteText As String
            Get
                Return vText
            End Get
        End Property
    End Class

    Public Class KeyBasedTreeEntries
        Implements IEnumerable(Of KeyBasedTreeEntry)
        Private ReadOnly vEntries As List(Of KeyBasedTreeEntry)
        Friend Sub New(entries As IEnumerable(Of KeyBasedTreeEntry))
            vEntries = entries.ToList()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of KeyBasedTreeEntry) Implements IEnumerable(Of KeyBasedTreeEntry).GetEnumerator
            Return vEntries.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class FailureMessage
        Private vText As String
        Friend Sub New(text As String)
            vText = text
        End Sub
        Public Function GetDescriptionText() As String
            Return vText
        End Function
    End Class

    Public Class KeyBasedTreeEntriesLoadResults
        Private ReadOnly vMessages As New List(Of FailureMessage)
        Public Sub New()
        End Sub
        Friend Sub Add(text As String)
            vMessages.Add(New FailureMessage(text))
        End Sub
        Friend Sub AddFrom(other As KeyBasedTreeEntriesLoadResults)
            vMessages.AddRange(other.vMessages)
        End Sub
        Public Function GetFailureMessages() As IList(Of FailureMessage)
            Return vMessages.ToList()
        End Function
    End Class

    ''' The server adds entries, calls BuildEntries, then sets LoadStatus (Success needs built entries).
    Public Class KeyBasedTreeEntriesLoadContent
        Inherits ExternalResourceLoadContent
        Private ReadOnly vAdded As New List(Of KeyBasedTreeEntry)
        Private vEntries As KeyBasedTreeEntries
        Private ReadOnly vResults As New KeyBasedTreeEntriesLoadResults()

        Public Function AddEntry(entry As KeyBasedTreeEntry) As Boolean
            If entry Is Nothing Then Throw New ArgumentNullException("entry")
            If vEntries IsNot Nothing Then Throw New InvalidOperationException("The entries are built already.")
            If entry.Key = "" OrElse vAdded.Any(Function(e) e.Key = entry.Key) Then Return False
            vAdded.Add(entry)
            Return True
        End Function
        ''' Entries whose parent key is not among the keys are left out and reported.
        Public Sub BuildEntries()
            If vEntries IsNot Nothing Then Throw New InvalidOperationException("The entries are built already.")
            Dim keys As New HashSet(Of String)(vAdded.Select(Function(e) e.Key))
            For Each e In vAdded.Where(Function(x) x.ParentKey <> "" AndAlso Not keys.Contains(x.ParentKey))
                vResults.Add("Entry '" & e.Key & "' has parent key '" & e.ParentKey & "', which is not in the table.")
            Next
            vEntries = New KeyBasedTreeEntries(vAdded.Where(Function(x) x.ParentKey = "" OrElse keys.Contains(x.ParentKey)))
        End Sub
        Public Function GetEntries() As KeyBasedTreeEntries
            Return vEntries
        End Function
        Friend Function GetLoadResults() As KeyBasedTreeEntriesLoadResults
            Return vResults
        End Function
        Friend Overrides Function IsComplete() As Boolean
            Return vEntries IsNot Nothing
        End Function
    End Class

    Public Class ExternalResourceBrowserData
        ' Revit's resource browser is not stood in for; the class is only in the server's signature.
        Friend Sub New()
        End Sub
    End Class

    Public Class ExternalResourceServerExtensions
        Friend Sub New()
        End Sub
    End Class

    Public Interface IExternalResourceServer
        Inherits IExternalServer
        Function SupportsExternalResourceType(resourceType As ExternalResourceType) As Boolean
        Sub SetupBrowserData(browseData As ExternalResourceBrowserData)
        Function IsResourceWellFormed(extRef As ExternalResourceReference) As Boolean
        Function AreSameResources(reference1 As IDictionary(Of String, String), reference2 As IDictionary(Of String, String)) As Boolean
        Function GetShortName() As String
        Function GetIconPath() As String
        Function GetInformationLink() As String
        Function GetInSessionPath(reference As ExternalResourceReference, originalDisplayPath As String) As String
        Sub LoadResource(loadRequestId As Guid, resourceType As ExternalResourceType, desiredResource As ExternalResourceReference, loadContext As ExternalResourceLoadContext, loadResults As ExternalResourceLoadContent)
        Function GetResourceVersionStatus(extRef As ExternalResourceReference) As ResourceVersionStatus
        Sub GetTypeSpecificServerOperations(extensions As ExternalResourceServerExtensions)
    End Interface

    ''' Holds key-based entries loaded from an external resource through its server.
    Public Class KeyBasedTreeEntryTable
        Inherits Element
        Private vType As ExternalResourceType
        ' A new project's table reads Revit's own keynote file through the built-in file server.
        Private vReference As New ExternalResourceReference(Guid.Empty, New Dictionary(Of String, String), "", "RevitKeynotes_Metric.txt")
        Private vEntries As New KeyBasedTreeEntries(New KeyBasedTreeEntry() {})

        Friend Sub New(document As Document, name As String, resourceType As ExternalResourceType)
            MyBase.New(document, name, BuiltInCategory.INVALID)
            vType = resourceType
        End Sub

        Public Function GetKeyBasedTreeEntries() As KeyBasedTreeEntries
            Return vEntries
        End Function

        Public Overrides Function GetExternalResourceReference(resourceType As ExternalResourceType) As ExternalResourceReference
            Return If(vType.Equals(resourceType), vReference, Nothing)
        End Function

        Public Function LoadFrom(desiredResourceReference As ExternalResourceReference, loadResults As KeyBasedTreeEntriesLoadResults) As ExternalResourceLoadStatus
            If desiredResourceReference Is Nothing Then Throw New ArgumentNullException("desiredResourceReference")
            Dim server = FindServer(desiredResourceReference)
            If server Is Nothing OrElse Not server.SupportsExternalResourceType(vType) OrElse Not server.IsResourceWellFormed(desiredResourceReference) Then
                Throw New ArgumentException("The server referenced by the ExternalResourceReference does not exist, does not support this resource type, or does not accept the reference.")
            End If
            Return Load(server, desiredResourceReference, loadResults)
        End Function

        Public Function Reload(loadResults As KeyBasedTreeEntriesLoadResults) As ExternalResourceLoadStatus
            If vReference Is Nothing Then Return ExternalResourceLoadStatus.Failure
            Dim server = FindServer(vReference)
            If server Is Nothing Then
                If loadResults IsNot Nothing Then loadResults.Add("The server of this resource is not available.")
                Return ExternalResourceLoadStatus.Failure
            End If
            If server.GetResourceVersionStatus(vReference) = ResourceVersionStatus.Current Then Return ExternalResourceLoadStatus.ResourceAlreadyCurrent
            Return Load(server, vReference, loadResults)
        End Function

        Private Shared Function FindServer(reference As ExternalResourceReference) As IExternalResourceServer
            Dim service = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
            Return TryCast(service.GetServer(reference.ServerId), IExternalResourceServer)
        End Function

        Private Function Load(server As IExternalResourceServer, reference As ExternalResourceReference, loadResults As KeyBasedTreeEntriesLoadResults) As ExternalResourceLoadStatus
            Dim content As New KeyBasedTreeEntriesLoadContent()
            server.LoadResource(Guid.NewGuid(), vType, reference, New ExternalResourceLoadContext(), content)
            If loadResults IsNot Nothing Then loadResults.AddFrom(content.GetLoadResults())
            If content.LoadStatus <> ExternalResourceLoadStatus.Success Then
                Return If(content.LoadStatus = ExternalResourceLoadStatus.Uninitialized, ExternalResourceLoadStatus.Failure, content.LoadStatus)
            End If
            Dim oldEntries = vEntries, oldReference = vReference
            vEntries = content.GetEntries()
            vReference = New ExternalResourceReference(reference.ServerId, reference.GetReferenceInformation(), content.Version,
                                                       server.GetInSessionPath(reference, reference.InSessionPath))
            ' No transaction is required here, because RecordChange only records the undo step
            ' when one is open; in Revit, loading into a table outside a transaction throws.
            Document.RecordChange(Me, Nothing, Sub()
                                                   vEntries = oldEntries
                                                   vReference = oldReference
                                               End Sub)
            Return ExternalResourceLoadStatus.Success
        End Function
    End Class

    Public Class KeynoteTable
        Inherits KeyBasedTreeEntryTable
        Friend Sub New(document As Document)
            MyBase.New(document, "Keynote Table", ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
        End Sub
        Public Shared Function GetKeynoteTable(document As Document) As KeynoteTable
            Return document.KeynoteTableElement
        End Function
    End Class

End Namespace
