' Test helper: the child process in which a test runs Form1 behind the day-code check, since
' FillResultMethod and Timer1 end the process with End. It sets Form1's fields as Form1_Load does.
' Arguments: language, extension, then "ocr", "timer", or Done's words as "line,top,bottom,blanks,text".
Module Child
    Private ReadOnly flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Sub Main(ByVal args As String())
        Dim form As New Form1
        Dim tempfolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\informatikApps\"
        SetField(form, "languagecode", args(0))
        SetField(form, "outfileextension", args(1))
        SetField(form, "tessdata", Application.StartupPath)
        SetField(form, "tempfolder", tempfolder)
        SetField(form, "tempfile", tempfolder & "\temp.bmp")
        Select Case args(2)
            Case "ocr"
                Console.Write(GetType(Form1).GetMethod("OCRread", flags).Invoke(form, Nothing))
            Case "timer"
                Dim timer1 As Timer = GetType(Form1).GetProperty("Timer1", flags).GetValue(form)
                timer1.Interval = 500
                timer1.Start()
                Application.Run()
            Case Else
                Dim words As New List(Of tessnet2.Word)
                For Each arg In args.Skip(2)
                    Dim cells() As String = arg.Split({","c}, 5)
                    words.Add(New tessnet2.Word With {.LineIndex = cells(0), .Top = cells(1), .Bottom = cells(2), .Blanks = cells(3), .Text = cells(4)})
                Next
                GetType(Form1).GetMethod("Done", flags).Invoke(form, {words})
        End Select
    End Sub

    Private Sub SetField(ByVal form As Form1, ByVal name As String, ByVal value As String)
        GetType(Form1).GetField(name, flags).SetValue(form, value)
    End Sub
End Module
