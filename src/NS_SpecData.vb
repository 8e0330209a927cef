' The specification the project links to, as the vendor API returns it (and as it is cached in
' <specGUID>.json): chapters > sections > clauses > keynotes, plus the project keynotes.
Namespace NS_SpecData

    Public Class SpecDataRoot
        Public Property state As String
        Public Property data As SpecDataContent
        Public Property message As ApiMessage
    End Class

    Public Class SpecDataContent
        Public Property specData As SpecDataDetail
    End Class

    Public Class SpecDataDetail
        Public Property specification As Specification
        Public Property chapters As List(Of Chapter)
        Public Property keynotes_Custom As List(Of Keynotes_Custom)
    End Class

    Public Class Specification
        Public Property specGUID As String
        Public Property specificationName As String
        Public Property projectName As String
        Public Property dateUpdated As String
        Public Property userHistory As List(Of UserHistory)
    End Class

    ''' <summary>
    ''' People who changed the specification; keynotes name them by peopleGUID.
    ''' </summary>
    Public Class UserHistory
        Public Property peopleGUID As String
        Public Property peopleName As String
    End Class

    ''' <summary>
    ''' A chapter; its title starts with the chapter letter.
    ''' </summary>
    Public Class Chapter
        Public Property chapterTitle As String
        Public Property sections As List(Of Section)
    End Class

    ''' <summary>
    ''' A work section, numbered like "A1".
    ''' </summary>
    Public Class Section
        Public Property sectionGUID As String
        Public Property sectionNumber As String
        Public Property sectionTitle As String
        Public Property clauses As List(Of Claus)
    End Class

    ''' <summary>
    ''' A clause, numbered like "A1 7.12"; keynoteText2 is its detail note.
    ''' </summary>
    Public Class Claus
        Public Property clauseGUID As String
        Public Property clauseNumber As String
        Public Property keynoteText As String
        Public Property keynoteText2 As String
        Public Property keynotes As List(Of Keynotes)
    End Class

    ''' <summary>
    ''' A keynote under a clause, numbered by keynoteID_Dortedex like "A1_7.12.1".
    ''' </summary>
    Public Class Keynotes
        Public Property keynoteGUID As String
        Public Property keynoteID_Dortedex As String
        Public Property keynoteText As String
        Public Property keynoteText2 As String
        Public Property isSoftDeleted As Boolean
        Public Property peopleGUID_UpdatedBy As String
        Public Property dateLastUpdated As String
    End Class

    ''' <summary>
    ''' A project keynote (custom note) with a number the user chooses.
    ''' </summary>
    Public Class Keynotes_Custom
        Public Property keynoteGUID_Custom As String
        Public Property keynoteID_Custom As String
        Public Property keynoteText_Custom As String
        Public Property keynoteText2_Custom As String
        Public Property isSoftDeleted_Custom As Boolean
        Public Property peopleGUID_UpdatedBy_Custom As String
        Public Property dateLastUpdated_Custom As String
    End Class

End Namespace
