' Revit external command that opens the Settings form as a modal dialog and reports success after
' it closes.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual)>
Public Class ExtCmd_Settings
    Implements IExternalCommand

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Try
            Dim frm As Settings = New Settings
            ' ShowDialog blocks until the form closes, so Succeeded is returned whatever the user
            ' did in it.
            frm.ShowDialog()
            Return Result.Succeeded
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return Result.Failed
        End Try
    End Function

End Class
