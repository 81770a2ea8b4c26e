''' <summary>
''' A resource of a form's resource file: its Type ("String" or "Image") and the ElementInfo of
''' the element that refers to it.
''' </summary>
Public Class ResourceData
    Public Type As String
    Public ElementInfo As Dictionary(Of String, String)
End Class
