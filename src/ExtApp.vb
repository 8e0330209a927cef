' Wires the add-in into Revit. OnStartup runs in a fixed order: it hooks assembly resolution,
' stores the Revit version, starts the day's journal, reads the API address, builds the ribbon
' panel, registers one shared external resource server and a dynamic updater, and subscribes to
' application and UI events. Later event handlers do the remaining work. After Revit initializes,
' the dockable palette, data schemas and keynote command bindings are set up. Opening a document
' removes the shared server and the opened event adds it back. Dialogs with known ids are answered
' automatically, and family loads and central syncs act on keynote and spec data. State is shared
' through SharedCode members, such as the server, the updater id, the view model and the
' keynote-drop flags.
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Text
Imports Newtonsoft.Json
Imports System.Reflection
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop

Imports DevExpress.Xpf.Core

Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.Attributes
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Net.Http
Imports System.Net.Http.Json
Imports System.Runtime.CompilerServices
Imports Autodesk.Revit.UI.Selection
Imports DevExpress.Utils

Public Class ExtApp
	Implements Autodesk.Revit.UI.IExternalApplication

    ''' <summary>
    ''' Revit calls this once when the add-in loads. Failures inside the inner Try blocks are
    ''' reported and startup continues. An exception anywhere else is logged to the journal and
    ''' returns Failed, which skips every later step, including the event subscriptions.
    ''' </summary>
    Public Function OnStartup(uiApp As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements IExternalApplication.OnStartup

        Try

            ' this block of code forces assembly to be loaded into local folder and appdomain
            ' otherwise the following warning appears when loading module (Could not load file or assembly Newtonsoft.Json...)
            Try
                ' Added before anything else so that later steps needing a dependency the runtime
                ' cannot find on its own can be satisfied by MyAssemblyResolveEventHandler. A
                ' failure to attach is ignored.
                AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyAssemblyResolveEventHandler
            Catch ex As Exception
            End Try

            ' Stored before setupJournal, which writes this version into the journal header.
            SharedCode.revitVer = uiApp.ControlledApplication.VersionNumber

            ' Sets journalFile and prunes old journals before any other step runs, including the
            ' logging in APIAddress.
            setupJournal()

            ' May replace mkAPIAddress with the address read from a local file. If there is no
            ' file, or the file is empty, the current value is kept.
            APIAddress()

            DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = "None"

            setupRibbon(uiApp)

            ' Created once here. DocumentOpening and DocumentOpened remove and re-add this same
            ' instance, so it must exist before those events are subscribed below.
            SharedCode.mkServer = New ExtKNServer()

            Try

                Dim service As ExternalService.ExternalService = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
                If service Is Nothing Then
                    ' Returning here ends startup after the ribbon is built, but before the
                    ' updater and event handlers are set up.
                    Return Result.Failed
                End If


                ' If AddServer throws, the message box shows the error and startup carries on
                ' without the server being registered.
                service.AddServer(SharedCode.mkServer)


            Catch ex As Exception
                MsgBox(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString)
            End Try

            SharedCode.Logger("Setting up Updaters")
            setupUpdater.setUpUpdater()

            SharedCode.Logger("Finished setting up Updaters")

            ' The instance is created on every startup only to read its id. It is registered only
            ' when no updater with that id is registered yet.
            Dim kpUpdater As KNParmUpdater = New KNParmUpdater()
            SharedCode.updaterId = kpUpdater.GetUpdaterId()

            If Not UpdaterRegistry.IsUpdaterRegistered(SharedCode.updaterId) Then

                UpdaterRegistry.RegisterUpdater(kpUpdater, True)
                ' As an optional updater, Revit does not warn the user when it opens a document
                ' touched by this updater and the updater is missing.
                UpdaterRegistry.SetIsUpdaterOptional(SharedCode.updaterId, True)

                ' Triggers are attached only in this first-registration branch, so a second pass
                ' finds the updater registered and adds none.
                SharedCode.setUpdaterTriggers()

            End If

            SharedCode.Logger("Finished setting up Updaters2")

            ' DocumentOpening and DocumentOpened work as a pair around each open: the first
            ' removes the shared server and the second adds it back.
            AddHandler uiApp.ControlledApplication.DocumentOpened, AddressOf Application_DocumentOpened
            AddHandler uiApp.ControlledApplication.DocumentOpening, AddressOf Application_DocumentOpening

            AddHandler uiApp.ControlledApplication.ApplicationInitialized, AddressOf appIni
            AddHandler uiApp.ControlledApplication.DocumentSynchronizedWithCentral, AddressOf Application_DocumentSynchronizedWithCentral
            AddHandler uiApp.DialogBoxShowing, AddressOf AppDialogShowing
            ' revitIdle runs on every idle pass, but it does nothing unless ProcessedIdle has been
            ' set.
            AddHandler uiApp.Idling, AddressOf revitIdle
            AddHandler uiApp.ControlledApplication.FamilyLoadedIntoDocument, AddressOf Application_FamilyLoadedIntoDocument

            SharedCode.Logger("Finshed StartUp")

            Return Result.Succeeded

        Catch ex As Exception

            SharedCode.Logger(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString)

            Return Result.Failed

        End Try


    End Function

    ''' <summary>
    ''' Ensures the data folder exists, then reads the whole server file as the API address. The
    ''' text is used exactly as read, with no trimming. A file holding only a line break has length
    ''' 2 and so still replaces mkAPIAddress.
    ''' </summary>
    Private Sub APIAddress()
        If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\MasterKey") = False Then
            Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\MasterKey")
        End If

        If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\MasterKey\APIServer.txt") Then
            Dim serverFile As New StreamReader(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\MasterKey\APIServer.txt")

            Dim serverAddress As String = serverFile.ReadToEnd()

            serverFile.Close()

            If serverAddress.Length > 0 Then
                mkAPIAddress = serverAddress
                Logger("API Address being used => " + mkAPIAddress)
            End If
        End If
    End Sub


    Private Sub revitIdle(ByVal sender As Object, ByVal e As IdlingEventArgs)
        ' Once ProcessedIdle has been set, the next idle pass clears both flags.
        ' isKeynoteBeingDropped therefore stays True, and AppDialogShowing keeps cancelling the
        ' keynote data dialog, until Revit goes idle after that point.
        If ProcessedIdle = True Then
            Try
                isKeynoteBeingDropped = False
                ProcessedIdle = False
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Offers to overwrite the Keynote type parameter of a family just loaded into a project, when
    ''' that project carries project data that readPGUIDData can read. Loads into family documents
    ''' and projects without that data are ignored. Any exception is logged and the load itself is
    ''' left as it is.
    ''' </summary>
    Public Sub Application_FamilyLoadedIntoDocument(sender As Object, args As FamilyLoadedIntoDocumentEventArgs)
        Try
            Dim doc As Document = args.Document

            If doc.IsFamilyDocument = True Then
                Return
            End If

            'get project GUID for current family doc
            Dim DProject As Cl_SelectedProject = readPGUIDData(doc)

            If DProject Is Nothing Then
                Exit Sub
            End If

            'get newly loaded family
            Dim loadedFamily As Family = TryCast(doc.GetElement(args.NewFamilyId), Family)

            If loadedFamily Is Nothing Then
                Exit Sub
            End If

            'check for keynotes
            Dim pKeynotes As List(Of String) = New List(Of String)

            For Each sym As ElementId In loadedFamily.GetFamilySymbolIds()
                Dim ftSym As FamilySymbol = TryCast(doc.GetElement(sym), FamilySymbol)

                If Not ftSym Is Nothing Then
                    Dim kpParm As Parameter = ftSym.LookupParameter("Keynote")

                    If Not kpParm Is Nothing Then
                        Dim kpParmValue As String = kpParm.AsString()

                        If Not kpParmValue Is Nothing Then
                            pKeynotes.Add(kpParmValue)
                        End If
                    End If
                End If
            Next

            'if keynotes founnd in family load give user option to reset keynotes to orphan
            If pKeynotes.Count > 0 Then
                Dim reporttext As String = "The following keynotes are currently assigned to this family." + vbCrLf + vbCrLf

                For Each kp As String In pKeynotes
                    reporttext = reporttext + kp + vbCrLf
                Next

                Dim DTaskDialog As TaskDialog = New TaskDialog("MasterKey Warning")

                DTaskDialog.TitleAutoPrefix = False

                ' The same id is passed to EnableDoNotShowAgain, so the user's do-not-show choice
                ' is remembered under this dialog id.
                DTaskDialog.Id = "TaskDialog_MK4_Imported_Keynote"


                DTaskDialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning
                DTaskDialog.MainInstruction = "The loaded Family - " + loadedFamily.Name + " contains pre assigned keynote values that are not compatible with the currently selected MasterKey project." + vbCrLf + vbCrLf + "Do you want MasterKey to Orphan these keynotes?"
                DTaskDialog.CommonButtons = TaskDialogCommonButtons.Yes Or TaskDialogCommonButtons.No
                DTaskDialog.DefaultButton = TaskDialogResult.Yes

                DTaskDialog.EnableDoNotShowAgain("TaskDialog_MK4_Imported_Keynote", True, "Do not show again.")

                DTaskDialog.MainContent = reporttext

                Dim resp As TaskDialogResult = DTaskDialog.Show()

                If resp = TaskDialogResult.Yes Then
                    ' ManRefresh is True while these parameters are written in one transaction, and
                    ' it is reset afterwards, also when a write fails.
                    ManRefresh = True
                    Try
                        Using t As New Transaction(doc, "Orphan Keynotes")
                            t.Start()

                            ' Walks the types again and applies the same null check as the first
                            ' pass, so only the parameters that were listed in the report are
                            ' overwritten.
                            For Each sym As ElementId In loadedFamily.GetFamilySymbolIds()
                                Dim ftSym As FamilySymbol = TryCast(doc.GetElement(sym), FamilySymbol)

                                If Not ftSym Is Nothing Then
                                    Dim kpParm As Parameter = ftSym.LookupParameter("Keynote")

                                    If Not kpParm Is Nothing Then
                                        Dim kpParmValue As String = kpParm.AsString()

                                        If Not kpParmValue Is Nothing Then
                                            ' Writes the literal "Orphaned" in place of the
                                            ' existing keynote value.
                                            kpParm.Set("Orphaned")
                                        End If
                                    End If
                                End If
                            Next

                            t.Commit()
                        End Using
                    Finally
                        ManRefresh = False
                    End Try
                End If

            End If

        Catch ex As Exception
            Logger(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString)
        End Try
        Return
    End Sub

    ''' <summary>
    ''' Removes the shared server before each document opens, if it is registered. As the handler is
    ''' attached to an event, its return value is discarded. Exceptions are swallowed, so the open
    ''' always proceeds.
    ''' </summary>
    Public Function Application_DocumentOpening(sender As Object, args As DocumentOpeningEventArgs)
        Try

            Dim service As ExternalService.ExternalService = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
            If service Is Nothing Then
                Return ExternalDBApplicationResult.Failed
            End If

            If service.IsRegisteredServerId(SharedCode.mkServer.GetServerId) = True Then
                service.RemoveServer(SharedCode.mkServer.GetServerId)
            End If


        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Builds one ribbon panel with two buttons. Each button names a command class by its full type
    ''' name inside this assembly's file, and Revit loads that class when the button is clicked.
    ''' </summary>
    Private Sub setupRibbon(uiApp As UIControlledApplication)

        Dim mdll As String = Assembly.GetExecutingAssembly.Location

        Dim panel As RibbonPanel = uiApp.CreateRibbonPanel("MasterKey v4.0")

        ' create push button1
        Dim pushButtonData1 As PushButtonData = New PushButtonData("MK ver 4.0", "MK ver 4.0", mdll, "Masterkey2026Revit.ExtCmd_Show")

        Dim pb1 As PushButton = panel.AddItem(pushButtonData1)

        ' The resource name must match the manifest name in the assembly exactly, with its
        ' namespace prefix. Otherwise BmpImageSource throws and the exception reaches OnStartup's
        ' outer handler.
        pb1.LargeImage = BmpImageSource("Masterkey2026Revit.mk4_32_2.png")

        pb1.ToolTip = "Show Dockable Dialoge"
        pb1.LongDescription = "Show or hide the Masterkey Palette."

        Dim helpLink As ContextualHelp = New ContextualHelp(ContextualHelpType.Url, "https://vendor.example/MasterKey-On-Revit/6821/")
        pb1.SetContextualHelp(helpLink)

        ' create push button2
        Dim pushButtonData2 As PushButtonData = New PushButtonData("Settings", "Settings", mdll, "Masterkey2026Revit.ExtCmd_Settings")
        Dim pb2 As PushButton = CType(panel.AddItem(pushButtonData2), PushButton)

        pb2.LargeImage = BmpImageSource("Masterkey2026Revit.mk-icon-tools-active.png")
        pb2.Image = BmpImageSource("Masterkey2026Revit.mk-icon-tools-active.png")
        pb2.ToolTip = "Masterkey Settings"
        pb2.LongDescription = "Masterkey Settings dialog."

        Dim contextualHelp1 As ContextualHelp = New ContextualHelp(ContextualHelpType.Url, "https://vendor.example/MasterKey-On-Revit/6821/")
        pb2.SetContextualHelp(contextualHelp1)

    End Sub

    ''' <summary>
    ''' Decodes an embedded PNG and returns its first frame. For a missing resource name,
    ''' GetManifestResourceStream returns Nothing and the decoder constructor throws.
    ''' </summary>
    Private Function BmpImageSource(ByVal embeddedPath As String) As ImageSource
        Dim resStream As Stream = Me.GetType().Assembly.GetManifestResourceStream(embeddedPath)
        Dim decoder As PngBitmapDecoder = New PngBitmapDecoder(resStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)
        Return decoder.Frames(0)
    End Function

    ''' <summary>
    ''' Runs once Revit has finished initializing. The sender is the database-level Application, and
    ''' it is wrapped in a UIApplication that is kept in SharedUIApplication for later use.
    ''' </summary>
    Private Sub appIni(sender As Object, e As ApplicationInitializedEventArgs)
        Try
            Dim app As Autodesk.Revit.ApplicationServices.Application = TryCast(sender, Autodesk.Revit.ApplicationServices.Application)
            Dim uiApp As UIApplication = New UIApplication(app)

            SharedUIApplication = uiApp

            ' The GUID is fixed so that the palette keeps the same pane identity in every session.
            Dim dpid As DockablePaneId = New DockablePaneId(New System.Guid("747d174f-331d-4474-aec9-a21e1be1818a"))

            uiApp.RegisterDockablePane(dpid, "MasterKey v4.0", New MKPalette())

            Logger("Past setting up Main Palette.")

            ' Schema creation errors are logged without stopping the keynote command bindings that
            ' follow.
            Try
                createPDataSchema()
                createDataSchema()
            Catch ex As Exception
                Logger(ex.Message.ToString())
                Logger(ex.StackTrace.ToString())
            End Try

            overrideCommands(uiApp)

        Catch ex As Exception
            Logger(ex.Message + ex.StackTrace.ToString())
        End Try
    End Sub


    Public Function OnShutdown(ByVal application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements IExternalApplication.OnShutdown

        Try

        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Counts the Revit processes in the current user's session. For example, two Revit windows
    ''' here and one in another logged-on session give 2.
    ''' </summary>
    Private Function GetRevitProcessesNo() As Integer

        Dim allRevits As Process() = Process.GetProcessesByName("Revit")
        Dim sessionId As Integer = Process.GetCurrentProcess().SessionId
        Dim revitToDispose As Process() = allRevits.Where(Function(p) p.SessionId = sessionId).ToArray()

        Return revitToDispose.Count

    End Function


    ''' <summary>
    ''' Called only when the runtime fails to resolve an assembly. It creates a local data folder,
    ''' reduces the requested name to its simple name, and loads the matching DLL from a fixed
    ''' support folder.
    ''' </summary>
    Private Function MyAssemblyResolveEventHandler(sender As Object, args As ResolveEventArgs)

        Try
            If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Dortedex\MK3") = False Then
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Dortedex\MK3")
            End If

            ' For example, "Newtonsoft.Json, Version=…, Culture=neutral, …" becomes
            ' "Newtonsoft.Json". The version is ignored, so whatever copy sits in the folder is
            ' loaded.
            Dim simpleName = New AssemblyName(args.Name).Name

            Dim libp As String = "C:\Program Files\Dortedex\MasterKeyV4\2026\Support\" & simpleName & ".dll"

            If File.Exists(libp) Then
                Return Assembly.LoadFrom(libp)
            End If

        Catch ex As Exception

        End Try

        ' Returning Nothing lets the runtime report the original load failure.
        Return Nothing
    End Function

    ''' <summary>
    ''' Intercepts Revit's three built-in keynote placement commands and its keynoting settings
    ''' command. Revit throws when a command is already bound by another add-in, and because all
    ''' four bindings share one Try, a failure stops the bindings that come after it.
    ''' </summary>
    Private Sub overrideCommands(uiApp As UIApplication)
        ' ID_KEYNOTE_ELEMENT override create keynote command
        Dim keynoteElementCommand As RevitCommandId = RevitCommandId.LookupCommandId("ID_KEYNOTE_ELEMENT")
        Dim keynoteMaterialCommand As RevitCommandId = RevitCommandId.LookupCommandId("ID_KEYNOTE_MATERIAL")
        Dim keynoteUserCommand As RevitCommandId = RevitCommandId.LookupCommandId("ID_KEYNOTE_USER")

        Dim keynoteSettingsCommand As RevitCommandId = RevitCommandId.LookupPostableCommandId(PostableCommand.KeynotingSettings)

        Try
            Dim elementBinding As AddInCommandBinding = uiApp.CreateAddInCommandBinding(keynoteElementCommand)
            AddHandler elementBinding.BeforeExecuted, AddressOf Application_KeynoteBindingBeforeExecute

            Dim materialBinding As AddInCommandBinding = uiApp.CreateAddInCommandBinding(keynoteMaterialCommand)
            AddHandler materialBinding.BeforeExecuted, AddressOf Application_KeynoteBindingBeforeExecute

            Dim userBinding As AddInCommandBinding = uiApp.CreateAddInCommandBinding(keynoteUserCommand)
            AddHandler userBinding.BeforeExecuted, AddressOf Application_KeynoteBindingBeforeExecute

            Dim settingsBinding As AddInCommandBinding = uiApp.CreateAddInCommandBinding(keynoteSettingsCommand)
            AddHandler settingsBinding.BeforeExecuted, AddressOf Application_KeynoteSettingsDiaBeforeExecuted
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs before the keynoting settings command. It leaves args.Cancel unset, so the native
    ''' settings dialog still opens afterwards.
    ''' </summary>
    Public Sub Application_KeynoteSettingsDiaBeforeExecuted(sender As Object, args As BeforeExecutedEventArgs)
        Dim doc As Autodesk.Revit.DB.Document = args.ActiveDocument

        Dim oKeynoteTable As KeynoteTable = KeynoteTable.GetKeynoteTable(doc)

        Dim oKeynoteTableRef As ExternalResourceReference = oKeynoteTable.GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)

    End Sub

    ''' <summary>
    ''' When attached to a binding's CanExecute event, this reports the command as unavailable in
    ''' every case.
    ''' </summary>
    Public Sub Application_KeynoteBindingCanExecute(sender As Object, args As CanExecuteEventArgs)

        args.CanExecute = False

    End Sub

    ''' <summary>
    ''' Blocks keynote placement by cancelling the native command and showing a notice whenever the
    ''' shared view model reports no login. When a user is logged in, the command runs unchanged.
    ''' </summary>
    Public Sub Application_KeynoteBindingBeforeExecute(sender As Object, args As BeforeExecutedEventArgs)

        If SharedVM.LoggedIn = False Then
            args.Cancel = True
            userNotLoggedInMsg()
        End If

    End Sub

    Private Sub userNotLoggedInMsg()
        Dim Noprodinfo As String = "Keynotes are disabled as your Dortedex login or password authentication is incorrect." + vbCrLf + vbCrLf + "To enable this function again enter the correct email and password in the MasterKey settings. If this issue continues either update to a new password on vendor.example or ask your administrator to check your account has not been locked or your MasterKey privileges changed."

        System.Windows.Forms.MessageBox.Show(Noprodinfo, "MasterKey Status.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub

    ' handle documents openend
    Public Function Application_DocumentOpened(sender As Object, args As DocumentOpenedEventArgs)
        ' Re-adds the shared server that DocumentOpening removed. An error is shown in a message
        ' box, and the handler reports success either way, although the return value is discarded.
        Try
            Dim uiApp As Autodesk.Revit.ApplicationServices.Application = TryCast(sender, Autodesk.Revit.ApplicationServices.Application)

            Try
                Dim service As ExternalService.ExternalService = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
                If service Is Nothing Then
                    Return ExternalDBApplicationResult.Failed
                End If

                service.AddServer(SharedCode.mkServer)

            Catch ex As Exception
                MsgBox(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString)
            End Try


            Return Result.Succeeded

        Catch ex As Exception

            Return Result.Succeeded

        End Try
    End Function

    ''' <summary>
    ''' Answers specific Revit dialogs automatically by matching the start of their DialogId. Each
    ''' check has its own Try, so a failure on one dialog type does not skip the remaining checks.
    ''' Invalid event wrappers are ignored without logging.
    ''' </summary>
    Private Sub AppDialogShowing(ByVal sender As Object, ByVal args As DialogBoxShowingEventArgs)

        Try

            If args.IsValidObject = True Then 'Filter out event args with invalid wrappers

                SharedCode.Logger("================================================")

                SharedCode.Logger("Dialog Showing -> " + args.DialogId.ToString)


                'ES Loading dialog
                Try
                    If args.DialogId.StartsWith("TaskDialog_External_Resource_Missing_Addins") Then
                        ' OverrideResult reports whether Revit accepted the override, and that
                        ' result is only logged.
                        Dim overridden As Boolean = args.OverrideResult(TaskDialogResult.Ok)

                        SharedCode.Logger("Dialog was closed => " + overridden.ToString)

                    End If
                Catch ex As Exception
                    SharedCode.Logger("Dialog closing failed")
                    SharedCode.Logger(ex.Message.ToString)
                End Try

                'Task Dialog reloading resource
                Try
                    If args.DialogId.StartsWith("TaskDialog_Update_Resource") Then

                        Dim overridden As Boolean = args.OverrideResult(TaskDialogResult.CommandLink1)

                        SharedCode.Logger("Dialog TaskDialog_Update_Resource was closed => " + overridden.ToString)

                    End If
                Catch ex As Exception
                    SharedCode.Logger("Dialog closing failed")
                    SharedCode.Logger(ex.Message.ToString)
                End Try

                Try
                    ' Only cancelled while a keynote drop is in progress. At other times the
                    ' dialog appears to the user as normal.
                    If args.DialogId.StartsWith("Dialog_Revit_KeynoteData") Then

                        SharedCode.Logger("isKeynoteBeingDropped = " + SharedCode.isKeynoteBeingDropped.ToString)

                        If SharedCode.isKeynoteBeingDropped = True Then
                            Dim overridden As Boolean = args.OverrideResult(TaskDialogResult.Cancel)

                            SharedCode.Logger("Dialog_Revit_KeynoteData => " + overridden.ToString)
                        End If

                    End If
                Catch ex As Exception
                    SharedCode.Logger("Dialog closing failed")
                    SharedCode.Logger(ex.Message.ToString)
                End Try

                'Revit File Schema Conflict
                Try
                    If args.DialogId.StartsWith("TaskDialog_Schema_Conflict") Then
                        Dim overridden As Boolean = args.OverrideResult(TaskDialogResult.CommandLink2)

                        SharedCode.Logger("TaskDialog_Schema_Conflict was closed => " + overridden.ToString)

                    End If
                Catch ex As Exception
                    SharedCode.Logger("Dialog closing failed")
                    SharedCode.Logger(ex.Message.ToString)
                End Try

                SharedCode.Logger("Dialog Showing Event Finished")
                SharedCode.Logger("=========================================================")
            End If

        Catch ex As Exception
            SharedCode.Logger(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' Journals are named Journal_&lt;day of year&gt;.txt and pruned by comparing day numbers. On
    ''' day 40 the cutoff is 33, so Journal_32 is deleted and Journal_33 to Journal_40 are kept.
    ''' Early in January the cutoff is negative, so nothing is pruned and last year's files stay
    ''' until their number drops below the cutoff. Any other file in the folder is left alone.
    ''' </summary>
    Private Sub setupJournal()

        'set up journal in addata
        If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals") = False Then
            Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals")
        End If

        'delete older journals
        Dim d_day As Integer = Date.Today.DayOfYear - 7

        Dim d_info As DirectoryInfo = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals")

        Dim oldJournals As List(Of String) = New List(Of String)

        For Each d_file As FileInfo In d_info.GetFiles()
            Dim fileName As String = IO.Path.GetFileName(d_file.FullName)

            ' "Journal_40.txt" becomes "40". Replace removes every occurrence, not just a prefix
            ' or suffix.
            fileName = fileName.Replace(".txt", "")
            fileName = fileName.Replace("Journal_", "")
            Dim dayCal As Integer

            If Integer.TryParse(fileName, dayCal) AndAlso dayCal < d_day Then
                oldJournals.Add(d_file.FullName)
            End If

        Next

        ' All deletions share one Try, so the first file that cannot be deleted stops the
        ' remaining deletions without any error being shown.
        Try
            For Each el As String In oldJournals
                IO.File.Delete(el)
            Next
        Catch ex As Exception
        End Try

        ' Stored for later use. The same day number gives the same file, so every session started
        ' on that day appends to one journal.
        journalFile = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals\Journal_" + Date.Today.DayOfYear.ToString + ".txt"

        ' Opening in append mode creates the file if it is missing and adds a fresh header on each
        ' startup.
        Dim writer As New StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals\Journal_" + Date.Today.DayOfYear.ToString + ".txt", True)

        writer.WriteLine("Starting Revit " + revitVer)
        writer.WriteLine("=================================")
        writer.WriteLine("Masterkey version Number => " + System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString())
        writer.WriteLine("")
        writer.WriteLine("")

        writer.Close()

    End Sub

    ''' <summary>
    ''' After a sync with central, this reloads spec detail data through the shared view model,
    ''' using the local cache when a cached file exists for the project. As an Async Sub, it returns
    ''' control to Revit at the Await and finishes later.
    ''' </summary>
    Public Async Sub Application_DocumentSynchronizedWithCentral(sender As Object, args As DocumentSynchronizedWithCentralEventArgs)
        Dim vmMain As VM_Main
        Dim doc As Autodesk.Revit.DB.Document = args.Document

        vmMain = SharedCode.SharedVM

        If vmMain IsNot Nothing Then
            ' The progress bar is shown before the project check. It is hidden again even when the
            ' document has no project data.
            SharedCode.SharedVM.PBarVisibility = Visibility.Visible
            Dim proj As Cl_SelectedProject = SharedCode.readPGUIDData(doc)

            If proj IsNot Nothing Then

                ' The cache file name is the project GUID plus ".json", so project "abc" is read
                ' from "abc.json".
                Dim specJsonData As String = SharedCode.readFromCache(proj.ProjectGUID + ".json")

                If specJsonData IsNot Nothing Then
                    SharedCode.SharedVM.UseCache = True
                Else
                    SharedCode.SharedVM.UseCache = False
                End If

                Await SharedCode.SharedVM.GenerateSpecDetailSource()
            End If

            SharedCode.SharedVM.PBarVisibility = Visibility.Hidden
        End If

        ' Logged whether or not the view model existed and a reload ran.
        SharedCode.Logger("Finshed Reloading Spec... ")

    End Sub

End Class
