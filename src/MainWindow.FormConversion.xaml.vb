' Converts a classic Visual Basic form source into a XAML window file and a matching code-behind
' class. CreateForm loads the source lines and sends the designer block after a leading VERSION
' line to BuildDesignerLinesList. That pass fills the XAML lines and the two element-name
' dictionaries. CreateForm then turns leading ATTRIBUTE lines into the class name or comments, and
' CleanupAndAddLines rewrites the remaining code. The designer pass must run first, because
' CleanupAndAddLines relies on those dictionaries to add Handles clauses to event procedures.
Imports System.IO

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reads one designer element starting at line i into DesignerLinesList and returns one past
    ''' the index ReadDesignerElement gives back, so the caller resumes on the next unread source
    ''' line.
    ''' </summary>
    Private Function BuildDesignerLinesList(i As Integer, DesignerLinesList As List(Of List(Of String)), LinesList As List(Of List(Of String)), ElementNames As Dictionary(Of String, String), ElementFinalNames As Dictionary(Of String, String), ResourceFile As String, SourcePath As String, DestinationPath As String, TopLevelElement As String) As Integer
        ' Comments found while reading the element are collected here and only inserted into the
        ' designer lines once the whole element has been read.
        Dim Comments As New List(Of String)
        i = ReadDesignerElement(i, DesignerLinesList, LinesList, Nothing, Nothing, Comments, "", 0, "", ElementNames, ElementFinalNames, False, Nothing, Nothing, Nothing, ResourceFile, SourcePath, DestinationPath, TopLevelElement, Nothing)
        AddCommentsToDesignerLinesList(Comments, DesignerLinesList, 0, 0)
        Return i + 1
    End Function

    ''' <summary>
    ''' Rewrites the code lines from index i to the end into FinalLinesList, updating old syntax and
    ''' attaching Handles clauses to event procedures. It returns the last text copied (see the
    ''' loop at its end).
    ''' </summary>
    Private Function CleanupAndAddLines(LinesList As List(Of List(Of String)), i As Integer, FinalLinesList As List(Of List(Of String)), ElementNames As Dictionary(Of String, String), ElementFinalNames As Dictionary(Of String, String), SourceType As String) As String
        Dim FoundElement, ControlName As String
        Dim y As Integer
        Dim p As KeyValuePair(Of String, String)
        Dim lin As List(Of String)
        Dim l As List(Of String)
        Dim w As WordData
        Dim WordsInLine As List(Of WordData)

        FoundElement = ""
        ' Each LinesList entry is one logical line made of one or more physical parts. Edits
        ' change lin in place, and WordsInLine is reassigned after every edit so that later word
        ' indexes match the changed text.
        Do While i < LinesList.Count
            lin = LinesList(i)
            WordsInLine = WordsInLinePack(lin)
            ' SET and LET are dropped only when they are the first word, so the same word later in
            ' a statement is left alone.
            w = StartingWord(WordsInLine, "SET")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = EraseWord(w, lin)
            End If
            w = StartingWord(WordsInLine, "LET")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = EraseWord(w, lin)
            End If
            w = StartingWord(WordsInLine, "WEND")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"End While"})
            End If
            ' Words are split on spaces, so a bracket or comma stuck to the type name is part of
            ' the word. In "x As Variant)" the word is "Variant)", which is why each type has
            ' three patterns.
            w = StartingWord(WordsInLine, "AS", "VARIANT")
            If w IsNot Nothing Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"As", "Object"})
            End If
            w = StartingWord(WordsInLine, "AS", "VARIANT)")
            If w IsNot Nothing Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"As", "Object)"})
            End If
            w = StartingWord(WordsInLine, "AS", "VARIANT,")
            If w IsNot Nothing Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"As", "Object,"})
            End If
            w = StartingWord(WordsInLine, "AS", "ANY")
            If w IsNot Nothing Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"As", "Object"})
            End If
            w = StartingWord(WordsInLine, "AS", "ANY)")
            If w IsNot Nothing Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"As", "Object)"})
            End If
            w = StartingWord(WordsInLine, "AS", "ANY,")
            If w IsNot Nothing Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"As", "Object,"})
            End If
            ' The pair is replaced only when it is the last two words. "x = Null" becomes "x =
            ' Nothing", but in "If x = Null Then" the pair sits at index 2 of 5 words, not 3, so
            ' it is kept.
            w = StartingWord(WordsInLine, "=", "NULL")
            If w IsNot Nothing AndAlso w.Index = WordsInLine.Count - 2 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"=", "Nothing"})
            End If
            ' The joined form "=NULL" must be the very last word of the line to be replaced.
            w = StartingWord(WordsInLine, "=NULL")
            If w IsNot Nothing AndAlso w.Index = WordsInLine.Count - 1 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"=Nothing"})
            End If
            w = StartingWord(WordsInLine, "=", "EMPTY")
            If w IsNot Nothing AndAlso w.Index = WordsInLine.Count - 2 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"=", "Nothing"})
            End If
            w = StartingWord(WordsInLine, "=EMPTY")
            If w IsNot Nothing AndAlso w.Index = WordsInLine.Count - 1 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"=Nothing"})
            End If
            ' Error, Interface and Continue become bracketed identifiers, but only in these
            ' leading patterns: after Dim, Public, Private or If, or before "=".
            w = StartingWord(WordsInLine, "DIM", "ERROR")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Dim", "[Error]"})
            End If
            w = StartingWord(WordsInLine, "PUBLIC", "ERROR")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Public", "[Error]"})
            End If
            w = StartingWord(WordsInLine, "PRIVATE", "ERROR")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Private", "[Error]"})
            End If
            w = StartingWord(WordsInLine, "ERROR", "=")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"[Error]", "="})
            End If
            w = StartingWord(WordsInLine, "IF", "ERROR")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"If", "[Error]"})
            End If
            w = StartingWord(WordsInLine, "DIM", "INTERFACE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Dim", "[Interface]"})
            End If
            w = StartingWord(WordsInLine, "PUBLIC", "INTERFACE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Public", "[Interface]"})
            End If
            w = StartingWord(WordsInLine, "PRIVATE", "INTERFACE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Private", "[Interface]"})
            End If
            w = StartingWord(WordsInLine, "INTERFACE", "=")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"[Interface]", "="})
            End If
            w = StartingWord(WordsInLine, "IF", "INTERFACE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"If", "[Interface]"})
            End If
            w = StartingWord(WordsInLine, "DIM", "CONTINUE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Dim", "[Continue]"})
            End If
            w = StartingWord(WordsInLine, "PUBLIC", "CONTINUE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Public", "[Continue]"})
            End If
            w = StartingWord(WordsInLine, "PRIVATE", "CONTINUE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Private", "[Continue]"})
            End If
            w = StartingWord(WordsInLine, "CONTINUE", "=")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"[Continue]", "="})
            End If
            w = StartingWord(WordsInLine, "IF", "CONTINUE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"If", "[Continue]"})
            End If
            ' Only the Public, Private and End forms of Type are turned into Structure, and only
            ' at the start of the line.
            w = StartingWord(WordsInLine, "PUBLIC", "TYPE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Public", "Structure"})
            End If
            w = StartingWord(WordsInLine, "PRIVATE", "TYPE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"Private", "Structure"})
            End If
            w = StartingWord(WordsInLine, "END", "TYPE")
            If w IsNot Nothing AndAlso w.Index = 0 Then
                WordsInLine = ReplaceWords(w, WordsInLine, lin, New String() {"End", "Structure"})
            End If
            ' The word after SUB is taken as the procedure name. "End Sub" is skipped because SUB
            ' is its last word. For "Private Sub Command1_Click()", the next word gives y = 14 and
            ' FoundElement "Command1_Click".
            w = StartingWord(WordsInLine, "SUB")
            If w IsNot Nothing AndAlso w.Index < WordsInLine.Count - 1 Then
                w = WordsInLine(w.Index + 1)
                y = w.Word.IndexOf("(")
                FoundElement = ""
                If y > 0 Then
                    FoundElement = lin(w.Line).Substring(w.Start, y)
                ElseIf y < 0 AndAlso (w.Index = WordsInLine.Count - 1 OrElse WordsInLine(w.Index + 1).Word.StartsWith("(")) Then
                    FoundElement = lin(w.Line).Substring(w.Start, w.Word.Length)
                End If
                If FoundElement <> "" Then
                    ' The name must be an element key with "_" after it and at least one more
                    ' character. For key "Command1" and "Command1_Click", y = 9 and ControlName is
                    ' "Click". That appends " Handles " plus the final name plus ".Click". Only
                    ' the first key in dictionary order that matches is used.
                    For Each p In ElementNames
                        If ElementFinalNames.ContainsKey(p.Key) Then
                            y = (p.Key.ToUpper & "_").Length
                            If FoundElement.ToUpper.StartsWith(p.Key.ToUpper & "_") AndAlso FoundElement.ToUpper.Length > y Then
                                ControlName = FoundElement.Substring(y)
                                AddLiteralToLinePack(lin, " Handles " & ElementFinalNames(p.Key))
                                ' When the element's value is not "*", each comma in it becomes
                                ' ".<event>, <final name>". The result is inserted between the
                                ' first handled element and the closing ".<event>".
                                If p.Value <> "*" Then
                                    AddLiteralToLinePack(lin, p.Value.Replace(",", "." & ControlName & ", " & ElementFinalNames(p.Key)))
                                End If
                                AddLiteralToLinePack(lin, "." & ControlName)
                                Exit For
                            End If
                        End If
                    Next
                    ' Procedures named after the source type itself, with "Form" from CreateForm,
                    ' get different treatment. Initialize is renamed New and Terminate is renamed
                    ' Dispose. Any other event gets a Handles clause on Me.
                    y = (SourceType.ToUpper & "_").Length
                    If FoundElement.ToUpper.StartsWith(SourceType.ToUpper & "_") AndAlso FoundElement.ToUpper.Length > y Then
                        If FoundElement.ToUpper.EndsWith("_INITIALIZE") Then
                            y = w.Word.IndexOf("(")
                            If y > 0 Then
                                ' Only the name part of the word is replaced, from w.Start up to
                                ' the "(", so the argument list stays. "Form_Initialize()" becomes
                                ' "New()".
                                lin(w.Line) = lin(w.Line).Substring(0, w.Start) & "New" & lin(w.Line).Substring(w.Start + y)
                            Else
                                lin(w.Line) = lin(w.Line).Substring(0, w.Start) & "New" & lin(w.Line).Substring(w.Start + w.Word.Length)
                            End If
                        ElseIf FoundElement.ToUpper.EndsWith("_TERMINATE") Then
                            y = w.Word.IndexOf("(")
                            If y > 0 Then
                                lin(w.Line) = lin(w.Line).Substring(0, w.Start) & "Dispose" & lin(w.Line).Substring(w.Start + y)
                            Else
                                lin(w.Line) = lin(w.Line).Substring(0, w.Start) & "Dispose" & lin(w.Line).Substring(w.Start + w.Word.Length)
                            End If
                        Else
                            ' y still holds the length of "FORM_", which is 5, so "Form_Load"
                            ' gives ControlName "Load" and the clause " Handles Me.Load".
                            ControlName = FoundElement.Substring(y)
                            AddLiteralToLinePack(lin, " Handles Me." & ControlName)
                        End If
                    End If
                End If
            End If
            ' Each part is copied with a leading tab for indentation inside the class, and blank
            ' parts stay empty. FoundElement is reused as the loop variable, so after the last
            ' line it holds that line's final part. That value is what the function returns, or ""
            ' when no line was processed.
            l = New List(Of String)
            For Each FoundElement In lin
                If FoundElement.Trim <> "" Then
                    FoundElement = vbTab & FoundElement
                End If
                l.Add(FoundElement)
            Next
            FinalLinesList.Add(l)
            i += 1
        Loop
        Return FoundElement
    End Function

    ''' <summary>
    ''' The XAML file is always saved with overwriting allowed. DoNotOverwriteVbSources applies only
    ''' to the code-behind file.
    ''' </summary>
    Private Sub CreateForm(SourceFile As String, SourcePath As String, DestinationPath As String, DoNotOverwriteVbSources As Boolean)
        Dim ResourceFile, VbFile, Line, FinalForm As String
        Dim DontIgnore As Boolean
        Dim y As Integer
        Dim ElementNames, ElementFinalNames As Dictionary(Of String, String)
        Dim l As List(Of String)
        Dim LinesList As List(Of List(Of String))
        Dim DesignerLinesList As List(Of List(Of String))
        Dim CodeLinesList As List(Of List(Of String))
        Dim CommentsList As List(Of String)

        ' Read Form wireframe file
        LinesList = LoadSourceFile(SourceFile)

        CodeLinesList = New List(Of List(Of String))
        CommentsList = New List(Of String)
        DesignerLinesList = New List(Of List(Of String))
        ElementNames = New Dictionary(Of String, String)
        ElementFinalNames = New Dictionary(Of String, String)
        FinalForm = ""

        ' The first lines are Forms header:
        ' VERSION 5.00
        '   *** only in the wireframe file and not in the form module file:
        'Begin VB.Form Formname
        'End
        ' ATTRIBUTE lines at the beginning (until first meaningful line)
        y = 0
        ' An empty source skips header and attribute handling. With y still 0, CleanupAndAddLines
        ' then copies nothing, leaving only the class shell.
        If LinesList.Count > 0 Then
            ' The header is recognised only when the first logical line is a single part beginning
            ' with VERSION.
            If LinesList(y).Count = 1 AndAlso LinesList(y)(0).ToUpper.Trim.StartsWith("VERSION") Then
                ' Read Form header.
                ResourceFile = SourceFile.Substring(0, SourceFile.Length - 4) & ".frx"
                ' y now points to the first line after the designer block, where attribute
                ' scanning begins.
                y = BuildDesignerLinesList(y + 1, DesignerLinesList, LinesList, ElementNames, ElementFinalNames, ResourceFile, SourcePath, DestinationPath, "Window")
            End If

            ' Read the first Attributes.
            ' Save them as comments or as a Form name.
            Do
                DontIgnore = False
                ' Only single-part lines are checked for ATTRIBUTE. The loop stops at the first
                ' line that is not one, and y stays on that line.
                If LinesList(y).Count = 1 Then
                    Line = LinesList(y)(0)
                    If Line.ToUpper.Trim.StartsWith("ATTRIBUTE ") Then
                        If Line.Trim.ToUpper.Contains("VB_NAME") Then
                            ' The class name is the text after the first "=", trimmed and stripped
                            ' of quotes. So Attribute VB_Name = "Form1" gives Form1.
                            FinalForm = Line.Substring(Line.ToUpper.IndexOf("=") + 1).Trim.Replace("""", "")
                        Else
                            ' Other attributes are kept as comments, with everything up to and
                            ' including the 10-character "ATTRIBUTE " prefix removed.
                            CommentsList.Add("' " & Line.Substring(Line.ToUpper.IndexOf("ATTRIBUTE ") + 10))
                        End If
                        DontIgnore = True
                    End If
                End If
                If DontIgnore Then y += 1
            Loop While DontIgnore AndAlso y < LinesList.Count
            ' Attribute comments are added before the class declaration, so they end up above
            ' "Public Class".
            For Each Line In CommentsList
                l = New List(Of String)
                l.Add(Line)
                CodeLinesList.Add(l)
            Next
        End If

        If FinalForm = "" Then
            ' Without a VB_Name attribute, the class and output files are named after the source
            ' file without its extension.
            VbFile = Path.GetFileNameWithoutExtension(SourceFile)
        Else
            VbFile = FinalForm
        End If

        l = New List(Of String)
        l.Add("Public Class " & VbFile)
        CodeLinesList.Add(l)
        l = New List(Of String)
        l.Add("")
        CodeLinesList.Add(l)

        ' Code conversion starts at y, the first line that is neither header nor attribute. The
        ' element dictionaries filled by the designer pass drive the Handles clauses.
        Line = CleanupAndAddLines(LinesList, y, CodeLinesList, ElementNames, ElementFinalNames, "Form")
        ' A blank line goes before End Class only when the last copied text is not blank, so the
        ' class never ends with two empty lines.
        If Line.Trim <> "" Then
            l = New List(Of String)
            l.Add("")
            CodeLinesList.Add(l)
        End If

        l = New List(Of String)
        l.Add("End Class")
        CodeLinesList.Add(l)

        ' Both outputs share VbFile as their base name, so the XAML window and its code-behind
        ' stay paired as X.xaml and X.xaml.vb.
        SaveDestinationFile(DesignerLinesList, VbFile & ".xaml", SourceFile, SourcePath, DestinationPath, False)
        SaveDestinationFile(CodeLinesList, VbFile & ".xaml.vb", SourceFile, SourcePath, DestinationPath, DoNotOverwriteVbSources)
    End Sub

End Class
