Imports System.Windows

''' <summary>
''' The Settings "Defaults" window: the keynote display case and its exceptions, as the
''' specification summary set them on Mk_Credentials.
''' </summary>
Partial Public Class frm_Exceptions
    Public Sub New()
        InitializeComponent()
        Me.DataContext = SharedVM.Mk_Credentials
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub
End Class
