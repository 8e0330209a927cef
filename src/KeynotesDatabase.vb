' Supplies keynote entries to Revit from the in-memory kn_NextGenDoc list; the class has only
' shared members and a private constructor, so it is never instantiated.
Imports Autodesk.Revit.DB

Friend NotInheritable Class KeynotesDatabase
    Private Sub New()
    End Sub
    Public Shared ReadOnly Property CurrentVersion As String
        Get

            ' Returns the current time, so each read yields a new value.
            Return System.DateTime.Now.ToString

        End Get
    End Property
    Public Shared Function IsValidDBKey(ByVal key As String) As Boolean
        Return Not String.IsNullOrEmpty(key)
    End Function
    Public Shared Sub LoadKeynoteEntries(ByVal key As String, ByRef kdrlc As KeyBasedTreeEntriesLoadContent)
        Try

            If Not IsValidDBKey(key) Then
                Throw New ArgumentOutOfRangeException("key", key, "The specified key cannot be found in the database")
            End If

            If kdrlc Is Nothing Then
                Throw New ArgumentNullException("kdrlc")
            End If

            ' Entries marked DuplicateWS or deleted are skipped. A parent of Root makes a
            ' top-level entry, and any other parent nests the entry under that key. A failing
            ' entry is ignored so the rest still load.
            For Each kd As cl_kn_NextGenDoc In kn_NextGenDoc

                Try
                    If kd.KeynoteStatus <> "DuplicateWS" Then
                        If kd.KeynoteDeleted = False Then

                            If (kd.KeynoteParant = "Root") Then

                                Dim d = New KeynoteEntry(kd.KeynoteNo, kd.KeynoteText)
                                kdrlc.AddEntry(d)

                            Else
                                Dim d = New KeynoteEntry(kd.KeynoteNo, kd.KeynoteParant, kd.KeynoteText)
                                kdrlc.AddEntry(d)
                            End If
                        End If

                    End If
                Catch ex As System.Exception

                End Try


            Next

        Catch ex As System.Exception
            ' The argument exceptions thrown above are caught here too, so callers get a message
            ' box rather than an exception.
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString)
        End Try
    End Sub
End Class
