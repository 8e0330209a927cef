''' <summary>
''' A change message from the SignalR hub; MKJsonUtils files it under its SpecGUID.
''' </summary>
Public Class SignalRMsg
    Public Property SpecGUID As String
End Class
