' Stands in for Syncfusion WPF data grid (Syncfusion.UI.Xaml.Grid.SfDataGrid): a WPF DataGrid
' showing its ItemsSource with generated columns and multi-row selection (SelectedItems).
Imports System.Windows.Controls

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.UI.Xaml.Grid")>

Namespace Syncfusion.UI.Xaml.Grid

    Public Class SfDataGrid
        Inherits DataGrid
    End Class

End Namespace
