' Converts a folder tree of classic Visual Basic sources into new source files, running the work
' on a BackgroundWorker so the window stays responsive. The button handlers let the user pick
' source and destination folders, and a click on the migrate button validates both folders before
' starting the worker. Migrate finds the files by extension and sends each one to the matching
' Create routine. Each Create routine reads the header and Attribute lines, wraps the rest of the
' code in a Class or Module block, and saves the result. Progress flows back through
' ReportProgress as a start signal (0), a running file count (>0) or a final message (-1), and
' MigrationStatus and MigrationEnded turn these into UI changes.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports WinForms = System.Windows.Forms

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ' The BackgroundWorker
    Private wrk As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Converts a .ctl file into two outputs: a designer file built from the VERSION block and a
    ''' code file holding the remaining code inside a Public Class block.
    ''' </summary>
    Private Sub CreateUserControl(ByVal SourceFile As String, ByVal SourcePath As String, ByVal DestinationPath As String, ByVal DoNotOverwriteVbSources As Boolean)
        ' Each entry is one source line as a list of strings; only single-string entries are
        ' examined here as plain text lines.
        Dim FileContent As List(Of List(Of String)) = LoadSourceFile(SourceFile)
        Dim CodeLinesList As New List(Of List(Of String))
        Dim VbContent As New List(Of String)
        Dim DesignerLinesList As New List(Of List(Of String))
        ' Both name maps are filled and read by BuildDesignerLinesList and then passed to
        ' CleanupAndAddLines, so element names gathered from the designer block are available
        ' while the code lines are processed.
        Dim ElementNames As New Dictionary(Of String, String)
        Dim ElementFinalNames As New Dictionary(Of String, String)
        Dim FriendlyName As String = ""
        With FileContent
            Dim ListLine As List(Of String)
            Dim Line As String
            Dim LineUpper As String
            Dim LineUpperTrimmed As String
            Dim i As Integer = 0
            ' An empty file skips the header and attribute handling but still produces a class
            ' named after the file.
            If .Count > 0 Then
                ListLine = FileContent(i)
                If ListLine.Count = 1 Then
                    Line = ListLine(0)
                    LineUpper = Line.ToUpper
                    LineUpperTrimmed = LineUpper.Trim
                    If LineUpperTrimmed.StartsWith("VERSION") Then
                        ' Cuts off the last four characters, the ".ctl" extension that Migrate
                        ' guarantees, to find the companion resource file, so "C:\p\Foo.ctl"
                        ' becomes "C:\p\Foo.ctx". A name without a four-character extension would
                        ' give a wrong path.
                        Dim ResourceFile As String = SourceFile.Substring(0, SourceFile.Length - 4) & ".ctx"
                        ' The designer builder starts just past the VERSION line and returns the
                        ' index of the first line after the designer block, which the attribute
                        ' loop then reads.
                        i = BuildDesignerLinesList(i + 1, DesignerLinesList, FileContent, ElementNames, ElementFinalNames, ResourceFile, SourcePath, DestinationPath, "UserControl")
                    End If
                End If
                Dim Done As Boolean
                ' Reads the run of Attribute lines that follows the header. The loop ends on the
                ' first line that is not a single-string Attribute line, and i stays on that line;
                ' CleanupAndAddLines starts from there.
                Do
                    Done = False
                    ListLine = FileContent(i)
                    If ListLine.Count = 1 Then
                        Line = ListLine(0)
                        LineUpper = Line.ToUpper
                        LineUpperTrimmed = LineUpper.Trim
                        If LineUpperTrimmed.StartsWith("ATTRIBUTE ") Then
                            If LineUpperTrimmed.Contains("VB_NAME") Then
                                ' The name is taken from the text after "=", trimmed and stripped
                                ' of quotes, so Attribute VB_Name = "MyCtl" gives MyCtl; the index
                                ' comes from the upper-case copy, which has the same length here.
                                FriendlyName = Line.Substring(LineUpper.IndexOf("=") + 1).Trim.Replace("""", "")
                            Else
                                ' Any other attribute is kept as a comment without its keyword:
                                ' adding 10 skips "ATTRIBUTE " (nine letters and a space), so
                                ' Attribute VB_Exposed = False becomes ' VB_Exposed = False.
                                VbContent.Add("' " & Line.Substring(LineUpper.IndexOf("ATTRIBUTE ") + 10))
                            End If
                            Done = True
                        End If
                    End If
                    If Done Then i += 1
                Loop While Done AndAlso i < FileContent.Count
                ' The attribute comments are placed before the Public Class line, in the order
                ' they appeared in the source.
                For Each Stat As String In VbContent
                    ListLine = New List(Of String)
                    ListLine.Add(Stat)
                    CodeLinesList.Add(ListLine)
                Next
            End If
            ' If no VB_Name attribute is found, the file name is used instead, so C:\p\Foo.ctl
            ' gives Foo.
            If FriendlyName = "" Then
                FriendlyName = Path.GetFileNameWithoutExtension(SourceFile)
            End If
            ListLine = New List(Of String)
            ListLine.Add("Public Class " & FriendlyName)
            CodeLinesList.Add(ListLine)
            ListLine = New List(Of String)
            ListLine.Add("")
            CodeLinesList.Add(ListLine)
            ' CleanupAndAddLines appends the remaining code from index i and returns its last
            ' line; a blank line is added only when that line has text, so at most one blank line
            ' comes before End Class.
            Dim LastLine As String = CleanupAndAddLines(FileContent, i, CodeLinesList, ElementNames, ElementFinalNames, "UserControl")
            If LastLine.Trim <> "" Then
                ListLine = New List(Of String)
                ListLine.Add("")
                CodeLinesList.Add(ListLine)
            End If
            ListLine = New List(Of String)
            ListLine.Add("End Class")
            CodeLinesList.Add(ListLine)
            ' The designer file is written with the no-overwrite flag set to False, while the code
            ' file follows the user's check box, so only the code file can be protected from being
            ' overwritten.
            SaveDestinationFile(DesignerLinesList, FriendlyName & ".xaml", SourceFile, SourcePath, DestinationPath, False)
            SaveDestinationFile(CodeLinesList, FriendlyName & ".xaml.vb", SourceFile, SourcePath, DestinationPath, DoNotOverwriteVbSources)
        End With
    End Sub

    ''' <summary>
    ''' Works like CreateUserControl but for .dob files: it looks for a .dox resource file and
    ''' passes "UserDocument" to CleanupAndAddLines.
    ''' </summary>
    Private Sub CreateUserDocument(ByVal SourceFile As String, ByVal SourcePath As String, ByVal DestinationPath As String, ByVal DoNotOverwriteVbSources As Boolean)
        Dim FileContent As List(Of List(Of String)) = LoadSourceFile(SourceFile)
        Dim CodeLinesList As New List(Of List(Of String))
        Dim VbContent As New List(Of String)
        Dim DesignerLinesList As New List(Of List(Of String))
        Dim ElementNames As New Dictionary(Of String, String)
        Dim ElementFinalNames As New Dictionary(Of String, String)
        Dim FriendlyName As String = ""
        With FileContent
            Dim ListLine As List(Of String)
            Dim Line As String
            Dim LineUpper As String
            Dim LineUpperTrimmed As String
            Dim i As Integer = 0
            If .Count > 0 Then
                ListLine = FileContent(i)
                If ListLine.Count = 1 Then
                    Line = ListLine(0)
                    LineUpper = Line.ToUpper
                    LineUpperTrimmed = LineUpper.Trim
                    If LineUpperTrimmed.StartsWith("VERSION") Then
                        ' Cutting four characters from C:\p\Doc.dob and adding ".dox" gives
                        ' C:\p\Doc.dox.
                        Dim ResourceFile As String = SourceFile.Substring(0, SourceFile.Length - 4) & ".dox"
                        ' The designer builder receives "UserControl" as its kind here, while the
                        ' code phase below receives "UserDocument".
                        i = BuildDesignerLinesList(i + 1, DesignerLinesList, FileContent, ElementNames, ElementFinalNames, ResourceFile, SourcePath, DestinationPath, "UserControl")
                    End If
                End If
                Dim Done As Boolean
                Do
                    Done = False
                    ListLine = FileContent(i)
                    If ListLine.Count = 1 Then
                        Line = ListLine(0)
                        LineUpper = Line.ToUpper
                        LineUpperTrimmed = LineUpper.Trim
                        If LineUpperTrimmed.StartsWith("ATTRIBUTE ") Then
                            If LineUpperTrimmed.Contains("VB_NAME") Then
                                FriendlyName = Line.Substring(LineUpper.IndexOf("=") + 1).Trim.Replace("""", "")
                            Else
                                VbContent.Add("' " & Line.Substring(LineUpper.IndexOf("ATTRIBUTE ") + 10))
                            End If
                            Done = True
                        End If
                    End If
                    If Done Then i += 1
                Loop While Done AndAlso i < FileContent.Count
                For Each Stat As String In VbContent
                    ListLine = New List(Of String)
                    ListLine.Add(Stat)
                    CodeLinesList.Add(ListLine)
                Next
            End If
            If FriendlyName = "" Then
                FriendlyName = Path.GetFileNameWithoutExtension(SourceFile)
            End If
            ListLine = New List(Of String)
            ListLine.Add("Public Class " & FriendlyName)
            CodeLinesList.Add(ListLine)
            ListLine = New List(Of String)
            ListLine.Add("")
            CodeLinesList.Add(ListLine)
            Dim LastLine As String = CleanupAndAddLines(FileContent, i, CodeLinesList, ElementNames, ElementFinalNames, "UserDocument")
            If LastLine.Trim <> "" Then
                ListLine = New List(Of String)
                ListLine.Add("")
                CodeLinesList.Add(ListLine)
            End If
            ListLine = New List(Of String)
            ListLine.Add("End Class")
            CodeLinesList.Add(ListLine)
            SaveDestinationFile(DesignerLinesList, FriendlyName & ".xaml", SourceFile, SourcePath, DestinationPath, False)
            SaveDestinationFile(CodeLinesList, FriendlyName & ".xaml.vb", SourceFile, SourcePath, DestinationPath, DoNotOverwriteVbSources)
        End With
    End Sub

    ''' <summary>
    ''' Converts a .bas file into a Public Module; there is no VERSION header or designer, so the
    ''' attribute loop starts at index 0 and only one file is written.
    ''' </summary>
    Private Sub CreateModule(ByVal SourceFile As String, ByVal SourcePath As String, ByVal DestinationPath As String, ByVal DoNotOverwriteVbSources As Boolean)
        Dim FileContent As List(Of List(Of String)) = LoadSourceFile(SourceFile)
        Dim CodeLinesList As New List(Of List(Of String))
        Dim VbContent As New List(Of String)
        Dim ElementNames As New Dictionary(Of String, String)
        Dim ElementFinalNames As New Dictionary(Of String, String)
        Dim FriendlyName As String = ""
        With FileContent
            Dim ListLine As List(Of String)
            Dim Line As String
            Dim LineUpper As String
            Dim LineUpperTrimmed As String
            Dim i As Integer = 0
            If .Count > 0 Then
                Dim Done As Boolean
                Do
                    Done = False
                    ListLine = FileContent(i)
                    If ListLine.Count = 1 Then
                        Line = ListLine(0)
                        LineUpper = Line.ToUpper
                        LineUpperTrimmed = LineUpper.Trim
                        If LineUpperTrimmed.StartsWith("ATTRIBUTE ") Then
                            If LineUpperTrimmed.Contains("VB_NAME") Then
                                FriendlyName = Line.Substring(LineUpper.IndexOf("=") + 1).Trim.Replace("""", "")
                            Else
                                VbContent.Add("' " & Line.Substring(LineUpper.IndexOf("ATTRIBUTE ") + 10))
                            End If
                            Done = True
                        End If
                    End If
                    If Done Then i += 1
                Loop While Done AndAlso i < FileContent.Count
                For Each Stat As String In VbContent
                    ListLine = New List(Of String)
                    ListLine.Add(Stat)
                    CodeLinesList.Add(ListLine)
                Next
            End If
            If FriendlyName = "" Then
                FriendlyName = Path.GetFileNameWithoutExtension(SourceFile)
            End If
            ListLine = New List(Of String)
            ' Modules become Public Module blocks, so their members are reachable without an
            ' instance, as in a classic module.
            ListLine.Add("Public Module " & FriendlyName)
            CodeLinesList.Add(ListLine)
            ListLine = New List(Of String)
            ListLine.Add("")
            CodeLinesList.Add(ListLine)
            Dim LastLine As String = CleanupAndAddLines(FileContent, i, CodeLinesList, ElementNames, ElementFinalNames, "Module")
            If LastLine.Trim <> "" Then
                ListLine = New List(Of String)
                ListLine.Add("")
                CodeLinesList.Add(ListLine)
            End If
            ListLine = New List(Of String)
            ListLine.Add("End Module")
            CodeLinesList.Add(ListLine)
            ' Only one code file with a .vb extension is written; its name comes from VB_Name or
            ' from the source file name.
            SaveDestinationFile(CodeLinesList, FriendlyName & ".vb", SourceFile, SourcePath, DestinationPath, DoNotOverwriteVbSources)
        End With
    End Sub

    ''' <summary>
    ''' Converts a .cls file into a Public Class, keeping the class header properties and attributes
    ''' as comments at the top of the output.
    ''' </summary>
    Private Sub CreateClass(ByVal SourceFile As String, ByVal SourcePath As String, ByVal DestinationPath As String, ByVal DoNotOverwriteVbSources As Boolean)
        Dim FileContent As List(Of List(Of String)) = LoadSourceFile(SourceFile)
        Dim CodeLinesList As New List(Of List(Of String))
        Dim VbContent As New List(Of String)
        Dim ElementNames As New Dictionary(Of String, String)
        Dim ElementFinalNames As New Dictionary(Of String, String)
        Dim FriendlyName As String = ""
        With FileContent
            Dim ListLine As List(Of String)
            Dim Line As String
            Dim LineUpper As String
            Dim LineUpperTrimmed As String
            Dim i As Integer = 0
            If .Count > 0 Then
                ListLine = FileContent(i)
                If ListLine.Count = 1 Then
                    Line = ListLine(0)
                    LineUpper = Line.ToUpper
                    LineUpperTrimmed = LineUpper.Trim
                    ' The header must start with VERSION and end with CLASS, as in VERSION 1.0
                    ' CLASS; without it, the attribute loop reads from index 0.
                    If LineUpperTrimmed.StartsWith("VERSION") AndAlso LineUpperTrimmed.EndsWith("CLASS") Then
                        i += 1
                        ListLine = FileContent(i)
                        Line = ListLine(0)
                        LineUpper = Line.ToUpper
                        LineUpperTrimmed = LineUpper.Trim
                        ' The BEGIN line is optional; when it is missing, the line after VERSION
                        ' is the first to be kept as a comment.
                        If LineUpperTrimmed = "BEGIN" Then
                            i += 1
                            ListLine = FileContent(i)
                            Line = ListLine(0)
                            LineUpper = Line.ToUpper
                            LineUpperTrimmed = LineUpper.Trim
                        End If
                        ' Every line up to END is kept as a trimmed comment, so "  MultiUse = -1
                        ' 'True" becomes "' MultiUse = -1  'True".
                        While LineUpperTrimmed <> "END"
                            VbContent.Add("' " & Line.Trim)
                            i += 1
                            ListLine = FileContent(i)
                            Line = ListLine(0)
                            LineUpper = Line.ToUpper
                            LineUpperTrimmed = LineUpper.Trim
                        End While
                        ' Steps past the END line so the attribute loop starts on the first line
                        ' after the header block.
                        i += 1
                    End If
                End If
                Dim Done As Boolean
                Do
                    Done = False
                    ListLine = FileContent(i)
                    If ListLine.Count = 1 Then
                        Line = ListLine(0)
                        LineUpper = Line.ToUpper
                        LineUpperTrimmed = LineUpper.Trim
                        If LineUpperTrimmed.StartsWith("ATTRIBUTE ") Then
                            If LineUpperTrimmed.Contains("VB_NAME") Then
                                FriendlyName = Line.Substring(LineUpper.IndexOf("=") + 1).Trim.Replace("""", "")
                            Else
                                VbContent.Add("' " & Line.Substring(LineUpper.IndexOf("ATTRIBUTE ") + 10))
                            End If
                            Done = True
                        End If
                    End If
                    If Done Then i += 1
                Loop While Done AndAlso i < FileContent.Count
                ' Header property comments come first, followed by attribute comments, because
                ' both were added to VbContent in that order.
                For Each Stat As String In VbContent
                    ListLine = New List(Of String)
                    ListLine.Add(Stat)
                    CodeLinesList.Add(ListLine)
                Next
            End If
            If FriendlyName = "" Then
                FriendlyName = Path.GetFileNameWithoutExtension(SourceFile)
            End If
            ListLine = New List(Of String)
            ListLine.Add("Public Class " & FriendlyName)
            CodeLinesList.Add(ListLine)
            ListLine = New List(Of String)
            ListLine.Add("")
            CodeLinesList.Add(ListLine)
            Dim LastLine As String = CleanupAndAddLines(FileContent, i, CodeLinesList, ElementNames, ElementFinalNames, "Class")
            If LastLine.Trim <> "" Then
                ListLine = New List(Of String)
                ListLine.Add("")
                CodeLinesList.Add(ListLine)
            End If
            ListLine = New List(Of String)
            ListLine.Add("End Class")
            CodeLinesList.Add(ListLine)
            SaveDestinationFile(CodeLinesList, FriendlyName & ".vb", SourceFile, SourcePath, DestinationPath, DoNotOverwriteVbSources)
        End With
    End Sub

    ''' <summary>
    ''' DoWork handler that runs on the worker thread; e.Argument is the three-item array built in
    ''' MigrateButton_Click, with the source root at 0, the destination root at 1 and the
    ''' no-overwrite flag as text at 2.
    ''' </summary>
    Private Sub Migrate(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Any exception in file collection or in a converter ends the whole run, so later files
        ' are not converted, and the exception text is sent to the user as a -1 report.
        Try
            ' Collect all files that should be migrated
            Dim lijst As New List(Of String)
            Dim patroon() As String

            ' Collect files *.frm
            patroon = Directory.GetFiles(CType(e.Argument, Array)(0), "*.frm", SearchOption.AllDirectories)
            lijst.AddRange(patroon)

            ' Collect files *.ctl
            patroon = Directory.GetFiles(CType(e.Argument, Array)(0), "*.ctl", SearchOption.AllDirectories)
            lijst.AddRange(patroon)

            ' Collect files *.dob
            patroon = Directory.GetFiles(CType(e.Argument, Array)(0), "*.dob", SearchOption.AllDirectories)
            lijst.AddRange(patroon)

            ' Collect files *.bas
            patroon = Directory.GetFiles(CType(e.Argument, Array)(0), "*.bas", SearchOption.AllDirectories)
            lijst.AddRange(patroon)

            ' Collect files *.cls
            patroon = Directory.GetFiles(CType(e.Argument, Array)(0), "*.cls", SearchOption.AllDirectories)
            lijst.AddRange(patroon)

            ' Initialize
            wrk.ReportProgress(0, lijst.Count)

            ' Convert all files to the new format
            Dim Teller As Integer = 0
            ' Files are processed grouped by extension, in the order collected: forms, user
            ' controls, user documents, modules, then classes.
            For Each Bestand As String In lijst
                ' Normalizes each path before its extension is checked and it is passed on as the
                ' source file.
                Bestand = Path.GetFullPath(Bestand)
                ' Comparing against the upper-case name makes the extension match ignore case, so
                ' Form1.Frm and FORM1.FRM both reach CreateForm.
                With Bestand.ToUpper
                    ' Each converter gets the same root folders, and the flag text ("True" or
                    ' "False") is turned back into a Boolean through Convert.ToBoolean.
                    If .EndsWith(".FRM") Then
                        ' Call procedure to convert the contents of files with extension *.frm
                        CreateForm(Bestand, CType(e.Argument, Array)(0), CType(e.Argument, Array)(1), Convert.ToBoolean(CType(e.Argument, Array)(2)))

                    ElseIf .EndsWith(".CTL") Then
                        ' Call procedure to convert the contents of files with extension *.ctl
                        CreateUserControl(Bestand, CType(e.Argument, Array)(0), CType(e.Argument, Array)(1), Convert.ToBoolean(CType(e.Argument, Array)(2)))

                    ElseIf .EndsWith(".DOB") Then
                        ' Call procedure to convert the contents of files with extension *.dob
                        CreateUserDocument(Bestand, CType(e.Argument, Array)(0), CType(e.Argument, Array)(1), Convert.ToBoolean(CType(e.Argument, Array)(2)))

                    ElseIf .EndsWith(".BAS") Then
                        ' Call procedure to convert the contents of files with extension *.bas
                        CreateModule(Bestand, CType(e.Argument, Array)(0), CType(e.Argument, Array)(1), Convert.ToBoolean(CType(e.Argument, Array)(2)))

                    ElseIf .EndsWith(".CLS") Then
                        ' Call procedure to convert the contents of files with extension *.cls
                        CreateClass(Bestand, CType(e.Argument, Array)(0), CType(e.Argument, Array)(1), Convert.ToBoolean(CType(e.Argument, Array)(2)))
                    End If
                End With
                ' The counter goes up for every listed file, including any whose name matches none
                ' of the five endings, so it always reaches the total sent at the start.
                Teller += 1
                ' The value sent is a file count, not a percentage; it works with the progress bar
                ' because MigrationStatus sets Maximum to the total file count.
                wrk.ReportProgress(Teller)
            Next

            ' Inform user about the successful end
            wrk.ReportProgress(-1, "Migration succesful.")

        Catch ex As Exception
            ' If something bad happened: inform the user about the error message
            wrk.ReportProgress(-1, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' ProgressChanged handler; since the worker was started from the UI thread, it runs there and
    ''' may change controls directly.
    ''' </summary>
    Private Sub MigrationStatus(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        ' Progress 0 is the start signal and carries the file count in UserState; per-file reports
        ' start at 1, so they never look like a new start.
        If e.ProgressPercentage = 0 Then
            ' Disable user input
            SourceTextBox.IsEnabled = False
            SourceButton.IsEnabled = False
            DestinationTextBox.IsEnabled = False
            DestinationButton.IsEnabled = False
            ' Together with the lines above, this keeps the folders and buttons from being changed
            ' while the worker is using them.
            MigrateButton.IsEnabled = False
            ' Make the progress bar appear
            StatusProgressBar.Visibility = Windows.Visibility.Visible
            ' The maximum value is equal to the number of files to be converted
            StatusProgressBar.Maximum = e.UserState
            ' Wait cursor
            Cursor = Cursors.Wait
        ElseIf e.ProgressPercentage > 0 Then
            ' Update the progress bar
            StatusProgressBar.Value = e.ProgressPercentage
        Else
            ' Display message about successful end or error message
            MessageBox.Show(e.UserState)
        End If
    End Sub

    ''' <summary>
    ''' RunWorkerCompleted handler that puts the window back into its idle state, whether the run
    ''' ended normally or after an error.
    ''' </summary>
    Private Sub MigrationEnded(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Enable user input
        Cursor = Nothing
        ' Collapsed hides the bar and also removes it from the layout until the next run makes it
        ' visible again.
        StatusProgressBar.Visibility = Windows.Visibility.Collapsed
        MigrateButton.IsEnabled = True
        DestinationButton.IsEnabled = True
        DestinationTextBox.IsEnabled = True
        SourceButton.IsEnabled = True
        SourceTextBox.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Opens a Windows Forms folder dialog owned by the window returned from GetIWin32Window.
    ''' </summary>
    Private Sub SourceButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles SourceButton.Click
        ' Let the user select the source directory
        Dim Kiezer As New WinForms.FolderBrowserDialog
        ' Only OK changes the text box; if the dialog is cancelled, the previous source path is
        ' kept.
        Dim Klaar As WinForms.DialogResult = Kiezer.ShowDialog(Me.GetIWin32Window)
        If Klaar = WinForms.DialogResult.OK Then
            ' If the user presses OK then store the selected source directory in the Source TextBox
            SourceTextBox.Text = Kiezer.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Same as the source picker, but fills the destination text box.
    ''' </summary>
    Private Sub DestinationButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles DestinationButton.Click
        ' Let the user select the destination directory
        Dim Kiezer As New WinForms.FolderBrowserDialog
        Dim Klaar As WinForms.DialogResult = Kiezer.ShowDialog(Me.GetIWin32Window)
        If Klaar = WinForms.DialogResult.OK Then
            ' If the user presses OK then store the selected destination directory in the Destination TextBox
            DestinationTextBox.Text = Kiezer.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Checks the source folder first and then the destination, so the user sees at most one
    ''' message and the destination is not checked when the source is invalid.
    ''' </summary>
    Private Sub MigrateButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Need not executed when: there is an warning already...
        Dim doorgaan As Boolean = True

        ' If the source directory is not valid...
        Try
            ' Directory.Exists returns False for empty or malformed paths; the Catch blocks also
            ' treat any exception from it as an invalid folder.
            If Not Directory.Exists(SourceTextBox.Text) Then
                doorgaan = False
            End If
        Catch ex As Exception
            doorgaan = False
        End Try

        ' ... then the user must be informed
        If Not doorgaan Then
            MessageBox.Show("Source directory was not found, or it couldn't be identified.")
        Else
            ' Destination directory
            Try
                If Not Directory.Exists(DestinationTextBox.Text) Then
                    doorgaan = False
                End If
            Catch ex As Exception
                doorgaan = False
            End Try

            ' ... then the user must be informed
            If Not doorgaan Then
                MessageBox.Show("Destination directory was not found, or it couldn't be identified.")
            Else
                ' Start the migration now
                If doorgaan Then
                    ' Disabled at once, so no second click starts a run while this one collects files.
                    MigrateButton.IsEnabled = False
                    ' A new worker is created for every run and stored in wrk, which Migrate uses
                    ' to send its progress reports.
                    wrk = New System.ComponentModel.BackgroundWorker
                    ' This must be set before RunWorkerAsync, because ReportProgress throws on a
                    ' worker that does not report progress.
                    wrk.WorkerReportsProgress = True
                    AddHandler wrk.DoWork, AddressOf Migrate
                    AddHandler wrk.ProgressChanged, AddressOf MigrationStatus
                    AddHandler wrk.RunWorkerCompleted, AddressOf MigrationEnded
                    ' The order of this array is fixed: Migrate reads index 0 as source, 1 as
                    ' destination and 2 as the no-overwrite flag text.
                    wrk.RunWorkerAsync({SourceTextBox.Text, DestinationTextBox.Text, DoNotOverwriteVbSources.IsChecked.ToString})
                End If
            End If
        End If
    End Sub

End Class
