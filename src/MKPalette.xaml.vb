Imports System.Windows
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Events
Imports Syncfusion.UI.Xaml.TreeView
Imports Syncfusion.UI.Xaml.TreeView.Engine
Imports Syncfusion.UI.Xaml.TreeView.Helpers
Imports DevExpress.Xpf.Core
Imports Newtonsoft.Json
Imports Microsoft.AspNetCore.SignalR.Client
Imports System.Windows.Media

Partial Public Class MKPalette
    Inherits System.Windows.Controls.UserControl
    Implements IDockablePaneProvider


    ''' <summary>
    ''' Hub connection created by connect2SignalRHub once a saved session validates; held in a field
    ''' so its message subscription and Closed handler stay reachable while the palette exists.
    ''' </summary>
    Dim signalRCon As HubConnection
    Private _rmcNode As TreeViewNode
    Dim _webBrowserInitialized As Boolean = False
    Dim _webBrowserMasterBIMInitialized As Boolean = False
    Dim tokenList As New List(Of String)
    Dim tokenListSpecLst As New List(Of String)
    Dim NodeIsBeingDrgged As Boolean = False


    ''' <summary>
    ''' Revit calls this for the pane registered with this provider, and the palette hands itself
    ''' over as the pane's content. Only builds with the ReVit2026 symbol also set an initial state:
    ''' floating, with minimum sizes and a tab position behind the Project Browser. Other builds
    ''' only set visibility.
    ''' </summary>
    Sub SetupDockablePane(data As DockablePaneProviderData) Implements IDockablePaneProvider.SetupDockablePane
        data.FrameworkElement = Me

        ' Create your state object.

#If ReVit2026 Then
        Dim state As New DockablePaneState

        ' Define your DockPosition.
        ' State is inactive by default, but you can activate it by setting state.Show to true.
        state.DockPosition = DockPosition.Floating

        ' These are minimums the pane cannot be shrunk below, not its starting size.
        state.MinimumHeight = 800
        state.MinimumWidth = 400
        ' When docked, the pane joins the Project Browser's tab group instead of taking a new
        ' slot.
        state.TabBehind = Autodesk.Revit.UI.DockablePanes.BuiltInDockablePanes.ProjectBrowser

        ' Finally, set the initial state of your pane.
        data.InitialState = state
