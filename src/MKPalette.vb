' Keeps a dockable Revit palette in step with the active document and handles sign-in to a
' specification service. Logging in posts the user's credentials, stores the returned session key
' on the shared view model, writes encrypted credentials to a file, loads the specification
' summary and then chooses a tab for the active document. After login, the view-activation and
' document-open handlers route through showDocumentSpec. That method reads the project GUID stored
' in the document, compares the cached specification's update date with the server's, and sets
' UseCache and SpecGUIDHasChanged before showing tab 2. A document without a committed
' specification gets tab 1, and a family document gets tab 4.
Imports System.IO
Imports System.Text.Json
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.Http.Json
Imports System.Net
Imports System.Web
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Microsoft.AspNetCore.SignalR.Client
Imports Microsoft.Deployment.WindowsInstaller
Imports Newtonsoft.Json.Linq
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports Syncfusion.WinForms.Core.Extensions
Imports System.ComponentModel
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms
Imports System.Windows.Input

Partial Public Class MKPalette
    Inherits System.Windows.Controls.UserControl
    Implements IDockablePaneProvider

    'Login
    Async Sub Application_ViewActivated(ByVal sender As Object, args As ViewActivatedEventArgs)

        Dim myVM As Object

        Try
            ' FindResource throws when the key is missing rather than returning Nothing, so the
            ' surrounding Try also covers a palette that lacks the resource.
            myVM = Me.FindResource("MyViewModelInstance")

            If myVM Is Nothing Then Exit Sub

            Dim myVM_VM As VM_Main = TryCast(myVM, VM_Main)

            If myVM_VM Is Nothing Then Exit Sub

            ' Before login there is no session token, so switching views changes nothing on the
            ' palette.
            If Not myVM_VM.LoggedIn Then Exit Sub

            ' Family documents carry no specification; tab 4 is shown and IsNotFamilyDoc is
            ' cleared so the view can react.
            If args.Document.IsFamilyDocument Then
                myVM_VM.IsNotFamilyDoc = False
                myVM_VM.SelectedTabIndex = 4
            Else
                Dim previousPath = args.PreviousActiveView.Document.PathName
                Dim currentPath = args.Document.PathName

                ' Comparing file paths means moving between views of the same document does
                ' nothing, and only activating a view of a different file reloads the
                ' specification.
                If previousPath <> currentPath Then


                    Dim jsonUtils As New MKJsonUtils
                    ' This runs before showDocumentSpec overwrites SelectedSpecGUID, so the GUID
                    ' exported here is still the one selected for the previously active document.
                    jsonUtils.ExportSnapFile(SharedVM.SelectedSpecGUID)


                    Await showDocumentSpec(myVM_VM, args.Document)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shows the document's committed specification on tab 2, or the specification list on tab 1
    ''' when it has none. Used for a document switch and for a newly opened document.
    ''' </summary>
    Private Async Function showDocumentSpec(myVM_VM As VM_Main, doc As Document) As Task
        ' readPGUIDData returns Nothing when the document has no committed specification, which
        ' sends it to the else branch and tab 1.
        Dim res As Cl_SelectedProject = readPGUIDData(doc)


        If res IsNot Nothing Then
            'True indicates that the doc has a valid committed specification

            myVM_VM.SelectedProjectInfo = res

            myVM_VM.SelectedSpecGUID = res.ProjectGUID

            ' The cache is keyed by project GUID, for example a GUID g is looked up as "g.json";
            ' Nothing means no cached copy exists.
            Dim cachedJson As String = readFromCache(res.ProjectGUID & ".json")
            If cachedJson IsNot Nothing Then

                Dim fullResponse = JsonConvert.DeserializeObject(Of NS_SpecData.SpecDataRoot)(cachedJson)

                'First check version against loaded cached data
                Using _client As New HttpClient()
                    _client.DefaultRequestHeaders.Add("sessionKey", SharedVM.Mk_Credentials.SessionToken)
                    ' This request has no Try of its own, so a failure propagates to the calling
                    ' handler's Catch and the flags and tab are left unchanged.
                    Dim lastUpdated As NS_SpecLastUpdated.SpecLastUpdated = Await _client.GetFromJsonAsync(Of NS_SpecLastUpdated.SpecLastUpdated)(
                                    mkAPIAddress & "/mk3/specs-last-updated/" & res.ProjectGUID & "?versionKey=YOUR_VERSION_KEY"
                                    )

                    ' Both dates are compared as text. For example, if the server's dateUpdated is
                    ' later than the one in the cached file, the strings differ and UseCache
                    ' becomes False, so the cache is not used. SpecGUIDHasChanged is set True in
                    ' every branch; only UseCache differs between them.
                    If lastUpdated.data.dateUpdated.ToString <> fullResponse.data.specData.specification.dateUpdated.ToString Then
                        myVM_VM.UseCache = False
                        SpecGUIDHasChanged = True
                    Else
                        myVM_VM.UseCache = True
                        SpecGUIDHasChanged = True
                    End If
                End Using
            Else

                myVM_VM.UseCache = False
                SpecGUIDHasChanged = True
            End If

            myVM_VM.IsNotFamilyDoc = True
            myVM_VM.PBarVisibility = Visibility.Visible


            myVM_VM.Status = "Getting selected specification data"

            myVM_VM.TopLabel = res.ProjectName

            ' When tab 2 is already shown, the detail source is regenerated directly here;
            ' otherwise this method only switches to tab 2 and does not call
            ' GenerateSpecDetailSource itself.
            If myVM_VM.SelectedTabIndex = 2 Then
                Await myVM_VM.GenerateSpecDetailSource()
            Else
                myVM_VM.SelectedTabIndex = 2
            End If

            ' The progress bar shown above is hidden again once the tab has been set or the detail
            ' source has finished generating.
            myVM_VM.PBarVisibility = Visibility.Hidden
        Else
            myVM_VM.IsNotFamilyDoc = True
            myVM_VM.SelectedTabIndex = 1
        End If
    End Function

    ''' <summary>
    ''' A document opened while another project is open is shown by Application_ViewActivated when
    ''' its view opens. The session's first document (or one opened after all others closed) has no
    ''' previous view there, so it is shown here. Linked documents are never shown.
    ''' </summary>
    Private Async Sub Application_DocumentOpened(sender As Object, e As DocumentOpenedEventArgs)
        Try
            Dim myVM_VM As VM_Main = TryCast(Me.FindResource("MyViewModelInstance"), VM_Main)
            If myVM_VM Is Nothing OrElse Not myVM_VM.LoggedIn OrElse e.Document.IsLinked Then Exit Sub
            ' The handler continues only when the opened document is the only non-linked one. For
            ' example, opening B while A is open exits here, and B is left to
            ' Application_ViewActivated.
            For Each d As Document In e.Document.Application.Documents
                If d IsNot e.Document AndAlso Not d.IsLinked Then Exit Sub
            Next
            If e.Document.IsFamilyDocument Then
                myVM_VM.IsNotFamilyDoc = False
                myVM_VM.SelectedTabIndex = 4
            Else
                Await showDocumentSpec(myVM_VM, e.Document)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Signs in with the email and password held on the view model and, on success, prepares the
    ''' palette for the active document in the same way showDocumentSpec does, but it also fetches
    ''' the specification summary first.
    ''' </summary>
    Private Async Sub Button_Click_Login(sender As Object, e As RoutedEventArgs)

        Dim myVM As Object

        myVM = Me.FindResource("MyViewModelInstance")

        If myVM Is Nothing Then Exit Sub

        Dim myVM_VM As VM_Main = TryCast(myVM, VM_Main)

        If myVM_VM Is Nothing Then Exit Sub


        'LoggedIn
        myVM_VM.LoggedIn = Not myVM_VM.LoggedIn

        Dim response As HttpResponseMessage
        Using client As New HttpClient
            Dim loginAccount = New Account() With {
                .grant_type = "password",
                .username = myVM_VM.Mk_Credentials.UserEmail,
                .password = myVM_VM.Mk_Credentials.UserPassword,
                .userStatCADDesc = "string",
                .userStatOS = "string"
                }
            ' A request that fails, such as with no network, is shown on the login tab like a
            ' refused status.
            Try
                response = Await client.PostAsJsonAsync(mkAPIAddress & "/mk3/accounts", loginAccount)
            Catch ex As Exception
                myVM_VM.Mk_Credentials.Message = "Error" & vbCrLf & vbCrLf & ex.Message
                myVM_VM.LoggedIn = False
                myVM_VM.SelectedTabIndex = 0 'redirect to login tab
                Exit Sub
            End Try
        End Using

        ' A non-OK status shows its enum name under "Error", for example "Unauthorized" for a 401
        ' reply.
        If response.StatusCode = HttpStatusCode.OK Then
            Dim jsonString = Await response.Content.ReadAsStringAsync()
            Dim myData = JsonConvert.DeserializeObject(Of Account_Ret)(jsonString)
            ' A state of "1" is the service's success marker; any other state is shown as a
            ' refusal with the message title and display content.
            If myData.state = "1" Then
                ' SharedVM already holds this view model (set in New). The view-activation handler
                ' and the cache checks read the session token through it.
                SharedVM = myVM_VM
                myVM_VM.Mk_Credentials.SessionToken = myData.data.sessionkey
                myVM_VM.Mk_Credentials.Message = ""
                myVM_VM.LoggedIn = True


                'Connect to SignalR
                Call connect2SignalRHub(myData.data.sessionkey) 'session key


                'Store Cred on file
                'activationR3.txt file base 64 string
                Dim fc As New StreamWriter(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\Masterkey\activationR3.txt", False)
                Dim encOBJ As New EncryptStr("MasterKey")
                fc.WriteLine(encOBJ.EncryptData(Environment.UserName) & "|##|" & encOBJ.EncryptData(myVM_VM.Mk_Credentials.UserEmail) & "|##|" & encOBJ.EncryptData(myVM_VM.Mk_Credentials.UserPassword) & "|##|" & encOBJ.EncryptData(myData.data.sessionkey))
                fc.Close()

                'Populate CO, SP, DE tree and set license info
                If Not SharedUIApplication.ActiveUIDocument.Document.IsFamilyDocument Then
                    Dim res As Cl_SelectedProject = readPGUIDData(SharedUIApplication.ActiveUIDocument.Document)

                    If res IsNot Nothing Then 'True indicates that the doc has a valid committed specification

                        Using _client As New HttpClient()
                            _client.DefaultRequestHeaders.Add("sessionKey", myVM_VM.Mk_Credentials.SessionToken)
                            Dim specSummary As NS_SpecSummary.SpecSummary = Nothing
                            Try
                                ' A failed first attempt is swallowed and leaves specSummary as
                                ' Nothing, which starts the retry loop below.
                                specSummary = Await _client.GetFromJsonAsync(Of NS_SpecSummary.SpecSummary)(
                                                    mkAPIAddress & "/mk3/specs-summary?versionKey=" & myVM_VM.Mk_Credentials.VersionKey
                                                    )
                            Catch ex As Exception

                            End Try

                            If specSummary Is Nothing Then
                                'need to loop until not nothing
                                Dim i As Integer = 0
                                ' The loop makes up to five more attempts, one second apart, each
                                ' with a new client. In the worst case there are six requests and
                                ' about five seconds of waiting before the code gives up.
                                While specSummary Is Nothing AndAlso i < 5 '5 attempts
                                    Await Task.Delay(1000)
                                    Using _client2 As New HttpClient()
                                        _client2.DefaultRequestHeaders.Add("sessionKey", myVM_VM.Mk_Credentials.SessionToken)
                                        Try
                                            specSummary = Await _client2.GetFromJsonAsync(Of NS_SpecSummary.SpecSummary)(
                                                        mkAPIAddress & "/mk3/specs-summary?versionKey=" & myVM_VM.Mk_Credentials.VersionKey
                                                        )
                                        Catch ex As Exception

                                        End Try
                                    End Using
                                    i += 1
                                End While
                            End If


                            ' Any state other than "1" is treated as an expired session and logs
                            ' the user out. With no answer at all the list is fetched again when
                            ' tab 1 opens.
                            If specSummary Is Nothing Then
                            ElseIf specSummary.state = "1" Then
                                ' The keynote display preferences are copied onto the credentials
                                ' before populateCompanySpecTree runs, since that call receives
                                ' the whole view model.
                                myVM_VM.Mk_SpecSummary = specSummary
                                myVM_VM.Mk_Credentials.KeynoteDisplayPrefID = specSummary.data.keynoteDisplayPrefID
                                myVM_VM.Mk_Credentials.KeynoteDisplayExceptions = specSummary.data.keynoteDisplayExceptions
                                Call populateCompanySpecTree(myVM_VM)
                            Else
                                myVM_VM.LoggedIn = False 'force user to logout because the session expired
                                myVM_VM.Mk_Credentials.Message = specSummary.message.title & vbCrLf & vbCrLf & specSummary.message.desc
                                myVM_VM.SelectedTabIndex = 0 'redirect to login tab
                                Exit Sub
                            End If
                        End Using

                        myVM_VM.SelectedProjectInfo = res

                        myVM_VM.SelectedSpecGUID = res.ProjectGUID

                        ' This repeats the cache check in showDocumentSpec. The difference is that
                        ' a failed last-updated request leaves lastUpdated as Nothing, which
                        ' discards the cache instead of propagating.
                        Dim cachedJson As String = readFromCache(res.ProjectGUID & ".json")
                        If cachedJson IsNot Nothing Then

                            Dim fullResponse = JsonConvert.DeserializeObject(Of NS_SpecData.SpecDataRoot)(cachedJson)

                            'First check version against loaded cached data
                            Using _client As New HttpClient()
                                _client.DefaultRequestHeaders.Add("sessionKey", SharedVM.Mk_Credentials.SessionToken)
                                Dim lastUpdated As NS_SpecLastUpdated.SpecLastUpdated = Nothing
                                ' A failed request, such as an error status, discards the cache.
                                Try
                                    lastUpdated = Await _client.GetFromJsonAsync(Of NS_SpecLastUpdated.SpecLastUpdated)(
                                            mkAPIAddress & "/mk3/specs-last-updated/" & res.ProjectGUID & "?versionKey=YOUR_VERSION_KEY"
                                            )
                                Catch ex As Exception

                                End Try

                                ' The Nothing test comes first so that OrElse never reads data
                                ' from a missing reply.
                                If lastUpdated Is Nothing OrElse lastUpdated.data.dateUpdated.ToString <> fullResponse.data.specData.specification.dateUpdated.ToString Then
                                    myVM_VM.UseCache = False
                                    SpecGUIDHasChanged = True
                                Else
                                    myVM_VM.UseCache = True
                                    SpecGUIDHasChanged = True
                                End If
                            End Using
                        Else

                            myVM_VM.UseCache = False
                            SpecGUIDHasChanged = True
                        End If

                        myVM_VM.IsNotFamilyDoc = True
                        ' Only the tab index is set here; GenerateSpecDetailSource is not called
                        ' on this path.
                        myVM_VM.SelectedTabIndex = 2
                    Else
                        myVM_VM.IsNotFamilyDoc = True
                        myVM_VM.SelectedTabIndex = 1
                    End If
                Else
                    myVM_VM.IsNotFamilyDoc = False
                    myVM_VM.SelectedTabIndex = 4
                End If
            Else
                myVM_VM.LoggedIn = False
                myVM_VM.Mk_Credentials.Message = myData.message.title & vbCrLf & vbCrLf & myData.message.display.content
                myVM_VM.SelectedTabIndex = 0 'redirect to login tab
            End If
        Else
            myVM_VM.Mk_Credentials.Message = "Error" & vbCrLf & vbCrLf & response.StatusCode.ToString
            myVM_VM.LoggedIn = False
            myVM_VM.SelectedTabIndex = 0 'redirect to login tab
        End If

    End Sub

End Class
