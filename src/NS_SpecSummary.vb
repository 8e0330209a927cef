' Answer of GET /mk3/specs-summary: the practice's specifications and the user's keynote display settings.
Namespace NS_SpecSummary

    Public Class SpecSummary
        Public Property state As String
        Public Property data As SpecSummaryData
        Public Property message As ApiMessage
    End Class

    Public Class SpecSummaryData
        Public Property specData As List(Of SpecData)
        Public Property keynoteDisplayPrefID As String
        Public Property keynoteDisplayExceptions As String
    End Class

    ''' <summary>
    ''' One specification: spectype "Internal" or "External", specStatus "Editing" or "Complete".
    ''' </summary>
    Public Class SpecData
        Public Property specGUID As String
        Public Property specificationName As String
        Public Property projectName As String
        Public Property practiceGUID As String
        Public Property practiceName As String
        Public Property spectype As String
        Public Property specStatus As String
    End Class

End Namespace
