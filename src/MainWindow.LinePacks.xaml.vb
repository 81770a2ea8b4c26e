' Turns source text into groups of physical lines, each group ending at the first line whose
' trimmed text lacks a trailing "_", and writes such groups back out under a destination folder
' that mirrors the source folder. Inside a group, WordsInLinePack splits the text into uppercase
' words that carry positions, and StartingWord, EraseWord and ReplaceWords edit the group through
' those positions; each edit rebuilds the word list. The remaining helpers append markup
' attributes and elements to a line pack. AddLiteralToLinePack is the single point where text is
' joined onto the pack's last line, and it is shared with the content, name, margin, size and menu
' helpers. Per-element settings arrive as string dictionaries, and numeric entries are parsed with
' the invariant culture.
Imports System.ComponentModel
Imports System.IO
Imports System.Text

Partial Public Class MainWindow
    Inherits System.Windows.Window

    <DebuggerNonUserCode()> _
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Brute-force search of dat for ToFind, trying only the window of LengthToCheck bytes that
    ''' begins at Start; a match must lie wholly inside that window. Start + LengthToCheck must not
    ''' exceed dat.Length, or indexing throws. An empty ToFind matches at offset 0 when
    ''' LengthToCheck is zero or more.
    ''' </summary>
    Private Function ContainsData(ByVal dat() As Byte, ByVal Start As Integer, ByVal LengthToCheck As Integer, ByVal ParamArray ToFind() As Byte) As Boolean
        Dim res As Boolean = False
        Dim l As Integer = ToFind.Length
        ' dif is the last offset where ToFind still fits: a window of 5 with 2 bytes to find tries
        ' offsets 0 to 3. When ToFind is longer than the window, dif is negative and the result is
        ' False without any comparison.
        Dim dif As Integer = LengthToCheck - l
        Dim s As Integer = 0
        Do While s <= dif
            Dim j As Integer = 0
            Do While j < l
                If dat(Start + s + j) <> ToFind(j) Then Exit Do
                j += 1
            Loop
            ' j reaches l only when the inner loop ran without a mismatch, so all ToFind bytes
            ' equal the bytes at this offset.
            If j = l Then
                res = True
                Exit Do
            End If
            s += 1
        Loop
        Return res
    End Function

    ''' <summary>
    ''' Scans every character once with a three-stage state machine. A word is a maximal run of
    ''' non-whitespace characters and is stored in uppercase. Each word records its sequential
    ''' Index, its Line and Start column, and the line and column where the next word begins, so the
    ''' span Start..NextWordStart covers the word plus the whitespace and line breaks after it. For
    ''' the lines "Dim  x" and "y" the result is DIM (0,0)-&gt;(0,5), X (0,5)-&gt;(1,0), Y
    ''' (1,0)-&gt;(2,1).
    ''' </summary>
    Private Function WordsInLinePack(ByVal LinePack As List(Of String)) As List(Of WordData)
        Dim WordsList As New List(Of WordData)

        Dim WordExploringStage As Integer = 0   'Never searched, could not find word start, searching word end or found next word start
        Dim CurrentCharCount As Integer = 0   'Position of character inside Line of code
        Dim CurrentLine As Integer = 0
        Dim WordCount As Integer = 0   'Index of next word
        Dim word As WordData = Nothing  'Current Word

        For Each Line As String In LinePack
            CurrentCharCount = 0
            ' Stage 1 is forced to stage 2 so that a word never continues across a line break,
            ' even when the next line starts with non-whitespace.
            If WordExploringStage = 1 Then WordExploringStage = 2  'A line break ends the current word
            For Each c As Char In Line
                Dim ChangeChar As Boolean = False   'Processing character
                ' The same character is reprocessed until some stage consumes it. A stage that
                ' only changes state leaves ChangeChar False: a non-space seen in stage 0 opens a
                ' word, and stage 1 then appends that same character on the next pass.
                Do
                    Select Case WordExploringStage
                        Case 0
                            'Initial stage, lets search for next word start or next word if not found
                            If Char.IsWhiteSpace(c) Then
                                ChangeChar = True   'Process white space character (another word start)
                            Else
                                word = New WordData
                                word.Index = WordCount
                                word.Line = CurrentLine
                                word.Start = CurrentCharCount
                                WordCount += 1
                                WordExploringStage = 1  'Start searching for current word end
                            End If
                        Case 1
                            'Searching for current word end
                            If Char.IsWhiteSpace(c) Then
                                WordExploringStage = 2  'Move to next word start search
                            Else
                                'Exploring current word
                                word.Word = word.Word & Char.ToUpper(c)
                                ChangeChar = True
                            End If
                        Case 2
                            'Searching for next word start
                            If Char.IsWhiteSpace(c) Then
                                'Process next word start
                                ChangeChar = True
                            Else
                                'Next word start found
                                word.NextWordStartLine = CurrentLine
                                word.NextWordStart = CurrentCharCount
                                WordsList.Add(word)
                                word = New WordData
                                word.Index = WordCount
                                word.Line = CurrentLine
                                word.Start = CurrentCharCount
                                WordCount += 1
                                WordExploringStage = 1  'Exploring the new word
                            End If
                    End Select
                Loop While Not ChangeChar
                CurrentCharCount += 1
            Next
            CurrentLine += 1
        Next
        ' The last word has no following word. Its end is set one line past the pack with the
        ' column equal to the last line's length; EraseWord relies on the line being past the pack
        ' to skip trimming a following line.
        If word IsNot Nothing AndAlso word.Word.Length > 0 Then
            word.NextWordStartLine = CurrentLine
            word.NextWordStart = CurrentCharCount
            WordsList.Add(word)
        End If
        Return WordsList
    End Function

    ''' <summary>
    ''' Returns the first word at which the whole WordsToSearch sequence occurs consecutively, or
    ''' Nothing. For the words DIM X AS INTEGER, searching "X","AS" fails at k=0 and matches at k=1,
    ''' returning X. A sequence cut off by the end of the list counts as no match. An empty
    ''' WordsToSearch matches at the first word, and an empty WordsList gives Nothing.
    ''' </summary>
    Private Function StartingWord(ByVal WordsList As List(Of WordData), ByVal ParamArray WordsToSearch() As String) As WordData
        Dim FinalWordData As WordData = Nothing
        Dim k As Integer = 0
        If k < WordsList.Count Then
            Dim WordsFound As Boolean = False
            Do
                Dim searching As Integer = k
                Dim i As Integer = 0
                Do While i < WordsToSearch.Count AndAlso searching < WordsList.Count
                    If Not WordsList(searching).Word.Equals(WordsToSearch(i)) Then
                        Exit Do
                    Else
                        i += 1
                        searching += 1
                    End If
                Loop
                ' i equals WordsToSearch.Count only when every term matched, because the inner
                ' loop exits early on a mismatch or when the list runs out.
                If i >= WordsToSearch.Count Then
                    WordsFound = True
                    FinalWordData = WordsList(k)
                Else
                    k += 1
                End If
            Loop While Not WordsFound AndAlso k < WordsList.Count
        End If
        Return FinalWordData
    End Function

    ''' <summary>
    ''' Removes the word together with everything up to the next word's start and edits LinePack in
    ''' place. The result is a fresh word list, because every later word's index and position have
    ''' shifted. When the word and the next word are on different lines, the word's line is cut at
    ''' Start and the next-word line loses its leading part. The two lines stay separate rather than
    ''' being joined.
    ''' </summary>
    Public Function EraseWord(ByVal WordToErase As WordData, ByVal LinePack As List(Of String)) As List(Of WordData)
        Dim LineCount As Integer = WordToErase.NextWordStartLine - WordToErase.Line
        Dim Line As String
        If LineCount = 0 Then
            Line = LinePack(WordToErase.Line)
            Line = Line.Remove(WordToErase.Start, WordToErase.NextWordStart - WordToErase.Start)
            LinePack(WordToErase.Line) = Line
        Else
            Line = LinePack(WordToErase.Line)
            Line = Line.Substring(0, WordToErase.Start)
            LinePack(WordToErase.Line) = Line
            ' For the last word NextWordStartLine equals LinePack.Count, so there is no following
            ' line to trim.
            If WordToErase.NextWordStartLine < LinePack.Count Then
                Line = LinePack(WordToErase.NextWordStartLine)
                Line = Line.Substring(WordToErase.NextWordStart)
                LinePack(WordToErase.NextWordStartLine) = Line
            End If
            LineCount -= 1
            Do While LineCount > 0
                LinePack.RemoveAt(WordToErase.Line + 1)
                LineCount -= 1
            Loop
        End If
        Return WordsInLinePack(LinePack)
    End Function

    ''' <summary>
    ''' Erases as many words as NewWords holds, starting at StartingWord.Index. The index is reused
    ''' on every pass because each erase re-tokenizes and shifts the next word into that slot. The
    ''' new words are then inserted, separated by spaces, at the old Start column. For "Dim x As
    ''' Integer" with StartingWord AS and the new words "As","Long", the two erases leave "Dim x "
    ''' and the line becomes "Dim x As Long ".
    ''' </summary>
    Public Function ReplaceWords(ByVal StartingWord As WordData, ByVal WordsList As List(Of WordData), ByVal LinePack As List(Of String), ByVal ParamArray NewWords() As String) As List(Of WordData)
        For k As Integer = 0 To NewWords.Length - 1
            WordsList = EraseWord(WordsList(StartingWord.Index), LinePack)
        Next
        ' The line is read after the erases; the text before StartingWord.Start is kept unchanged
        ' as the prefix.
        Dim l As String = LinePack(StartingWord.Line)
        Dim newline As New StringBuilder(l.Substring(0, StartingWord.Start))
        If StartingWord.Start > 0 Then
            ' A space is added only when the prefix ends in a non-whitespace character, so the new
            ' words never run into the preceding word.
            If Not Char.IsWhiteSpace(l.Chars(StartingWord.Start - 1)) Then newline.Append(" ")
        End If
        For Each word As String In NewWords
            newline.Append(word)
            newline.Append(" ")
        Next
        ' The trailing separator is dropped when the kept remainder already starts with
        ' whitespace, which avoids a doubled space.
        If StartingWord.Start < l.Length AndAlso Char.IsWhiteSpace(l.Chars(StartingWord.Start)) Then newline.Length -= 1
        newline.Append(l.Substring(StartingWord.Start))
        LinePack(StartingWord.Line) = newline.ToString
        Return WordsInLinePack(LinePack)
    End Function

    ''' <summary>
    ''' Each inner list is one logical statement, made up of the physical lines joined by trailing
    ''' underscores. Reading is strictly line by line, so line endings are not kept.
    ''' </summary>
    Private Function LoadSourceFile(ByVal SourceFile As String) As List(Of List(Of String))
        Dim FullCodeList As New List(Of List(Of String))
        Dim CodeLinePack As New List(Of String)
        Using str As FileStream = File.OpenRead(SourceFile)
            Using sr As New StreamReader(str, Encoding.Default)
                Dim Line As String
                Do While Not sr.EndOfStream
                    Line = sr.ReadLine
                    CodeLinePack.Add(Line)
                    ' A line whose trimmed text ends in "_" keeps the current pack open so that
                    ' the next physical line joins it.
                    If Not Line.Trim.EndsWith("_") Then
                        FullCodeList.Add(CodeLinePack)
                        CodeLinePack = New List(Of String)
                    End If
                Loop
            End Using
        End Using
        ' A pack that is still open at end of file, because the last line ended in "_", is kept
        ' rather than dropped.
        If CodeLinePack.Count > 0 Then FullCodeList.Add(CodeLinePack)
        Return FullCodeList
    End Function

    ''' <summary>
    ''' Works out SourceFile's path relative to SourcePath, places it under DestinationPath, and
    ''' swaps the file name for DestinationFilename. With SourcePath "C:\src", SourceFile
    ''' "C:\src\forms\a.frm", DestinationPath "D:\out" and "a.xaml", the result is
    ''' "D:\out\forms\a.xaml". SourceFile must start with SourcePath and be longer than it, or Chars
    ''' throws.
    ''' </summary>
    Private Sub SaveDestinationFile(ByVal LinesList As List(Of List(Of String)), ByVal DestinationFilename As String, ByVal SourceFile As String, ByVal SourcePath As String, ByVal DestinationPath As String, ByVal DoNotOverwrite As Boolean)
        Dim DestinationFile As String
        Dim c As Integer = SourcePath.Length
        ' Separator characters right after the SourcePath prefix are skipped, because Path.Combine
        ' would treat a relative part that starts with a separator as rooted.
        Do While SourceFile.Chars(c) = Path.DirectorySeparatorChar OrElse SourceFile.Chars(c) = Path.AltDirectorySeparatorChar
            c += 1
        Loop
        DestinationFile = Path.Combine(DestinationPath, SourceFile.Substring(c))
        c = DestinationFile.LastIndexOfAny(New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar})
        DestinationFile = Path.Combine(DestinationFile.Substring(0, c), DestinationFilename)
        Directory.CreateDirectory(Path.GetDirectoryName(DestinationFile))
        ' An existing file is skipped only when DoNotOverwrite is set. In every other case
        ' File.Create truncates and rewrites it, line by line across all packs.
        If (Not DoNotOverwrite) OrElse (DoNotOverwrite AndAlso Not File.Exists(DestinationFile)) Then
            Using str As FileStream = File.Create(DestinationFile)
                Using sw As New StreamWriter(str, Encoding.Default)
                    For Each CodeLinePack As List(Of String) In LinesList
                        For Each Line As String In CodeLinePack
                            sw.WriteLine(Line)
                        Next
                    Next
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The text is trimmed and passed through the two Common helpers before being appended wrapped
    ''' in double quotes, as an attribute value.
    ''' </summary>
    Private Sub AddTextToLinePack(ByVal LinePack As List(Of String), ByVal NewText As String)
        Dim ValidText As String = Common.ValidXMLText(NewText.Trim, True)
        AddLiteralToLinePack(LinePack, """" & Common.RemoveStartEndQuotesFromValidXML(ValidText) & """")
    End Sub

    ''' <summary>
    ''' Text is appended to the last line so that a pack under construction stays a single line;
    ''' only an empty pack gets a new line.
    ''' </summary>
    Private Sub AddLiteralToLinePack(ByVal LinePack As List(Of String), ByVal NewLiteral As String)
        If LinePack.Count = 0 Then
            LinePack.Add(NewLiteral)
        Else
            LinePack(LinePack.Count - 1) &= NewLiteral
        End If
    End Sub

    ''' <summary>
    ''' Parses an integer, divides it by 15, adds AdditionalSpace and rounds to the nearest integer:
    ''' "1815" gives 121, and "1807" (120.47) gives 120. A value with a fraction or any non-integer
    ''' text makes Convert.ToInt32 throw.
    ''' </summary>
    Private Sub AddScreenCoordToLinePack(ByVal LinePack As List(Of String), ByVal NewScreenCoord As String, ByVal AdditionalSpace As Integer)
        Dim coord As Double = Convert.ToInt32(NewScreenCoord, System.Globalization.CultureInfo.InvariantCulture)
        coord /= 15.0
        AddLiteralToLinePack(LinePack, Convert.ToString(Convert.ToInt32(coord + AdditionalSpace), System.Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Inserts single-line packs at Location: the TextBlock opening tag, an optional decoration
    ''' wrapper, the content, the wrapper's closing tag, and the TextBlock closing tag. It returns
    ''' the index just after the last insert so that the caller can keep inserting in order. From
    ''' Location 10, an underlined element fills 10 to 14 and returns 15, and an undecorated one
    ''' fills 10 to 12 and returns 13.
    ''' </summary>
    Private Function AddContentToDesignerLinesList(ByVal NewContent As String, ByVal DesignerLinesList As List(Of List(Of String)), ByVal ElementInfo As Dictionary(Of String, String), ByVal Location As Integer, ByVal TabCount As Integer, ByVal ResourceKey As String, ByVal CurrentElementType As String) As Integer
        Dim isUnderlined As Boolean = ElementInfo.ContainsKey("Underline")
        Dim isStrikethrough As Boolean = ElementInfo.ContainsKey("Strikethrough")
        Dim ExtraLines As Integer
        Dim LinePack As New List(Of String)
        Dim AutoSizeByChar As Boolean = ElementInfo.ContainsKey("AutoSize") AndAlso Convert.ToInt32(ElementInfo("AutoSize"), System.Globalization.CultureInfo.InvariantCulture) <> 0
        ' With more than one content entry the TextBlock is nested one indent level deeper.
        ' IncrementContentCount maintains the same ContentCount key.
        If ElementInfo.ContainsKey("ContentCount") AndAlso Convert.ToInt32(ElementInfo("ContentCount"), System.Globalization.CultureInfo.InvariantCulture) > 1 Then
            ExtraLines = 1
        Else
            ExtraLines = 0
        End If
        LinePack.Add(Common.TabSequence(TabCount + ExtraLines) & "<TextBlock")
        If ResourceKey <> "" Then
            AddLiteralToLinePack(LinePack, " x:Key=")
            AddTextToLinePack(LinePack, ResourceKey)
        End If
        AddLiteralToLinePack(LinePack, " TextWrapping=""Wrap""")
        If ElementInfo.ContainsKey("ContentHorizontalAlignment") Then
            AddLiteralToLinePack(LinePack, " HorizontalAlignment=")
            AddTextToLinePack(LinePack, ElementInfo("ContentHorizontalAlignment"))
        End If
        If ElementInfo.ContainsKey("ContentVerticalAlignment") Then
            AddLiteralToLinePack(LinePack, " VerticalAlignment=")
            AddTextToLinePack(LinePack, ElementInfo("ContentVerticalAlignment"))
        End If
        ' The negative margin is added unless the element auto-sizes, is a check box or option
        ' button, or is flagged as a toolbar button.
        If Not (AutoSizeByChar OrElse CurrentElementType = "VB.CHECKBOX" OrElse CurrentElementType = "VB.OPTIONBUTTON" OrElse ElementInfo.ContainsKey("IsToolbarButton")) Then AddLiteralToLinePack(LinePack, " Margin=""-5""")
        AddLiteralToLinePack(LinePack, ">")
        DesignerLinesList.Insert(Location, LinePack)
        Location += 1

        Dim ct As Integer
        ' When both decorations are set, a single Run carries both, instead of nesting an
        ' Underline element inside a Run.
        If isUnderlined AndAlso isStrikethrough Then
            LinePack = New List(Of String)
            LinePack.Add(Common.TabSequence(TabCount + ExtraLines + 1) & "<Run TextDecorations=""Underline,Strikethrough"">")
            DesignerLinesList.Insert(Location, LinePack)
            Location += 1
            ct = 1
        ElseIf isUnderlined Then
            LinePack = New List(Of String)
            LinePack.Add(Common.TabSequence(TabCount + ExtraLines + 1) & "<Underline>")
            DesignerLinesList.Insert(Location, LinePack)
            Location += 1
            ct = 1
        ElseIf isStrikethrough Then
            LinePack = New List(Of String)
            LinePack.Add(Common.TabSequence(TabCount + ExtraLines + 1) & "<Run TextDecorations=""Strikethrough"">")
            DesignerLinesList.Insert(Location, LinePack)
            Location += 1
            ct = 1
        Else
            ct = 0
        End If

        LinePack = New List(Of String)
        ' The content is indented one level below the TextBlock, plus one more level when a
        ' decoration wrapper is open (ct = 1).
        LinePack.Add(Common.TabSequence(TabCount + ExtraLines + ct + 1) & NewContent)
        DesignerLinesList.Insert(Location, LinePack)
        Location += 1

        If isUnderlined AndAlso isStrikethrough Then
            LinePack = New List(Of String)
            LinePack.Add(Common.TabSequence(TabCount + ExtraLines + 1) & "</Run>")
            DesignerLinesList.Insert(Location, LinePack)
            Location += 1
        ElseIf isUnderlined Then
            LinePack = New List(Of String)
            LinePack.Add(Common.TabSequence(TabCount + ExtraLines + 1) & "</Underline>")
            DesignerLinesList.Insert(Location, LinePack)
            Location += 1
        ElseIf isStrikethrough Then
            LinePack = New List(Of String)
            LinePack.Add(Common.TabSequence(TabCount + ExtraLines + 1) & "</Run>")
            DesignerLinesList.Insert(Location, LinePack)
            Location += 1
        End If

        LinePack = New List(Of String)
        LinePack.Add(Common.TabSequence(TabCount + ExtraLines) & "</TextBlock>")
        DesignerLinesList.Insert(Location, LinePack)
        Location += 1
        Return Location
    End Function

    ''' <summary>
    ''' The index suffix is the text after the last comma of ElementNames(BaseName), or the whole
    ''' entry when there is no comma; "*" means no suffix. Both ElementInfo("Name") and
    ''' ElementNames(BaseName) must exist, or a KeyNotFoundException is thrown. For Text1 with a
    ''' stored value already equal to "Text1" and no suffix, the name written is "Text1_".
    ''' </summary>
    Private Sub AddNameInfoToLinePack(ByVal LinePack As List(Of String), ByVal ElementNames As Dictionary(Of String, String), ByVal ElementFinalNames As Dictionary(Of String, String), ByVal ElementInfo As Dictionary(Of String, String))
        Dim Underscores As String
        Dim BaseName As String = ElementInfo("Name")
        Dim CommaPosition As Integer = ElementNames(BaseName).LastIndexOf(",")
        Dim IndexSuffix As String
        If CommaPosition >= 0 Then
            IndexSuffix = ElementNames(BaseName).Substring(CommaPosition + 1)
        Else
            IndexSuffix = ElementNames(BaseName)
        End If
        If IndexSuffix = "*" Then IndexSuffix = ""
        Underscores = ""
        ' Underscores are appended until the name with its suffix is not among the final names.
        ' When BaseName already has a final name, its underscores are used again.
        If Not ElementFinalNames.ContainsKey(BaseName) Then
            Do While ElementFinalNames.ContainsValue(BaseName & Underscores & IndexSuffix)
                Underscores &= "_"
            Loop
            ElementFinalNames.Add(BaseName, BaseName & Underscores)
        Else
            ' The underscores are recovered by removing BaseName from the front of its stored
            ' final name, so every element that shares a base name gets the same underscores.
            Underscores = ElementFinalNames(BaseName).Substring(BaseName.Length)
        End If
        If ElementInfo.ContainsKey("UseXName") Then
            AddLiteralToLinePack(LinePack, " x:Name=")
        Else
            AddLiteralToLinePack(LinePack, " Name=")
        End If
        If ElementInfo.ContainsKey("IsWindowsFormsHost") Then
            ' For a Windows Forms host the marker text goes between the base name and the
            ' underscores; the final-name table itself still holds the name without the marker.
            AddTextToLinePack(LinePack, BaseName & "WindowsFormsHost" & Underscores & IndexSuffix)
        Else
            AddTextToLinePack(LinePack, BaseName & Underscores & IndexSuffix)
        End If
    End Sub

    Private Sub AddMarginInfoToLinePack(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String))
        ' The margin is written only when both coordinates exist, with right and bottom fixed at
        ' 0. Left "1200" and Top "600" give Margin="80,40,0,0".
        If ElementInfo.ContainsKey("Left") AndAlso ElementInfo.ContainsKey("Top") Then
            AddLiteralToLinePack(LinePack, " HorizontalAlignment=""Left"" VerticalAlignment=""Top"" Margin=""")
            AddScreenCoordToLinePack(LinePack, ElementInfo("Left"), 0)
            AddLiteralToLinePack(LinePack, ",")
            AddScreenCoordToLinePack(LinePack, ElementInfo("Top"), 0)
            AddLiteralToLinePack(LinePack, ",0,0""")
        End If
    End Sub

    Private Sub AddSizeInfoToLinePack(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String), ByVal CurrentElementType As String)
        ' This is the opposite of the AutoSize test in AddContentToDesignerLinesList: explicit
        ' sizes are written only when AutoSize is absent or 0.
        Dim ManualSizeByChar As Boolean = Not ElementInfo.ContainsKey("AutoSize") OrElse Convert.ToInt32(ElementInfo("AutoSize"), System.Globalization.CultureInfo.InvariantCulture) = 0
        If ManualSizeByChar Then
            Dim NewWidth, NewHeight As String
            ' Width is preferred over ScaleWidth, and Height over ScaleHeight; a dimension with
            ' neither source is left out.
            If ElementInfo.ContainsKey("Width") Then
                NewWidth = ElementInfo("Width")
            ElseIf ElementInfo.ContainsKey("ScaleWidth") Then
                NewWidth = ElementInfo("ScaleWidth")
            Else
                NewWidth = ""
            End If
            If ElementInfo.ContainsKey("Height") Then
                NewHeight = ElementInfo("Height")
            ElseIf ElementInfo.ContainsKey("ScaleHeight") Then
                NewHeight = ElementInfo("ScaleHeight")
            Else
                NewHeight = ""
            End If
            If NewWidth <> "" Then
                AddLiteralToLinePack(LinePack, " Width=""")
                AddScreenCoordToLinePack(LinePack, NewWidth, 0)
                AddLiteralToLinePack(LinePack, """")
            End If
            If NewHeight <> "" Then
                AddLiteralToLinePack(LinePack, " Height=""")
                AddScreenCoordToLinePack(LinePack, NewHeight, 0)
                AddLiteralToLinePack(LinePack, """")
            End If
        ElseIf CurrentElementType = "VB.IMAGE" OrElse CurrentElementType = "VB.PICTUREBOX" Then
            AddLiteralToLinePack(LinePack, " Stretch=""None""")
        End If
    End Sub

    Private Sub AddComboBoxStyleInfoToLinePack(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String), ByVal ControlType As String)
        If ControlType = "VB.COMBOBOX" AndAlso ElementInfo.ContainsKey("Style") Then
            ' Only Style 2 adds IsEditable="False"; every other style leaves the attribute out.
            If Convert.ToInt32(ElementInfo("Style"), System.Globalization.CultureInfo.InvariantCulture) = 2 Then AddLiteralToLinePack(LinePack, " IsEditable=""False""")
        End If
    End Sub

    Private Sub SwitchIfPasswordBox(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String), ByVal ControlType As String)
        ' The password check strips surrounding spaces and quote characters. A value that is empty
        ' after stripping keeps the element a TextBox, and LinePack(0) must contain "<TextBox" for
        ' the switch to have any effect.
        If ControlType = "VB.TEXTBOX" AndAlso ElementInfo.ContainsKey("PasswordChar") AndAlso ElementInfo("PasswordChar").Trim.Replace("""", "") <> "" Then
            LinePack(0) = LinePack(0).Replace("<TextBox", "<PasswordBox")
            ' "*" produces no PasswordChar attribute; any other character is written out.
            If ElementInfo("PasswordChar").Trim.Replace("""", "") <> "*" Then
                AddLiteralToLinePack(LinePack, " PasswordChar=")
                AddTextToLinePack(LinePack, ElementInfo("PasswordChar"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' A menu whose parent is a menu is always a menu item. Any other element becomes a context
    ''' menu unless it is a visible menu directly under a form. A missing Visible entry counts as
    ''' visible. For a VB.MENU under VB.FORM with Visible "0", the opening tag turns into
    ''' ContextMenu keyed by the element name, and the header goes to CommentsLinePack instead of
    ''' the markup.
    ''' </summary>
    Private Function SwitchIfContextMenu(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String), ByVal ControlType As String, ByVal ParentControlType As String, ByVal CommentsLinePack As List(Of String)) As Boolean
        Dim InContextMenu As Boolean
        Dim Visible As Boolean = Not ElementInfo.ContainsKey("Visible") OrElse Convert.ToInt32(ElementInfo("Visible"), System.Globalization.CultureInfo.InvariantCulture) <> 0
        If ParentControlType = "VB.MENU" Then
            InContextMenu = False
        Else
            InContextMenu = ControlType <> "VB.MENU" OrElse ParentControlType <> "VB.FORM" OrElse Not Visible
        End If
        If InContextMenu Then
            ' The key is the raw Name value inserted directly, not passed through
            ' AddTextToLinePack.
            LinePack(0) = LinePack(0).Replace("<MenuItem", "<ContextMenu x:Key=""" & ElementInfo("Name") & """")
            If ElementInfo.ContainsKey("MenuHeader") Then CommentsLinePack.Add("Header = " & ElementInfo("MenuHeader"))
        Else
            If Not Visible Then AddLiteralToLinePack(LinePack, " Visibility=""Collapsed""")
            If ElementInfo.ContainsKey("MenuHeader") Then
                AddLiteralToLinePack(LinePack, " Header=")
                AddTextToLinePack(LinePack, ElementInfo("MenuHeader"))
            End If
        End If
        Return InContextMenu
    End Function

    ''' <summary>
    ''' A missing ContentCount reads as 0; a stored value that is not an integer makes
    ''' Convert.ToInt32 throw.
    ''' </summary>
    Private Function CurrentContentCount(ByVal ElementInfo As Dictionary(Of String, String)) As Integer
        If ElementInfo.ContainsKey("ContentCount") Then
            Return Convert.ToInt32(ElementInfo("ContentCount"), System.Globalization.CultureInfo.InvariantCulture)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' The count is kept as an invariant-culture string and is created as "1" on first use.
    ''' EndElementBelow is added only once, so repeated calls never hit a duplicate-key error.
    ''' </summary>
    Private Sub IncrementContentCount(ByVal ElementInfo As Dictionary(Of String, String))
        If ElementInfo.ContainsKey("ContentCount") Then
            ElementInfo("ContentCount") = Convert.ToString(Convert.ToInt32(ElementInfo("ContentCount"), System.Globalization.CultureInfo.InvariantCulture) + 1, System.Globalization.CultureInfo.InvariantCulture)
        Else
            ElementInfo.Add("ContentCount", "1")
        End If
        If Not ElementInfo.ContainsKey("EndElementBelow") Then ElementInfo.Add("EndElementBelow", "1")
    End Sub

End Class
