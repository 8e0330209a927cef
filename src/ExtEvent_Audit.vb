Imports System.Security.AccessControl
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Public Class ExtEvent_Audit
    Implements IExternalEventHandler
    Public _data As String
    Private _isCompleted As Boolean
    Public Property Test As String = ""

    ''' <summary>
    ''' Runs on Revit's main thread when the raised event is processed, where document access is
    ''' allowed.
    ''' </summary>
    Public Sub Execute(app As UIApplication) Implements IExternalEventHandler.Execute
        ' This needs an open model, because ActiveUIDocument is Nothing without one.
        Dim f As Frm_Audit = New Frm_Audit(app.ActiveUIDocument.Document)
        f.ShowDialog()
    End Sub

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        'Optional ordinary string as a name of this event'
        'Dialogs can get this string for making specific captions for registration specific events'

    End Function
End Class
