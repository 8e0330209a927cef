' Stands in for Revit's API (Autodesk.Revit.DB.ExternalService): the external service registry.
' Services and their servers live for the session.
Namespace Autodesk.Revit.DB.ExternalService

    Public Class ExternalServiceId
        Inherits GuidEnum
        Public Sub New(guid As Guid)
            MyBase.New(guid)
        End Sub
    End Class

    Public Class ExternalServices
        Public Class BuiltInExternalServices
            Public Shared ReadOnly Property ExternalResourceService As New ExternalServiceId(New Guid("7e1a1c8b-3c55-4a3e-9a1c-5b0c2d1e4f01"))
        End Class
    End Class

    Public Interface IExternalServer
        Function GetServerId() As Guid
        Function GetServiceId() As ExternalServiceId
        Function GetName() As String
        Function GetVendorId() As String
        Function GetDescription() As String
    End Interface

    ' The class sits in a module so that "ExternalService.ExternalService", written where both
    ' Autodesk.Revit.DB and Autodesk.Revit.DB.ExternalService are imported, still names it (VB would
    ' otherwise take the first "ExternalService" for the class, not the namespace).
    Public Module ExternalServiceTypes
    Public Class ExternalService
        Private vId As ExternalServiceId
        Private ReadOnly vServers As New List(Of IExternalServer)
        Friend Sub New(id As ExternalServiceId)
            vId = id
        End Sub
        Public ReadOnly Property ServiceId As ExternalServiceId
            Get
                Return vId
            End Get
        End Property
        Public Sub AddServer(server As IExternalServer)
            If server Is Nothing Then Throw New ArgumentNullException("server")
            If Not vId.Equals(server.GetServiceId()) Then Throw New ArgumentException("The server does not belong to this service.")
            If IsRegisteredServerId(server.GetServerId()) Then Throw New ArgumentException("A server with this id is already registered.")
            vServers.Add(server)
        End Sub
        Public Sub RemoveServer(serverId As Guid)
            If Not IsRegisteredServerId(serverId) Then Throw New ArgumentException("No server with this id is registered.")
            vServers.RemoveAll(Function(s) s.GetServerId() = serverId)
        End Sub
        Public Function IsRegisteredServerId(serverId As Guid) As Boolean
            Return vServers.Any(Function(s) s.GetServerId() = serverId)
        End Function
        Public Function GetRegisteredServerIds() As IList(Of Guid)
            Return vServers.Select(Function(s) s.GetServerId()).ToList()
        End Function
        Public Function GetServer(serverId As Guid) As IExternalServer
            Return vServers.FirstOrDefault(Function(s) s.GetServerId() = serverId)
        End Function
    End Class
    End Module

    Public NotInheritable Class ExternalServiceRegistry
        ''' <summary>
        ''' Only the external resource service is registered in this stub, so GetService gives
        ''' Nothing for any other service id. Revit's registry also holds its other built-in
        ''' services.
        ''' </summary>
        Private Shared ReadOnly vServices As New List(Of ExternalService) From {
            New ExternalService(ExternalServices.BuiltInExternalServices.ExternalResourceService)}
        Private Sub New()
        End Sub
        Public Shared Function GetService(serviceId As ExternalServiceId) As ExternalService
            Return vServices.FirstOrDefault(Function(s) s.ServiceId.Equals(serviceId))
        End Function
    End Class

End Namespace
