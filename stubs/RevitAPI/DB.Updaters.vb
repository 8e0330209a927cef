' Stands in for Revit's API (Autodesk.Revit.DB): dynamic model updaters (IUpdater, UpdaterRegistry).
Namespace Autodesk.Revit.DB

    Public Class AddInId
        ''' <summary>
        ''' The Guid is discarded in this stub. Revit's AddInId keeps it and returns it from
        ''' GetGUID.
        ''' </summary>
        Public Sub New(val As Guid)
        End Sub
    End Class

    Public Class UpdaterId
        Private vGuid As Guid
        Public Sub New(addInId As AddInId, updaterGuid As Guid)
            vGuid = updaterGuid
        End Sub
        ''' <summary>
        ''' Equality here looks only at the updater Guid, because the add-in id is dropped in the
        ''' constructor. Revit's UpdaterId holds both the add-in id and the updater Guid.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, UpdaterId)
            Return o IsNot Nothing AndAlso o.vGuid = vGuid
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return vGuid.GetHashCode()
        End Function
    End Class

    Public Enum ChangePriority
        Annotations = 2
    End Enum

    Public Class ChangeType
        Friend Enum Kind
            Addition
            Parameter
        End Enum
        Friend ReadOnly What As Kind
        Friend ReadOnly ParameterId As ElementId
        Friend Sub New(what As Kind, parameterId As ElementId)
            Me.What = what
            Me.ParameterId = parameterId
        End Sub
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
    End Class

    Public Class UpdaterInfo
        Private vName As String
        Friend Sub New(updater As IUpdater)
            vName = updater.GetUpdaterName()
        End Sub
        Public ReadOnly Property UpdaterName As String
            Get
                Return vName
            End Get
        End Property
    End Class

    ''' Registered updaters live for the session. On Commit each updater whose triggers match the
    ''' transaction's changes is executed once; its own writes apply directly and trigger nothing.
    Public NotInheritable Class UpdaterRegistry
        Private Class Registration
            Public Updater As IUpdater
            Public ReadOnly Triggers As New List(Of Tuple(Of ElementFilter, ChangeType))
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

        ''' <summary>
        ''' isOptional is ignored here, and SetIsUpdaterOptional below only checks that the updater
        ''' is registered. Revit records the flag and uses it when a document needing the updater
        ''' opens without it.
        ''' </summary>
        Public Shared Sub RegisterUpdater(updater As IUpdater, isOptional As Boolean)
            If Find(updater.GetUpdaterId()) IsNot Nothing Then Throw New ArgumentException("An updater with this id is already registered.")
            vRegs.Add(New Registration With {.Updater = updater})
        End Sub
        Public Shared Function IsUpdaterRegistered(id As UpdaterId) As Boolean
            Return Find(id) IsNot Nothing
        End Function
        Public Shared Function GetRegisteredUpdaterInfos() As IList(Of UpdaterInfo)
            Return vRegs.Select(Function(r) New UpdaterInfo(r.Updater)).ToList()
        End Function
        Public Shared Sub SetIsUpdaterOptional(id As UpdaterId, isOptional As Boolean)
            Registered(id)
        End Sub
        Public Shared Sub AddTrigger(id As UpdaterId, filter As ElementFilter, change As ChangeType)
            Registered(id).Triggers.Add(Tuple.Create(filter, change))
        End Sub

        Friend Shared Sub ExecuteUpdaters(document As Document, t As Transaction)
            document.InUpdaters = True
            Try
                ' Updaters run in registration order, and GetChangePriority is never consulted,
                ' whereas Revit orders updater execution by change priority.
                For Each r In vRegs.ToList()
                    Dim data As New UpdaterData(document)
                    For Each trig In r.Triggers
                        Dim filter = trig.Item1, change = trig.Item2
                        Select Case change.What
                            Case ChangeType.Kind.Addition
                                For Each id In t.Added
                                    If filter.PassesFilter(document, id) Then data.Add(data.Added, id, change)
                                Next
                            Case ChangeType.Kind.Parameter
                                For Each kv In t.Modified
                                    If t.Added.Contains(kv.Key) Then Continue For
                                    If Not kv.Value.Contains(change.ParameterId) Then Continue For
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
