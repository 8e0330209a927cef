''' <summary>
''' What the EditKeynote form edits and returns. pKeynoteNumbers holds the sibling numbers a project
''' keynote number must not repeat.
''' </summary>
Public Class EditKeynoteData
    Public Property KeynoteNumber As String
    Public Property KeynoteText As String
    Public Property KeynoteText2 As String
    Public Property isCustomKN As Boolean
    Public Property isClaus As Boolean
    Public Property isAddKeynote As Boolean
    Public Property pKeynoteNumbers As List(Of String)
End Class
