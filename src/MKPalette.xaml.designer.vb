Partial Public Class MKPalette
    Inherits Global.System.Windows.Controls.UserControl

    '''<summary>
    '''mainGrid Name field
    '''</summary>
    Friend WithEvents mainGrid As Global.System.Windows.Controls.Grid

    '''<summary>
    '''Lbl_Top Name field
    '''</summary>
    Friend WithEvents Lbl_Top As Global.System.Windows.Controls.Label

    '''<summary>
    '''TopMenuBar Name field
    '''</summary>
    Friend WithEvents TopMenuBar As Global.DevExpress.Xpf.Bars.MainMenuControl

    '''<summary>
    '''Btn_Refresh Name field
    '''</summary>
    Friend WithEvents Btn_Refresh As Global.DevExpress.Xpf.Bars.BarButtonItem

    '''<summary>
    '''Btn_Link Name field
    '''</summary>
    Friend WithEvents Btn_Link As Global.DevExpress.Xpf.Bars.BarButtonItem

    '''<summary>
    '''Btn_Link2 Name field
    '''</summary>
    Friend WithEvents Btn_Link2 As Global.DevExpress.Xpf.Bars.BarSplitButtonItem

    '''<summary>
    '''Btn_Audit Name field
    '''</summary>
    Friend WithEvents Btn_Audit As Global.DevExpress.Xpf.Bars.BarButtonItem

    '''<summary>
    '''Btn_Snapshot Name field
    '''</summary>
    Friend WithEvents Btn_Snapshot As Global.DevExpress.Xpf.Bars.BarButtonItem

    '''<summary>
    '''Btn_ExportSplit Name field
    '''</summary>
    Friend WithEvents Btn_ExportSplit As Global.DevExpress.Xpf.Bars.BarSplitButtonItem

    '''<summary>
    '''Btn_Settings Name field
    '''</summary>
    Friend WithEvents Btn_Settings As Global.DevExpress.Xpf.Bars.BarButtonItem

    '''<summary>
    '''mk_Tabs Name field
    '''</summary>
    Friend WithEvents mk_Tabs As Global.DevExpress.Xpf.Core.DXTabControl

    '''<summary>
    '''treeView Name field
    '''</summary>
    Friend WithEvents treeView As Global.Syncfusion.UI.Xaml.TreeView.SfTreeView

    '''<summary>
    '''mi_ReloadSpecs Name field
    '''</summary>
    Friend WithEvents mi_ReloadSpecs As Global.System.Windows.Controls.MenuItem

    '''<summary>
    '''treeView_SpecDetail Name field
    '''</summary>
    Friend WithEvents treeView_SpecDetail As Global.Syncfusion.UI.Xaml.TreeView.SfTreeView

    '''<summary>
    '''mi_Edit Name field
    '''</summary>
    Friend WithEvents mi_Edit As Global.System.Windows.Controls.MenuItem

    '''<summary>
    '''mi_Delete Name field
    '''</summary>
    Friend WithEvents mi_Delete As Global.System.Windows.Controls.MenuItem

    '''<summary>
    '''mi_Reinstate Name field
    '''</summary>
    Friend WithEvents mi_Reinstate As Global.System.Windows.Controls.MenuItem

    '''<summary>
    '''treeViewNZBC Name field
    '''</summary>
    Friend WithEvents treeViewNZBC As Global.Syncfusion.UI.Xaml.TreeView.SfTreeView

    '''<summary>
    '''webview1 Name field
    '''</summary>
    Friend WithEvents webview1 As Global.Microsoft.Web.WebView2.Wpf.WebView2

    '''<summary>
    '''webview2 Name field
    '''</summary>
    Friend WithEvents webview2 As Global.Microsoft.Web.WebView2.Wpf.WebView2

    '''<summary>
    '''devExpress_Tokin Name field
    '''</summary>
    Friend WithEvents devExpress_Tokin As Global.DevExpress.Xpf.Editors.ComboBoxEdit

    '''<summary>
    '''tokenEditorBehavior Name field
    '''</summary>
    Friend WithEvents tokenEditorBehavior As Global.DevExpress.Xpf.Editors.TokenEditorBehavior

    '''<summary>
    '''devExpress_Tokin2 Name field
    '''</summary>
    Friend WithEvents devExpress_Tokin2 As Global.DevExpress.Xpf.Editors.ComboBoxEdit

    '''<summary>
    '''tokenEditorBehavior2 Name field
    '''</summary>
    Friend WithEvents tokenEditorBehavior2 As Global.DevExpress.Xpf.Editors.TokenEditorBehavior

    '''<summary>
    '''txtBox_StatusBar Name field
    '''</summary>
    Friend WithEvents txtBox_StatusBar As Global.DevExpress.Xpf.Editors.TextEdit

    '''<summary>
    '''pBar Name field
    '''</summary>
    Friend WithEvents pBar As Global.DevExpress.Xpf.Editors.ProgressBarEdit

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True

        ' The view model every handler finds as MyViewModelInstance; the layout below binds to it.
        Dim vm As New Global.Masterkey2026Revit.VM_Main()
        Me.Resources.Add("MyViewModelInstance", vm)
        Me.DataContext = vm

        AddHandler Me.Loaded, AddressOf Me.UserControl_Loaded

        Me.mainGrid = New Global.System.Windows.Controls.Grid()
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = Global.System.Windows.GridLength.Auto})
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = Global.System.Windows.GridLength.Auto})
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = New Global.System.Windows.GridLength(1, Global.System.Windows.GridUnitType.Star)})
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = Global.System.Windows.GridLength.Auto})
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = Global.System.Windows.GridLength.Auto})

        Me.Lbl_Top = New Global.System.Windows.Controls.Label()
        Me.Lbl_Top.SetBinding(Global.System.Windows.Controls.Label.ContentProperty, "TopLabel")
        Global.System.Windows.Controls.Grid.SetRow(Me.Lbl_Top, 0)
        Me.mainGrid.Children.Add(Me.Lbl_Top)

        Me.TopMenuBar = New Global.DevExpress.Xpf.Bars.MainMenuControl()
        Global.System.Windows.Controls.Grid.SetRow(Me.TopMenuBar, 1)

        Me.Btn_Refresh = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        Me.Btn_Refresh.Content = "Refresh"
        AddHandler Me.Btn_Refresh.ItemClick, AddressOf Me.Btn_Refresh_ItemClick
        Me.TopMenuBar.Items.Add(Me.Btn_Refresh)

        Me.Btn_Link = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        Me.Btn_Link.SetBinding(Global.DevExpress.Xpf.Bars.BarItem.ContentProperty, New Global.System.Windows.Data.Binding("IsUpToDate") With {.Converter = New Global.Masterkey2026Revit.MBToolTipTextConverter(), .ConverterParameter = "Header"})
        Me.TopMenuBar.Items.Add(Me.Btn_Link)

        Me.Btn_Link2 = New Global.DevExpress.Xpf.Bars.BarSplitButtonItem()
        Me.Btn_Link2.SetBinding(Global.DevExpress.Xpf.Bars.BarItem.ContentProperty, "UserSelectedKNType")
        Dim linkMenu As New Global.DevExpress.Xpf.Bars.PopupMenu()
        Dim linkItem1 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        linkItem1.Content = "Element"
        AddHandler linkItem1.ItemClick, AddressOf Me.BarButtonItem_ItemClick
        linkMenu.Items.Add(linkItem1)
        Dim linkItem2 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        linkItem2.Content = "Material"
        AddHandler linkItem2.ItemClick, AddressOf Me.BarButtonItem_ItemClick_1
        linkMenu.Items.Add(linkItem2)
        Dim linkItem3 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        linkItem3.Content = "User"
        AddHandler linkItem3.ItemClick, AddressOf Me.BarButtonItem_ItemClick_2
        linkMenu.Items.Add(linkItem3)
        Me.Btn_Link2.PopupControl = linkMenu
        Me.TopMenuBar.Items.Add(Me.Btn_Link2)

        Me.Btn_Audit = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        Me.Btn_Audit.Content = "Audit"
        AddHandler Me.Btn_Audit.ItemClick, AddressOf Me.Btn_Audit_ItemClick
        Me.TopMenuBar.Items.Add(Me.Btn_Audit)

        Me.Btn_Snapshot = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        Me.Btn_Snapshot.Content = "Snapshot"
        AddHandler Me.Btn_Snapshot.ItemClick, AddressOf Me.Btn_Snapshot_ItemClick
        Me.TopMenuBar.Items.Add(Me.Btn_Snapshot)

        Me.Btn_ExportSplit = New Global.DevExpress.Xpf.Bars.BarSplitButtonItem()
        Me.Btn_ExportSplit.Content = "Export"
        AddHandler Me.Btn_ExportSplit.ItemClick, AddressOf Me.Btn_ExportSplit_ItemClick
        Dim exportMenu As New Global.DevExpress.Xpf.Bars.PopupMenu()
        Dim exportItem1 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        exportItem1.Content = "Export to .txt"
        AddHandler exportItem1.ItemClick, AddressOf Me.BarButtonItem_ItemClick_3
        exportMenu.Items.Add(exportItem1)
        Dim exportItem2 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        exportItem2.Content = "Export to .xls"
        AddHandler exportItem2.ItemClick, AddressOf Me.BarButtonItem_ItemClick_4
        exportMenu.Items.Add(exportItem2)
        Me.Btn_ExportSplit.PopupControl = exportMenu
        Me.TopMenuBar.Items.Add(Me.Btn_ExportSplit)

        Me.Btn_Settings = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        Me.Btn_Settings.Content = "Settings"
        AddHandler Me.Btn_Settings.ItemClick, AddressOf Me.Btn_Settings_ItemClick
        Me.TopMenuBar.Items.Add(Me.Btn_Settings)

        Me.mainGrid.Children.Add(Me.TopMenuBar)

        Me.mk_Tabs = New Global.DevExpress.Xpf.Core.DXTabControl()
        ' Tab indices are the ones the code selects: 0 login, 1 specifications, 2 detail, 4 NZBC, 5 and 6 web.
        Me.mk_Tabs.SetBinding(Global.DevExpress.Xpf.Core.DXTabControl.SelectedIndexProperty, New Global.System.Windows.Data.Binding("SelectedTabIndex") With {.Mode = Global.System.Windows.Data.BindingMode.TwoWay})
        Global.System.Windows.Controls.Grid.SetRow(Me.mk_Tabs, 2)

        Dim specsPanel As New Global.System.Windows.Controls.DockPanel()
        Dim loginFields As New Global.System.Windows.Controls.StackPanel()
        Global.System.Windows.Controls.DockPanel.SetDock(loginFields, Global.System.Windows.Controls.Dock.Top)
        loginFields.Children.Add(New Global.System.Windows.Controls.Label() With {.Content = "Email:"})
        Dim txtEmail As New Global.System.Windows.Controls.TextBox()
        txtEmail.SetBinding(Global.System.Windows.Controls.TextBox.TextProperty, "Mk_Credentials.UserEmail")
        loginFields.Children.Add(txtEmail)
        loginFields.Children.Add(New Global.System.Windows.Controls.Label() With {.Content = "Password:"})
        Dim txtPassword As New Global.System.Windows.Controls.TextBox()
        txtPassword.SetBinding(Global.System.Windows.Controls.TextBox.TextProperty, "Mk_Credentials.UserPassword")
        loginFields.Children.Add(txtPassword)
        specsPanel.Children.Add(loginFields)
        Dim loginButton As New Global.System.Windows.Controls.Button()
        loginButton.Content = "Log In"
        AddHandler loginButton.Click, AddressOf Me.Button_Click_Login
        Global.System.Windows.Controls.DockPanel.SetDock(loginButton, Global.System.Windows.Controls.Dock.Top)
        specsPanel.Children.Add(loginButton)
        Dim txtMessage As New Global.System.Windows.Controls.TextBlock() With {.TextWrapping = Global.System.Windows.TextWrapping.Wrap}
        txtMessage.SetBinding(Global.System.Windows.Controls.TextBlock.TextProperty, "Mk_Credentials.Message")
        Global.System.Windows.Controls.DockPanel.SetDock(txtMessage, Global.System.Windows.Controls.Dock.Top)
        specsPanel.Children.Add(txtMessage)
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Header = "Login", .Content = specsPanel})

        Me.treeView = New Global.Syncfusion.UI.Xaml.TreeView.SfTreeView()
        Me.treeView.ChildPropertyName = "SubNodes"
        Me.treeView.DisplayMemberPath = "Title"
        Me.treeView.SetBinding(Global.Syncfusion.UI.Xaml.TreeView.SfTreeView.ItemsSourceProperty, "MkNodeInfo_SpecSummary")
        AddHandler Me.treeView.MouseDoubleClick, AddressOf Me.treeView_MouseDoubleClick
        Dim specsMenu As New Global.System.Windows.Controls.ContextMenu()
        Me.mi_ReloadSpecs = New Global.System.Windows.Controls.MenuItem()
        Me.mi_ReloadSpecs.Header = "Reload Specifications"
        AddHandler Me.mi_ReloadSpecs.Click, AddressOf Me.mi_ReloadSpecs_Click
        specsMenu.Items.Add(Me.mi_ReloadSpecs)
        Me.treeView.ContextMenu = specsMenu
        Dim specsTab As New Global.DevExpress.Xpf.Core.DXTabItem() With {.Header = "Specifications", .Content = Me.treeView}
        specsTab.SetBinding(Global.System.Windows.UIElement.IsEnabledProperty, "IsNotFamilyDoc")
        Me.mk_Tabs.Items.Add(specsTab)

        Me.treeView_SpecDetail = New Global.Syncfusion.UI.Xaml.TreeView.SfTreeView()
        Me.treeView_SpecDetail.ChildPropertyName = "SubNodes"
        Me.treeView_SpecDetail.DisplayMemberPath = "Title"
        ' The drag events are raised only while dragging is allowed; expansion follows the data's IsExpanded (.snap files).
        Me.treeView_SpecDetail.AllowDragging = True
        Me.treeView_SpecDetail.IsExpandedPropertyName = "IsExpanded"
        Me.treeView_SpecDetail.SetBinding(Global.Syncfusion.UI.Xaml.TreeView.SfTreeView.ItemsSourceProperty, "MkNodeInfo_SpecDetail")
        AddHandler Me.treeView_SpecDetail.ItemContextMenuOpening, AddressOf Me.treeView_SpecDetail_ItemContextMenuOpening
        AddHandler Me.treeView_SpecDetail.ItemDragStarted, AddressOf Me.treeView_SpecDetail_ItemDragStarted
        AddHandler Me.treeView_SpecDetail.ItemDropped, AddressOf Me.treeView_SpecDetail_ItemDropped
        AddHandler Me.treeView_SpecDetail.QueryNodeSize, AddressOf Me.treeView_SpecDetail_QueryNodeSize
        AddHandler Me.treeView_SpecDetail.SelectionChanging, AddressOf Me.treeView_SpecDetail_SelectionChanging
        Dim detailMenu As New Global.System.Windows.Controls.ContextMenu()
        Me.mi_Edit = New Global.System.Windows.Controls.MenuItem()
        Me.mi_Edit.Header = "Edit"
        Me.mi_Edit.SetBinding(Global.System.Windows.Controls.MenuItem.IsEnabledProperty, New Global.System.Windows.Data.Binding("RMC_Edit") With {.Source = vm})
        AddHandler Me.mi_Edit.Click, AddressOf Me.mi_Edit_Click
        detailMenu.Items.Add(Me.mi_Edit)
        Me.mi_Delete = New Global.System.Windows.Controls.MenuItem()
        Me.mi_Delete.Header = "Delete"
        Me.mi_Delete.SetBinding(Global.System.Windows.Controls.MenuItem.IsEnabledProperty, New Global.System.Windows.Data.Binding("RMC_Delete") With {.Source = vm})
        AddHandler Me.mi_Delete.Click, AddressOf Me.mi_Delete_Click
        detailMenu.Items.Add(Me.mi_Delete)
        Me.mi_Reinstate = New Global.System.Windows.Controls.MenuItem()
        Me.mi_Reinstate.Header = "Reinstate"
        Me.mi_Reinstate.SetBinding(Global.System.Windows.Controls.MenuItem.IsEnabledProperty, New Global.System.Windows.Data.Binding("RMC_Reinstate") With {.Source = vm})
        AddHandler Me.mi_Reinstate.Click, AddressOf Me.mi_Reinstate_Click
        detailMenu.Items.Add(Me.mi_Reinstate)
        Me.treeView_SpecDetail.ItemContextMenu = detailMenu
        Dim detailText As New Global.System.Windows.FrameworkElementFactory(GetType(Global.System.Windows.Controls.TextBlock))
        detailText.AddHandler(Global.System.Windows.UIElement.MouseDownEvent, New Global.System.Windows.Input.MouseButtonEventHandler(AddressOf Me.TextBlock_MouseDown))
        detailText.SetBinding(Global.System.Windows.Controls.TextBlock.TextProperty, New Global.System.Windows.Data.Binding("Title"))
        ' The row's look follows its NodeStyle code (5: deleted, grey and struck through).
        detailText.SetBinding(Global.System.Windows.Controls.TextBlock.ForegroundProperty, New Global.System.Windows.Data.Binding("NodeStyle") With {.Converter = New Global.Masterkey2026Revit.FontColorConverterSpecDetail()})
        detailText.SetBinding(Global.System.Windows.Controls.TextBlock.TextDecorationsProperty, New Global.System.Windows.Data.Binding("NodeStyle") With {.Converter = New Global.Masterkey2026Revit.FontDecorationsConverterSpecDetail()})
        detailText.SetBinding(Global.System.Windows.Controls.TextBlock.FontStyleProperty, New Global.System.Windows.Data.Binding("NodeStyle") With {.Converter = New Global.Masterkey2026Revit.FontStyleConverterSpecDetail()})
        detailText.SetBinding(Global.System.Windows.Controls.TextBlock.FontWeightProperty, New Global.System.Windows.Data.Binding("NodeStyle") With {.Converter = New Global.Masterkey2026Revit.FontWeightConverterSpecDetail()})
        ' TextBlock_MouseDown reads the node's raw keynote from Tag; nodes without one give "" (no action).
        detailText.SetBinding(Global.System.Windows.FrameworkElement.TagProperty, New Global.System.Windows.Data.Binding("MkRawNodeData") With {.TargetNullValue = ""})
        Me.treeView_SpecDetail.ItemTemplate = New Global.System.Windows.DataTemplate() With {.VisualTree = detailText}
        Dim detailTab As New Global.DevExpress.Xpf.Core.DXTabItem() With {.Header = "Specification Detail", .Content = Me.treeView_SpecDetail}
        detailTab.SetBinding(Global.System.Windows.UIElement.IsEnabledProperty, "IsNotFamilyDoc")
        Me.mk_Tabs.Items.Add(detailTab)
        ' Index 3 is not used by the code; an empty hidden tab keeps NZBC and the web tabs at 4, 5 and 6.
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Visibility = Global.System.Windows.Visibility.Collapsed})

        Me.treeViewNZBC = New Global.Syncfusion.UI.Xaml.TreeView.SfTreeView()
        Me.treeViewNZBC.ChildPropertyName = "SubNodes"
        Me.treeViewNZBC.DisplayMemberPath = "Title"
        Me.treeViewNZBC.SetBinding(Global.Syncfusion.UI.Xaml.TreeView.SfTreeView.ItemsSourceProperty, "MkNodeInfo_NZBC")
        AddHandler Me.treeViewNZBC.MouseDoubleClick, AddressOf Me.treeViewNZBC_MouseDoubleClick
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Header = "NZBC", .Content = Me.treeViewNZBC})

        Me.webview1 = New Global.Microsoft.Web.WebView2.Wpf.WebView2()
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Header = "Products", .Content = Me.webview1})

        Me.webview2 = New Global.Microsoft.Web.WebView2.Wpf.WebView2()
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Header = "Schema", .Content = Me.webview2})

        Me.mainGrid.Children.Add(Me.mk_Tabs)

        Dim tokenPanel As New Global.System.Windows.Controls.Grid()
        Global.System.Windows.Controls.Grid.SetRow(tokenPanel, 3)

        Me.devExpress_Tokin = New Global.DevExpress.Xpf.Editors.ComboBoxEdit()
        Me.devExpress_Tokin.SetBinding(Global.System.Windows.UIElement.VisibilityProperty, New Global.System.Windows.Data.Binding("SpecSearch") With {.Converter = New Global.Masterkey2026Revit.BooleanToVizabilityConverter(), .ConverterParameter = "SpecSearch"})
        AddHandler Me.devExpress_Tokin.Initialized, AddressOf Me.devExpress_Tokin_Initialized
        Me.tokenEditorBehavior = New Global.DevExpress.Xpf.Editors.TokenEditorBehavior()
        Global.DevExpress.Mvvm.UI.Interactivity.Interaction.GetBehaviors(Me.devExpress_Tokin).Add(Me.tokenEditorBehavior)
        tokenPanel.Children.Add(Me.devExpress_Tokin)

        Me.devExpress_Tokin2 = New Global.DevExpress.Xpf.Editors.ComboBoxEdit()
        Me.devExpress_Tokin2.SetBinding(Global.System.Windows.UIElement.VisibilityProperty, New Global.System.Windows.Data.Binding("SpecDetailSearch") With {.Converter = New Global.Masterkey2026Revit.BooleanToVizabilityConverter(), .ConverterParameter = "SpecDetailSearch"})
        AddHandler Me.devExpress_Tokin2.Initialized, AddressOf Me.devExpress_Tokin_Initialized
        Me.tokenEditorBehavior2 = New Global.DevExpress.Xpf.Editors.TokenEditorBehavior()
        Global.DevExpress.Mvvm.UI.Interactivity.Interaction.GetBehaviors(Me.devExpress_Tokin2).Add(Me.tokenEditorBehavior2)
        tokenPanel.Children.Add(Me.devExpress_Tokin2)

        Me.mainGrid.Children.Add(tokenPanel)

        Dim statusPanel As New Global.System.Windows.Controls.DockPanel()
        Global.System.Windows.Controls.Grid.SetRow(statusPanel, 4)
        statusPanel.SetBinding(Global.System.Windows.UIElement.VisibilityProperty, "StatusBarViz")

        Me.pBar = New Global.DevExpress.Xpf.Editors.ProgressBarEdit()
        Me.pBar.SetBinding(Global.System.Windows.UIElement.VisibilityProperty, "PBarVisibility")
        Me.txtBox_StatusBar = New Global.DevExpress.Xpf.Editors.TextEdit()
        Me.txtBox_StatusBar.SetBinding(Global.DevExpress.Xpf.Editors.TextEdit.EditValueProperty, "Status")
        AddHandler Me.txtBox_StatusBar.Initialized, AddressOf Me.txtBox_StatusBar_Initialized
        Global.System.Windows.Controls.DockPanel.SetDock(Me.pBar, Global.System.Windows.Controls.Dock.Right)
        statusPanel.Children.Add(Me.pBar)
        statusPanel.Children.Add(Me.txtBox_StatusBar)

        Me.mainGrid.Children.Add(statusPanel)

        Me.Content = Me.mainGrid
    End Sub
End Class
