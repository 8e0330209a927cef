Imports System.Windows

''' <summary>
''' Asked when a dropped keynote has a second line: the short keynote (its title) or the long one
''' (its second line) sets ShortKeynote. Closing without a choice keeps the short keynote.
''' </summary>
Partial Public Class KeynoteChoice
    Public Sub New(title As String, lineTwoText As String)
        InitializeComponent()
        ShortKeynote = True
        txtShort.Text = title
        txtLong.Text = lineTwoText
    End Sub

    Private Sub btnShort_Click(sender As Object, e As RoutedEventArgs)
        ShortKeynote = True
        Me.Close()
    End Sub

    Private Sub btnLong_Click(sender As Object, e As RoutedEventArgs)
        ShortKeynote = False
        Me.Close()
    End Sub
End Class
