''' <summary>
''' An expanded tree node read back from the .snap file.
''' </summary>
Public Class ExpandedNode
    Public Property Number As String
    Public Property Title As String
End Class
