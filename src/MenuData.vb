''' <summary>
''' The span of a form's top-level menu items in the designer lines, -1 until one is seen.
''' </summary>
Public Class MenuData
    Public BeginningLine As Integer
    Public EndingLine As Integer
End Class
