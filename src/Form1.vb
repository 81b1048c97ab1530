' Runs one OCR pass on a bitmap left in the app-data folder and opens the recognized text in the
' system's default viewer, all started from the form's load. Form1_Load reads a language code, an
' output extension and a check value from the command line. OCRread then feeds the bitmap to
' tessnet2 with Done as its completion callback, and FillResultMethod turns the words into lines,
' writes ocrtext.<extension> and ends the process. Fields carry the parsed settings and paths
' between these steps, and a 30-second timer ends the program if no result arrives first.
Imports System.IO
Imports System.Text
Public Class Form1
    Private result As Integer
    Private demoversion As Boolean = True
    Private progress As Integer
    ''' <summary>
    ''' Words handed over by the tessnet2 callback; FillResultMethod reads their LineIndex, Top,
    ''' Bottom, Blanks and Text.
    ''' </summary>
    Private m_words As List(Of tessnet2.Word)
    Private ocrtext As String = ""
    Private Delegate Sub FillResult()
    Private sourcefilename As String = ""
    Private counter As Integer
    Private Delegate Sub SetPercent(ByVal percent As Integer)
    Private img As Bitmap = Nothing
    Private languagecode As String = ""
    ''' <summary>
    ''' Nothing in this form assigns it, so OCRread skips the whitelist step.
    ''' </summary>
    Private limitedcharacterset As String = ""
    Private tessdata As String = ""
    Private tempfolder As String = ""
    Private tempfile As String = ""
    Private outfileextension As String = ""
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim parameterstring = ""
        Dim counter As Integer
        If System.Environment.GetCommandLineArgs().GetUpperBound(0) > 0 Then
            Dim arg As String = ""
            For Each arg In System.Environment.GetCommandLineArgs
                If counter > 0 Then
                    parameterstring = parameterstring + arg & " "
                End If
                counter = counter + 1
            Next
        End If
        ' Each argument after the program path is appended with a trailing space, so one argument
        ' 'ENGTXT12abcd471' gives language 'ENG', extension 'txt' and remainder '12abcd471 '.
        languagecode = parameterstring.Substring(0, 3).ToUpper
        outfileextension = parameterstring.Substring(3, 3).ToLower
        parameterstring = parameterstring.Substring(6)
        ' Adds the remainder's first two characters as a number to 1234 and to the square of the
        ' day of the month plus ten, then drops the first digit; for '12' on day 5 that is
        ' 1234+12+225=1471, so characters 6 to 8 must read '471'.
        Dim zerocheckstr As String = (1234 + CDbl(parameterstring.Substring(0, 2)) + (10 + Now.Day) ^ 2).ToString.Substring(1)
        If zerocheckstr <> parameterstring.Substring(6, 3) Then
            MessageBox.Show("OCR not available.", "Zero Return*", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If

        tessdata = Application.StartupPath
        tempfolder = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\informatikApps\"
        If Directory.Exists(tempfolder) = False Then Directory.CreateDirectory(tempfolder)
        ' The bitmap must already be at this path, since OCRread only opens it.
        tempfile = tempfolder & "\temp.bmp"
        Me.Cursor = Cursors.WaitCursor

        ' Started before OCR so a run that neither finishes nor fails within 30 seconds is ended
        ' by Timer1_Tick; FillResultMethod and its catch stop it.
        Timer1.Interval = 30000
        Timer1.Start()

        ' OCRread's own catch shows a message and returns Nothing, which VB's string comparison
        ' treats as equal to "", so no second message follows and only the timer ends that run.
        Dim ocrerror As String = OCRread()
        If ocrerror <> "" Then
            Timer1.Stop()
            MessageBox.Show("Zero return" & vbCrLf & ocrerror, "Zero Return****", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If
    End Sub

    ''' <summary>
    ''' Returns "" once DoOCR has been called, or a message for the caller when the bitmap cannot be
    ''' loaded or the tessdata folder is missing.
    ''' </summary>
    Private Function OCRread() As String
        Me.Cursor = Cursors.WaitCursor

        Try
            img = New Bitmap(tempfile)
        Catch ex As Exception
            ocrtext = ""
            Return ("Cannot open file (incompatible format).")
        End Try
        Try
            Dim api As New tessnet2.Tesseract()
            If languagecode = "" Then languagecode = "ENG"
            If Directory.Exists(tessdata) = False Then
                ocrtext = ""
                Return ("General OCR error.")
            End If
            If limitedcharacterset <> "" Then
                Dim charstr As String = limitedcharacterset.Trim
                If charstr <> "" Then
                    api.SetVariable("tessedit_char_whitelist", charstr)
                End If
            End If

            api.Init(tessdata, languagecode, False)
            ' Done is attached before DoOCR so the recognized words reach it.
            api.OcrDone = AddressOf Done
            If img IsNot Nothing Then
                api.DoOCR(img, Rectangle.Empty)
            End If
            Me.Cursor = Cursors.Default
            Return ("")
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            If img IsNot Nothing Then
                img.Dispose()
                img = Nothing
            End If
            ocrtext = ""
            MessageBox.Show("Zero return" & vbCrLf & ex.Message, "Zero Return****", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' Reached only after the catch, because the Try returns on success.
        If img IsNot Nothing Then
            img.Dispose()
            img = Nothing
        End If
    End Function


    Private Sub Done(ByVal words As System.Collections.Generic.List(Of tessnet2.Word))
        m_words = words
        FillResultMethod()
    End Sub

    ''' <summary>
    ''' Rebuilds the page as text, one array slot per OCR line plus inserted blank lines, fixes
    ''' common misreads, writes the file, opens it and ends.
    ''' </summary>
    Private Sub FillResultMethod()
        Try

            ' The text holds at most 1000 lines, counting inserted blank lines. An index past 999
            ' throws, and the catch clears the text, shows the error and ends.
            Dim temparray(999) As String
            Dim arrayindex As Integer = 0
            Dim newfilename As String
            Dim nextlinecounter As Integer = 0
            Dim actlist As String
            Dim lastlineindex As Integer = 0
            ' 9999 and 0 are reset at each new line, so that line's first word sets the running
            ' top and height.
            Dim lasttop As Integer = 9999
            Dim lastheight As Integer = 0
            Dim lastlineret As Boolean = False
            For i = 0 To m_words.Count - 1

                If lastlineindex < m_words(i).LineIndex Then

                    ' A jump of more than twice the previous line's height marks a gap: a line at
                    ' top 10 with height 20 and a next line at top 55 exceed 50, so
                    ' nextlinecounter rises and every later line shifts down one slot, leaving an
                    ' empty one.
                    If m_words(i).Top > (lasttop + lastheight * 2) Then
                        nextlinecounter = nextlinecounter + 1
                        temparray(arrayindex + 1) = ""
                    End If
                    lasttop = 9999
                    lastheight = 0
                    lastlineret = True
                End If
                arrayindex = m_words(i).LineIndex + nextlinecounter
                ' Blanks is the count of spaces placed before the word; 0 joins it directly.
                Select Case m_words(i).Blanks
                    Case 0
                        temparray(arrayindex) = temparray(arrayindex) & m_words(i).Text
                    Case 1
                        temparray(arrayindex) = temparray(arrayindex) & " " & m_words(i).Text
                    Case Is > 1
                        Dim newblank As New StringBuilder("")
                        newblank.Append(" "c, m_words(i).Blanks)
                        temparray(arrayindex) = temparray(arrayindex) & newblank.ToString & m_words(i).Text
                End Select
                ' Runs on the whole line after each word, so a pattern split across two words is
                ' caught once the second arrives.
                temparray(arrayindex) = temparray(arrayindex).Replace("|V|", "M")
                temparray(arrayindex) = temparray(arrayindex).Replace("lVl", "M")
                temparray(arrayindex) = temparray(arrayindex).Replace("lVI", "M")
                ' These replacements must stay in this order; "\/" runs last, otherwise "\/\/"
                ' would become "VV" before it could become "W". "V\/" is a pair whose first half
                ' was made "V" after the word before.
                temparray(arrayindex) = temparray(arrayindex).Replace("\/V", "W")
                temparray(arrayindex) = temparray(arrayindex).Replace("\/\/", "W")
                temparray(arrayindex) = temparray(arrayindex).Replace("V\/", "W")
                temparray(arrayindex) = temparray(arrayindex).Replace("\/", "V")
                lastlineindex = m_words(i).LineIndex
                lasttop = Math.Min(lasttop, m_words(i).Top)
                lastheight = Math.Max(lastheight, m_words(i).Bottom - m_words(i).Top)
                lastlineret = False
            Next
            ' Unwritten slots are Nothing, which & turns into empty text; with no words arrayindex
            ' stays 0 and an empty file is written.
            actlist = temparray(0)
            For i = 1 To arrayindex
                actlist = actlist & vbCrLf & temparray(i)
            Next
            ocrtext = actlist
            Timer1.Stop()
            ' FileMode.Create overwrites any earlier result of the same extension.
            newfilename = tempfolder & "\ocrtext." & outfileextension
            Dim fs As New FileStream(newfilename, FileMode.Create)
            Dim sw As New StreamWriter(fs)
            sw.Write(ocrtext)
            sw.Close()
            fs.Close()
            Me.Cursor = Cursors.Default
            Dim viewerprog As New Process
            viewerprog.StartInfo.FileName = newfilename
            ' Mono's shell execute never reaches xdg-open, so under Mono xdg-open is started itself;
            ' single quotes keep the backslashes of the name.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                viewerprog.StartInfo.FileName = "xdg-open"
                viewerprog.StartInfo.Arguments = "'" & newfilename & "'"
            End If
            viewerprog.Start()
            ' Pending messages run before End stops this process; the viewer is a separate process
            ' and stays open.
            Application.DoEvents()
            End

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ocrtext = ""
            Timer1.Stop()
            MessageBox.Show("Zero return" & vbCrLf & ex.Message, "Zero Return****", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End Try

    End Sub

    ''' <summary>
    ''' Fires only if FillResultMethod has not stopped the timer within 30 seconds.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Application.DoEvents()
        MessageBox.Show("Zero return" & vbCrLf & "Timeout", "Zero Return***", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End
    End Sub

End Class
