' Shows the snapshot ID and PDF path read at construction; clicking either label passes its value
' to RunProcess, and the button closes the window.
Imports System.Windows

Imports System
Imports System.Windows.Interop
Imports System.Security.Permissions
Imports Microsoft.VisualBasic

Public Class Frm_SnapShotSucess
        Public Sub New()
        Me.InitializeComponent()
        ' These are read once, so later changes to either value are not shown.
        lbl_snapshotURL.Content = snapshotID
        lbl_pdfLocation.Content = SnapShotPDFPath
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub lbl_pdfLocation_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        RunProcess(SnapShotPDFPath)
    End Sub

    Private Sub lbl_snapshotURL_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        RunProcess(snapshotID)
    End Sub
End Class
