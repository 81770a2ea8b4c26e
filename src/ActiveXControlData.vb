''' <summary>
''' Holds two string fields: a control's namespace and assembly name.
''' </summary>
Public Class ActiveXControlData
    Public ControlNamespace As String
    Public ControlAssembly As String
End Class
