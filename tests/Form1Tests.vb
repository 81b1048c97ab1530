' The jobs of ../shared/JOBS.md. Each test runs the program, or Form1 behind the day-code check
' (Child.vb), as a child process with its own XDG_CONFIG_HOME and an xdg-open on its PATH that
' notes the file it is asked to open.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own random folder, which holds the config folder, the xdg-open script
    ''' and the opened note, and which Dispose removes.
    ''' </summary>
    Private ReadOnly home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' This must name the same folder that Child builds from ApplicationData, which Mono derives
    ''' from the XDG_CONFIG_HOME that Start sets, so both sides use the same image and result files.
    ''' </summary>
    Private ReadOnly tempfolder As String = Path.Combine(home, "config") & "\informatikApps\"

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(home, "config"))
        ' The script writes its first argument, with no trailing newline, into home/opened, where
        ' the Done test reads it back.
        File.WriteAllText(Path.Combine(home, "xdg-open"), "#!/bin/sh" & vbLf & "printf %s ""$1"" > """ & home & "/opened""" & vbLf)
        ' The script must be executable to be found and run as a command on PATH.
        Process.Start("chmod", "+x """ & Path.Combine(home, "xdg-open") & """").WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(home, True)
    End Sub

    Private Function Start(ByVal exe As String, ByVal args As String) As Process
        ' The arguments go through as one raw string, so callers quote any argument that holds
        ' spaces or commas themselves.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe) & """ " & args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(home, "config")
        ' Putting home first makes the child find this xdg-open before the system's.
        info.EnvironmentVariables("PATH") = home & ":" & info.EnvironmentVariables("PATH")
        Return Process.Start(info)
    End Function

    ' Waits for a window with this title on the X display, then ends the child.
    Private Function ShowsWindow(ByVal child As Process, ByVal title As String) As Boolean
        Try
            ' 150 tries 200 ms apart give the window about 30 seconds to appear.
            For i = 1 To 150
                Dim info As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
                ' The quotes match the whole title, so "Zero Return***" doesn't match a window
                ' titled "Zero Return****".
                If Process.Start(info).StandardOutput.ReadToEnd().Contains("""" & title & """") Then Return True
                Threading.Thread.Sleep(200)
            Next
            Return False
        Finally
            ' The child is killed whether or not the window showed, since an open window would
            ' keep it running.
            child.Kill()
        End Try
    End Function

    Private Sub WriteImage(ByVal ParamArray lines() As String)
        Using image As New Bitmap(900, 500), graphics As Graphics = Graphics.FromImage(image), font As New Font(FontFamily.GenericSansSerif, 40)
            graphics.Clear(Color.White)
            For i = 0 To lines.Length - 1
                ' The lines sit 250 px apart, starting at y = 40.
                graphics.DrawString(lines(i), font, Brushes.Black, 40, 40 + i * 250)
            Next
            image.Save(tempfolder & "\temp.bmp", Imaging.ImageFormat.Bmp)
        End Using
    End Sub

    <Fact>
    Public Sub WrongCheckCodeShowsOcrNotAvailable()
        Assert.True(ShowsWindow(Start("OCRApp.exe", "ENGtxt05abcd000"), "Zero Return*"))
    End Sub

    <Fact>
    Public Sub OcrOfTheCallersImageWritesItsLines()
        WriteImage("HELLO WORLD", "SECOND LINE")
        Dim child As Process = Start("OCRApp.Tests.exe", "ENG txt ocr")
        child.WaitForExit()
        ' The test expects one empty line between the two drawn lines.
        Assert.Equal("HELLO WORLD" & vbCrLf & vbCrLf & "SECOND LINE", File.ReadAllText(tempfolder & "\ocrtext.txt"))
    End Sub

    <Fact>
    Public Sub DoneFixesGlyphsAndBlanksAndOpensTheResult()
        ' Each word is "line,top,bottom,blanks,text"; "lVI" with 3 blanks is expected as "   M",
        ' and the line-2 words "l" and "Vl" with 0 blanks join as "M".
        Dim child As Process = Start("OCRApp.Tests.exe", "ENG csv ""0,100,120,0,|V|"" ""0,100,120,1,lVl"" ""0,100,120,3,lVI"" " &
            """1,125,145,0,\/V"" ""1,125,145,1,\/\/"" ""1,125,145,1,\/"" ""2,200,220,0,l"" ""2,200,220,0,Vl""")
        child.WaitForExit()
        Assert.Equal("M M   M" & vbCrLf & "W W V" & vbCrLf & vbCrLf & "M", File.ReadAllText(tempfolder & "\ocrtext.csv"))
        Dim opened As String = Path.Combine(home, "opened")
        ' xdg-open may still be writing after the child exits, so this polls up to about 5
        ' seconds.
        For i = 1 To 50
            If File.Exists(opened) AndAlso File.ReadAllText(opened) <> "" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(tempfolder & "\ocrtext.csv", File.ReadAllText(opened))
    End Sub

    <Fact>
    Public Sub FileThatIsNoImageCannotBeOpened()
        File.WriteAllText(tempfolder & "\temp.bmp", "no image")
        Dim child As Process = Start("OCRApp.Tests.exe", "ENG txt ocr")
        ' Child writes OCRread's return value to standard output, which is read here.
        Assert.Equal("Cannot open file (incompatible format).", child.StandardOutput.ReadToEnd())
    End Sub

    <Fact>
    Public Sub LanguageWithNoDataShowsZeroReturn()
        WriteImage("HELLO")
        Assert.True(ShowsWindow(Start("OCRApp.Tests.exe", "XYZ txt ocr"), "Zero Return****"))
    End Sub

    <Fact>
    Public Sub TimerEndsWithTimeout()
        Assert.True(ShowsWindow(Start("OCRApp.Tests.exe", "ENG txt timer"), "Zero Return***"))
    End Sub
End Class
