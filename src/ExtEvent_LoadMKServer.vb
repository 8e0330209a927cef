Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.UI
Public Class ExtEvent_LoadMKServer
    Implements IExternalEventHandler
    Public _data As String
    Private _isCompleted As Boolean
    Public Property Test As String = ""

    ''' <summary>
    ''' This runs through an external event so the service registry is changed inside a valid API
    ''' context.
    ''' </summary>
    Public Sub Execute(app As UIApplication) Implements IExternalEventHandler.Execute
        Try
            Dim service = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
            If service Is Nothing Then
            End If
            'Remove and add the server again'
            service.RemoveServer(SharedCode.mkServer.GetServerId())
            ' The server is removed first because the same server id cannot be registered twice.
            service.AddServer(SharedCode.mkServer)
        Catch ex As Exception
            ' An exception from either call stops the sequence, so the server may be left
            ' unregistered.
            MsgBox(ex.Message.ToString() & vbCrLf & ex.StackTrace().ToString())
        End Try

    End Sub

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        'Optional ordinary string as a name of this event'
        'Dialogs can get this string for making specific captions for registration specific events'
    End Function
End Class
