Imports System.IO
Imports System.Net.Http
Imports System.Windows
Imports Newtonsoft.Json.Linq
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

''' <summary>
''' Issues a snapshot of the selected specification: a PDF of its keynotes (SnapShotPDFPath),
''' posted to the API, which answers with the snapshot's address (snapshotID). run returns True
''' once issued and False when cancelled.
''' </summary>
Partial Public Class Frm_CloudIssue
    ''' <summary>
    ''' Only a successful upload sets this, so closing the window, pressing Cancel or a refused
    ''' upload all make run return False.
    ''' </summary>
    Private _issued As Boolean = False

    Public Function run() As Boolean
        ' Only a linked specification can be issued.
        If SharedVM.SelectedProjectInfo Is Nothing Then Return False
        lblSpec.Text = SharedVM.SelectedProjectInfo.ProjectName
        Me.ShowDialog()
        Return _issued
    End Function

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Async Sub btnIssue_Click(sender As Object, e As RoutedEventArgs)
        ' The button stays disabled across the awaits so a second click cannot start a second
        ' upload. It is re-enabled on every path, including after a failure.
        btnIssue.IsEnabled = False
        Try
            ' The PDF is written before any network call, so a refused or failed upload leaves the
            ' file on disk, and a retry writes a new one.
            Dim pdfPath As String = makePDF()
            Using client As New HttpClient(), content As New MultipartFormDataContent()
                client.DefaultRequestHeaders.Add("sessionKey", SharedVM.Mk_Credentials.SessionToken)
                content.Add(New ByteArrayContent(File.ReadAllBytes(pdfPath)), "file", System.IO.Path.GetFileName(pdfPath))
                Dim response = Await client.PostAsync(mkAPIAddress & "/mk3/specs-snapshot/" & SharedVM.SelectedSpecGUID & "?versionKey=" & SharedVM.Mk_Credentials.VersionKey, content)
                ' The HTTP status is not read. A body that does not parse as JSON lands in the
                ' Catch, and a missing state does not equal "1", so it takes the refused branch.
                Dim answer As JObject = JObject.Parse(Await response.Content.ReadAsStringAsync())
                If CStr(answer("state")) = "1" Then
                    SnapShotPDFPath = pdfPath
                    snapshotID = CStr(answer.SelectToken("data.url"))
                    _issued = True
                    Me.Close()
                Else
                    MsgBox(CStr(answer.SelectToken("message.title")), MsgBoxStyle.Exclamation, "Issue Snapshot")
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Issue Snapshot")
        End Try
        btnIssue.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Writes the keynotes the keynote server serves (kn_NextGenDoc, live rows), number beside
    ''' wrapped text, to a PDF under LocalApplicationData\Dortedex\MK3\Snapshots.
    ''' </summary>
    Private Function makePDF() As String
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Snapshots"
        Directory.CreateDirectory(folder)
        ' The name carries the specification GUID and a time to the second, so issues within the
        ' same second write to the same file.
        Dim pdfPath As String = folder & "\" & SharedVM.SelectedSpecGUID & "_" & Date.Now.ToString("yyyyMMdd_HHmmss") & ".pdf"

        ' PDFsharp's core build finds Arial in the Windows fonts only when told to.
        PdfSharp.Fonts.GlobalFontSettings.UseWindowsFontsUnderWindows = True
        Dim font As New XFont("Arial", 9)
        Dim titleFont As New XFont("Arial", 12, XFontStyleEx.Bold)
        Const margin As Double = 40, numberWidth As Double = 100

        Using doc As New PdfDocument()
            doc.Info.Title = lblSpec.Text
            Dim page As PdfPage = doc.AddPage()
            Dim gfx As XGraphics = XGraphics.FromPdfPage(page)
            ' Rows are spaced at 1.2 times the font's height, and drawing starts at the 40-point
            ' top margin.
            Dim lineHeight As Double = font.GetHeight() * 1.2
            Dim y As Double = margin
            gfx.DrawString(lblSpec.Text & " - " & Date.Now.ToString("g"), titleFont, XBrushes.Black, margin, y, XStringFormats.TopLeft)
            y += titleFont.GetHeight() * 2

            ' Rows marked DuplicateWS or deleted are left out, and the rest print in kn_NextGenDoc
            ' order.
            For Each kn In kn_NextGenDoc.Where(Function(r) r.KeynoteStatus <> "DuplicateWS" AndAlso Not r.KeynoteDeleted)
                ' Text width is the page width minus both margins and the number column: on a
                ' 595-point page, 595 - 80 - 100 = 415 points.
                Dim lines = wrapText(gfx, kn.KeynoteText, font, page.Width.Point - 2 * margin - numberWidth)
                ' The test is made once per keynote, so a keynote moves whole to a new page and
                ' its lines are never split across pages.
                If y + lines.Count * lineHeight > page.Height.Point - margin Then
                    gfx.Dispose()
                    page = doc.AddPage()
                    gfx = XGraphics.FromPdfPage(page)
                    y = margin
                End If
                gfx.DrawString(kn.KeynoteNo, font, XBrushes.Black, margin, y, XStringFormats.TopLeft)
                For Each line In lines
                    gfx.DrawString(line, font, XBrushes.Black, margin + numberWidth, y, XStringFormats.TopLeft)
                    y += lineHeight
                Next
            Next
            gfx.Dispose()
            doc.Save(pdfPath)
        End Using
        Return pdfPath
    End Function

    ''' <summary>
    ''' Greedy wrap on single spaces: a word joins the line while the measured width still fits.
    ''' With room for "aa bb" but not "aa bb cc", the text gives "aa bb" and "cc". A word wider than
    ''' width sits alone, unbroken, and Nothing gives one empty line.
    ''' </summary>
    Private Shared Function wrapText(gfx As XGraphics, text As String, font As XFont, width As Double) As List(Of String)
        Dim lines As New List(Of String)
        Dim line As String = ""
        For Each word In If(text, "").Split(" "c)
            Dim longer As String = If(line = "", word, line & " " & word)
            If line <> "" AndAlso gfx.MeasureString(longer, font).Width > width Then
                lines.Add(line)
                line = word
            Else
                line = longer
            End If
        Next
        lines.Add(line)
        Return lines
    End Function
End Class
