''' <summary>
''' One word of a line pack, as found by WordsInLinePack: its number, the line and character
''' where it starts, where the next word starts, and the word itself in upper case.
''' </summary>
Public Class WordData
    Public Index As Integer
    Public Line As Integer
    Public Start As Integer
    Public NextWordStartLine As Integer
    Public NextWordStart As Integer
    Public Word As String
End Class
