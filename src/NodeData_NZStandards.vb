Imports System.Collections.ObjectModel

''' <summary>
''' One row of the NZBC tree; a double click opens Url.
''' </summary>
Public Class NodeData_NZStandards
    Public Property Title As String
    Public Property Url As String
    Public Property SubNodes As ObservableCollection(Of NodeData_NZStandards)
End Class
