' Stands in for Revit's API (Autodesk.Revit.DB): dynamic model updaters (IUpdater, UpdaterRegistry).
Namespace Autodesk.Revit.DB

    Public Class AddInId
        Private vGuid As Guid
        Public Sub New(val As Guid)
            vGuid = val
        End Sub
        Public Function GetGUID() As Guid
            Return vGuid
        End Function
    End Class

    Public Class UpdaterId
        Private vAddIn As AddInId
        Private vGuid As Guid
        Public Sub New(addInId As AddInId, updaterGuid As Guid)
            vAddIn = addInId
            vGuid = updaterGuid
        End Sub
        Public Function GetAddInId() As AddInId
            Return vAddIn
        End Function
        Public Function GetGUID() As Guid
            Return vGuid
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, UpdaterId)
            Return o IsNot Nothing AndAlso o.vGuid = vGuid
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return vGuid.GetHashCode()
        End Function
    End Class

    Public Enum ChangePriority
        Views = 0
        Annotations = 2
        FreeStandingComponents = 4
    End Enum

    Public Class ChangeType
        Friend Enum Kind
            Any
            Addition
            Deletion
            Geometry
            Parameter
        End Enum
        Friend ReadOnly What As Kind
        Friend ReadOnly ParameterId As ElementId
        Friend Sub New(what As Kind, parameterId As ElementId)
            Me.What = what
            Me.ParameterId = parameterId
        End Sub
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, ChangeType)
            Return o IsNot Nothing AndAlso o.What = What AndAlso o.ParameterId = ParameterId
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return What.GetHashCode()
        End Function
    End Class

    Public Interface IUpdater
        Sub Execute(data As UpdaterData)
        Function GetUpdaterId() As UpdaterId
        Function GetChangePriority() As ChangePriority
        Function GetUpdaterName() As String
        Function GetAdditionalInformation() As String
    End Interface

    Public Class UpdaterData
        Private vDocument As Document
        Friend ReadOnly Added As New List(Of ElementId)
        Friend ReadOnly Modified As New List(Of ElementId)
        Friend ReadOnly Deleted As New List(Of ElementId)
        Friend ReadOnly Triggered As New List(Of Tuple(Of ElementId, ChangeType))
        Friend Sub New(document As Document)
            vDocument = document
        End Sub
        Friend Sub Add(list As List(Of ElementId), id As ElementId, change As ChangeType)
            If Not list.Contains(id) Then list.Add(id)
            Triggered.Add(Tuple.Create(id, change))
        End Sub
        Public Function GetDocument() As Document
            Return vDocument
        End Function
        Public Function GetAddedElementIds() As ICollection(Of ElementId)
            Return Added.ToList()
        End Function
        Public Function GetModifiedElementIds() As ICollection(Of ElementId)
            Return Modified.ToList()
        End Function
        Public Function GetDeletedElementIds() As ICollection(Of ElementId)
            Return Deleted.ToList()
        End Function
        Public Function IsChangeTriggered(id As ElementId, changeType As ChangeType) As Boolean
            Return Triggered.Any(Function(t) t.Item1 = id AndAlso t.Item2.Equals(changeType))
        End Function
    End Class

    Public Class UpdaterInfo
        Private vName As String, vInfo As String, vOptional As Boolean
        Friend Sub New(updater As IUpdater, isOptional As Boolean)
            vName = updater.GetUpdaterName()
            vInfo = updater.GetAdditionalInformation()
            vOptional = isOptional
        End Sub
        Public ReadOnly Property UpdaterName As String
            Get
                Return vName
            End Get
        End Property
        Public ReadOnly Property AdditionalInformation As String
            Get
                Return vInfo
            End Get
        End Property
        Public ReadOnly Property IsOptional As Boolean
            Get
                Return vOptional
            End Get
        End Property
    End Class

    ''' Registered updaters live for the session. On Commit each updater whose triggers match the
    ''' transaction's changes is executed once; its own writes apply directly and trigger nothing.
    Public NotInheritable Class UpdaterRegistry
        Private Class Registration
            Public Updater As IUpdater
            Public Document As Document
            Public IsOptional As Boolean
            Public ReadOnly Triggers As New List(Of Tuple(Of Document, ElementFilter, ChangeType))
        End Class
        Private Shared ReadOnly vRegs As New List(Of Registration)

        Private Sub New()
        End Sub

        Private Shared Function Find(id As UpdaterId) As Registration
            Return vRegs.FirstOrDefault(Function(r) r.Updater.GetUpdaterId().Equals(id))
        End Function
        Private Shared Function Registered(id As UpdaterId) As Registration
            Dim r = Find(id)
            If r Is Nothing Then Throw New ArgumentException("The updater is not registered.")
            Return r
        End Function

        Public Shared Sub RegisterUpdater(updater As IUpdater)
            RegisterUpdater(updater, Nothing, False)
        End Sub
        Public Shared Sub RegisterUpdater(updater As IUpdater, isOptional As Boolean)
            RegisterUpdater(updater, Nothing, isOptional)
        End Sub
        Public Shared Sub RegisterUpdater(updater As IUpdater, document As Document)
            RegisterUpdater(updater, document, False)
        End Sub
        Public Shared Sub RegisterUpdater(updater As IUpdater, document As Document, isOptional As Boolean)
            If Find(updater.GetUpdaterId()) IsNot Nothing Then Throw New ArgumentException("An updater with this id is already registered.")
            vRegs.Add(New Registration With {.Updater = updater, .Document = document, .IsOptional = isOptional})
        End Sub
        Public Shared Sub UnregisterUpdater(id As UpdaterId)
            vRegs.Remove(Registered(id))
        End Sub
        Public Shared Function IsUpdaterRegistered(id As UpdaterId) As Boolean
            Return Find(id) IsNot Nothing
        End Function
        Public Shared Function IsUpdaterRegistered(id As UpdaterId, document As Document) As Boolean
            Dim r = Find(id)
            Return r IsNot Nothing AndAlso (r.Document Is Nothing OrElse r.Document Is document)
        End Function
        Public Shared Function GetRegisteredUpdaterInfos() As IList(Of UpdaterInfo)
            Return vRegs.Select(Function(r) New UpdaterInfo(r.Updater, r.IsOptional)).ToList()
        End Function
        Public Shared Sub SetIsUpdaterOptional(id As UpdaterId, isOptional As Boolean)
            Registered(id).IsOptional = isOptional
        End Sub
        Public Shared Sub AddTrigger(id As UpdaterId, filter As ElementFilter, change As ChangeType)
            Registered(id).Triggers.Add(Tuple.Create(CType(Nothing, Document), filter, change))
        End Sub
        Public Shared Sub AddTrigger(id As UpdaterId, document As Document, filter As ElementFilter, change As ChangeType)
            Registered(id).Triggers.Add(Tuple.Create(document, filter, change))
        End Sub
        Public Shared Sub RemoveAllTriggers(id As UpdaterId)
            Registered(id).Triggers.Clear()
        End Sub

        Friend Shared Sub ExecuteUpdaters(document As Document, t As Transaction)
            document.InUpdaters = True
            Try
                For Each r In vRegs.ToList()
                    If r.Document IsNot Nothing AndAlso r.Document IsNot document Then Continue For
                    Dim data As New UpdaterData(document)
                    For Each trig In r.Triggers
                        If trig.Item1 IsNot Nothing AndAlso trig.Item1 IsNot document Then Continue For
                        Dim filter = trig.Item2, change = trig.Item3
                        Select Case change.What
                            Case ChangeType.Kind.Addition
                                For Each id In t.Added
                                    If filter.PassesFilter(document, id) Then data.Add(data.Added, id, change)
                                Next
                            Case ChangeType.Kind.Deletion
                                For Each e In t.Deleted
                                    If filter.PassesFilter(e) Then data.Add(data.Deleted, e.Id, change)
                                Next
                            Case ChangeType.Kind.Any, ChangeType.Kind.Parameter
                                For Each kv In t.Modified
                                    If t.Added.Contains(kv.Key) Then Continue For
                                    If change.What = ChangeType.Kind.Parameter AndAlso Not kv.Value.Contains(change.ParameterId) Then Continue For
                                    If filter.PassesFilter(document, kv.Key) Then data.Add(data.Modified, kv.Key, change)
                                Next
                        End Select
                    Next
                    If data.Triggered.Count > 0 Then r.Updater.Execute(data)
                Next
            Finally
                document.InUpdaters = False
            End Try
        End Sub
    End Class

End Namespace