#End If

        ' Outside the conditional block, so every build shows the pane the first time it loads.
        data.VisibleByDefault = True


    End Sub


    ''' <summary>
    ''' Order matters here. InitializeComponent must run before FindResource, because the view model
    ''' resource is defined in the XAML. SharedVM is set first so the theme pass and LogUserIn below
    ''' can use it.
    ''' </summary>
    Sub New()


        InitializeComponent()
        SharedCode.SharedVM = FindResource("MyViewModelInstance")

        ' The outer handler reports any exception in a message box instead of letting it escape
        ' the constructor.
        Try

            ' External events let this modeless WPF code queue work that Revit runs in its own API
            ' context. Each is created in its own Try, so one failure does not stop the others
            ' from being created.
            Try
                SharedCode.ExtEventHandler_ChangeSpec = New ExtEvent_ChangeSpec
                SharedCode.extEventChangeSpec = ExternalEvent.Create(SharedCode.ExtEventHandler_ChangeSpec)
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            End Try
            Try
                SharedCode.ExtEventHandler_ReloadSpec = New ExtEvent_ReloadSpec
                SharedCode.extEventReloadSpec = ExternalEvent.Create(SharedCode.ExtEventHandler_ReloadSpec)
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            End Try

            Try
                SharedCode.ExtEventHandler_Audit = New ExtEvent_Audit
                SharedCode.extEventAudit = ExternalEvent.Create(SharedCode.ExtEventHandler_Audit)
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            End Try


            ' SharedCode.SharedUIApplication must already be set before the palette is built; if
            ' it is Nothing, these lines throw and the outer handler reports it.
            AddHandler SharedCode.SharedUIApplication.ViewActivated, AddressOf Application_ViewActivated
            AddHandler SharedCode.SharedUIApplication.Application.DocumentOpened, AddressOf Application_DocumentOpened
            AddHandler SharedCode.SharedUIApplication.Application.DocumentClosing, AddressOf Application_DocumentClosing
            AddHandler SharedCode.SharedUIApplication.Idling, AddressOf revitIdle


            ' Sets RevitDarkMode from the current Revit theme. Value 1 is handled as light and any
            ' other value as dark. This runs even if registering the dark theme fails below.
            Dim myData As Object = FindResource("MyViewModelInstance")

            If myData IsNot Nothing Then
                Dim viewModel As VM_Main = TryCast(myData, VM_Main)
                If viewModel IsNot Nothing Then
                    ' Access the properties of the ViewModel
                    If UIThemeManager.CurrentTheme = 1 Then
                        viewModel.RevitDarkMode = False
                    Else
                        viewModel.RevitDarkMode = True
                    End If
                End If
            End If


            Try

                ' The custom DevExpress theme is registered once per process. FindTheme returns
                ' Nothing only the first time, so later palettes reuse the registration and leave
                ' SharedCode.darkTheme unassigned.
                Dim theme = DevExpress.Xpf.Core.Theme.FindTheme("MK3Dark")
                If theme Is Nothing Then
                    ' Create custom theme
                    SharedCode.darkTheme = New DevExpress.Xpf.Core.Theme("MK3Dark", "DevExpress.Xpf.Themes.MK3Dark.v23.2", "Standard Themes")
                    SharedCode.darkTheme.AssemblyName = "DevExpress.Xpf.Themes.MK3Dark.v23.2"
                    DevExpress.Xpf.Core.Theme.RegisterTheme(SharedCode.darkTheme)
                Else
                    ' Use existing theme
                End If

                ' Subscribed inside the Try, so if registration throws, the handler is never
                ' attached and darkThemeFailed stays set for the checks below.
                AddHandler SharedCode.SharedUIApplication.ThemeChanged, AddressOf themeChanged
            Catch ex As Exception
                SharedCode.Logger("Dark Theme failed on startup.  Please contact Priravia Support for further help!")
                SharedCode.Logger(ex.Message & vbNewLine & ex.StackTrace)
                SharedCode.darkThemeFailed = True
            End Try


            mk_Tabs.Margin = New Thickness(10, 32, 10, 42)

            ' Runs before the first theme pass; it may reassign SharedVM to the resource instance.
            LogUserIn()

            ' ThemeChanged fires only on a later switch, so the current theme is applied once
            ' here. Both arguments are Nothing because the handler never reads them.
            If SharedCode.darkThemeFailed = False Then
                themeChanged(Nothing, Nothing)
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Sub



    ''' <summary>
    ''' Maps Revit's theme onto DevExpress theme names and brushes for the palette and its child
    ''' controls. Light uses Office2016White with a white background and black label; dark uses
    ''' MK3Dark with custom colours. Per-control Try blocks keep one failing control from aborting
    ''' the rest. Any other exception falls back to the light look on the palette and status bar. It
    ''' does nothing once darkThemeFailed is set.
    ''' </summary>
    Private Sub themeChanged(sender As Object, e As Autodesk.Revit.UI.Events.ThemeChangedEventArgs)

        If SharedCode.darkThemeFailed = False Then
            Try

                ' Same mapping as the constructor: 1 means light and anything else means dark.
                If UIThemeManager.CurrentTheme = 1 Then

                    SharedCode.SharedVM.RevitDarkMode = False


                    DevExpress.Xpf.Core.ThemeManager.SetThemeName(Me, "Office2016White")
                    mainGrid.Background = New SolidColorBrush(Colors.White)


                    Lbl_Top.Foreground = New SolidColorBrush(Colors.Black)


                    Try
                        DevExpress.Xpf.Core.ThemeManager.SetThemeName(TopMenuBar, "Office2016White")
                    Catch ex As Exception

                    End Try
                    Try
                        DevExpress.Xpf.Core.ThemeManager.SetThemeName(devExpress_Tokin, "Office2016White")
                    Catch ex As Exception

                    End Try
                    Try
                        DevExpress.Xpf.Core.ThemeManager.SetThemeName(devExpress_Tokin2, "Office2016White")
                    Catch ex As Exception

                    End Try

                    DevExpress.Xpf.Core.ThemeManager.SetThemeName(txtBox_StatusBar, "Office2016White")
                    Try
                        DevExpress.Xpf.Core.ThemeManager.SetThemeName(txtBox_StatusBar, "Office2016White")
                    Catch ex As Exception

                    End Try
                    ' Tab header colours depend on both the theme and each tab's selected state,
                    ' so they are recomputed after the switch.
                    For Each item As DXTabItem In mk_Tabs.Items
                        SharedCode.setTabTextColor(item, item.IsSelected)
                    Next

                Else
                    SharedCode.SharedVM.RevitDarkMode = True

                    Dim myColor As String

                    ' ColorConverter reads #RRGGBB as opaque: 3B, 44, 53 give red 59, green 68,
                    ' blue 83, a dark slate.
                    myColor = "#3B4453"


                    Dim newColor As Color
                    newColor = CType(ColorConverter.ConvertFromString(myColor), Color)

                    Dim scb As New SolidColorBrush(newColor)

                    mainGrid.Background = scb


                    DevExpress.Xpf.Core.ThemeManager.SetThemeName(Me, "MK3Dark")

                    ' Hex 82, 94, B2 give 130, 148, 178, a lighter blue-grey that stays readable
                    ' on the dark background.
                    myColor = "#8294B2"

                    newColor = CType(ColorConverter.ConvertFromString(myColor), Color)

                    Lbl_Top.Foreground = New SolidColorBrush(newColor)

                    Try
                        DevExpress.Xpf.Core.ThemeManager.SetThemeName(TopMenuBar, "MK3Dark")
                    Catch ex As Exception

                    End Try
                    Try
                        DevExpress.Xpf.Core.ThemeManager.SetThemeName(devExpress_Tokin, "MK3Dark")
                    Catch ex As Exception

                    End Try

                    Try
                        DevExpress.Xpf.Core.ThemeManager.SetThemeName(devExpress_Tokin2, "MK3Dark")
                    Catch ex As Exception

                    End Try


                    DevExpress.Xpf.Core.ThemeManager.SetThemeName(txtBox_StatusBar, "MK3Dark")
                    Try
                        DevExpress.Xpf.Core.ThemeManager.SetThemeName(txtBox_StatusBar, "MK3Dark")
                    Catch ex As Exception

                    End Try

                End If
                ' Runs for both branches, so tab colours always follow the theme that was just
                ' applied.
                For Each item As DXTabItem In mk_Tabs.Items
                    SharedCode.setTabTextColor(item, item.IsSelected)
                Next

            Catch ex As Exception
                ' Fallback path: logs the error and forces the light theme so the palette stays
                ' usable.
                SharedCode.Logger(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString)
                DevExpress.Xpf.Core.ThemeManager.SetThemeName(Me, "Office2016White")
                mainGrid.Background = New SolidColorBrush(Colors.White)

                DevExpress.Xpf.Core.ThemeManager.SetThemeName(txtBox_StatusBar, "Office2016White")
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Idling fires over and over. This handler acts only when SharedCode.ProcessedIdle is set. It
    ''' clears that flag and the keynote-drop flag together, so the log line appears once each time
    ''' the flag is raised, not on every idle tick.
    ''' </summary>
    Private Sub revitIdle(sender As Object, ByVal e As Autodesk.Revit.UI.Events.IdlingEventArgs)

        If SharedCode.ProcessedIdle Then
            Try
                SharedCode.isKeynoteBeingDropped = False
                SharedCode.ProcessedIdle = False

                SharedCode.Logger("=======================================revit Is now Idle===========================================")

            Catch ex As Exception

            End Try

        End If


    End Sub


    ''' <summary>
    ''' When the user is logged in, this saves a snap file for the selected specification, then
    ''' clears the selection. It marks the specification as changed and moves to tab 1. Nothing
    ''' happens when logged out. Errors are swallowed so document closing is never interrupted.
    ''' </summary>
    Private Sub Application_DocumentClosing(sender As Object, ByVal e As DocumentClosingEventArgs)
        Try
            If SharedCode.SharedVM.LoggedIn Then
                Dim jsonUtils As New MKJsonUtils
                ' The export must come before the GUID is cleared, because it receives the GUID's
                ' current value.
                jsonUtils.ExportSnapFile(SharedCode.SharedVM.SelectedSpecGUID)
                SharedCode.SharedVM.SelectedSpecGUID = ""
                SharedCode.SpecGUIDHasChanged = True
                SharedCode.SharedVM.SelectedTabIndex = 1
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Restores a saved session from an encrypted file and checks it against the API. Only a
    ''' response with state "1" logs the user in. A missing file, an empty session key, or any other
    ''' state sends the user to tab 0 with a login prompt. A non-OK HTTP status leaves the view
    ''' model unchanged.
    ''' </summary>
    Private Sub LogUserIn()

        ' Creates the add-in folder under roaming application data on first run, so the file check
        ' and any later save have a parent directory.
        If Not System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Masterkey") Then
            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Masterkey")
        End If
        If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Masterkey\activationR3.txt") Then
            Try

                Dim theText = IO.File.ReadAllText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Masterkey\activationR3.txt")
                ' Text such as "x|##|u|##|p|##|k" splits into four parts. Index 0 is ignored and
                ' parts 1 to 3 are decrypted. With fewer parts, indexing throws and the message
                ' box below shows the error.
                Dim splitUp() As String = Split(theText, "|##|")
                Dim encryptDecrypt As New EncryptStr("MasterKey")
                Dim userLogin As New UsersLoginInfo With {.username = encryptDecrypt.DecryptData(splitUp(1)), .password = encryptDecrypt.DecryptData(splitUp(2)), .sessionKey = encryptDecrypt.DecryptData(splitUp(3))}


                If userLogin.sessionKey <> "" Then
                    ' The .Result calls block until each response arrives, so the palette
                    ' constructor waits on this network round trip.
                    Using client = New System.Net.Http.HttpClient
                        ' The session key travels as a custom header, the same way the hub
                        ' connection sends it later.
                        client.DefaultRequestHeaders.Add("sessionKey", userLogin.sessionKey)
                        Dim apiResponse = client.GetAsync(SharedCode.mkAPIAddress & "/mk3/mk-version/get-current-mk-version-message" & "?versionKey=" & "YOUR_VERSION_KEY").Result

                        If apiResponse.StatusCode = Net.HttpStatusCode.OK Then
                            Dim restResults = apiResponse.Content.ReadAsStringAsync.Result
                            Dim versionResults As NS_MKVersion.MK_Version = JsonConvert.DeserializeObject(Of NS_MKVersion.MK_Version)(restResults)
                            ' Only the literal state "1" counts as a valid session; every other
                            ' value falls through to the login prompt.
                            If versionResults.state = "1" Then

                                Dim myData As Object = FindResource("MyViewModelInstance")
                                If myData IsNot Nothing Then
                                    Dim viewModel As VM_Main = TryCast(myData, VM_Main)
                                    If viewModel IsNot Nothing Then
                                        ' Stores the resource instance as the shared view model,
                                        ' so other code sees the same object the XAML binds to.
                                        SharedCode.SharedVM = viewModel
                                        viewModel.Mk_Credentials.SessionToken = userLogin.sessionKey
                                        viewModel.Mk_Credentials.UserEmail = userLogin.username
                                        viewModel.Mk_Credentials.UserPassword = userLogin.password
                                        viewModel.LoggedIn = True
                                        viewModel.SelectedTabIndex = 1
                                        ' Starts the hub only after the session validates. The
                                        ' Async Sub returns at its first Await, so login does not
                                        ' wait for the connection.
                                        connect2SignalRHub(userLogin.sessionKey)
                                        SharedCode.LoggedInDomainEmail = userLogin.username
                                    End If
                                End If
                            Else

                                Dim myData As Object = FindResource("MyViewModelInstance")
                                If myData IsNot Nothing Then
                                    Dim viewModel As VM_Main = TryCast(myData, VM_Main)
                                    If viewModel IsNot Nothing Then
                                        viewModel.LoggedIn = False
                                        viewModel.Mk_Credentials.Message = "Please enter your MasterKey credentials to login."
                                        viewModel.SelectedTabIndex = 0
                                        SharedCode.SharedVM = viewModel
                                    End If
                                End If
                            End If
                        End If
                    End Using
                Else

                    Dim myData As Object = FindResource("MyViewModelInstance")
                    If myData IsNot Nothing Then
                        Dim viewModel As VM_Main = TryCast(myData, VM_Main)
                        If viewModel IsNot Nothing Then
                            viewModel.LoggedIn = False
                            viewModel.Mk_Credentials.Message = "Please enter your MasterKey credentials to login."
                            viewModel.SelectedTabIndex = 0
                            SharedCode.SharedVM = viewModel
                        End If
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Else

            Dim myData As Object = FindResource("MyViewModelInstance")
            If myData IsNot Nothing Then
                Dim viewModel As VM_Main = TryCast(myData, VM_Main)
                If viewModel IsNot Nothing Then
                    viewModel.LoggedIn = False
                    viewModel.Mk_Credentials.Message = "Please enter your MasterKey credentials to login."
                    viewModel.SelectedTabIndex = 0
                    SharedCode.SharedVM = viewModel
                End If
            End If
        End If


    End Sub


    ''' <summary>
    ''' Listens on the API's hub, signed in with the session key. Every change message is kept on
    ''' disk; one for the selected specification marks the palette out of sync until a refresh.
    ''' </summary>
    Private Async Sub connect2SignalRHub(sessionKey As String)
        Try
            ' Build only configures the connection. Nothing is sent to the server until StartAsync
            ' runs.
            signalRCon = New HubConnectionBuilder().WithUrl(SharedCode.mkAPIAddress & "/mk3/hub", Sub(o) o.Headers.Add("sessionKey", sessionKey)).Build()
            ' SignalR runs this callback off the UI thread. The message file is written there
            ' first, and then the bound view model properties are changed through
            ' Dispatcher.Invoke.
            signalRCon.On(Of SignalRMsg)("ReceiveMessage", Sub(msg)
                                                              Dim jsonUtils As New MKJsonUtils
                                                              jsonUtils.ExportSignalRMsgFile(msg)
                                                              Me.Dispatcher.Invoke(Sub()
                                                                                       ' Every message is saved, but only one matching the
                                                                                       ' currently selected specification changes the sync
                                                                                       ' status.
                                                                                       If msg.SpecGUID = SharedCode.SharedVM.SelectedSpecGUID Then
                                                                                           SharedCode.SharedVM.IsUpToDate = False
                                                                                           SharedCode.SharedVM.Status = "MasterKey and Revit are out of Sync"
                                                                                       End If
                                                                                   End Sub)
                                                          End Sub)
            ' Attached before StartAsync, so a connection that drops immediately is still
            ' reported.
            AddHandler signalRCon.Closed, AddressOf HubConnection_Closed
            Await signalRCon.StartAsync()
        Catch ex As Exception
            ' A failed start is only logged; the palette keeps working without live updates.
            SharedCode.Logger("SignalR connection failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closed expects a Func(Of Exception, Task), so this returns a completed task. The exception
    ''' is Nothing on a normal close, so ?. makes the message read "Connection closed: " with no
    ''' detail.
    ''' </summary>
    Private Function HubConnection_Closed(ByVal exception As Exception) As Task
        System.Windows.Forms.MessageBox.Show(String.Format("Connection closed: {0}", exception?.Message))
        Return Task.CompletedTask
    End Function

End Class
