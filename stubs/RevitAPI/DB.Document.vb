' Stands in for Revit's API (Autodesk.Revit.DB): the document, its transactions and worksharing calls.
Imports Autodesk.Revit.ApplicationServices

Namespace Autodesk.Revit.DB

    Public Class Document
        Private vApplication As Application
        Private vPathName As String
        Private vIsFamily As Boolean
        Private vIsWorkshared As Boolean
        Private vNextId As Long = 100000
        Private ReadOnly vElements As New List(Of Element)
        Private ReadOnly vById As New Dictionary(Of ElementId, Element)
        Private ReadOnly vOwners As New Dictionary(Of ElementId, String)
        Private ReadOnly vUpdates As New Dictionary(Of ElementId, ModelUpdatesStatus)
        Private vProjectInfo As ProjectInfo
        Friend KeynoteTableElement As KeynoteTable
        Friend OpenTransaction As Transaction
        Friend InUpdaters As Boolean

        Friend Sub New(application As Application, pathName As String, isFamily As Boolean)
            vApplication = application
            vPathName = pathName
            vIsFamily = isFamily
            If Not isFamily Then vProjectInfo = New ProjectInfo(Me)
            KeynoteTableElement = New KeynoteTable(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return vApplication
            End Get
        End Property
        Public ReadOnly Property PathName As String
            Get
                Return vPathName
            End Get
        End Property
        Public ReadOnly Property IsFamilyDocument As Boolean
            Get
                Return vIsFamily
            End Get
        End Property
        Public ReadOnly Property IsWorkshared As Boolean
            Get
                Return vIsWorkshared
            End Get
        End Property
        ''' Linked models are not modelled: every document is a host document.
        Public ReadOnly Property IsLinked As Boolean
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property ProjectInformation As ProjectInfo
            Get
                Return vProjectInfo
            End Get
        End Property

        Public Function GetElement(id As ElementId) As Element
            Dim e As Element = Nothing
            If id IsNot Nothing Then vById.TryGetValue(id, e)
            Return e
        End Function

        Friend ReadOnly Property Elements As List(Of Element)
            Get
                Return vElements.ToList()
            End Get
        End Property

        Friend Sub AddElement(e As Element)
            e.SetId(New ElementId(vNextId))
            vNextId += 1
            vElements.Add(e)
            vById(e.Id) = e
            Borrow(e.Id)
            If OpenTransaction IsNot Nothing AndAlso Not InUpdaters Then
                OpenTransaction.Added.Add(e.Id)
                OpenTransaction.Undo.Add(Sub() RemoveElement(e))
            End If
        End Sub

        Private Sub RemoveElement(e As Element)
            vElements.Remove(e)
            vById.Remove(e.Id)
        End Sub

        ' As in Revit, the model is changed only inside a transaction.
        Friend Sub RequireTransaction()
            If OpenTransaction Is Nothing Then Throw New InvalidOperationException("Attempt to modify the model outside of transaction.")
        End Sub

        ' Records a change of element e (parameterId Nothing for other changes) in the open transaction.
        Friend Sub RecordChange(e As Element, parameterId As ElementId, undo As Action)
            Borrow(e.Id)
            If OpenTransaction Is Nothing OrElse InUpdaters Then Return
            Dim t = OpenTransaction
            If Not t.Modified.ContainsKey(e.Id) Then t.Modified(e.Id) = New HashSet(Of ElementId)
            t.Modified(e.Id).Add(If(parameterId, ElementId.InvalidElementId))
            t.Undo.Add(undo)
        End Sub

        ''' Stand-in only: announces family (built in this document with New Family / New FamilySymbol) as
        ''' loaded, raising FamilyLoadedIntoDocument as Revit does after loading a family file.
        Public Function LoadFamily(family As Family) As Boolean
            vApplication.OnFamilyLoaded(Me, family)
            Return True
        End Function

        ' Worksharing: each element has an owner ("" = not owned) and a status against central.
        Public Sub EnableWorksharing(worksetNameGridLevel As String, worksetName As String)
            ' Only sets the flag and ignores both workset names, whereas Revit creates worksets
            ' with those names.
            vIsWorkshared = True
        End Sub

        ''' Stand-in only: sets the user who has element id checked out ("" for nobody).
        Public Sub SetElementOwner(id As ElementId, owner As String)
            vOwners(id) = If(owner, "")
        End Sub

        Friend Function GetOwner(id As ElementId) As String
            Dim o As String = ""
            vOwners.TryGetValue(id, o)
            Return o
        End Function
        Friend Function GetUpdatesStatus(id As ElementId) As ModelUpdatesStatus
            Dim s As ModelUpdatesStatus = ModelUpdatesStatus.CurrentWithCentral
            vUpdates.TryGetValue(id, s)
            Return s
        End Function

        ' Editing an element of a workshared model borrows it for the current user when nobody owns it.
        Private Sub Borrow(id As ElementId)
            If vIsWorkshared AndAlso GetOwner(id) = "" Then vOwners(id) = vApplication.Username
        End Sub

        Friend Sub Relinquish(options As RelinquishOptions)
            If options Is Nothing OrElse Not options.CheckedOutElements Then Return
            For Each kv In vOwners.ToList()
                If kv.Value = vApplication.Username Then
                    vOwners(kv.Key) = ""
                End If
            Next
        End Sub

        Public Sub ReloadLatest(reloadOptions As ReloadLatestOptions)
            If Not vIsWorkshared Then Throw New InvalidOperationException("The document is not workshared.")
            ' Raises no reload events and ignores reloadOptions, unlike Revit, which raises
            ' DocumentReloadingLatest and DocumentReloadedLatest around the reload.
            vUpdates.Clear()
        End Sub

        Public Sub SynchronizeWithCentral(transactOptions As TransactWithCentralOptions, syncOptions As SynchronizeWithCentralOptions)
            If Not vIsWorkshared Then Throw New InvalidOperationException("The document is not workshared.")
            If OpenTransaction IsNot Nothing Then Throw New InvalidOperationException("A transaction is open in the document.")
            ' Only the after-event is raised and both option objects are ignored; Revit also
            ' raises DocumentSynchronizingWithCentral beforehand and applies the options.
            vUpdates.Clear()
            vApplication.OnSynchronized(Me)
        End Sub
    End Class

    Public Enum TransactionStatus
        Uninitialized = 0
        Started = 1
        RolledBack = 2
        Committed = 3
    End Enum

    ''' One open transaction per document. Commit runs the registered updaters whose triggers match
    ''' the elements added or changed in it; RollBack undoes those changes.
    Public Class Transaction
        Implements IDisposable
        Private vDocument As Document
        Private vStatus As TransactionStatus = TransactionStatus.Uninitialized
        Friend ReadOnly Added As New List(Of ElementId)
        Friend ReadOnly Modified As New Dictionary(Of ElementId, HashSet(Of ElementId))
        Friend ReadOnly Undo As New List(Of Action)

        Public Sub New(document As Document, name As String)
            ' The name is dropped, unlike Revit, where GetName returns it.
            vDocument = document
        End Sub

        Public Function Start() As TransactionStatus
            If vStatus <> TransactionStatus.Uninitialized Then Throw New InvalidOperationException("The transaction has already been started.")
            If vDocument.OpenTransaction IsNot Nothing Then Throw New InvalidOperationException("Another transaction is already open in the document.")
            vDocument.OpenTransaction = Me
            vStatus = TransactionStatus.Started
            Return vStatus
        End Function

        Public Function Commit() As TransactionStatus
            If vStatus <> TransactionStatus.Started Then Throw New InvalidOperationException("The transaction has not been started.")
            Try
                UpdaterRegistry.ExecuteUpdaters(vDocument, Me)
            Finally
                vDocument.OpenTransaction = Nothing
                vStatus = TransactionStatus.Committed
            End Try
            Return vStatus
        End Function

        Public Function RollBack() As TransactionStatus
            If vStatus <> TransactionStatus.Started Then Throw New InvalidOperationException("The transaction has not been started.")
            For i = Undo.Count - 1 To 0 Step -1
                Undo(i)()
            Next
            vDocument.OpenTransaction = Nothing
            vStatus = TransactionStatus.RolledBack
            Return vStatus
        End Function

        ''' A transaction still started when disposed is rolled back, as in Revit.
        Public Sub Dispose() Implements IDisposable.Dispose
            If vStatus = TransactionStatus.Started Then RollBack()
        End Sub
    End Class

    Public Enum CheckoutStatus
        OwnedByCurrentUser = 0
        OwnedByOtherUser = 1
        NotOwned = 2
    End Enum

    Public Enum ModelUpdatesStatus
        CurrentWithCentral = 0
        UpdatedInCentral = 2
    End Enum

    Public NotInheritable Class WorksharingUtils
        Private Sub New()
        End Sub
        Public Shared Function GetCheckoutStatus(document As Document, elementId As ElementId, ByRef owner As String) As CheckoutStatus
            owner = document.GetOwner(elementId)
            If owner = "" Then Return CheckoutStatus.NotOwned
            If owner = document.Application.Username Then Return CheckoutStatus.OwnedByCurrentUser
            Return CheckoutStatus.OwnedByOtherUser
        End Function
        Public Shared Function GetModelUpdatesStatus(document As Document, elementId As ElementId) As ModelUpdatesStatus
            ' Always CurrentWithCentral here, since nothing in this stub marks an element as
            ' changed in central; Revit reports each element's real status.
            Return document.GetUpdatesStatus(elementId)
        End Function
        Public Shared Function RelinquishOwnership(document As Document, generalCategories As RelinquishOptions, options As TransactWithCentralOptions) As RelinquishedItems
            If Not document.IsWorkshared Then Throw New InvalidOperationException("The document is not workshared.")
            ' Only CheckedOutElements is honoured and the result is empty; Revit also relinquishes
            ' the chosen worksets and lists what it freed.
            document.Relinquish(generalCategories)
            Return New RelinquishedItems()
        End Function
    End Class

    Public Class RelinquishedItems
    End Class

    Public Class RelinquishOptions
        Public Sub New(relinquishEverything As Boolean)
            StandardWorksets = relinquishEverything
            ViewWorksets = relinquishEverything
            FamilyWorksets = relinquishEverything
            UserWorksets = relinquishEverything
            CheckedOutElements = relinquishEverything
        End Sub
        Public Property StandardWorksets As Boolean
        Public Property ViewWorksets As Boolean
        Public Property FamilyWorksets As Boolean
        Public Property UserWorksets As Boolean
        Public Property CheckedOutElements As Boolean
    End Class

    Public Class TransactWithCentralOptions
    End Class

    Public Class ReloadLatestOptions
    End Class

    Public Class SynchronizeWithCentralOptions
    End Class

End Namespace
