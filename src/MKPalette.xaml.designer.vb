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

        AddHandler Me.Loaded, AddressOf Me.UserControl_Loaded

        Me.mainGrid = New Global.System.Windows.Controls.Grid()
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = Global.System.Windows.GridLength.Auto})
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = Global.System.Windows.GridLength.Auto})
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = New Global.System.Windows.GridLength(1, Global.System.Windows.GridUnitType.Star)})
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = Global.System.Windows.GridLength.Auto})
        Me.mainGrid.RowDefinitions.Add(New Global.System.Windows.Controls.RowDefinition() With {.Height = Global.System.Windows.GridLength.Auto})

        Me.Lbl_Top = New Global.System.Windows.Controls.Label()
        Global.System.Windows.Controls.Grid.SetRow(Me.Lbl_Top, 0)
        Me.mainGrid.Children.Add(Me.Lbl_Top)

        Me.TopMenuBar = New Global.DevExpress.Xpf.Bars.MainMenuControl()
        Global.System.Windows.Controls.Grid.SetRow(Me.TopMenuBar, 1)

        Me.Btn_Refresh = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler Me.Btn_Refresh.ItemClick, AddressOf Me.Btn_Refresh_ItemClick
        Me.TopMenuBar.Items.Add(Me.Btn_Refresh)

        Me.Btn_Link = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        Me.TopMenuBar.Items.Add(Me.Btn_Link)

        Me.Btn_Link2 = New Global.DevExpress.Xpf.Bars.BarSplitButtonItem()
        Dim linkMenu As New Global.DevExpress.Xpf.Bars.PopupMenu()
        Dim linkItem1 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler linkItem1.ItemClick, AddressOf Me.BarButtonItem_ItemClick
        linkMenu.Items.Add(linkItem1)
        Dim linkItem2 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler linkItem2.ItemClick, AddressOf Me.BarButtonItem_ItemClick_1
        linkMenu.Items.Add(linkItem2)
        Dim linkItem3 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler linkItem3.ItemClick, AddressOf Me.BarButtonItem_ItemClick_2
        linkMenu.Items.Add(linkItem3)
        Me.Btn_Link2.PopupControl = linkMenu
        Me.TopMenuBar.Items.Add(Me.Btn_Link2)

        Me.Btn_Audit = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler Me.Btn_Audit.ItemClick, AddressOf Me.Btn_Audit_ItemClick
        Me.TopMenuBar.Items.Add(Me.Btn_Audit)

        Me.Btn_Snapshot = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler Me.Btn_Snapshot.ItemClick, AddressOf Me.Btn_Snapshot_ItemClick
        Me.TopMenuBar.Items.Add(Me.Btn_Snapshot)

        Me.Btn_ExportSplit = New Global.DevExpress.Xpf.Bars.BarSplitButtonItem()
        AddHandler Me.Btn_ExportSplit.ItemClick, AddressOf Me.Btn_ExportSplit_ItemClick
        Dim exportMenu As New Global.DevExpress.Xpf.Bars.PopupMenu()
        Dim exportItem1 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler exportItem1.ItemClick, AddressOf Me.BarButtonItem_ItemClick_3
        exportMenu.Items.Add(exportItem1)
        Dim exportItem2 As New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler exportItem2.ItemClick, AddressOf Me.BarButtonItem_ItemClick_4
        exportMenu.Items.Add(exportItem2)
        Me.Btn_ExportSplit.PopupControl = exportMenu
        Me.TopMenuBar.Items.Add(Me.Btn_ExportSplit)

        Me.Btn_Settings = New Global.DevExpress.Xpf.Bars.BarButtonItem()
        AddHandler Me.Btn_Settings.ItemClick, AddressOf Me.Btn_Settings_ItemClick
        Me.TopMenuBar.Items.Add(Me.Btn_Settings)

        Me.mainGrid.Children.Add(Me.TopMenuBar)

        Me.mk_Tabs = New Global.DevExpress.Xpf.Core.DXTabControl()
        Global.System.Windows.Controls.Grid.SetRow(Me.mk_Tabs, 2)

        Dim specsPanel As New Global.System.Windows.Controls.DockPanel()
        Dim loginButton As New Global.System.Windows.Controls.Button()
        AddHandler loginButton.Click, AddressOf Me.Button_Click_Login
        Global.System.Windows.Controls.DockPanel.SetDock(loginButton, Global.System.Windows.Controls.Dock.Top)
        specsPanel.Children.Add(loginButton)

        Me.treeView = New Global.Syncfusion.UI.Xaml.TreeView.SfTreeView()
        AddHandler Me.treeView.MouseDoubleClick, AddressOf Me.treeView_MouseDoubleClick
        Dim specsMenu As New Global.System.Windows.Controls.ContextMenu()
        Me.mi_ReloadSpecs = New Global.System.Windows.Controls.MenuItem()
        AddHandler Me.mi_ReloadSpecs.Click, AddressOf Me.mi_ReloadSpecs_Click
        specsMenu.Items.Add(Me.mi_ReloadSpecs)
        Me.treeView.ContextMenu = specsMenu
        specsPanel.Children.Add(Me.treeView)
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Content = specsPanel})

        Me.treeView_SpecDetail = New Global.Syncfusion.UI.Xaml.TreeView.SfTreeView()
        AddHandler Me.treeView_SpecDetail.ItemContextMenuOpening, AddressOf Me.treeView_SpecDetail_ItemContextMenuOpening
        AddHandler Me.treeView_SpecDetail.ItemDragStarted, AddressOf Me.treeView_SpecDetail_ItemDragStarted
        AddHandler Me.treeView_SpecDetail.ItemDropped, AddressOf Me.treeView_SpecDetail_ItemDropped
        AddHandler Me.treeView_SpecDetail.QueryNodeSize, AddressOf Me.treeView_SpecDetail_QueryNodeSize
        AddHandler Me.treeView_SpecDetail.SelectionChanging, AddressOf Me.treeView_SpecDetail_SelectionChanging
        Dim detailMenu As New Global.System.Windows.Controls.ContextMenu()
        Me.mi_Edit = New Global.System.Windows.Controls.MenuItem()
        AddHandler Me.mi_Edit.Click, AddressOf Me.mi_Edit_Click
        detailMenu.Items.Add(Me.mi_Edit)
        Me.mi_Delete = New Global.System.Windows.Controls.MenuItem()
        AddHandler Me.mi_Delete.Click, AddressOf Me.mi_Delete_Click
        detailMenu.Items.Add(Me.mi_Delete)
        Me.mi_Reinstate = New Global.System.Windows.Controls.MenuItem()
        AddHandler Me.mi_Reinstate.Click, AddressOf Me.mi_Reinstate_Click
        detailMenu.Items.Add(Me.mi_Reinstate)
        Me.treeView_SpecDetail.ItemContextMenu = detailMenu
        Dim detailText As New Global.System.Windows.FrameworkElementFactory(GetType(Global.System.Windows.Controls.TextBlock))
        detailText.AddHandler(Global.System.Windows.UIElement.MouseDownEvent, New Global.System.Windows.Input.MouseButtonEventHandler(AddressOf Me.TextBlock_MouseDown))
        Me.treeView_SpecDetail.ItemTemplate = New Global.System.Windows.DataTemplate() With {.VisualTree = detailText}
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Content = Me.treeView_SpecDetail})

        Me.treeViewNZBC = New Global.Syncfusion.UI.Xaml.TreeView.SfTreeView()
        AddHandler Me.treeViewNZBC.MouseDoubleClick, AddressOf Me.treeViewNZBC_MouseDoubleClick
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Content = Me.treeViewNZBC})

        Me.webview1 = New Global.Microsoft.Web.WebView2.Wpf.WebView2()
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Content = Me.webview1})

        Me.webview2 = New Global.Microsoft.Web.WebView2.Wpf.WebView2()
        Me.mk_Tabs.Items.Add(New Global.DevExpress.Xpf.Core.DXTabItem() With {.Content = Me.webview2})

        Me.mainGrid.Children.Add(Me.mk_Tabs)

        Dim tokenPanel As New Global.System.Windows.Controls.StackPanel()
        Global.System.Windows.Controls.Grid.SetRow(tokenPanel, 3)

        Me.devExpress_Tokin = New Global.DevExpress.Xpf.Editors.ComboBoxEdit()
        AddHandler Me.devExpress_Tokin.Initialized, AddressOf Me.devExpress_Tokin_Initialized
        Me.tokenEditorBehavior = New Global.DevExpress.Xpf.Editors.TokenEditorBehavior()
        Global.DevExpress.Mvvm.UI.Interactivity.Interaction.GetBehaviors(Me.devExpress_Tokin).Add(Me.tokenEditorBehavior)
        tokenPanel.Children.Add(Me.devExpress_Tokin)

        Me.devExpress_Tokin2 = New Global.DevExpress.Xpf.Editors.ComboBoxEdit()
        AddHandler Me.devExpress_Tokin2.Initialized, AddressOf Me.devExpress_Tokin_Initialized
        Me.tokenEditorBehavior2 = New Global.DevExpress.Xpf.Editors.TokenEditorBehavior()
        Global.DevExpress.Mvvm.UI.Interactivity.Interaction.GetBehaviors(Me.devExpress_Tokin2).Add(Me.tokenEditorBehavior2)
        tokenPanel.Children.Add(Me.devExpress_Tokin2)

        Me.mainGrid.Children.Add(tokenPanel)

        Dim statusPanel As New Global.System.Windows.Controls.DockPanel()
        Global.System.Windows.Controls.Grid.SetRow(statusPanel, 4)

        Me.pBar = New Global.DevExpress.Xpf.Editors.ProgressBarEdit()
        Me.txtBox_StatusBar = New Global.DevExpress.Xpf.Editors.TextEdit()
        AddHandler Me.txtBox_StatusBar.Initialized, AddressOf Me.txtBox_StatusBar_Initialized
        Global.System.Windows.Controls.DockPanel.SetDock(Me.pBar, Global.System.Windows.Controls.Dock.Right)
        statusPanel.Children.Add(Me.pBar)
        statusPanel.Children.Add(Me.txtBox_StatusBar)

        Me.mainGrid.Children.Add(statusPanel)

        Me.Content = Me.mainGrid
    End Sub
End Class
