' Answer of GET /mk3/mk-version/get-current-mk-version-message; state "1" means the saved session is valid.
Namespace NS_MKVersion

    Public Class MK_Version
        Public Property state As String
    End Class

End Namespace
