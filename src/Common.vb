' Stateless string helpers, each used on its own with no shared state. They repeat tabs, pull the
' text that follows a "(Text)" marker, and escape characters for XML output. They also strip
' escaped quotes at the ends of text, and convert color and boolean strings into the forms WPF
' expects.
Imports System
Imports System.Collections.Generic
Imports System.Text

Module Common
    ''' <summary>
    ''' A zero or negative count returns an empty string.
    ''' </summary>
    Public Function TabSequence(ByVal NumberOfTabs As Integer) As String
        Dim s As New StringBuilder
        While NumberOfTabs > 0
            s.Append(vbTab)
            NumberOfTabs -= 1
        End While
        Return s.ToString
    End Function

    Public Function FormatStringText(ByVal s As String) As String
        Dim x As Char
        Dim c As Integer
        Dim state As Integer
        Dim strb As New Text.StringBuilder

        ' Without the marker, the result is just "|".
        c = s.IndexOf("(Text)")
        If c >= 0 Then
            c += 6
            state = 0
            While c < s.Length
                x = s.Chars(c)
                Select Case state
                    ' State 0 skips control characters until the first character at or above
                    ' space, so spaces are kept. For example, "(Text)" followed by a tab, then
                    ' "A", a tab and "B" gives "A|B".
                    Case 0
                        If x >= " "c Then
                            strb.Append(x)
                            state = 1
                        End If
                    Case 1
                        If x >= " "c Then
                            strb.Append(x)
                        ElseIf x = ControlChars.Tab Then
                            strb.Append("|")
                        End If
                End Select
                c += 1
            End While
        End If
        ' An empty result becomes "|".
        If strb.Length = 0 Then strb.Append("|")

        Return strb.ToString
    End Function

    Public Function ValidXMLText(ByVal s As String, ByVal DoubleQuotesAsSingle As Boolean) As String
        Dim x As Char
        Dim strb As Text.StringBuilder

        ' Doubled quotes are collapsed before escaping, so each pair becomes a single "&quot;".
        If DoubleQuotesAsSingle Then
            s = s.Replace("""""", """")
        End If

        strb = New Text.StringBuilder

        For Each x In s
            If x = "&" Then
                strb.Append("&amp;")
            ElseIf x = "<" Then
                strb.Append("&lt;")
            ElseIf x = ">" Then
                strb.Append("&gt;")
            ElseIf x = "'" Then
                strb.Append("&apos;")
            ElseIf x = """" Then
                strb.Append("&quot;")
            ElseIf x <= " "c OrElse x > ChrW(&H7F) Then
                strb.Append("&#")
                strb.Append(AscW(x))
                strb.Append(";")
            Else
                strb.Append(x)
            End If
        Next

        Return strb.ToString
    End Function

    ''' <summary>
    ''' Removes at most one "&amp;quot;" from each end of already-escaped text.
    ''' </summary>
    Public Function RemoveStartEndQuotesFromValidXML(ByVal txt As String) As String
        If txt.StartsWith("&quot;") Then
            txt = txt.Substring("&quot;".Length)
        End If
        If txt.EndsWith("&quot;") Then
            txt = txt.Substring(0, txt.Length - "&quot;".Length)
        End If
        Return txt
    End Function

    Public Function ConvertColor(ByVal c As String) As String
        ' convert from &HBBGGRR& (BBGGRR base 16) to #RRGGBB (base 16) as expected by WPF
        If c.Contains("&H") Then
            c = c.Trim.Replace("&H", "").Replace("&", "")
        Else
            c = Hex(System.Convert.ToInt32(c, System.Globalization.CultureInfo.InvariantCulture))
        End If
        ' Pads to six digits, so decimal "255" becomes Hex "FF", then "0000FF", then "#FF0000".
        While c.Length < 6
            c = "0" & c
        End While
        ' Keeps the last six digits, so "&H80FF8000&" gives "FF8000" and then "#0080FF".
        If c.Length > 6 Then
            c = c.Substring(c.Length - 6)
        End If
        Return "#" & c.Substring(4, 2) & c.Substring(2, 2) & c.Substring(0, 2)
    End Function

    Public Function ConvertBoolean(ByVal b As String) As String
        ' Any nonzero integer, such as "-1", gives "True", and non-numeric text throws.
        If System.Convert.ToInt32(b, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
            Return "False"
        Else
            Return "True"
        End If
    End Function

    Public Sub CopyElement(ByVal Key As String, ByVal SourceElementInfo As Dictionary(Of String, String), ByVal TargetElementInfo As Dictionary(Of String, String))
        If SourceElementInfo.ContainsKey(Key) Then
            ' Dictionary.Add throws if the target already holds the key.
            TargetElementInfo.Add(Key, SourceElementInfo(Key))
        End If
    End Sub

End Module
