' Answer of GET /mk3/specs-last-updated/<specGUID>: when the specification last changed.
Namespace NS_SpecLastUpdated

    Public Class SpecLastUpdated
        Public Property data As SpecLastUpdatedData
    End Class

    Public Class SpecLastUpdatedData
        Public Property dateUpdated As String
    End Class

End Namespace
