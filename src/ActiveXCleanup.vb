''' <summary>
''' Rules for the ActiveX controls that a form hosts in a WindowsFormsHost: where their wrapper
''' lives and which of their property lines become attributes.
''' </summary>
Module ActiveXCleanup

    ''' <summary>
    ''' Points an ActiveX library at the wrapper that Visual Studio makes for it: library Lib
    ''' gives the namespace AxLib in the assembly AxInterop.Lib, and the caller adds the "Ax".
    ''' </summary>
    Public Sub CleanupNamespaces(ByVal ActiveXData As ActiveXControlData)
        ActiveXData.ControlAssembly = "Interop." & ActiveXData.ControlAssembly
    End Sub

    ''' <summary>
    ''' Cleans one property line of a hosted control. BlockName is the BeginProperty block that
    ''' holds the line, or "". A Value of Nothing afterwards keeps the line as a comment.
    ''' </summary>
    Public Sub CleanupProperties(ByVal ControlType As String, ByVal BlockName As String, ByRef Name As String, ByRef Value As String, ByVal ResourceList As Dictionary(Of String, ResourceData), ByVal ElementInfo As Dictionary(Of String, String))
        ' A picture in the resource file, such as "Form1.frx":0A1C, is registered under its hex
        ' offset; AddResourcesToDesigner writes it out. An image list's ElementInfo carries
        ' ImageListName and ImageListIndex, which give its key.
        Dim ResourceMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Value, "^""[^""]+"":([0-9A-Fa-f]+)$")
        If ResourceMatch.Success Then
            Dim NewResourceData As New ResourceData
            NewResourceData.Type = "Image"
            NewResourceData.ElementInfo = ElementInfo
            ResourceList.Add(ResourceMatch.Groups(1).Value, NewResourceData)
            Value = Nothing
        ElseIf BlockName <> "" Then
            ' The lines of a block, such as a Font's Name and Size, are not the control's own.
            Value = Nothing
        ElseIf Name.StartsWith("_") Then
            ' VB6's own persistence data, such as _ExtentX and _Version.
            Value = Nothing
        Else
            Select Case Name.ToUpper
                Case "HEIGHT", "LEFT", "TOP", "WIDTH"
                    ' Written as the WindowsFormsHost's Margin, Width and Height.
                    ElementInfo.Add(StrConv(Name, VbStrConv.ProperCase), Value)
                    Value = Nothing
                Case "ENABLED", "VISIBLE", "TABSTOP"
                    ' VB6 writes these Booleans as -1 and 0.
                    Value = Common.ConvertBoolean(Value)
            End Select
        End If
    End Sub

End Module
