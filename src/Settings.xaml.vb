Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Json

Public Class Settings
    ''' <summary>
    ''' Set by any credential edit; once a session exists, it decides whether closing the dialog
    ''' needs a fresh login.
    ''' </summary>
    Private credChanged As Boolean = False
    ''' <summary>
    ''' Holds the tab index from when the dialog opened, so a successful login can restore it even
    ''' if the view model's index changes in between.
    ''' </summary>
    Private _existingSelTabIndex As Integer

    Private Sub Settings_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Try
            Me.DataContext = SharedVM
            _existingSelTabIndex = SharedVM.SelectedTabIndex

            If SharedVM.LoggedIn = True Then
                ' A window with an active session is sized taller (497) than one without (350).
                Me.Height = 497
            Else
                Me.Height = 350
            End If
            lbl_version.Content = "MasterKey Version: " + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace.ToString)
        End Try
    End Sub
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim frm As New frm_Exceptions
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Logged in with unchanged credentials closes the dialog with no request. Every other case
    ''' closes it only when LogUserIn returns True, so a failed login leaves it open with the error
    ''' shown.
    ''' </summary>
    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        If SharedVM.LoggedIn Then
            If credChanged Then
                If LogUserIn() Then Me.Close()
            Else
                Me.Close()
            End If
        Else
            If LogUserIn() Then Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns True only for HTTP 200 with state "1". Any other status or state sets LoggedIn
    ''' False, moves to tab 0, and writes the message to both the view model and _errorMsg.
    ''' </summary>
    Private Function LogUserIn() As Boolean
        Try
            Dim Response As HttpResponseMessage
            Using client As New HttpClient()

                Dim _account As New Account With {
                   .grant_type = "password",
                   .username = SharedVM.Mk_Credentials.UserEmail,
                   .password = SharedVM.Mk_Credentials.UserPassword,
                   .userStatCADDesc = "string",
                   .userStatOS = "string"
               }
                ' Result blocks the calling thread until the server answers.
                Response = client.PostAsJsonAsync(mkAPIAddress & "/mk3/accounts", _account).Result
            End Using
            If Response.StatusCode = HttpStatusCode.OK Then
                Dim _Content As String = Response.Content.ReadAsStringAsync().Result
                Dim ap As Account_Ret = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Account_Ret)(_Content)
                If ap.state = "1" Then
                    SharedVM.Mk_Credentials.SessionToken = ap.data.sessionkey
                    SharedVM.Mk_Credentials.Message = ""
                    SharedVM.LoggedIn = True
                    Try
                        ' For example, an index of -1 becomes 1, while an index of 3 is replaced
                        ' by whatever index was captured when the dialog opened.
                        If SharedVM.SelectedTabIndex = -1 Then
                            SharedVM.SelectedTabIndex = 1
                        Else
                            SharedVM.SelectedTabIndex = _existingSelTabIndex
                        End If
                    Catch ex As Exception
                    End Try
                    ' Passing False overwrites the file, so only the latest sign-in is kept. Its
                    ' single line holds four encrypted fields joined by "|##|": user name, email,
                    ' password and session key, in that order. Any reader must split on that
                    ' separator and keep that order.
                    Dim writer As New System.IO.StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Masterkey\activationR3.txt", False)
                    Dim myenc As New EncryptStr("MasterKey")
                    writer.WriteLine(myenc.EncryptData(Environment.UserName) + "|##|" + myenc.EncryptData(SharedVM.Mk_Credentials.UserEmail) + "|##|" + myenc.EncryptData(SharedVM.Mk_Credentials.UserPassword) + "|##|" + myenc.EncryptData(ap.data.sessionkey))
                    writer.Close()
                    Return True
                Else
                    SharedVM.LoggedIn = False
                    SharedVM.Mk_Credentials.Message = ap.message.title + vbNewLine + vbNewLine + ap.message.display.content
                    SharedVM.SelectedTabIndex = 0
                    _errorMsg.Text = ap.message.title
                End If
            Else
                SharedVM.Mk_Credentials.Message = "Error" + vbNewLine + vbNewLine + Response.StatusCode.ToString
                SharedVM.LoggedIn = False
                SharedVM.SelectedTabIndex = 0
                _errorMsg.Text = "Error" + vbNewLine + vbNewLine + Response.StatusCode.ToString
            End If
            Return False
        Catch ex As Exception
            ' A failed request or a failed save of the sign-in is shown, and the dialog stays open.
            _errorMsg.Text = ex.GetBaseException().Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any change to the bound credential editors marks the credentials as changed, even if the
    ''' edit is reverted before closing.
    ''' </summary>
    Private Sub TextEdit_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        credChanged = True
    End Sub
End Class
