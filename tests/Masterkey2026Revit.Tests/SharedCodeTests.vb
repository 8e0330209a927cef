Imports Masterkey2026Revit

Public Class SharedCodeTests

    <Fact>
    Public Sub EachCaseCodeFormatsKeynoteTextAndKeepsTheExceptionsAsTyped()
        Dim text = "PROVIDE timber framing to NZS 3604. fix with nails."
        ' The codes are 1 as typed, 2 title case, 3 upper, 4 lower, and 5 capitals after each ".
        ' ". Under every code, "NZS" keeps its typed case because it is listed in
        ' KeynoteDisplayExceptions.
        Dim expected As New Dictionary(Of String, String) From {
            {"1", "PROVIDE timber framing to NZS 3604. fix with nails."},
            {"2", "Provide Timber Framing To NZS 3604. Fix With Nails."},
            {"3", "PROVIDE TIMBER FRAMING TO NZS 3604. FIX WITH NAILS."},
            {"4", "provide timber framing to NZS 3604. fix with nails."},
            {"5", "Provide timber framing to NZS 3604. Fix with nails."}}
        For Each code In expected.Keys
            Dim credentials As New Cl_Credentials With {.KeynoteDisplayPrefID = code, .KeynoteDisplayExceptions = "NZS"}
            Assert.Equal(expected(code), SharedCode.formatCaseString(text, credentials))
        Next
    End Sub

    <Fact>
    Public Sub CacheReturnsWhatWasCachedAndNothingForTheRest()
        ' Text written under a file name is read back unchanged, and a name never written returns
        ' Nothing.
        SharedCode.writeToCache("cache-test.json", "{""data"":1}")
        Assert.Equal("{""data"":1}", SharedCode.readFromCache("cache-test.json"))
        Assert.Null(SharedCode.readFromCache("never-cached.json"))
    End Sub

End Class
