Imports System.IO
Imports System.Text.RegularExpressions
Imports Autodesk.Revit.UI

''' <summary>
''' State and helpers shared by the application, the palette, the updaters and the external events.
''' The schema, project-data and updater-trigger calls are in SharedCode.Revit.vb.
''' </summary>
Partial Public Module SharedCode

    Public revitVer As String
    Public mkServer As ExtKNServer
    Public updaterId As Autodesk.Revit.DB.UpdaterId
    Public SharedVM As VM_Main
    Public SharedUIApplication As UIApplication

    ' APIServer.txt in %LocalAppData%\MasterKey overrides this address (ExtApp.APIAddress).
    Public mkAPIAddress As String = "https://api.vendor.example"

    ' The day's journal, set by ExtApp.setupJournal. Logger writes nothing until it is set.
    Public journalFile As String

    ' Drop flow: a drop sets isKeynoteBeingDropped; the updaters set ProcessedUpdaterOnce and
    ' ProcessedIdle, and the next idle tick clears the drop flag. ManRefresh marks the add-in's own
    ' writes.
    Public ProcessedIdle As Boolean = False
    Public isKeynoteBeingDropped As Boolean = False
    Public ManRefresh As Boolean = False
    Public ShortKeynote As Boolean = False
    Public ProcessedUpdaterOnce As Boolean = False
    Public DraggedDropedNode As Syncfusion.UI.Xaml.TreeView.Engine.TreeViewNode

    Public SpecGUIDHasChanged As Boolean = False
    Public LoggedInDomainEmail As String

    ' Entries the keynote server hands to Revit's keynote table.
    Public kn_NextGenDoc As New List(Of cl_kn_NextGenDoc)

    Public darkTheme As DevExpress.Xpf.Core.Theme
    Public darkThemeFailed As Boolean = False

    Public snapshotID As String
    Public SnapShotPDFPath As String

    Public ExtEventHandler_ChangeSpec As ExtEvent_ChangeSpec
    Public ExtEventHandler_ReloadSpec As ExtEvent_ReloadSpec
    Public ExtEventHandler_Audit As ExtEvent_Audit
    Public extEventChangeSpec As ExternalEvent
    Public extEventReloadSpec As ExternalEvent
    Public extEventAudit As ExternalEvent

    ''' <summary>
    ''' Appends one line to the day's journal. Logging never throws: callers log from Catch blocks.
    ''' </summary>
    Public Sub Logger(text As String)
        If String.IsNullOrEmpty(journalFile) Then Return
        Try
            Using writer As New StreamWriter(journalFile, True)
                writer.WriteLine(text)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Private Function cacheFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Cache"
    End Function

    ''' <summary>
    ''' The text of a cached file (for example "&lt;specGUID&gt;.json"), or Nothing when it is not cached.
    ''' </summary>
    Public Function readFromCache(fileName As String) As String
        Dim path As String = cacheFolder() & "\" & fileName
        If File.Exists(path) Then
            Return File.ReadAllText(path)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes (replaces) a cached file, creating the cache folder when needed.
    ''' </summary>
    Public Sub writeToCache(fileName As String, text As String)
        Directory.CreateDirectory(cacheFolder())
        File.WriteAllText(cacheFolder() & "\" & fileName, text)
    End Sub

    ''' <summary>
    ''' Formats keynote text with the signed-in user's case preference
    ''' (Mk_Credentials.KeynoteDisplayPrefID) and display exceptions.
    ''' </summary>
    Public Function formatCaseString(text As String) As String
        Return formatCaseString(text, SharedVM.Mk_Credentials)
    End Function

    ''' <summary>
    ''' Case codes as StringToStringConverter names them: "1" as typed, "2" camel case (each word
    ''' capitalised), "3" upper case, "4" lower case, "5" sentence case. Any other code leaves the
    ''' text as typed. Words listed in KeynoteDisplayExceptions (separated by commas, semicolons or
    ''' new lines) are written as they are typed in that list.
    ''' </summary>
    Public Function formatCaseString(text As String, credentials As Cl_Credentials) As String
        If text Is Nothing Then Return Nothing
        Dim result As String
        Select Case credentials.KeynoteDisplayPrefID
            Case "2"
                result = Regex.Replace(text.ToLower, "(?<![\w'])\w", Function(m) m.Value.ToUpper)
            Case "3"
                result = text.ToUpper
            Case "4"
                result = text.ToLower
            Case "5"
                ' The first letter of the text and of each sentence after ".", "!" or "?".
                result = Regex.Replace(text.ToLower, "(^\W*|[.!?]\s+\W*)(\w)", Function(m) m.Groups(1).Value & m.Groups(2).Value.ToUpper)
            Case Else
                Return text
        End Select

        If Not String.IsNullOrEmpty(credentials.KeynoteDisplayExceptions) Then
            For Each word As String In credentials.KeynoteDisplayExceptions.Split({","c, ";"c, ControlChars.Cr, ControlChars.Lf})
                word = word.Trim
                If word <> "" Then
                    result = Regex.Replace(result, "(?<!\w)" & Regex.Escape(word) & "(?!\w)", word.Replace("$", "$$"), RegexOptions.IgnoreCase)
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Colours a palette tab's header: selected tabs in the theme's text colour, others grey.
    ''' The first selection passes Nothing as the old tab.
    ''' </summary>
    Public Sub setTabTextColor(tab As Object, isSelected As Boolean)
        Dim tabItem As DevExpress.Xpf.Core.DXTabItem = TryCast(tab, DevExpress.Xpf.Core.DXTabItem)
        If tabItem Is Nothing Then Return
        Dim dark As Boolean = SharedVM IsNot Nothing AndAlso SharedVM.RevitDarkMode
        If isSelected Then
            tabItem.Foreground = If(dark, Brushes.White, Brushes.Black)
        ElseIf dark Then
            tabItem.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#8294B2"), Color))
        Else
            tabItem.Foreground = Brushes.Gray
        End If
    End Sub

    ''' <summary>
    ''' Opens a URL or a file with the program the system associates with it.
    ''' </summary>
    Public Sub RunProcess(urlOrFile As String)
        Process.Start(New ProcessStartInfo(urlOrFile) With {.UseShellExecute = True})
    End Sub

End Module
