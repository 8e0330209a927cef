Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Masterkey2026Revit

Public Class StartTests

    ''' <summary>
    ''' LocalFolder holds APIServer.txt, which is read at startup. JournalFolder holds journals
    ''' named by day of the year.
    ''' </summary>
    Private Shared ReadOnly LocalFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\MasterKey\"
    Private Shared ReadOnly JournalFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MasterKey\Journals\"

    <Fact>
    Public Sub StartupWritesTheJournalPrunesOldOnesAndReadsTheAPIAddress()
        Directory.CreateDirectory(LocalFolder)
        Directory.CreateDirectory(JournalFolder)
        ' With today at day 100, Journal_92 (eight days old) must be removed and Journal_93 (seven
        ' days old) kept.
        Dim today = Date.Today.DayOfYear
        File.WriteAllText(JournalFolder & "Journal_" & (today - 8).ToString() & ".txt", "")
        File.WriteAllText(JournalFolder & "Journal_" & (today - 7).ToString() & ".txt", "")
        ' A file that is not a journal is left alone and does not stop the start.
        File.WriteAllText(JournalFolder & "desktop.ini", "")
        ' The address in this file becomes mkAPIAddress and is also written into the journal.
        File.WriteAllText(LocalFolder & "APIServer.txt", "http://127.0.0.1:5080")
        Try
            Call New ExtApp().OnStartup(NewSession())

            Assert.Equal("http://127.0.0.1:5080", SharedCode.mkAPIAddress)
            ' Startup writes today's journal, named with today's day of the year.
            Assert.Equal(JournalFolder & "Journal_" & today.ToString() & ".txt", SharedCode.journalFile)
            Dim journal = File.ReadAllText(SharedCode.journalFile)
            Assert.Contains("Starting Revit 2026", journal)
            Assert.Contains("API Address being used => http://127.0.0.1:5080", journal)
            Assert.False(File.Exists(JournalFolder & "Journal_" & (today - 8).ToString() & ".txt"))
            Assert.True(File.Exists(JournalFolder & "Journal_" & (today - 7).ToString() & ".txt"))
            Assert.True(File.Exists(JournalFolder & "desktop.ini"))
        Finally
            File.Delete(LocalFolder & "APIServer.txt")
            File.Delete(JournalFolder & "desktop.ini")
        End Try
    End Sub

    ''' <summary>ExtApp's handler joined to a stand-in event as OnStartup joins it.</summary>
    Private Shared Function Handler(Of T)(ext As ExtApp, name As String) As EventHandler(Of T)
        ' Binds to the named instance method on ext; if the name or signature does not match,
        ' CreateDelegate throws when the delegate is created.
        Return CType([Delegate].CreateDelegate(GetType(EventHandler(Of T)), ext, name), EventHandler(Of T))
    End Function

    <Fact>
    Public Sub KeynoteDataDialogIsAnsweredOnlyDuringADropAndIdleEndsTheDrop()
        Dim uiApp = NewSession()
        Dim ext As New ExtApp()
        AddHandler uiApp.DialogBoxShowing, Handler(Of DialogBoxShowingEventArgs)(ext, "AppDialogShowing")
        AddHandler uiApp.Idling, Handler(Of IdlingEventArgs)(ext, "revitIdle")

        ' Outside a drop, the keynote data dialog is left unanswered (0), while
        ' TaskDialog_Update_Resource is answered 1001.
        Assert.Equal(0, uiApp.RaiseDialogBoxShowing("Dialog_Revit_KeynoteData"))
        Assert.Equal(1001, uiApp.RaiseDialogBoxShowing("TaskDialog_Update_Resource"))

        SharedCode.isKeynoteBeingDropped = True
        ' During a drop, the keynote data dialog is answered with 2.
        Assert.Equal(2, uiApp.RaiseDialogBoxShowing("Dialog_Revit_KeynoteData"))
        ' Idling on its own does not end the drop; ProcessedIdle must be True first.
        uiApp.RaiseIdling()
        Assert.True(SharedCode.isKeynoteBeingDropped)

        SharedCode.ProcessedIdle = True
        uiApp.RaiseIdling()
        Assert.False(SharedCode.isKeynoteBeingDropped)
        ' Once the drop has ended, the dialog goes back to being left unanswered.
        Assert.Equal(0, uiApp.RaiseDialogBoxShowing("Dialog_Revit_KeynoteData"))
    End Sub

End Class
