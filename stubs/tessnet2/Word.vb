' Stand-in for the tessnet2 OCR library: a word that tesseract read, with the members that Form1 reads.
Public Class Word
    Public Property Text As String
    ' The running number of the line on the page, from 0.
    Public Property LineIndex As Integer
    Public Property Top As Integer
    Public Property Bottom As Integer
    ' The blanks before the word: 0 for a line's first word, else 1.
    Public Property Blanks As Integer
End Class
