' Stands in for Revit's API (Autodesk.Revit.UI): the UI application, ribbon, dockable panes, command
' bindings, external events and commands, task dialogs. Nothing is drawn; events are raised by the
' few stand-in-only Raise members below.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Events

Namespace Autodesk.Revit.UI

    ''' <summary>
    ''' Revit's Result also has Cancelled, which this stub leaves out, so a command here can only
    ''' succeed or fail.
    ''' </summary>
    Public Enum Result
        Failed = -1
        Succeeded = 0
    End Enum

    Public Interface IExternalApplication
        Function OnStartup(application As UIControlledApplication) As Result
        Function OnShutdown(application As UIControlledApplication) As Result
    End Interface

    Public Interface IExternalCommand
        Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result
    End Interface

    Public Interface IExternalEventHandler
        Sub Execute(app As UIApplication)
        Function GetName() As String
    End Interface

    Public Interface IDropHandler
        Sub Execute(document As UIDocument, data As Object)
    End Interface

    Public Interface IDockablePaneProvider
        Sub SetupDockablePane(data As DockablePaneProviderData)
    End Interface

    Public Class ExternalCommandData
        Private vApplication As UIApplication
        Public ReadOnly Property Application As UIApplication
            Get
                Return vApplication
            End Get
        End Property
    End Class

    Public Class ElementSet
    End Class

    ''' Stand-in only: the members UIControlledApplication and UIApplication share in Revit. Both views of
    ''' a session reach the same ribbon, panes, bindings and UI event handlers.
    Public MustInherit Class UIApplicationBase
        Friend vApp As Application

        Friend Sub New(app As Application)
            vApp = app
        End Sub

        Private Sub AddUIHandler(name As String, value As [Delegate])
            Dim d As [Delegate] = Nothing
            vApp.UIHandlers.TryGetValue(name, d)
            vApp.UIHandlers(name) = [Delegate].Combine(d, value)
        End Sub
        Private Sub RemoveUIHandler(name As String, value As [Delegate])
            Dim d As [Delegate] = Nothing
            If vApp.UIHandlers.TryGetValue(name, d) Then vApp.UIHandlers(name) = [Delegate].Remove(d, value)
        End Sub
        Friend Sub RaiseUI(Of T)(name As String, e As T)
            Dim d As [Delegate] = Nothing
            If vApp.UIHandlers.TryGetValue(name, d) AndAlso d IsNot Nothing Then DirectCast(d, EventHandler(Of T))(Me, e)
        End Sub

        Public Custom Event Idling As EventHandler(Of IdlingEventArgs)
            AddHandler(value As EventHandler(Of IdlingEventArgs))
                AddUIHandler("Idling", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of IdlingEventArgs))
                RemoveUIHandler("Idling", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As IdlingEventArgs)
                RaiseUI("Idling", e)
            End RaiseEvent
        End Event
        Public Custom Event DialogBoxShowing As EventHandler(Of DialogBoxShowingEventArgs)
            AddHandler(value As EventHandler(Of DialogBoxShowingEventArgs))
                AddUIHandler("DialogBoxShowing", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DialogBoxShowingEventArgs))
                RemoveUIHandler("DialogBoxShowing", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DialogBoxShowingEventArgs)
                RaiseUI("DialogBoxShowing", e)
            End RaiseEvent
        End Event
        Public Custom Event ViewActivated As EventHandler(Of ViewActivatedEventArgs)
            AddHandler(value As EventHandler(Of ViewActivatedEventArgs))
                AddUIHandler("ViewActivated", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of ViewActivatedEventArgs))
                RemoveUIHandler("ViewActivated", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As ViewActivatedEventArgs)
                RaiseUI("ViewActivated", e)
            End RaiseEvent
        End Event
        Public Custom Event ThemeChanged As EventHandler(Of ThemeChangedEventArgs)
            AddHandler(value As EventHandler(Of ThemeChangedEventArgs))
                AddUIHandler("ThemeChanged", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of ThemeChangedEventArgs))
                RemoveUIHandler("ThemeChanged", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As ThemeChangedEventArgs)
                RaiseUI("ThemeChanged", e)
            End RaiseEvent
        End Event

        ''' Stand-in only: Revit raises Idling when it has nothing to do.
        Public Sub RaiseIdling()
            RaiseUI("Idling", New IdlingEventArgs())
        End Sub
        ''' Stand-in only: Revit is about to show dialog dialogId. Returns the result an add-in answered
        ''' it with (OverrideResult), or 0 when none did and the user would see it.
        Public Function RaiseDialogBoxShowing(dialogId As String) As Integer
            Dim e As New DialogBoxShowingEventArgs(dialogId)
            RaiseUI("DialogBoxShowing", e)
            Return e.OverriddenResult
        End Function

        Public Function CreateRibbonPanel(panelName As String) As RibbonPanel
            If vApp.RibbonPanels.Any(Function(x) x.Name = panelName) Then Throw New ArgumentException("A panel named " & panelName & " already exists.")
            Dim p As New RibbonPanel(panelName)
            vApp.RibbonPanels.Add(p)
            Return p
        End Function
        Public Function GetRibbonPanels() As List(Of RibbonPanel)
            Return vApp.RibbonPanels.ToList()
        End Function

        ''' Revit asks provider for its pane set-up while registering.
        Public Sub RegisterDockablePane(id As DockablePaneId, title As String, provider As IDockablePaneProvider)
            If vApp.DockablePanes.Any(Function(p) p.Id.Equals(id)) Then Throw New ArgumentException("A dockable pane with this id is already registered.")
            Dim data As New DockablePaneProviderData()
            provider.SetupDockablePane(data)
            vApp.DockablePanes.Add(New DockablePane(id, title, data))
        End Sub
        Public Function GetDockablePane(id As DockablePaneId) As DockablePane
            Dim p = vApp.DockablePanes.FirstOrDefault(Function(x) x.Id.Equals(id))
            If p Is Nothing Then Throw New InvalidOperationException("No dockable pane with this id is registered.")
            Return p
        End Function

        Public Function CreateAddInCommandBinding(revitCommandId As RevitCommandId) As AddInCommandBinding
            If revitCommandId Is Nothing Then Throw New ArgumentNullException("revitCommandId")
            If vApp.CommandBindings.Any(Function(x) x.RevitCommandId.Equals(revitCommandId)) Then Throw New InvalidOperationException("The command is already bound.")
            Dim b As New AddInCommandBinding(revitCommandId)
            vApp.CommandBindings.Add(b)
            Return b
        End Function
    End Class

    Public Class UIControlledApplication
        Inherits UIApplicationBase
        ''' Stand-in: Revit makes this at start-up; it starts a new session with its own application.
        Public Sub New()
            MyBase.New(New ControlledApplication())
        End Sub
        Public ReadOnly Property ControlledApplication As ControlledApplication
            Get
                Return DirectCast(vApp, ControlledApplication)
            End Get
        End Property
    End Class

    Public Class UIApplication
        Inherits UIApplicationBase
        Friend Shared Current As UIApplication

        Public Sub New(application As Application)
            MyBase.New(application)
            Current = Me
        End Sub
        Public ReadOnly Property Application As Application
            Get
                Return vApp
            End Get
        End Property
        ''' The document most recently opened; Nothing when none is open.
        Public ReadOnly Property ActiveUIDocument As UIDocument
            Get
                Return If(vApp.ActiveDocument Is Nothing, Nothing, New UIDocument(vApp.ActiveDocument, Me))
            End Get
        End Property

        ''' <summary>
        ''' Empty here, so a posted command never runs, whereas Revit queues it to run once control
        ''' returns from the current API call.
        ''' </summary>
        Public Sub PostCommand(commandId As RevitCommandId)
        End Sub

    End Class

    Public Class UIDocument
        Private vDocument As Document
        Private vApplication As UIApplication
        Friend Sub New(document As Document, application As UIApplication)
            vDocument = document
            vApplication = application
        End Sub
        Public ReadOnly Property Document As Document
            Get
                Return vDocument
            End Get
        End Property
        Public ReadOnly Property Application As UIApplication
            Get
                Return vApplication
            End Get
        End Property
    End Class

    Public Enum ExternalEventRequest
        Accepted = 0
        Denied = 2
    End Enum

    ''' Raise runs the handler at once with the session's UIApplication (Revit runs it when idle).
    Public Class ExternalEvent
        Private vHandler As IExternalEventHandler
        Private Sub New(handler As IExternalEventHandler)
            vHandler = handler
        End Sub
        Public Shared Function Create(handler As IExternalEventHandler) As ExternalEvent
            If handler Is Nothing Then Throw New ArgumentNullException("handler")
            Return New ExternalEvent(handler)
        End Function
        ''' <summary>
        ''' Never answers Pending here, unlike Revit, which returns Pending when the event was
        ''' raised before and its handler has not run yet.
        ''' </summary>
        Public Function Raise() As ExternalEventRequest
            Dim ui = UIApplication.Current
            If ui Is Nothing OrElse ui.Application IsNot Application.Current Then
                If Application.Current Is Nothing Then Return ExternalEventRequest.Denied
                ui = New UIApplication(Application.Current)
            End If
            vHandler.Execute(ui)
            Return ExternalEventRequest.Accepted
        End Function
    End Class

    Public Enum PostableCommand
        ElementKeynote = 1
        MaterialKeynote = 2
        UserKeynote = 3
        KeynotingSettings = 4
    End Enum

    Public Class RevitCommandId
        Private Shared ReadOnly vPostable As New Dictionary(Of PostableCommand, String) From {
            {PostableCommand.ElementKeynote, "ID_KEYNOTE_ELEMENT"}, {PostableCommand.MaterialKeynote, "ID_KEYNOTE_MATERIAL"},
            {PostableCommand.UserKeynote, "ID_KEYNOTE_USER"}, {PostableCommand.KeynotingSettings, "ID_SETTINGS_KEYNOTING"}}
        Private vName As String
        Private Sub New(name As String)
            vName = name
        End Sub
        ''' <summary>
        ''' Any non-empty name yields an id here, unlike Revit, which returns Nothing for a name it
        ''' has no command for; null or empty gives Nothing.
        ''' </summary>
        Public Shared Function LookupCommandId(name As String) As RevitCommandId
            Return If(String.IsNullOrEmpty(name), Nothing, New RevitCommandId(name))
        End Function
        Public Shared Function LookupPostableCommandId(postableCommand As PostableCommand) As RevitCommandId
            Return New RevitCommandId(vPostable(postableCommand))
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, RevitCommandId)
            Return o IsNot Nothing AndAlso o.vName = vName
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return vName.GetHashCode()
        End Function
    End Class

    Public Class AddInCommandBinding
        Private vId As RevitCommandId
        Friend Sub New(id As RevitCommandId)
            vId = id
        End Sub
        Public ReadOnly Property RevitCommandId As RevitCommandId
            Get
                Return vId
            End Get
        End Property
        ''' <summary>
        ''' Declared only: nothing here raises BeforeExecuted, whereas Revit raises it before
        ''' running the bound command.
        ''' </summary>
        Public Event BeforeExecuted As EventHandler(Of BeforeExecutedEventArgs)
    End Class

    ' Dockable panes
    Public Class DockablePaneId
        Inherits GuidEnum
        Public Sub New(guid As Guid)
            MyBase.New(guid)
        End Sub
    End Class

    Public Class DockablePanes
        Public Class BuiltInDockablePanes
            Public Shared ReadOnly Property ProjectBrowser As New DockablePaneId(New Guid("b8b6a3e1-4e2c-4c1f-9b0a-6f2d8e5c7a01"))
        End Class
    End Class

    Public Enum DockPosition
        Floating = 0
    End Enum

    Public Class DockablePaneState
        Public Property DockPosition As DockPosition = DockPosition.Floating
        Public Property TabBehind As DockablePaneId
        Public Property MinimumWidth As Integer
        Public Property MinimumHeight As Integer
    End Class

    Public Class DockablePaneProviderData
        ' Kept untyped so this class loads where WPF is absent; only the property names the WPF type.
        Private vElement As Object
        Public Property FrameworkElement As System.Windows.FrameworkElement
            Get
                Return DirectCast(vElement, System.Windows.FrameworkElement)
            End Get
            Set(value As System.Windows.FrameworkElement)
                vElement = value
            End Set
        End Property
        Public Property InitialState As DockablePaneState = New DockablePaneState()
        Public Property VisibleByDefault As Boolean = True
    End Class

    Public Class DockablePane
        Private vId As DockablePaneId
        Private vShown As Boolean
        ''' <summary>
        ''' title is ignored here, whereas Revit shows it on the pane.
        ''' </summary>
        Friend Sub New(id As DockablePaneId, title As String, data As DockablePaneProviderData)
            vId = id
            vShown = data.VisibleByDefault
        End Sub
        Public ReadOnly Property Id As DockablePaneId
            Get
                Return vId
            End Get
        End Property
        Public Function IsShown() As Boolean
            Return vShown
        End Function
        Public Sub Show()
            vShown = True
        End Sub
        Public Sub Hide()
            vShown = False
        End Sub
    End Class

    ' Theme
    Public Enum UITheme
        Light = 1
    End Enum

    Public NotInheritable Class UIThemeManager
        ''' <summary>
        ''' Always Light in this stub and never changes; Revit reports the theme the user chose,
        ''' which can also be Dark.
        ''' </summary>
        Private Shared vTheme As UITheme = UITheme.Light
        Private Sub New()
        End Sub
        Public Shared ReadOnly Property CurrentTheme As UITheme
            Get
                Return vTheme
            End Get
        End Property
    End Class

    ' Ribbon
    Public Enum ContextualHelpType
        Url = 3
    End Enum

    Public Class ContextualHelp
        ''' <summary>
        ''' Both arguments are ignored here, and SetContextualHelp drops the object, so no help is
        ''' attached, unlike Revit, which opens the help when the user presses F1 over the item.
        ''' </summary>
        Public Sub New(helpType As ContextualHelpType, helpPath As String)
        End Sub
    End Class

    Public Class RibbonItemData
        ''' <summary>
        ''' text is dropped here, unlike Revit, where it becomes the item's caption.
        ''' </summary>
        Protected Sub New(name As String, text As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
    End Class

    Public Class PushButtonData
        Inherits RibbonItemData
        ''' <summary>
        ''' assemblyName and className are ignored here, so no command is tied to the button; Revit
        ''' loads that class from that assembly and runs it when the button is pressed.
        ''' </summary>
        Public Sub New(name As String, text As String, assemblyName As String, className As String)
            MyBase.New(name, text)
        End Sub
    End Class

    Public Class RibbonItem
        Friend Sub New(data As RibbonItemData)
            Name = data.Name
        End Sub
        Public ReadOnly Property Name As String
        Public Property ToolTip As String
        Public Property LongDescription As String
        Public Sub SetContextualHelp(contextualHelp As ContextualHelp)
        End Sub
    End Class

    Public Class PushButton
        Inherits RibbonItem
        ' Images kept untyped so the button loads where WPF is absent.
        Private vLargeImage As Object, vImage As Object
        Friend Sub New(data As PushButtonData)
            MyBase.New(data)
        End Sub
        Public Property LargeImage As System.Windows.Media.ImageSource
            Get
                Return DirectCast(vLargeImage, System.Windows.Media.ImageSource)
            End Get
            Set(value As System.Windows.Media.ImageSource)
                vLargeImage = value
            End Set
        End Property
        Public Property Image As System.Windows.Media.ImageSource
            Get
                Return DirectCast(vImage, System.Windows.Media.ImageSource)
            End Get
            Set(value As System.Windows.Media.ImageSource)
                vImage = value
            End Set
        End Property
    End Class

    Public Class RibbonPanel
        Private ReadOnly vItems As New List(Of RibbonItem)
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
        Public Function AddItem(itemData As RibbonItemData) As RibbonItem
            If vItems.Any(Function(i) i.Name = itemData.Name) Then Throw New ArgumentException("An item named " & itemData.Name & " is already in the panel.")
            Dim item As RibbonItem = If(TypeOf itemData Is PushButtonData, New PushButton(DirectCast(itemData, PushButtonData)), New RibbonItem(itemData))
            vItems.Add(item)
            Return item
        End Function
        Public Function GetItems() As IList(Of RibbonItem)
            Return vItems.ToList()
        End Function
    End Class

    ' Task dialog
    <Flags>
    Public Enum TaskDialogCommonButtons
        None = 0
        Ok = 1
        Yes = 2
        No = 4
        Cancel = 8
        Retry = 16
    End Enum

    Public Enum TaskDialogResult
        None = 0
        Ok = 1
        Cancel = 2
        Retry = 4
        Yes = 6
        No = 7
        Close = 8
        CommandLink1 = 1001
        CommandLink2 = 1002
    End Enum

    Public Enum TaskDialogIcon
        TaskDialogIconWarning = 1
    End Enum

    ''' Answers without a person: Show returns AutoAnswer when set, else the default button, else the
    ''' first of its buttons (Ok, Yes, No, Cancel, Retry), else Close. LastShown keeps the dialog.
    Public Class TaskDialog
        ''' Stand-in only: the answer every dialog gets while set (Nothing: the default button).
        Public Shared Property AutoAnswer As TaskDialogResult?
        ''' Stand-in only: the dialog most recently shown.
        Public Shared Property LastShown As TaskDialog

        ''' <summary>
        ''' title is ignored here, whereas Revit shows it as the dialog caption.
        ''' </summary>
        Public Sub New(title As String)
        End Sub
        Public Property TitleAutoPrefix As Boolean = True
        Public Property Id As String = ""
        Public Property MainIcon As TaskDialogIcon
        Public Property MainInstruction As String = ""
        Public Property MainContent As String = ""
        Public Property CommonButtons As TaskDialogCommonButtons
        Public Property DefaultButton As TaskDialogResult

        Public Sub EnableDoNotShowAgain(dialogId As String, enable As Boolean, text As String)
            ' Only the id is kept here; enable and text are ignored, so no check box appears and
            ' Show still answers every time, whereas Revit can skip a dialog the user chose not to
            ' see again.
            Id = dialogId
        End Sub

        Public Function Show() As TaskDialogResult
            LastShown = Me
            If AutoAnswer.HasValue Then Return AutoAnswer.Value
            If DefaultButton <> TaskDialogResult.None Then Return DefaultButton
            For Each b In {TaskDialogCommonButtons.Ok, TaskDialogCommonButtons.Yes, TaskDialogCommonButtons.No, TaskDialogCommonButtons.Cancel, TaskDialogCommonButtons.Retry}
                If (CommonButtons And b) = b Then Return CType([Enum].Parse(GetType(TaskDialogResult), b.ToString()), TaskDialogResult)
            Next
            Return TaskDialogResult.Close
        End Function

        Public Shared Function Show(title As String, mainInstruction As String) As TaskDialogResult
            Return Show(title, mainInstruction, TaskDialogCommonButtons.None)
        End Function
        Public Shared Function Show(title As String, mainInstruction As String, buttons As TaskDialogCommonButtons) As TaskDialogResult
            Return Show(title, mainInstruction, buttons, TaskDialogResult.None)
        End Function
        Public Shared Function Show(title As String, mainInstruction As String, buttons As TaskDialogCommonButtons, defaultButton As TaskDialogResult) As TaskDialogResult
            Return New TaskDialog(title) With {.MainInstruction = mainInstruction, .CommonButtons = buttons, .DefaultButton = defaultButton}.Show()
        End Function
    End Class

End Namespace
