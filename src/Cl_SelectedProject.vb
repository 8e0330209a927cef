''' <summary>
''' The specification linked to the project, stored on the project (extensible storage, as JSON).
''' ProjectGUID holds the specification GUID and ProjectName "project - specification".
''' </summary>
Public Class Cl_SelectedProject
    Public Property ProjectName As String
    Public Property ProjectGUID As String
    Public Property CompanyName As String
    Public Property CompanyGUID As String
End Class
