' Stand-in for the tessnet2 OCR library, with the members that Form1 calls: it hands the OCR
' to Debian's tesseract program and reads its TSV output.
Public Class Tesseract
    Public OcrDone As Action(Of List(Of Word))
    Private ReadOnly options As New List(Of String)
    Private language As String = "eng"

    Public Sub SetVariable(ByVal name As String, ByVal value As String)
        options.Add("-c """ & name & "=" & value & """")
    End Sub

    ' The tessdata folder in dataPath is used where there is one, else tesseract's own data.
    Public Sub Init(ByVal dataPath As String, ByVal language As String, ByVal numericMode As Boolean)
        Me.language = language.ToLower
        Dim folder As String = Path.Combine(dataPath, "tessdata")
        If Directory.Exists(folder) Then options.Add("--tessdata-dir """ & folder & """")
    End Sub

    ' Reads the whole image (Form1 passes Rectangle.Empty), calls OcrDone where set and returns the words.
    Public Function DoOCR(ByVal image As Bitmap, ByVal rect As Rectangle) As List(Of Word)
        ' tesseract can't read every BMP, so the image goes to it as PNG.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".png")
        image.Save(file, Imaging.ImageFormat.Png)
        Dim info As New ProcessStartInfo("tesseract", """" & file & """ stdout -l " & language & " " & String.Join(" ", options) & " tsv")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.StandardOutputEncoding = Text.Encoding.UTF8
        Dim output As String
        Try
            Using run As Process = Process.Start(info)
                Dim errors = run.StandardError.ReadToEndAsync()
                output = run.StandardOutput.ReadToEnd()
                run.WaitForExit()
                If run.ExitCode <> 0 Then Throw New Exception(errors.Result.Trim())
            End Using
        Finally
            IO.File.Delete(file)
        End Try

        ' Columns: level page block paragraph line word left top width height confidence text.
        Dim words As New List(Of Word)
        Dim lineKey As String = Nothing
        Dim lineIndex As Integer = -1
        For Each row In output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim cells() As String = row.TrimEnd(vbCr).Split(vbTab)
            If cells.Length < 12 OrElse cells(0) <> "5" OrElse cells(11).Trim() = "" Then Continue For
            Dim key As String = cells(2) & "." & cells(3) & "." & cells(4)
            Dim blanks As Integer = 1
            If key <> lineKey Then
                lineKey = key
                lineIndex += 1
                blanks = 0
            End If
            Dim top As Integer = CInt(cells(7))
            words.Add(New Word With {.Text = cells(11), .LineIndex = lineIndex, .Top = top, .Bottom = top + CInt(cells(9)), .Blanks = blanks})
        Next
        If OcrDone IsNot Nothing Then OcrDone(words)
        Return words
    End Function
End Class
