''' <summary>
''' An item of a multi-selection list (SelectedItemsConverter.ConvertBack).
''' </summary>
Public Class WorkSection
End Class
