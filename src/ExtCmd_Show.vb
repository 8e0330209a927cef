' Revit external command that toggles a dockable pane identified by a fixed GUID, hiding it when
' shown and showing it otherwise.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual)>
Public Class ExtCmd_Show
    Implements IExternalCommand

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Try
            Dim uiapp As UIApplication = commandData.Application
            ' The GUID must match the ID under which the pane is registered for GetDockablePane to
            ' find it.
            Dim Uid As DockablePaneId = New DockablePaneId(New Guid("747d174f-331d-4474-aec9-a21e1be1818a"))
            Dim dp As DockablePane = uiapp.GetDockablePane(Uid)
            If dp.IsShown() Then
                dp.Hide()
            Else
                dp.Show()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Errors are only shown in a message box, so Succeeded is returned even after an
        ' exception.
        Return Result.Succeeded
    End Function


End Class
