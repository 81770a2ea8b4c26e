Imports System.IO
Imports System.Windows
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reads lines from index i until its block ends and returns the index of the line that ended
    ''' it. CurrentElementType is the upper-case type word of the enclosing block ("" for the
    ''' outermost call), PropertyName is non-empty only inside a BEGINPROPERTY block, and
    ''' CurrentLinePack is the pack that simple properties append attributes to. Example: a
    ''' top-level call on "Begin VB.Form Form1" recurses over the form's property and child lines,
    ''' gets back the index of the matching End line, and returns that same index because
    ''' CurrentElementType is empty.
    ''' </summary>
    Private Function ReadDesignerElement(ByVal i As Integer, ByVal DesignerLinesList As List(Of List(Of String)), ByVal LinesList As List(Of List(Of String)), ByVal CurrentLinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String), ByVal CommentsToAddLinePack As List(Of String), ByVal CurrentElementType As String, ByVal TabCount As Integer, ByVal PropertyName As String, ByVal ElementNames As Dictionary(Of String, String), ByVal ElementFinalNames As Dictionary(Of String, String), ByVal IsActiveXControl As Boolean, ByVal ActiveXControlList As List(Of String), ByVal ResourceList As Dictionary(Of String, ResourceData), ByVal AdditionalResources As List(Of List(Of String)), ByVal ResourceFile As String, ByVal SourcePath As String, ByVal DestinationPath As String, ByVal TopLevelElement As String, ByVal Menu As MenuData) As Integer

        ' Holds the first string of the current line pack; the Start offsets in Words point into
        ' it, so original-case text is cut from TempStr while keyword tests use the upper-case
        ' Word values.
        Dim TempStr As String
        Dim BlockEnded As Boolean = False
        Dim Line As List(Of String)
        Dim DeclarationLinePack As List(Of String)
        Dim Words As List(Of WordData)
        Dim ChildCommentsLinePack As List(Of String)
        Dim NewElementInfo As Dictionary(Of String, String)
        Dim ResultLinePack As List(Of String)
        Dim Result As String
        Dim ActiveXPropertyName As String
        Dim ElementActiveXControlList As List(Of String)
        Dim index As Integer
        Dim ActiveXVarName As String
        Dim ActiveXName As String
        ' Index in DesignerLinesList where a menu item, toolbar button or status bar panel starts,
        ' kept so that the element's lines can later be moved, removed or counted into the menu
        ' range; -1 when not used.
        Dim ContentLine As Integer
        Dim ContentElementAdded As Boolean
        Dim ElementName As String
        Dim TabIndent As Integer
        Dim ElementIsActiveXControl As Boolean
        Dim ElementResourceList As Dictionary(Of String, ResourceData)
        ' Reused for three purposes: the position of the namespace placeholder in a top-level
        ' start pack, the ActiveX library slot that selects the ax/axN prefix, and the position of
        ' a Font comment marker.
        Dim EndCount As Integer
        Dim MenuLine As Integer
        Dim IsContextMenu As Boolean
        Dim ElementStartLinePack As List(Of String)
        Dim NewResourceData As ResourceData
        Dim ResourceFileName As String
        Dim ResourceName As String

        ' Stops either when an END/ENDPROPERTY line closes this block or when the input runs out;
        ' i always points at the line being examined.
        Do While Not BlockEnded AndAlso i < LinesList.Count

            'First, read the next line of input code.
            Line = LinesList.Item(i)

            ' Only the first string of the pack is parsed; any further strings of a multi-line
            ' entry are used only when the whole line is copied into the comment list.
            TempStr = Line(0)

            Words = WordsInLinePack(Line)

            ' Opening keywords are compared in upper case, so "Begin VB.Form" matches as BEGIN and
            ' VB.FORM.
            If Words.Item(0).Word = "BEGIN" Then
                'This is the first line of the header.  The next word should be the form name, something like
                'VB.FORM or MSComctlLib.ListView.
                ElementStartLinePack = New List(Of String)
                ' DeclarationLinePack carries a second pack when the element needs one, such as
                ' the inner Grid of a container or the ax: control inside a WindowsFormsHost.
                DeclarationLinePack = New List(Of String)
                ' Collects the raw property lines that have no mapping, so they can be written out
                ' as comments just before this element's ending tag.
                ChildCommentsLinePack = New List(Of String)
                ' The third word is the control name, read with its original case, for example
                ' "Form1" from "Begin VB.Form Form1".
                ElementName = ReadTextFromLine(TempStr, Words, 2, True, Nothing, Nothing, "", False).Trim
                ' ElementNames keeps one "*" per declared element of a name; the INDEX property
                ' later replaces the stars with index values. Example: the first Text1 stores "*",
                ' its Index 0 turns it into "0", a second Text1 makes it "0,*", and its Index 1
                ' gives "0,1".
                If ElementNames.ContainsKey(ElementName) Then
                    ElementNames.Item(ElementName) = ElementNames.Item(ElementName) & ",*"
                Else
                    ElementNames.Add(ElementName, "*")
                End If

                'Create a dictionary to hold this element's info.
                NewElementInfo = New Dictionary(Of String, String)
                ' Name is the one key every element dictionary gets up front; the name, content
                ' and image-list helpers rely on it, as does LISTIMAGE numbering through
                ' ImageListName.
                NewElementInfo.Add("Name", ElementName)

                'Create a counter to adjust for the tab index of the next line plus 1.
                TabIndent = 1

                'Check whether the current element is an ActiveX control.
                ElementIsActiveXControl = IsActiveXControl

                ' Set only on the ActiveX path below; it picks the WindowsFormsHost branches when
                ' the tag is finished and closed.
                ContentElementAdded = False

                'Initialize value
                ElementActiveXControlList = Nothing

                ' -1 means no namespace placeholder and no ActiveX slot for this element.
                EndCount = -1

                ActiveXName = ""

                ' Child elements share the caller's resource dictionary unless this element is
                ' top-level, where a fresh one is created.
                ElementResourceList = ResourceList

                ContentLine = -1

                ' Becomes True only if SwitchIfContextMenu turns this menu element into a context
                ' menu, which changes how its lines are closed and where they end up.
                IsContextMenu = False

                ' Maps the control's type word to a WPF element; the checks run in order, so a
                ' dotted type that matches none of the named cases falls through to the ActiveX
                ' branch and anything else becomes a comment.
                If Words.Item(1).Word = "VB.FORM" Then
                    ' The start pack is left open with no ">" so that the namespace, title, size
                    ' and background helpers can still add attributes after the children have been
                    ' read.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<Window x:Class=""" + ElementName + """")
                    ElementStartLinePack.Add(TabSequence(TabCount + 1) + "xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""")
                    ElementStartLinePack.Add(TabSequence(TabCount + 1) + "xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml""")

                    ' EndCount becomes 3, the index of the blank line added next; the namespace
                    ' helpers later receive this index as their place to write the extra xmlns
                    ' entries.
                    EndCount = ElementStartLinePack.Count
                    ElementStartLinePack.Add(TabSequence(TabCount + 1))

                    ' The pack object itself is stored, so every later append to
                    ' ElementStartLinePack shows up in this output line.
                    DesignerLinesList.Add(ElementStartLinePack)

                    DeclarationLinePack.Add(TabSequence(TabCount + 1) + "<Grid>")

                    DesignerLinesList.Add(DeclarationLinePack)

                    ' TabIndent becomes 2 because the form's children sit inside both the Window
                    ' and the Grid.
                    TabIndent = TabIndent + 1

                    ' A form starts its own ActiveX library list, resource dictionary,
                    ' AdditionalResources list and menu range; the children share these new
                    ' objects while the caller's arguments stay untouched.
                    ElementActiveXControlList = New List(Of String)

                    'Create the variable used to hold resources.
                    ElementResourceList = New Dictionary(Of String, ResourceData)

                    'Create the AdditionalResources list.
                    AdditionalResources = New List(Of List(Of String))

                    ' BeginningLine and EndingLine stay at -1 until a direct VB.MENU child records
                    ' its position, and the menu wrapper is added only if BeginningLine has been
                    ' set.
                    Menu = New MenuData()
                    Menu.BeginningLine = -1
                    Menu.EndingLine = -1

                    ' EndElementBelow is recorded in NewElementInfo, which is later handed to
                    ' AddElementEnding for the closing tags.
                    NewElementInfo.Add("EndElementBelow", "1")


                ElseIf Words.Item(1).Word = "VB.USERCONTROL" OrElse Words.Item(1).Word = "VB.USERDOCUMENT" Then

                    ' Same layout as a form, but the root is a UserControl; no Menu object is
                    ' created here, so menu children keep whatever Menu was passed in.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<UserControl x:Class=""" + ElementName + """")
                    ElementStartLinePack.Add(TabSequence(TabCount + 1) + "xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""")
                    ElementStartLinePack.Add(TabSequence(TabCount + 1) + "xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml""")

                    EndCount = ElementStartLinePack.Count
                    ElementStartLinePack.Add(TabSequence(TabCount + 1))

                    DesignerLinesList.Add(ElementStartLinePack)

                    DeclarationLinePack.Add(TabSequence(TabCount + 1) + "<Grid>")

                    DesignerLinesList.Add(DeclarationLinePack)

                    TabIndent = TabIndent + 1

                    ElementActiveXControlList = New List(Of String)

                    'Create the variable used to hold resources.
                    ElementResourceList = New Dictionary(Of String, ResourceData)

                    'Create the AdditionalResources list.
                    AdditionalResources = New List(Of List(Of String))

                    NewElementInfo.Add("EndElementBelow", "1")


                ElseIf Words.Item(1).Word = "VB.FRAME" AndAlso Not IsActiveXControl Then

                    ' A frame becomes a GroupBox whose children go into an inner Grid written as a
                    ' separate pack.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<GroupBox")

                    'Insert the code in the line and move on to the next line.
                    DesignerLinesList.Add(ElementStartLinePack)

                    DeclarationLinePack.Add(TabSequence(TabCount + 1) + "<Grid>")

                    DesignerLinesList.Add(DeclarationLinePack)

                    ' TabIndent 2 indents children past both the GroupBox and its Grid.
                    TabIndent = TabIndent + 1

                    NewElementInfo.Add("EndElementBelow", "1")


                ElseIf Words.Item(1).Word = "VB.CHECKBOX" AndAlso Not IsActiveXControl Then

                    ' Simple controls emit only an open start tag; their attributes are appended
                    ' by child property lines and the helpers after the recursion.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<CheckBox")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf Words.Item(1).Word = "VB.COMMANDBUTTON" AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<Button")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf Words.Item(1).Word = "VB.LABEL" AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<Label")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf Words.Item(1).Word = "VB.TEXTBOX" AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<TextBox")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf Words.Item(1).Word = "VB.LISTBOX" AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<ListBox")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf Words.Item(1).Word = "VB.IMAGE" AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<Image")

                    DesignerLinesList.Add(ElementStartLinePack)

                ElseIf Words.Item(1).Word = "VB.COMBOBOX" AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<ComboBox")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf Words.Item(1).Word = "VB.PICTUREBOX" AndAlso Not IsActiveXControl Then

                    ' A picture box is mapped to Image, the same as VB.IMAGE, so both share the
                    ' Image ending and the Picture handling below.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<Image")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf Words.Item(1).Word = "VB.OPTIONBUTTON" AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<RadioButton")

                    DesignerLinesList.Add(ElementStartLinePack)

                ElseIf Words.Item(1).Word = "VB.MENU" AndAlso Not IsActiveXControl Then

                    ' Remembers where this MenuItem starts so the menu range can begin here or so
                    ' the item can be moved out if it becomes a context menu.
                    ContentLine = DesignerLinesList.Count
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<MenuItem")

                    DesignerLinesList.Add(ElementStartLinePack)

                    ' Menu items may contain nested menu items, so the ending tag is requested on
                    ' its own line.
                    NewElementInfo.Add("EndElementBelow", "1")


                ElseIf Words.Item(1).Word = "RICHTEXTLIB.RICHTEXTBOX" AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<RichTextBox")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.PROGRESSBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.PROGRESSBAR") AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<ProgressBar")


                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.LISTVIEW" OrElse Words.Item(1).Word = "MSCOMCTLLIB.LISTVIEW") AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<ListView")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.TOOLBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.TOOLBAR") AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<ToolBar")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.STATUSBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.STATUSBAR") AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<StatusBar")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.TREEVIEW" OrElse Words.Item(1).Word = "MSCOMCTLLIB.TREEVIEW") AndAlso Not IsActiveXControl Then

                    ElementStartLinePack.Add(TabSequence(TabCount) + "<TreeView")

                    DesignerLinesList.Add(ElementStartLinePack)


                ElseIf Words.Item(1).Word.IndexOf(".") > 0 AndAlso Not Words.Item(1).Word.StartsWith("VB.") AndAlso Not IsActiveXControl Then

                    'Probably an ActiveX element.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<WindowsFormsHost")

                    DesignerLinesList.Add(ElementStartLinePack)

                    ' For a type word such as "ABC.GAUGE" the dot is at 3, so ActiveXVarName is
                    ' "Abc" and ActiveXName is "Gauge", both taken from the original-case TempStr.
                    EndCount = Words.Item(1).Word.IndexOf(".")
                    ActiveXVarName = TempStr.Substring(Words.Item(1).Start, EndCount)
                    ActiveXName = TempStr.Substring(Words.Item(1).Start + EndCount + 1, (Words.Item(1).Word.Length() - EndCount - 1))
                    ' Each distinct library takes a slot in ActiveXControlList; new libraries are
                    ' appended, so the slot number is stable for the rest of the top-level
                    ' element.
                    EndCount = ActiveXControlList.IndexOf(ActiveXVarName)
                    If EndCount < 0 Then
                        ActiveXControlList.Add(ActiveXVarName)
                        EndCount = ActiveXControlList.Count - 1
                    End If
                    ' Slot 0 uses the prefix "ax" and slot n uses "ax" followed by n + 1, so the
                    ' second library is ax2 and the third ax3; the same rule rebuilds the ending
                    ' tag later.
                    If EndCount = 0 Then
                        DeclarationLinePack.Add(TabSequence(TabCount + 1) + "<ax:Ax" + ActiveXName)
                    Else
                        DeclarationLinePack.Add(TabSequence(TabCount + 1) + "<ax" + (EndCount + 1).ToString + ":Ax" + ActiveXName)
                    End If

                    DesignerLinesList.Add(DeclarationLinePack)

                    ' Children of the host are written one level deeper because they belong inside
                    ' the ax: control.
                    TabIndent = TabIndent + 1

                    'Indicate that the current element is an ActiveX control for future lines.
                    ElementIsActiveXControl = True
                    ContentElementAdded = True
                    NewElementInfo.Add("EndElementBelow", "1")

                Else

                    'Insert the VB line as a comment and move to the next line.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<!-- " + ReadTextFromLine(TempStr, Words, 1, True, ResourceList, Nothing, "", False) + " {")

                    DesignerLinesList.Add(ElementStartLinePack)

                    NewElementInfo.Add("EndElementBelow", "1")

                End If

                'Initialize ElementActiveXControlList if it is empty.
                If ElementActiveXControlList Is Nothing Then
                    'If this element is not a top-level element, then the variable likely was not initialized when the parent form was read.
                    ElementActiveXControlList = ActiveXControlList
                End If

                ' Attributes of an ActiveX element go onto the inner ax: control declaration,
                ' while all others go onto the start tag.
                If ElementIsActiveXControl Then
                    ResultLinePack = DeclarationLinePack
                Else
                    ResultLinePack = ElementStartLinePack
                End If

                ' index marks where the child lines begin; the content helpers insert lines at
                ' this position and return the shifted index.
                index = DesignerLinesList.Count
                ' Children are indented by TabIndent and inherit this element's type word as
                ' CurrentElementType; the returned i is the child block's End line, which the loop
                ' steps past below.
                i = ReadDesignerElement(i + 1, DesignerLinesList, LinesList, ResultLinePack, NewElementInfo, ChildCommentsLinePack, Words.Item(1).Word, TabCount + TabIndent, "", ElementNames, ElementFinalNames, ElementIsActiveXControl, ElementActiveXControlList, ElementResourceList, AdditionalResources, ResourceFile, SourcePath, DestinationPath, TopLevelElement, Menu)

                'Add code for the start of the content, like the opening of quoted text or from a referring variable.
                'Once the content is gathered, this code should be inserted into the LinesList elements.
                index = AddContentStartInfoToLinePack(NewElementInfo, TabCount + TabIndent, DesignerLinesList, index)

                ' Top-level elements are finished in a fixed order: menu wrapper, namespaces,
                ' top-level info, resources, background, then the closing ">" so that nothing is
                ' appended after the tag is closed.
                If Words.Item(1).Word = "VB.FORM" Then

                    'Add the opening and closing of the menu at the end of top-level elements with sub-level elements.
                    If Menu.BeginningLine >= 0 Then

                        ' "</Menu>" is inserted first, at the later position, so BeginningLine is
                        ' still correct when "<Menu ...>" is inserted afterwards.
                        DeclarationLinePack = New List(Of String)
                        DeclarationLinePack.Add(TabSequence(TabCount + 2) + "</Menu>")
                        DesignerLinesList.Insert(Menu.EndingLine, DeclarationLinePack)

                        ' Adds one tab to the first string of each pack from BeginningLine to
                        ' EndingLine - 1. Example: BeginningLine 5 and EndingLine 9 put "</Menu>"
                        ' at 9, indent packs 5 to 8, then insert "<Menu>" at 5, which moves the
                        ' items to 6 to 9 and "</Menu>" to 10.
                        For MenuLine = Menu.EndingLine To Menu.BeginningLine + 1 Step -1

                            DesignerLinesList.Item(MenuLine - 1)(0) = vbTab + DesignerLinesList.Item(MenuLine - 1)(0)

                        Next

                        DeclarationLinePack = New List(Of String)
                        DeclarationLinePack.Add(TabSequence(TabCount + 2) + "<Menu Name=""" + TopLevelElement + "Menu"" VerticalAlignment=""Top"">")
                        DesignerLinesList.Insert(Menu.BeginningLine, DeclarationLinePack)

                    End If

                    'Add additional content namespaces to the top of the form.
                    EndCount = AddActiveXNamespacesToLinePack(ElementStartLinePack, ElementActiveXControlList, EndCount, TabCount + 1)

                    AddResourceNamespacesToLinePack(ElementStartLinePack, ElementResourceList, EndCount, TabCount + 1)

                    'Add the top-level element's specific information to the declaration.
                    AddTopLevelInfoToLinePack(ElementStartLinePack, NewElementInfo, Words.Item(1).Word)

                    ' The resource and background helpers take the position just before the
                    ' insertion point and return the last line they used, hence the -1 going in
                    ' and +1 coming back.
                    index = AddResourcesToDesigner(DesignerLinesList, ElementResourceList, AdditionalResources, ResourceFile, SourcePath, DestinationPath, index - 1, TabCount + 1, NewElementInfo, TopLevelElement, Words.Item(1).Word) + 1

                    index = AddBackgroundInfoToLinePack(ElementStartLinePack, NewElementInfo, DesignerLinesList, index - 1, TabCount + 1, Words.Item(1).Word, TopLevelElement) + 1

                    ' The start tag is closed only now, after every attribute has been appended to
                    ' its last string.
                    ElementStartLinePack(ElementStartLinePack.Count - 1) += ">"

                ElseIf Words.Item(1).Word = "VB.USERCONTROL" OrElse Words.Item(1).Word = "VB.USERDOCUMENT" Then

                    'Add additional content namespaces to the top of the form.
                    EndCount = AddActiveXNamespacesToLinePack(ElementStartLinePack, ElementActiveXControlList, EndCount, TabCount + 1)

                    AddResourceNamespacesToLinePack(ElementStartLinePack, ElementResourceList, EndCount, TabCount + 1)

                    'Add the top-level element's specific information to the declaration.
                    AddTopLevelInfoToLinePack(ElementStartLinePack, NewElementInfo, Words.Item(1).Word)

                    ' User controls also receive margin info, which the form path does not ask
                    ' for.
                    AddMarginInfoToLinePack(ElementStartLinePack, NewElementInfo)

                    index = AddResourcesToDesigner(DesignerLinesList, ElementResourceList, AdditionalResources, ResourceFile, SourcePath, DestinationPath, index - 1, TabCount + 1, NewElementInfo, TopLevelElement, Words.Item(1).Word) + 1

                    index = AddBackgroundInfoToLinePack(ElementStartLinePack, NewElementInfo, DesignerLinesList, index - 1, TabCount + 1, Words.Item(1).Word, TopLevelElement) + 1

                    ElementStartLinePack(ElementStartLinePack.Count - 1) += ">"


                ElseIf Words.Item(1).Word = "VB.FRAME" AndAlso Not IsActiveXControl Then

                    'The element name will be the text between the opening and closing quotes.
                    'I don't need to add this text to the DesignerLinesList yet, because other
                    'properties are forthcoming that will add other pieces to this line.
                    AddNameInfoToLinePack(ElementStartLinePack, ElementNames, ElementFinalNames, NewElementInfo)
                    ' Frames get name, margin, size and background from the values their property
                    ' lines stored in NewElementInfo.
                    AddMarginInfoToLinePack(ElementStartLinePack, NewElementInfo)

                    AddSizeInfoToLinePack(ElementStartLinePack, NewElementInfo, Words.Item(1).Word)

                    index = AddBackgroundInfoToLinePack(ElementStartLinePack, NewElementInfo, DesignerLinesList, index - 1, TabCount + 1, Words.Item(1).Word, TopLevelElement) + 1

                    ElementStartLinePack(ElementStartLinePack.Count - 1) += ">"


                ElseIf (Words.Item(1).Word = "VB.CHECKBOX" OrElse Words.Item(1).Word = "VB.COMMANDBUTTON" OrElse Words.Item(1).Word = "VB.LABEL" OrElse Words.Item(1).Word = "VB.TEXTBOX" OrElse Words.Item(1).Word = "VB.LISTBOX" OrElse Words.Item(1).Word = "VB.IMAGE" OrElse Words.Item(1).Word = "VB.COMBOBOX" OrElse Words.Item(1).Word = "VB.PICTUREBOX" OrElse Words.Item(1).Word = "VB.OPTIONBUTTON" OrElse Words.Item(1).Word = "VB.MENU" OrElse Words.Item(1).Word = "RICHTEXTLIB.RICHTEXTBOX" OrElse Words.Item(1).Word = "COMCTLLIB.PROGRESSBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.PROGRESSBAR" OrElse Words.Item(1).Word = "COMCTLLIB.LISTVIEW" OrElse Words.Item(1).Word = "MSCOMCTLLIB.LISTVIEW" OrElse Words.Item(1).Word = "COMCTLLIB.TOOLBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.TOOLBAR" OrElse Words.Item(1).Word = "COMCTLLIB.STATUSBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.STATUSBAR" OrElse Words.Item(1).Word = "COMCTLLIB.TREEVIEW" OrElse Words.Item(1).Word = "MSCOMCTLLIB.TREEVIEW") AndAlso Not IsActiveXControl Then

                    ' ResultLinePack is the start pack here because these types are only handled
                    ' when the element is not ActiveX.
                    AddNameInfoToLinePack(ResultLinePack, ElementNames, ElementFinalNames, NewElementInfo)
                    AddMarginInfoToLinePack(ResultLinePack, NewElementInfo)
                    AddSizeInfoToLinePack(ResultLinePack, NewElementInfo, Words.Item(1).Word)

                    ' The combo box and password box helpers receive the type word along with the
                    ' collected info, so they can act on the types they handle and leave the
                    ' others alone.
                    AddComboBoxStyleInfoToLinePack(ResultLinePack, NewElementInfo, Words.Item(1).Word)

                    SwitchIfPasswordBox(ResultLinePack, NewElementInfo, Words.Item(1).Word)

                    ' SwitchIfContextMenu also gets the parent type and the comments pack, and its
                    ' result decides further down whether this menu's lines stay in place or move
                    ' to AdditionalResources.
                    IsContextMenu = SwitchIfContextMenu(ResultLinePack, NewElementInfo, Words.Item(1).Word, CurrentElementType, ChildCommentsLinePack)

                    index = AddBackgroundInfoToLinePack(ResultLinePack, NewElementInfo, DesignerLinesList, index, TabCount + 1, Words.Item(1).Word, TopLevelElement)

                    ResultLinePack(ResultLinePack.Count - 1) += ">"

                ElseIf ContentElementAdded AndAlso Not IsActiveXControl Then

                    NewElementInfo.Add("UseXName", "1")
                    AddNameInfoToLinePack(DeclarationLinePack, ElementNames, ElementFinalNames, NewElementInfo)
                    NewElementInfo.Remove("UseXName")
                    NewElementInfo.Add("IsWindowsFormsHost", "1")
                    AddNameInfoToLinePack(ElementStartLinePack, ElementNames, ElementFinalNames, NewElementInfo)
                    NewElementInfo.Remove("IsWindowsFormsHost")
                    AddMarginInfoToLinePack(ElementStartLinePack, NewElementInfo)
                    AddSizeInfoToLinePack(ElementStartLinePack, NewElementInfo, Words.Item(1).Word)

                    DeclarationLinePack(DeclarationLinePack.Count - 1) += ">"
                    ElementStartLinePack(ElementStartLinePack.Count - 1) += ">"

                Else

                    ' Unrecognised elements still receive name, margin, size and background helper
                    ' output, all inside the comment that is closed here with " -->".
                    AddNameInfoToLinePack(ElementStartLinePack, ElementNames, ElementFinalNames, NewElementInfo)
                    AddMarginInfoToLinePack(ElementStartLinePack, NewElementInfo)
                    AddSizeInfoToLinePack(ElementStartLinePack, NewElementInfo, Words.Item(1).Word)
                    index = AddBackgroundInfoToLinePack(ElementStartLinePack, NewElementInfo, DesignerLinesList, index, TabCount + 1, Words.Item(1).Word, TopLevelElement)

                    ElementStartLinePack(ElementStartLinePack.Count - 1) += " -->"

                End If

                ' Content is written after the start tag is closed, then the content end, then the
                ' collected comments, so they land inside the element ahead of its ending tag.
                index = AddContentInfoToLinePack(ResultLinePack, NewElementInfo, TabCount + TabIndent, DesignerLinesList, index, Words.Item(1).Word)

                'Add code for the end of the content, like the closing of quoted text.
                index = AddContentEndInfoToLinePack(NewElementInfo, TabCount + TabIndent, DesignerLinesList, index)

                'Add the comments at the end, followed by the ending tag.
                AddCommentsToDesignerLinesList(ChildCommentsLinePack, DesignerLinesList, index, TabCount + TabIndent)

                If Words.Item(1).Word = "VB.FORM" Then

                    ' Inner Grid is closed before the outer Window, the reverse of the order they
                    ' were opened in.
                    AddElementEnding("Grid", DesignerLinesList, TabCount + 1, NewElementInfo)
                    AddElementEnding("Window", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.USERCONTROL" OrElse Words.Item(1).Word = "VB.USERDOCUMENT" Then

                    AddElementEnding("Grid", DesignerLinesList, TabCount + 1, NewElementInfo)
                    AddElementEnding("UserControl", DesignerLinesList, TabCount, NewElementInfo)

                ElseIf Words.Item(1).Word = "VB.FRAME" AndAlso Not IsActiveXControl Then

                    AddElementEnding("Grid", DesignerLinesList, TabCount + 1, NewElementInfo)
                    AddElementEnding("GroupBox", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.CHECKBOX" AndAlso Not IsActiveXControl Then

                    AddElementEnding("CheckBox", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.COMMANDBUTTON" AndAlso Not IsActiveXControl Then

                    AddElementEnding("Button", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.LABEL" AndAlso Not IsActiveXControl Then

                    AddElementEnding("Label", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.TEXTBOX" AndAlso Not IsActiveXControl Then

                    ' A text box that had a PasswordChar property is closed as PasswordBox, which
                    ' keeps its ending tag consistent with the start-tag switch made by
                    ' SwitchIfPasswordBox.
                    If NewElementInfo.ContainsKey("PasswordChar") Then

                        AddElementEnding("PasswordBox", DesignerLinesList, TabCount, NewElementInfo)

                    Else

                        AddElementEnding("TextBox", DesignerLinesList, TabCount, NewElementInfo)

                    End If


                ElseIf Words.Item(1).Word = "VB.LISTBOX" AndAlso Not IsActiveXControl Then

                    AddElementEnding("ListBox", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.IMAGE" AndAlso Not IsActiveXControl Then

                    AddElementEnding("Image", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.COMBOBOX" AndAlso Not IsActiveXControl Then

                    AddElementEnding("ComboBox", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.PICTUREBOX" AndAlso Not IsActiveXControl Then

                    AddElementEnding("Image", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf Words.Item(1).Word = "VB.OPTIONBUTTON" AndAlso Not IsActiveXControl Then

                    AddElementEnding("RadioButton", DesignerLinesList, TabCount, NewElementInfo)

                ElseIf Words.Item(1).Word = "VB.MENU" AndAlso Not IsActiveXControl Then

                    If IsContextMenu Then

                        AddElementEnding("ContextMenu", DesignerLinesList, TabCount, NewElementInfo)

                        ' Moves every pack from this context menu's start to the end of the list
                        ' into AdditionalResources, removing each from the designer. While the
                        ' form's menu range still ends after ContentLine, each removal pulls
                        ' EndingLine back by one.
                        While DesignerLinesList.Count > ContentLine

                            AdditionalResources.Add(DesignerLinesList.Item(ContentLine))
                            DesignerLinesList.RemoveAt(ContentLine)

                            If Not Menu Is Nothing AndAlso CurrentElementType <> "VB.MENU" Then
                                If Menu.EndingLine > ContentLine Then
                                    Menu.EndingLine -= 1
                                End If
                            End If

                        End While

                    Else

                        AddElementEnding("MenuItem", DesignerLinesList, TabCount, NewElementInfo)

                        ' Only menus directly under a non-menu parent extend the range: the first
                        ' one fixes BeginningLine, and each one moves EndingLine to just past its
                        ' closing tag.
                        If Not Menu Is Nothing AndAlso CurrentElementType <> "VB.MENU" Then
                            If Menu.BeginningLine < 0 Then
                                Menu.BeginningLine = ContentLine
                            End If
                            Menu.EndingLine = DesignerLinesList.Count
                        End If
                    End If

                ElseIf Words.Item(1).Word = "RICHTEXTLIB.RICHTEXTBOX" AndAlso Not IsActiveXControl Then

                    AddElementEnding("RichTextBox", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.PROGRESSBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.PROGRESSBAR") AndAlso Not IsActiveXControl Then

                    AddElementEnding("ProgressBar", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.LISTVIEW" OrElse Words.Item(1).Word = "MSCOMCTLLIB.LISTVIEW") AndAlso Not IsActiveXControl Then

                    AddElementEnding("ListView", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.TOOLBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.TOOLBAR") AndAlso Not IsActiveXControl Then

                    AddElementEnding("ToolBar", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.STATUSBAR" OrElse Words.Item(1).Word = "MSCOMCTLLIB.STATUSBAR") AndAlso Not IsActiveXControl Then

                    AddElementEnding("StatusBar", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf (Words.Item(1).Word = "COMCTLLIB.TREEVIEW" OrElse Words.Item(1).Word = "MSCOMCTLLIB.TREEVIEW") AndAlso Not IsActiveXControl Then

                    AddElementEnding("TreeView", DesignerLinesList, TabCount, NewElementInfo)


                ElseIf ContentElementAdded AndAlso Not IsActiveXControl Then

                    ' EndCount still holds the library slot chosen when the host was opened, so
                    ' the ending prefix matches the opening one.
                    If EndCount = 0 Then

                        AddElementEnding("ax:Ax" + ActiveXName, DesignerLinesList, TabCount + 1, NewElementInfo)

                    Else

                        AddElementEnding("ax" + (EndCount + 1).ToString + ":Ax" + ActiveXName, DesignerLinesList, TabCount + 1, NewElementInfo)

                    End If
                    AddElementEnding("WindowsFormsHost", DesignerLinesList, TabCount, NewElementInfo)


                Else

                    ' Closes the comment block opened for an unknown element type.
                    ElementStartLinePack = New List(Of String)
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<!-- } -->")

                    DesignerLinesList.Add(ElementStartLinePack)

                End If

                ' An empty CurrentElementType means this is the outermost call, so a single
                ' element block completes the whole read.
                If CurrentElementType = "" Then
                    BlockEnded = True
                End If

            ElseIf Words.Item(0).Word = "BEGINPROPERTY" Then
                'This is a special case element within the header.

                ElementStartLinePack = New List(Of String)
                ChildCommentsLinePack = New List(Of String)

                'Create a dictionary to hold this element's info.
                NewElementInfo = New Dictionary(Of String, String)

                ' EndCount remembers where the marker line for this property block will sit, so it
                ' can be removed if the block produces nothing.
                EndCount = DesignerLinesList.Count
                ContentLine = -1

                If Words.Item(1).Word = "HDRFONT" Then

                    'Don't worry about this element, just add it as a comment.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<!-- HdrFont { -->")
                    DesignerLinesList.Add(ElementStartLinePack)

                    ' Font sub-properties such as NAME, SIZE and WEIGHT append their attributes
                    ' straight onto the parent element's tag.
                    DeclarationLinePack = CurrentLinePack
                    ContentElementAdded = True

                ElseIf Words.Item(1).Word = "FONT" AndAlso (CurrentElementType <> "VB.IMAGE" AndAlso CurrentElementType <> "VB.PICTUREBOX") Then

                    'Don't worry about this element, just add it as a comment.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<!-- Font { -->")
                    DesignerLinesList.Add(ElementStartLinePack)

                    DeclarationLinePack = CurrentLinePack
                    ContentElementAdded = True

                ElseIf Words.Item(1).Word.StartsWith("BUTTON") AndAlso CurrentElementType = "BUTTONS" Then

                    'Add the starting tag.
                    ContentLine = DesignerLinesList.Count
                    ' Buttons are written one tab shallower than the recursion depth, so each sits
                    ' at the same indent as its Buttons marker.
                    ElementStartLinePack.Add(TabSequence(TabCount - 1) + "<Button")
                    DesignerLinesList.Add(ElementStartLinePack)

                    DeclarationLinePack = ElementStartLinePack

                    'Carry over several variables from the ToolbarButtons element.
                    CopyElement("ImageListName", ElementInfo, NewElementInfo)
                    CopyElement("ButtonWidth", ElementInfo, NewElementInfo)
                    CopyElement("ButtonHeight", ElementInfo, NewElementInfo)
                    CopyElement("TextAlignment", ElementInfo, NewElementInfo)
                    NewElementInfo.Add("IsToolbarButton", "1")

                    ContentElementAdded = True
                ElseIf Words.Item(1).Word.StartsWith("PANEL") AndAlso CurrentElementType = "PANELS" Then

                    'Add the starting tag.
                    ContentLine = DesignerLinesList.Count
                    ElementStartLinePack.Add(TabSequence(TabCount - 1) + "<StatusBarItem")
                    DesignerLinesList.Add(ElementStartLinePack)

                    DeclarationLinePack = ElementStartLinePack
                    ContentElementAdded = True

                Else

                    'Insert the VB line as a comment and move to the next line.
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<!-- " + ReadTextFromLine(TempStr, Words, 1, True, ResourceList, Nothing, "", False) + " { -->")

                    DesignerLinesList.Add(ElementStartLinePack)

                    ' A second string opens a comment, so any attributes the block's properties
                    ' append stay commented out until " -->" is added.
                    ElementStartLinePack.Add(TabSequence(TabCount + 1) + "<!-- ")

                    DeclarationLinePack = ElementStartLinePack
                    ContentElementAdded = False

                    ' An Images block inside an image list starts a counter at 0 and records the
                    ' image list's name for its entries.
                    If Words.Item(1).Word = "IMAGES" AndAlso (CurrentElementType = "COMCTLLIB.IMAGELIST" OrElse CurrentElementType = "MSCOMCTLLIB.IMAGELIST") Then

                        NewElementInfo.Add("ImageListName", ElementInfo.Item("Name"))
                        NewElementInfo.Add("ImageListIndex", "0")

                    ElseIf Words.Item(1).Word.StartsWith("LISTIMAGE") AndAlso CurrentElementType = "IMAGES" Then

                        CopyElement("ImageListName", ElementInfo, NewElementInfo)
                        ' Each LISTIMAGE entry takes the parent's counter plus one and writes it
                        ' back, so LISTIMAGE1 gets 1 and LISTIMAGE2 gets 2 regardless of the
                        ' numbers in their names.
                        NewElementInfo.Add("ImageListIndex", (Convert.ToInt32(ElementInfo.Item("ImageListIndex")) + 1).ToString)
                        ElementInfo.Item("ImageListIndex") = NewElementInfo.Item("ImageListIndex")

                    ElseIf Words.Item(1).Word = "BUTTONS" AndAlso (CurrentElementType = "COMCTLLIB.TOOLBAR" OrElse CurrentElementType = "MSCOMCTLLIB.TOOLBAR") Then

                        CopyElement("ImageListName", ElementInfo, NewElementInfo)
                        CopyElement("ButtonWidth", ElementInfo, NewElementInfo)
                        CopyElement("ButtonHeight", ElementInfo, NewElementInfo)
                        CopyElement("TextAlignment", ElementInfo, NewElementInfo)

                    End If

                End If

                index = DesignerLinesList.Count
                ' PropertyName is set to the property word, so only ENDPROPERTY closes this child
                ' block; the word is also passed as CurrentElementType for nested BUTTON and PANEL
                ' entries.
                i = ReadDesignerElement(i + 1, DesignerLinesList, LinesList, DeclarationLinePack, NewElementInfo, ChildCommentsLinePack, Words.Item(1).Word, TabCount + 1, Words.Item(1).Word, ElementNames, ElementFinalNames, IsActiveXControl, ActiveXControlList, ResourceList, AdditionalResources, ResourceFile, SourcePath, DestinationPath, TopLevelElement, Menu)

                'Add code for the start of the content, like the opening of quoted text or from a referring variable.
                'Once the content is gathered, this code should be inserted into the LinesList elements.
                index = AddContentStartInfoToLinePack(NewElementInfo, TabCount, DesignerLinesList, index)


                If Words.Item(1).Word.StartsWith("BUTTON") AndAlso CurrentElementType = "BUTTONS" Then

                    'Add some button info as standard toolbar content.
                    AddButtonSizeInfoToLinePack(ElementStartLinePack, NewElementInfo)
                    index = AddToolbarImageInfoToLinePack(NewElementInfo, DesignerLinesList, index, TabCount)
                    ElementStartLinePack(ElementStartLinePack.Count - 1) += ">"

                ElseIf Words.Item(1).Word.StartsWith("PANEL") AndAlso CurrentElementType = "PANELS" Then

                    ElementStartLinePack(ElementStartLinePack.Count - 1) += ">"

                Else

                    ' ContentElementAdded is False only in the generic comment branch, so only
                    ' that branch's comment string is closed here.
                    If Not ContentElementAdded Then
                        AddLiteralToLinePack(ElementStartLinePack, " -->")
                    End If

                End If

                'Add code for the contents of the element, such as listed list view items,
                'buttons, tabs, resources, etc.
                index = AddContentInfoToLinePack(DeclarationLinePack, NewElementInfo, TabCount, DesignerLinesList, index, CurrentElementType)

                'Add code for the end of the content, like the closing of quoted text.
                index = AddContentEndInfoToLinePack(NewElementInfo, TabCount, DesignerLinesList, index)

                'Add the comments at the end, followed by the ending tag.
                AddCommentsToDesignerLinesList(ChildCommentsLinePack, DesignerLinesList, index, TabCount + 1)

                If Words.Item(1).Word.StartsWith("BUTTON") AndAlso CurrentElementType = "BUTTONS" Then

                    AddElementEnding("Button", DesignerLinesList, TabCount - 1, NewElementInfo)

                    If NewElementInfo.ContainsKey("Style") Then

                        'A style of 3 indicates a separator.
                        If Convert.ToInt32(NewElementInfo.Item("Style"), Globalization.CultureInfo.InvariantCulture) = 3 Then

                            ' A separator button is removed completely, from its start to the end
                            ' of the list, and replaced with a single Separator element.
                            While DesignerLinesList.Count > ContentLine

                                DesignerLinesList.RemoveAt(ContentLine)

                                If Not Menu Is Nothing AndAlso CurrentElementType <> "VB.MENU" Then
                                    If Menu.EndingLine > ContentLine Then
                                        Menu.EndingLine -= 1
                                    End If
                                End If

                            End While

                            ElementStartLinePack = New List(Of String)
                            ElementStartLinePack.Add(TabSequence(TabCount - 1) + "<Separator/>")
                            DesignerLinesList.Add(ElementStartLinePack)

                        End If

                    End If

                ElseIf Words.Item(1).Word.StartsWith("PANEL") AndAlso CurrentElementType = "PANELS" Then

                    AddElementEnding("StatusBarItem", DesignerLinesList, TabCount - 1, NewElementInfo)

                ElseIf ContentElementAdded Then

                    ' A Font block that left unmapped lines gets a closing marker and marks the
                    ' parent with EndElementBelow; otherwise its opening marker is removed.
                    If ChildCommentsLinePack.Count > 0 Then

                        ElementStartLinePack = New List(Of String)
                        ElementStartLinePack.Add(TabSequence(TabCount) + "<!-- } -->")

                        DesignerLinesList.Add(ElementStartLinePack)

                        If Not ElementInfo.ContainsKey("EndElementBelow") Then
                            ElementInfo.Add("EndElementBelow", "1")
                        End If

                    Else

                        ' The removed marker sat at EndCount, so a menu range ending after it
                        ' moves back by one.
                        DesignerLinesList.RemoveAt(EndCount)

                        If Not Menu Is Nothing Then
                            If Menu.EndingLine > EndCount Then
                                Menu.EndingLine -= 1
                            End If
                        End If
                    End If

                Else

                    ' Closes the comment block opened for a generic property and marks the parent
                    ' with EndElementBelow.
                    ElementStartLinePack = New List(Of String)
                    ElementStartLinePack.Add(TabSequence(TabCount) + "<!-- } -->")

                    DesignerLinesList.Add(ElementStartLinePack)

                    If Not ElementInfo.ContainsKey("EndElementBelow") Then
                        ElementInfo.Add("EndElementBelow", "1")
                    End If

                End If

                ' An outermost call that started on a BEGINPROPERTY line returns after that one
                ' block.
                If CurrentElementType = "" Then
                    BlockEnded = True
                End If

            ElseIf Words.Item(0).Word = "END" AndAlso PropertyName = "" Then
                'This ends the element definition.
                'The element definition ends with the word "END" by itself.  It also ends
                'with the word "ENDPROPERTY" on its own line, but that usually indicates the end
                'of a property definition and not the element definition.
                BlockEnded = True

            ElseIf Words.Item(0).Word = "ENDPROPERTY" AndAlso PropertyName <> "" Then
                'This indicates the end of a property definition.  PropertyName holds
                'a non-empty string only when reading properties.
                BlockEnded = True

            ElseIf IsActiveXControl Then

                ' An ActiveX property line comes either as "Name=value" in one word or as "Name =
                ' value"; index is the word holding the value.
                If Words.Item(0).Word.EndsWith("=") Then
                    ' The trailing "=" is cut off, for example "Value=" becomes "Value".
                    ActiveXPropertyName = TempStr.Substring(Words.Item(0).Start, Words.Item(0).Word.Length - 1).Trim
                    index = 1
                Else
                    ActiveXPropertyName = TempStr.Substring(Words.Item(0).Start, Words.Item(0).Word.Length).Trim
                    index = 2
                End If

                Result = ReadTextFromLine(TempStr, Words, index, False, ResourceList, Nothing, "", False).Trim

                ' Result is checked after the call, so a Nothing result sends the raw line to the
                ' comments instead of becoming an attribute.
                ActiveXCleanup.CleanupProperties(CurrentElementType, PropertyName, ActiveXPropertyName, Result, ResourceList, ElementInfo)

                If Result IsNot Nothing Then

                    AddLiteralToLinePack(CurrentLinePack, " ")
                    AddLiteralToLinePack(CurrentLinePack, ActiveXPropertyName)
                    AddLiteralToLinePack(CurrentLinePack, "=")
                    AddTextToLinePack(CurrentLinePack, Result)

                Else

                    For Each TempStr In Line
                        CommentsToAddLinePack.Add(TempStr.Trim())
                    Next

                End If

            ElseIf Words.Item(0).Word = "ALIGNMENT" Then
                ' Values 0, 1 and 2 map to Left, Right and Center; any other number adds nothing,
                ' and a non-numeric word makes Convert.ToInt32 throw.
                Select Case Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture)
                    Case 0
                        'Left-justified
                        AddLiteralToLinePack(CurrentLinePack, " HorizontalContentAlignment=""Left""")
                    Case 1
                        'Right-justified
                        AddLiteralToLinePack(CurrentLinePack, " HorizontalContentAlignment=""Right""")
                    Case 2
                        'Center-justified
                        AddLiteralToLinePack(CurrentLinePack, " HorizontalContentAlignment=""Center""")
                End Select


            ElseIf Words.Item(0).Word = "AUTOSIZE" Then
                ' Many properties are stored in ElementInfo instead of being written at once;
                ' Dictionary.Add throws if the same key comes twice for one element.
                ElementInfo.Add("AutoSize", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "BACKCOLOR" AndAlso (CurrentElementType <> "VB.IMAGE" AndAlso CurrentElementType <> "VB.PICTUREBOX") Then

                ElementInfo.Add("Background", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "BACKSTYLE" Then
                'Specifies whether the background is transparent (0) or opaque (1).

                ElementInfo.Add("Opacity", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "BORDERSTYLE" Then

                ElementInfo.Add("BorderStyle", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "BUTTONHEIGHT" OrElse Words.Item(0).Word = "BUTTONWIDTH" Then
                'These values will be converted to content elsewhere.

            ElseIf Words.Item(0).Word = "CAPTION" Then

                ' The caption becomes Title on top-level elements, Header on frames, a stored
                ' MenuHeader on menus, and stored Content everywhere else.
                If CurrentElementType = "VB.FORM" OrElse CurrentElementType = "VB.USERCONTROL" OrElse CurrentElementType = "VB.USERDOCUMENT" Then

                    AddLiteralToLinePack(CurrentLinePack, " Title=")
                    AddTextToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                ElseIf CurrentElementType = "VB.FRAME" Then

                    AddLiteralToLinePack(CurrentLinePack, " Header=")
                    AddTextToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                ElseIf CurrentElementType = "VB.MENU" Then

                    ElementInfo.Add("MenuHeader", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                Else

                    ' Content is stored along with a content count, which the content helpers use
                    ' after the child lines are read.
                    ElementInfo.Add("Content", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, ElementInfo, "ContentLocation", False))
                    IncrementContentCount(ElementInfo)

                    ' A type starting with BUTTON gets content alignment based on the copied
                    ' TextAlignment: value 1 centres vertically, and any other or missing value
                    ' centres horizontally.
                    If CurrentElementType.StartsWith("BUTTON") Then

                        If ElementInfo.ContainsKey("TextAlignment") AndAlso Convert.ToInt32(ElementInfo.Item("TextAlignment"), Globalization.CultureInfo.InvariantCulture) = 1 Then
                            ElementInfo.Add("ContentVerticalAlignment", "Center")
                        Else
                            ElementInfo.Add("ContentHorizontalAlignment", "Center")
                        End If

                    End If

                End If


            ElseIf Words.Item(0).Word = "CHECKED" AndAlso CurrentElementType = "VB.MENU" Then

                ' A menu with a Checked line becomes checkable, and a value of 0 leaves it
                ' unchecked.
                AddLiteralToLinePack(CurrentLinePack, " IsCheckable=""True"" IsChecked=")
                If Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then
                    AddTextToLinePack(CurrentLinePack, "False")
                Else
                    AddTextToLinePack(CurrentLinePack, "True")
                End If

            ElseIf Words.Item(0).Word = "CLIENTHEIGHT" Then

                AddLiteralToLinePack(CurrentLinePack, " Height=""")
                ' Height and width pass different final arguments to AddScreenCoordToLinePack (38
                ' and 22), and the positions pass 0.
                AddScreenCoordToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False), 38)
                AddLiteralToLinePack(CurrentLinePack, """")

            ElseIf Words.Item(0).Word = "CLIENTLEFT" Then

                ' Only a form writes Left directly onto its tag; other elements store it so the
                ' margin helper can place them.
                If CurrentElementType = "VB.FORM" Then

                    AddLiteralToLinePack(CurrentLinePack, " Left=""")
                    AddScreenCoordToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False), 0)
                    AddLiteralToLinePack(CurrentLinePack, """")

                Else

                    ElementInfo.Add("Left", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                End If

            ElseIf Words.Item(0).Word = "CLIENTTOP" Then

                If CurrentElementType = "VB.FORM" Then

                    AddLiteralToLinePack(CurrentLinePack, " Top=""")
                    AddScreenCoordToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False), 0)
                    AddLiteralToLinePack(CurrentLinePack, """")

                Else

                    ElementInfo.Add("Top", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                End If

            ElseIf Words.Item(0).Word = "CLIENTWIDTH" Then

                AddLiteralToLinePack(CurrentLinePack, " Width=""")
                AddScreenCoordToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False), 22)
                AddLiteralToLinePack(CurrentLinePack, """")

            ElseIf Words.Item(0).Word = "ENABLED" Then

                If Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then
                    'Disabled (0); True (1)
                    AddLiteralToLinePack(CurrentLinePack, " IsEnabled=""False""")
                End If

            ElseIf Words.Item(0).Word = "FORECOLOR" AndAlso (CurrentElementType <> "VB.IMAGE" AndAlso CurrentElementType <> "VB.PICTUREBOX") Then

                AddLiteralToLinePack(CurrentLinePack, " Foreground=""")
                ' The colour is converted by Common.ConvertColor before it is written as the
                ' Foreground attribute.
                AddLiteralToLinePack(CurrentLinePack, Common.ConvertColor(ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False)))
                AddLiteralToLinePack(CurrentLinePack, """")

            ElseIf Words.Item(0).Word = "HEIGHT" Then

                ElementInfo.Add("Height", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "ICON" Then

                ' An empty or quotes-only Icon value is skipped completely.
                If Not Words.Item(2).Word.Trim.Replace("""", "") = "" Then

                    TempStr = ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False)

                    ' Splits a value such as "Main.res":0012 at its last colon; dropping the
                    ' character before the colon removes the closing quote, giving the file base
                    ' name Main and the resource name 0012, so the key becomes MainResourceAt0012.
                    ResourceFileName = TempStr.Substring(0, TempStr.LastIndexOf(":") - 1).Trim.Replace("""", "")
                    ResourceFileName = Path.GetFileNameWithoutExtension(ResourceFileName)
                    ResourceName = TempStr.Substring(TempStr.LastIndexOf(":") + 1)

                    AddLiteralToLinePack(CurrentLinePack, " Icon=""")

                    ' Top-level elements refer to the icon with DynamicResource and other elements
                    ' with StaticResource.
                    If CurrentElementType = "VB.FORM" OrElse CurrentElementType = "VB.USERCONTROL" OrElse CurrentElementType = "VB.USERDOCUMENT" Then

                        AddLiteralToLinePack(CurrentLinePack, "{DynamicResource " + ResourceFileName + "ResourceAt" + ResourceName + "}")

                    Else
                        AddLiteralToLinePack(CurrentLinePack, "{StaticResource " + ResourceFileName + "ResourceAt" + ResourceName + "}")

                    End If
                    AddLiteralToLinePack(CurrentLinePack, """")
                    NewResourceData = New ResourceData()
                    NewResourceData.Type = "Image"
                    NewResourceData.ElementInfo = ElementInfo
                    ' The resource is registered under ResourceName alone, so the same resource
                    ' name appearing twice in one resource dictionary makes Add throw.
                    ResourceList.Add(ResourceName, NewResourceData)

                End If

            ElseIf Words.Item(0).Word = "IMAGEINDEX" Then

                ' Joins the image list name, without quotes, to the index with an underscore, for
                ' example ImgList and 3 give ImgList_3; it needs ImageListName to have been copied
                ' into this element first.
                ElementInfo.Add("ToolbarImage", ElementInfo.Item("ImageListName").Replace("""", "") + "_" + ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))
                IncrementContentCount(ElementInfo)


            ElseIf Words.Item(0).Word = "INDEX" Then

                ' Besides storing Index, this replaces the "*" placeholders in ElementNames for
                ' this name with the index value, which completes the control-array entry started
                ' at BEGIN.
                ElementInfo.Add("Index", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                ElementNames.Item(ElementInfo.Item("Name")) = ElementNames.Item(ElementInfo.Item("Name")).Replace("*", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "ITALIC" AndAlso PropertyName = "FONT" Then

                If Not Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then

                    AddLiteralToLinePack(CurrentLinePack, " FontStyle=""Italic""")

                End If

            ElseIf Words.Item(0).Word = "LEFT" Then

                ' Same split as ClientLeft: forms write Left directly, while other elements store
                ' it.
                If CurrentElementType = "VB.FORM" Then

                    AddLiteralToLinePack(CurrentLinePack, " Left=""")
                    AddScreenCoordToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False), 0)
                    AddLiteralToLinePack(CurrentLinePack, """")

                Else

                    ElementInfo.Add("Left", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                End If

            ElseIf Words.Item(0).Word = "LOCKED" Then

                ' Any non-zero Locked value makes the control read-only.
                If Not Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then

                    AddLiteralToLinePack(CurrentLinePack, " IsReadOnly=""True""")

                End If

            ElseIf Words.Item(0).Word = "MAXBUTTON" Then
                'Determines whether a MaxButton appears at the upper-right corner of a form.

                ElementInfo.Add("MaxButton", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "MAXLENGTH" Then

                ' MaxLength is written as a quoted attribute straight from the line's text.
                AddLiteralToLinePack(CurrentLinePack, " MaxLength=""")
                AddLiteralToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))
                AddLiteralToLinePack(CurrentLinePack, """")

            ElseIf Words.Item(0).Word = "MINBUTTON" Then

                ElementInfo.Add("MinButton", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "MULTILINE" Then
                'Determines whether a TextBox can display multiple lines of text.

                If Not Words.Item(2).Word = 0 Then

                    AddLiteralToLinePack(CurrentLinePack, " TextWrapping=""Wrap""")

                End If

            ElseIf Words.Item(0).Word = "NAME" AndAlso PropertyName = "FONT" Then

                ' The font name is appended as read from the line, with no quotes added here.
                AddLiteralToLinePack(CurrentLinePack, " FontFamily=")
                AddLiteralToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "PASSWORDCHAR" Then

                ' Its presence alone switches a text box to PasswordBox at the start tag and again
                ' at the ending tag.
                ElementInfo.Add("PasswordChar", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "PICTURE" Then

                If Not Words.Item(2).Word.Trim.Replace("""", "") = "" Then

                    ' Images and picture boxes get a Source attribute pointing to a static
                    ' resource, while other controls store the picture as BackgroundImage for the
                    ' background helper.
                    If CurrentElementType = "VB.IMAGE" OrElse CurrentElementType = "VB.PICTUREBOX" Then

                        TempStr = ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False)

                        ResourceFileName = TempStr.Substring(0, TempStr.LastIndexOf(":") - 1).Trim.Replace("""", "")
                        ResourceFileName = Path.GetFileNameWithoutExtension(ResourceFileName)
                        ResourceName = TempStr.Substring(TempStr.LastIndexOf(":") + 1)

                        AddLiteralToLinePack(CurrentLinePack, " Source=""")
                        AddLiteralToLinePack(CurrentLinePack, "{StaticResource " + ResourceFileName + "ResourceAt" + ResourceName + "}")
                        AddLiteralToLinePack(CurrentLinePack, """")
                        NewResourceData = New ResourceData()
                        NewResourceData.Type = "Image"
                        NewResourceData.ElementInfo = ElementInfo
                        ResourceList.Add(ResourceName, NewResourceData)

                    Else
                        ElementInfo.Add("BackgroundImage", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))
                        NewResourceData = New ResourceData()
                        NewResourceData.Type = "Image"
                        NewResourceData.ElementInfo = ElementInfo
                        ' The resource key here is cut from the upper-case word after its last
                        ' colon, whereas the Image branch cuts it from the text returned by
                        ' ReadTextFromLine.
                        ResourceList.Add(Words.Item(2).Word.Substring(Words.Item(2).Word.LastIndexOf(":") + 1), NewResourceData)
                        IncrementContentCount(ElementInfo)

                    End If

                End If

            ElseIf Words.Item(0).Word = "SCALEHEIGHT" Then

                ElementInfo.Add("ScaleHeight", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "SCALEWIDTH" Then

                ElementInfo.Add("ScaleWidth", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "SHOWINTASKBAR" Then

                ' Only a zero value writes an attribute, since showing in the taskbar is the
                ' default.
                If Words.Item(2).Word = 0 Then
                    'The default is true
                    AddLiteralToLinePack(CurrentLinePack, " ShowInTaskbar=""False""")
                End If

            ElseIf Words.Item(0).Word = "STARTUPPOSITION" Then

                ' Values 0 to 2 map to Manual, CenterOwner and CenterScreen; other values write
                ' nothing.
                Select Case Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture)
                    Case 0
                        'Manual
                        AddLiteralToLinePack(CurrentLinePack, " WindowStartupLocation=""Manual""")
                    Case 1
                        'Centered on the form owner
                        'It is not clear how one "owns" a window in WPF.
                        AddLiteralToLinePack(CurrentLinePack, " WindowStartupLocation=""CenterOwner""")
                    Case 2
                        'Centered on the screen
                        AddLiteralToLinePack(CurrentLinePack, " WindowStartupLocation=""CenterScreen""")
                End Select


            ElseIf Words.Item(0).Word = "STYLE" AndAlso CurrentElementType = "VB.COMBOBOX" Then
                'This is handled above, where the Name text is added.

                ElementInfo.Add("Style", Words.Item(2).Word)

            ElseIf Words.Item(0).Word = "STYLE" AndAlso CurrentElementType.StartsWith("BUTTON") AndAlso CurrentElementType.Length > 6 Then
                'This is handled elsewhere.

                ElementInfo.Add("Style", Words.Item(2).Word)

            ElseIf Words.Item(0).Word = "SIZE" AndAlso PropertyName = "FONT" Then
                ' The size is written with a pt suffix, for example 8.25 becomes
                ' FontSize="8.25pt".
                AddLiteralToLinePack(CurrentLinePack, " FontSize=""")
                AddLiteralToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))
                AddLiteralToLinePack(CurrentLinePack, "pt""")

            ElseIf Words.Item(0).Word = "STRIKETHROUGH" AndAlso PropertyName = "FONT" Then

                If Not Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then

                    ' Strikethrough and underline are only stored as flags in ElementInfo, not
                    ' written as attributes here.
                    ElementInfo.Add("Strikethrough", "1")

                End If

            ElseIf Words.Item(0).Word = "STRETCH" Then

                ' Any non-zero Stretch value makes the image fill its area.
                If Not Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then

                    AddLiteralToLinePack(CurrentLinePack, " Stretch=""Fill""")

                End If


            ElseIf Words.Item(0).Word = "TABINDEX" AndAlso (CurrentElementType <> "VB.IMAGE" AndAlso CurrentElementType <> "VB.PICTUREBOX") Then

                ' Images and picture boxes never receive a TabIndex attribute.
                AddLiteralToLinePack(CurrentLinePack, " TabIndex=""")
                AddLiteralToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))
                AddLiteralToLinePack(CurrentLinePack, """")

            ElseIf Words.Item(0).Word = "TABSTOP" Then

                If Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then

                    AddLiteralToLinePack(CurrentLinePack, " IsTabStop=""False""")

                End If

            ElseIf Words.Item(0).Word = "TEXT" Then

                ' For status bar panels only the first Text or TextSave line becomes Content,
                ' because the content count is already non-zero afterwards.
                If CurrentElementType.StartsWith("PANEL") Then

                    If CurrentContentCount(ElementInfo) = 0 Then

                        ElementInfo.Add("Content", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, ElementInfo, "ContentLocation", False))
                        IncrementContentCount(ElementInfo)

                    End If

                Else

                    AddLiteralToLinePack(CurrentLinePack, " Text=")
                    ' Unlike the other ReadTextFromLine calls, this one passes True as the last
                    ' argument.
                    AddTextToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", True))

                End If

            ElseIf Words.Item(0).Word = "TEXTSAVE" AndAlso CurrentElementType.StartsWith("PANEL") Then

                'This is a copy of the behavior of the Text keyword, above, for panels.
                If CurrentContentCount(ElementInfo) = 0 Then

                    ElementInfo.Add("Content", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, ElementInfo, "ContentLocation", False))
                    IncrementContentCount(ElementInfo)

                End If

            ElseIf Words.Item(0).Word = "TOOLTIPTEXT" OrElse Words.Item(0).Word = "OBJECT.TOOLTIPTEXT" Then

                ' Both the plain and the Object-prefixed tooltip names become a ToolTip attribute.
                AddLiteralToLinePack(CurrentLinePack, " ToolTip=")
                AddTextToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "TOP" Then

                If CurrentElementType = "VB.FORM" Then

                    AddLiteralToLinePack(CurrentLinePack, " Top=""")
                    AddScreenCoordToLinePack(CurrentLinePack, ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False), 0)
                    AddLiteralToLinePack(CurrentLinePack, """")

                Else
                    'For other elements, the top coordinate is stored in the element info for later use.

                    ElementInfo.Add("Top", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                End If

            ElseIf Words.Item(0).Word = "UNDERLINE" AndAlso PropertyName = "FONT" Then


                If Not Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then

                    ElementInfo.Add("Underline", "1")

                End If

            ElseIf Words.Item(0).Word = "VISIBLE" OrElse Words.Item(0).Word = "OBJECT.VISIBLE" Then


                ' A hidden menu only stores Visible as "0", while other elements write Visibility
                ' as Collapsed or Visible.
                If CurrentElementType = "VB.MENU" Then

                    If Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then
                        'False(0); True(1)
                        ElementInfo.Add("Visible", "0")
                    End If

                Else

                    AddLiteralToLinePack(CurrentLinePack, " Visibility=")

                    If Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) = 0 Then
                        'False(0); True(-1)
                        AddTextToLinePack(CurrentLinePack, "Collapsed")
                    Else
                        AddTextToLinePack(CurrentLinePack, "Visible")
                    End If

                End If

            ElseIf Words.Item(0).Word = "WEIGHT" AndAlso PropertyName = "FONT" Then

                ' Only weights above 400 become bold; for example 700 gives Bold and 400 gives
                ' nothing.
                If Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture) > 400 Then

                    AddLiteralToLinePack(CurrentLinePack, " FontWeight=""Bold""")

                End If

            ElseIf Words.Item(0).Word = "WIDTH" Then

                ' Width is stored for the size helper rather than written directly.
                ElementInfo.Add("Width", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

            ElseIf Words.Item(0).Word = "WINDOWSTATE" Then

                'WindowStateNormal    0    Default. Normal window.
                'WindowStateMinimized 1    Minimized (to an icon).
                'WindowStateMaximized 2    Maximized (enlarged to maximum size).
                Select Case Convert.ToInt32(Words.Item(2).Word, Globalization.CultureInfo.InvariantCulture)
                    ' A normal state (0) needs no attribute because it is the WPF default.
                    Case 0
                        'Normal (0)
                    Case 1
                        'Minimized (1)
                        AddLiteralToLinePack(CurrentLinePack, " WindowState=""Minimized""")
                    Case 2
                        'Maximized (2)
                        AddLiteralToLinePack(CurrentLinePack, " WindowState=""Maximized""")
                End Select

            Else

                ' Unmapped properties are copied line by line into the parent's comment list and
                ' mark the element with EndElementBelow.
                For Each TempStr In Line
                    CommentsToAddLinePack.Add(TempStr.Trim())
                Next

                If ElementInfo IsNot Nothing AndAlso Not ElementInfo.ContainsKey("EndElementBelow") Then
                    ElementInfo.Add("EndElementBelow", "1")
                End If

                ' ImageList and TextAlignment are still commented out, but their values are also
                ' kept in ElementInfo for the toolbar buttons that copy them.
                If Words.Item(0).Word = "IMAGELIST" Then

                    ElementInfo.Add("ImageListName", ReadTextFromLine(TempStr, Words, 2, True, ResourceList, Nothing, "", False))

                End If

                If Words.Item(0).Word = "TEXTALIGNMENT" Then

                    ElementInfo.Add("TextAlignment", ReadTextFromLine(TempStr, Words, 2, False, ResourceList, Nothing, "", False))

                End If

            End If

            ' The line that ended the block is not skipped here, so the caller receives its index
            ' and steps past it itself.
            If Not BlockEnded Then
                i = i + 1
            End If
        Loop

        ' Returns the index of the closing line, or LinesList.Count if the input ran out first.
        ReadDesignerElement = i

    End Function

End Class
