' Reacts to tab changes on the palette's tab control by setting the control's margin for each tab
' and updating the view model found under the resource key "MyViewModelInstance" together with the
' shared view model. Tab 1 loads the specification list through loadSpecList, which goes to the
' server, with retries, only while no summary is cached on the view model. Tab 2 shows the
' selected specification's details, regenerating them only when the shared GUID-changed flag is
' set. Tabs 5 and 6 each set up a WebView2 page on their first visit. The reload handler clears
' the cached summary first, so loadSpecList takes its fetch path again.
Imports System.Net.Http.Json
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Grid
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Web.WebView2.Core
Imports Newtonsoft.Json
Imports Syncfusion.UI.Xaml.TreeView
Imports Syncfusion.UI.Xaml.TreeView.Engine
Imports Syncfusion.Windows.Controls
Imports Syncfusion.Windows.Controls.Notification
Imports System.Net.Http


Partial Public Class MKPalette
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Branches on the new tab index. Indexes 1, 2, 4, 5 and 6 get their own handling, and every
    ''' other index only clears the label and the search modes. Any exception, including one from an
    ''' awaited load, ends up in the message box at the bottom.
    ''' </summary>
    Private Async Sub mk_Tabs_SelectionChanged(sender As Object, e As DevExpress.Xpf.Core.TabControlSelectionChangedEventArgs) Handles mk_Tabs.SelectionChanged

        Try

            ' The new item is updated before the old one, with True for the item being selected
            ' and False for the item being left.
            setTabTextColor(e.NewSelectedItem, True)
            setTabTextColor(e.OldSelectedItem, False)

            If e.NewSelectedIndex = 1 Then

                mk_Tabs.Margin = New Thickness(10, 32, 10, 84)

                Dim myResource As Object = FindResource("MyViewModelInstance")
                If myResource IsNot Nothing Then
                    Dim vm As VM_Main
                    vm = TryCast(myResource, VM_Main)
                    If vm IsNot Nothing Then
                        ' The await keeps the handler here until the list load has finished
                        ' setting status and progress.
                        Await loadSpecList(vm)
                    End If
                End If
            ElseIf e.NewSelectedIndex = 2 Then

                mk_Tabs.Margin = New Thickness(10, 74, 10, 84)
                ' Only a change from tab 0 or 1 can follow a new specification choice, so only
                ' that path may regenerate details. A change from any other tab goes to the
                ' lighter branch below.
                If e.OldSelectedIndex = 1 Or e.OldSelectedIndex = 0 Then

                    Dim myResource As Object = FindResource("MyViewModelInstance")
                    If myResource IsNot Nothing Then
                        Dim vm As VM_Main
                        vm = TryCast(myResource, VM_Main)
                        If vm IsNot Nothing Then
                            ' Switches the search mode from the specification list to the
                            ' specification detail.
                            vm.SpecSearch = False
                            vm.SpecDetailSearch = True
                            SharedVM.StatusBarViz = Visibility.Visible
                            ' An empty GUID means no specification has been chosen yet, so the
                            ' user is sent back to tab 1 instead.
                            If vm.SelectedSpecGUID <> "" Then

                                If SharedCode.SpecGUIDHasChanged = True Then
                                    ' The flag is cleared before the await, so each change of GUID
                                    ' triggers only one generation.
                                    SharedCode.SpecGUIDHasChanged = False
                                    vm.PBarVisibility = Visibility.Visible
                                    vm.Status = "Getting selected specification data"
                                    Await vm.GenerateSpecDetailSource()

                                    ' If generation produced no root, the header label is left as
                                    ' it was.
                                    If vm.SpecDataRoot IsNot Nothing Then
                                        vm.TopLabel = vm.SpecDataRoot.data.specData.specification.projectName & " - " & vm.SpecDataRoot.data.specData.specification.specificationName
                                    End If
                                    vm.PBarVisibility = Visibility.Hidden

                                    ' The sync message is read from IsUpToDate only after
                                    ' generation has finished.
                                    If vm.IsUpToDate = False Then
                                        vm.Status = "MasterKey and Revit are out of Sync"
                                    Else
                                        vm.Status = "MasterKey and Revit are in Sync"
                                    End If
                                Else
                                    ' Nothing while the first load is still running.
                                    If vm.SpecDataRoot IsNot Nothing Then
                                        vm.TopLabel = vm.SpecDataRoot.data.specData.specification.projectName & " - " & vm.SpecDataRoot.data.specData.specification.specificationName
                                    End If

                                    If vm.IsUpToDate = False Then
                                        vm.Status = "MasterKey and Revit are out of Sync"
                                    Else
                                        vm.Status = "MasterKey and Revit are in Sync"
                                    End If
                                End If

                            Else
                                vm.SelectedTabIndex = 1
                            End If

                        End If
                    End If
                Else
                    ' Arriving from another tab skips any fetch and only restores the header and
                    ' the sync status. An empty GUID still sends the user back to tab 1.
                    Dim myResource As Object = FindResource("MyViewModelInstance")
                    If myResource IsNot Nothing Then
                        Dim vm As VM_Main
                        vm = TryCast(myResource, VM_Main)
                        If vm IsNot Nothing Then
                            vm.SpecSearch = False
                            vm.SpecDetailSearch = True
                            If vm.SpecDataRoot IsNot Nothing Then
                                vm.TopLabel = vm.SpecDataRoot.data.specData.specification.projectName & " - " & vm.SpecDataRoot.data.specData.specification.specificationName
                            End If
                            If vm.SelectedSpecGUID = "" Then
                                vm.SelectedTabIndex = 1
                            End If

                            If vm.IsUpToDate = False Then
                                vm.Status = "MasterKey and Revit are out of Sync"
                            Else
                                vm.Status = "MasterKey and Revit are in Sync"
                            End If
                        End If
                    End If
                End If
            ElseIf e.NewSelectedIndex = 4 Then
                If SharedVM IsNot Nothing Then
                    SharedVM.TopLabel = ""
                    SharedVM.SpecSearch = False
                    SharedVM.SpecDetailSearch = False
                    SharedVM.Status = "Double click NZBC document to navigate to web page."
                    SharedVM.StatusBarViz = Visibility.Visible
                End If
                mk_Tabs.Margin = New Thickness(10, 32, 10, 42)
                Dim myResource As Object = FindResource("MyViewModelInstance")
                If myResource IsNot Nothing Then
                    Dim vm As VM_Main
                    vm = TryCast(myResource, VM_Main)
                    If vm IsNot Nothing Then
                        ' The tree is built only while it has no nodes, so later visits reuse the
                        ' nodes already built.
                        If treeViewNZBC.Nodes.Count < 1 Then
                            vm.GenerateNZBCDataSource(vm)
                        End If
                    End If
                End If
            ElseIf e.NewSelectedIndex = 5 Then

                SharedVM.TopLabel = ""
                SharedVM.SpecSearch = False
                SharedVM.SpecDetailSearch = False
                SharedVM.StatusBarViz = Visibility.Collapsed

                mk_Tabs.Margin = New Thickness(10, 32, 10, 10)
                ' The flag ensures the environment is created and the first navigation happens
                ' once. Later visits show the page in whatever state it was left.
                If Not _webBrowserInitialized Then
                    ' The user data folder under LocalApplicationData is the same one tab 6 uses,
                    ' and the environment must exist before EnsureCoreWebView2Async is called with
                    ' it.
                    Dim env = Await CoreWebView2Environment.CreateAsync(Nothing, Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\webView2Data", Nothing)
                    Await webview1.EnsureCoreWebView2Async(env)

                    webview1.Source = New Uri("http://products.example/mobile2")
                    ' CoreWebView2 is only available after EnsureCoreWebView2Async completes, so
                    ' its settings are changed after that await.
                    webview1.CoreWebView2.Settings.AreDevToolsEnabled = False
                    _webBrowserInitialized = True
                End If

            ElseIf e.NewSelectedIndex = 6 Then

                SharedVM.TopLabel = ""
                SharedVM.SpecSearch = False
                SharedVM.SpecDetailSearch = False
                SharedVM.StatusBarViz = Visibility.Collapsed

                mk_Tabs.Margin = New Thickness(10, 32, 10, 10)
                If Not _webBrowserMasterBIMInitialized Then
                    Dim env = Await CoreWebView2Environment.CreateAsync(Nothing, Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\webView2Data", Nothing)
                    Await webview2.EnsureCoreWebView2Async(env)

                    webview2.Source = New Uri("https://schema.example/schema-browser/nze")
                    webview2.CoreWebView2.Settings.AreDevToolsEnabled = False
                    ' Setting overflow to hidden on the root element hides the page's own scroll
                    ' bars. The handler is attached only inside the one-time setup, so it is added
                    ' once and then runs after every completed navigation.
                    Dim script = "document.documentElement.style.overflow = 'hidden';"
                    ' The script runs once the page has loaded, not on the blank document before it.
                    AddHandler webview2.NavigationCompleted, Async Sub(s, a) Await webview2.ExecuteScriptAsync(script)

                    _webBrowserMasterBIMInitialized = True
                End If

            Else
                ' Covers tab 0, tab 3 and any index without its own branch.
                If SharedVM IsNot Nothing Then
                    SharedVM.TopLabel = ""
                    SharedVM.SpecSearch = False
                    SharedVM.SpecDetailSearch = False
                End If

                mk_Tabs.Margin = New Thickness(10, 32, 10, 42)
            End If

        Catch ex As Exception
            ' The message and the stack trace are joined with no separator between them.
            MsgBox(ex.Message & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Tab 1: builds the specification list, fetching the summary only while none is held.
    ''' </summary>
    Private Async Function loadSpecList(vm As VM_Main) As Task
        ' The progress bar and status are set before any fetch. The final lines of this function
        ' hide the bar again on every path, including failure.
        vm.PBarVisibility = Visibility.Visible
        vm.Status = "Getting Company Specifications"
        vm.SpecSearch = True
        vm.SpecDetailSearch = False
        SharedVM.StatusBarViz = Visibility.Visible

        ' With a cached summary no request is made, and only the header label is rebuilt.
        If vm.Mk_SpecSummary Is Nothing Then

            Using client As HttpClient = New HttpClient
                ' The session token goes in a "sessionKey" header and the version key in the query
                ' string. Every retry builds a fresh client carrying the same two values.
                client.DefaultRequestHeaders.Add("sessionKey", vm.Mk_Credentials.SessionToken)
                Dim SpecSummary As NS_SpecSummary.SpecSummary = Nothing
                Try
                    ' A failed request is swallowed and leaves SpecSummary as Nothing, which is
                    ' what starts the retry loop.
                    SpecSummary = Await client.GetFromJsonAsync(Of NS_SpecSummary.SpecSummary)(mkAPIAddress & "/mk3/specs-summary?versionKey=" & vm.Mk_Credentials.VersionKey)
                Catch EX As Exception
                End Try

                If SpecSummary Is Nothing Then
                    ' This allows up to five retries, each one second apart. If every attempt
                    ' fails, RetryCount climbs 1, 2, 3, 4, 5 and the loop stops, so there are six
                    ' requests in total with about five seconds of waiting.
                    Dim RetryCount = 0
                    While SpecSummary Is Nothing AndAlso RetryCount < 5
                        Await Task.Delay(1000)
                        Using retryClient As HttpClient = New HttpClient
                            retryClient.DefaultRequestHeaders.Add("sessionKey", vm.Mk_Credentials.SessionToken)
                            Try
                                SpecSummary = Await retryClient.GetFromJsonAsync(Of NS_SpecSummary.SpecSummary)(mkAPIAddress & "/mk3/specs-summary?versionKey=" & vm.Mk_Credentials.VersionKey)
                            Catch EX As Exception
                            End Try
                        End Using
                        RetryCount += 1
                    End While
                End If

                ' Only a state of "1" caches the summary and builds the tree. Any
                ' other state logs out and sends the user back to tab 0 with the
                ' server's title and description. With no answer at all the list
                ' stays empty and is fetched again on the next visit.
                If SpecSummary Is Nothing Then
                ElseIf SpecSummary.state = "1" Then
                    ' Caching the summary here sends later visits down the no-fetch branch.
                    vm.Mk_SpecSummary = SpecSummary
                    ' The keynote display preference and its exceptions are copied from the
                    ' summary into the credentials object.
                    vm.Mk_Credentials.KeynoteDisplayPrefID = SpecSummary.data.keynoteDisplayPrefID
                    vm.Mk_Credentials.KeynoteDisplayExceptions = SpecSummary.data.keynoteDisplayExceptions

                    populateCompanySpecTree(vm)
                Else
                    vm.LoggedIn = False
                    vm.Mk_Credentials.Message = SpecSummary.message.title & vbCrLf & vbCrLf & SpecSummary.message.desc
                    vm.SelectedTabIndex = 0
                End If
            End Using
        Else
            ' The company name is taken from the first entry whose spectype is "Internal". If
            ' there is no such entry, the ?. yields Nothing and the label becomes just " -
            ' Specifications".
            Dim companyName = vm.Mk_SpecSummary.data.specData.ToList.Where(Function(x) x.spectype = "Internal").FirstOrDefault?.practiceName
            vm.TopLabel = companyName & " - Specifications"
        End If

        ' This runs after every path, so a failed fetch or a rejected state still ends with the
        ' progress bar hidden.
        vm.Status = "Double click Specification to select."
        vm.PBarVisibility = Visibility.Hidden
    End Function

    ''' <summary>
    ''' Drops the held summary, and the filter's copy of the old list, so the list is fetched again.
    ''' </summary>
    Private Async Sub mi_ReloadSpecs_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' If the resource is not a VM_Main, the handler does nothing.
            Dim vm As VM_Main = TryCast(FindResource("MyViewModelInstance"), VM_Main)
            If vm Is Nothing Then Exit Sub
            ' The summary must be cleared before the call, because loadSpecList only fetches while
            ' Mk_SpecSummary is Nothing.
            vm.Mk_SpecSummary = Nothing
            vm.MkNodeInfo_SpecSummaryUnFiltered = Nothing
            Await loadSpecList(vm)
        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
        End Try
    End Sub

End Class
