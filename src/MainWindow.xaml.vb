' Translates parsed control properties held in string dictionaries into XAML text for a generated
' designer file. Attribute helpers append fragments to LinePack, the list of pieces making up the
' current element's opening tag. Child-producing helpers insert whole lines into DesignerLinesList
' at Location and return the advanced position, so callers must thread the returned value into the
' next call to keep lines in order. Content helpers are meant to bracket one element: the start
' helper opens a wrapper, the content and image helpers write children at one extra indent level,
' and the end helper closes the wrapper.
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns Location, advanced by the number of lines inserted, so the caller can keep writing
    ''' after them. An image wins over a plain color, and the color is only written when Opacity is
    ''' absent or exactly "1".
    ''' </summary>
    Private Function AddBackgroundInfoToLinePack(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String), ByVal DesignerLinesList As List(Of List(Of String)), ByVal Location As Integer, ByVal TabCount As Integer, ByVal ControlType As String, ByVal TopLevelElement As String) As Integer
        Dim Opacity As String
        Dim Lines As List(Of String)
        Dim BackgroundImage As Boolean
        Dim Background As Boolean
        Dim ResourceName As String
        Dim ResourceIndex As String

        If ElementInfo.ContainsKey("Opacity") Then
            Opacity = ElementInfo("Opacity")
        Else
            Opacity = "1"
        End If
        ' A Background value that is blank or only quotes counts as absent, and any Opacity string
        ' other than "1", even "1.0", suppresses the color.
        If Opacity = "1" AndAlso ElementInfo.ContainsKey("Background") AndAlso ElementInfo("Background").Trim().Replace("""", "") <> "" Then
            Background = True
        End If
        If ElementInfo.ContainsKey("BackgroundImage") AndAlso ElementInfo("BackgroundImage").Trim().Replace("""", "") <> "" Then
            BackgroundImage = True
        End If

        If BackgroundImage Then
            ' Expects a value shaped like "name.ext":index. For "pic.bin":0002 the colon sits at
            ' 10, so Substring(1, 9) gives pic.bin", the quote is removed, the extension dropped,
            ' and the resource key becomes picResourceAt0002.
            ResourceName = ElementInfo("BackgroundImage").Substring(1, ElementInfo("BackgroundImage").LastIndexOf(":") - 1).Trim().Replace("""", "")
            ResourceName = System.IO.Path.GetFileNameWithoutExtension(ResourceName)
            ResourceIndex = ElementInfo("BackgroundImage").Substring(ElementInfo("BackgroundImage").LastIndexOf(":") + 1)
            ' Top-level types cannot take a child image, so the brush goes into a
            ' TopLevelElement.Background property element spanning three inserted lines.
            If ControlType = "VB.FORM" OrElse ControlType = "VB.USERCONTROL" OrElse ControlType = "VB.USERDOCUMENT" Then
                '<UserControl.Background>
                Lines = New List(Of String)
                Lines.Add(TabSequence(TabCount) & "<" & TopLevelElement & ".Background>")
                DesignerLinesList.Insert(Location, Lines)
                Location += 1
                '<ImageBrush ImageSource="{StaticResource ...}"/>
                Lines = New List(Of String)
                Lines.Add(TabSequence(TabCount + 1) & "<ImageBrush ImageSource=""{StaticResource " & ResourceName & "ResourceAt" & ResourceIndex & "}""/>")
                DesignerLinesList.Insert(Location, Lines)
                Location += 1
                '</UserControl.Background>
                Lines = New List(Of String)
                Lines.Add(TabSequence(TabCount) & "</" & TopLevelElement & ".Background>")
                DesignerLinesList.Insert(Location, Lines)
                Location += 1
            ElseIf ControlType = "VB.FRAME" OrElse ControlType = "VB.CHECKBOX" OrElse ControlType = "VB.COMMANDBUTTON" OrElse
                   ControlType = "VB.LABEL" OrElse ControlType = "VB.TEXTBOX" OrElse ControlType = "VB.LISTBOX" OrElse
                   ControlType = "VB.IMAGE" OrElse ControlType = "VB.COMBOBOX" OrElse ControlType = "VB.PICTUREBOX" OrElse
                   ControlType = "VB.OPTIONBUTTON" OrElse ControlType = "RICHTEXTLIB.RICHTEXTBOX" OrElse
                   ControlType = "COMCTLLIB.PROGRESSBAR" OrElse ControlType = "MSCOMCTLLIB.PROGRESSBAR" OrElse
                   ControlType = "COMCTLLIB.LISTVIEW" OrElse ControlType = "MSCOMCTLLIB.LISTVIEW" OrElse
                   ControlType = "COMCTLLIB.TOOLBAR" OrElse ControlType = "MSCOMCTLLIB.TOOLBAR" OrElse
                   ControlType = "COMCTLLIB.STATUSBAR" OrElse ControlType = "MSCOMCTLLIB.STATUSBAR" OrElse
                   ControlType = "COMCTLLIB.TREEVIEW" OrElse ControlType = "MSCOMCTLLIB.TREEVIEW" Then
                Dim ContentIndex As Integer
                ' When ContentCount exceeds 1, AddContentStartInfoToLinePack has opened a Grid or
                ' StackPanel wrapper, so the image is indented one extra level to sit inside it.
                If ElementInfo.ContainsKey("ContentCount") AndAlso Convert.ToInt32(ElementInfo("ContentCount"), CultureInfo.InvariantCulture) > 1 Then
                    ContentIndex = 1
                Else
                    ContentIndex = 0
                End If
                Lines = New List(Of String)
                Lines.Add(TabSequence(TabCount + ContentIndex) & "<Image Source=""{StaticResource " & ResourceName & "ResourceAt" & ResourceIndex & "}"" />")
                DesignerLinesList.Insert(Location, Lines)
                Location += 1
            Else
                ' Any other control type keeps the raw image reference as a Picture attribute on
                ' its own tag instead of a resource lookup.
                AddLiteralToLinePack(LinePack, " Picture=")
                AddTextToLinePack(LinePack, ElementInfo("BackgroundImage"))
            End If
        ElseIf Background Then
            AddLiteralToLinePack(LinePack, " Background=""")
            ' The color text is passed through ConvertColor before it is quoted into the
            ' attribute.
            AddLiteralToLinePack(LinePack, ConvertColor(ElementInfo("Background")))
            AddLiteralToLinePack(LinePack, """")
        End If

        Return Location
    End Function

    ''' <summary>
    ''' Writes only the dimensions present, so an element with just ButtonHeight gets a Height
    ''' attribute and no Width. Each value is routed through AddScreenCoordToLinePack with 0 as its
    ''' last argument.
    ''' </summary>
    Private Sub AddButtonSizeInfoToLinePack(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String))
        If ElementInfo.ContainsKey("ButtonWidth") Then
            AddLiteralToLinePack(LinePack, " Width=""")
            AddScreenCoordToLinePack(LinePack, ElementInfo("ButtonWidth"), 0)
            AddLiteralToLinePack(LinePack, """")
        End If
        If ElementInfo.ContainsKey("ButtonHeight") Then
            AddLiteralToLinePack(LinePack, " Height=""")
            AddScreenCoordToLinePack(LinePack, ElementInfo("ButtonHeight"), 0)
            AddLiteralToLinePack(LinePack, """")
        End If
    End Sub

    ''' <summary>
    ''' Returns Location unchanged when there is no ToolbarImage. The ToolbarImage value is used
    ''' directly as the static resource key.
    ''' </summary>
    Private Function AddToolbarImageInfoToLinePack(ByVal ElementInfo As Dictionary(Of String, String), ByVal DesignerLinesList As List(Of List(Of String)), ByVal Location As Integer, ByVal TabCount As Integer) As Integer
        If ElementInfo.ContainsKey("ToolbarImage") Then
            Dim ContentIndex As Integer
            ' The extra indent matches the wrapper opened by AddContentStartInfoToLinePack when
            ' there is more than one piece of content.
            If ElementInfo.ContainsKey("ContentCount") AndAlso Convert.ToInt32(ElementInfo("ContentCount"), CultureInfo.InvariantCulture) > 1 Then
                ContentIndex = 1
            Else
                ContentIndex = 0
            End If
            Dim Lines As List(Of String)
            Lines = New List(Of String)
            Lines.Add(TabSequence(TabCount + ContentIndex) & "<Image HorizontalAlignment=""Center"" VerticalAlignment=""Center"" Stretch=""None"" Source=""{StaticResource " & ElementInfo("ToolbarImage") & "}"" />")
            DesignerLinesList.Insert(Location, Lines)
            Location += 1
        End If
        Return Location
    End Function

    ''' <summary>
    ''' Each namespace line is inserted at Location inside the root tag, and the returned Location
    ''' points after the last one. An empty list adds nothing, not even the wf namespace.
    ''' </summary>
    Private Function AddActiveXNamespacesToLinePack(ByVal LinePack As List(Of String), ByVal ActiveXControlList As List(Of String), ByVal Location As Integer, ByVal TabCount As Integer) As Integer
        Dim DotIndex As Integer
        Dim ControlNamespace As String
        Dim ActiveXData As ActiveXControlData
        Dim NamespaceIndex As Integer

        If ActiveXControlList.Count > 0 Then
            LinePack.Insert(Location, TabSequence(TabCount) & "xmlns:wf=""clr-namespace:System.Windows.Forms;assembly=System.Windows.Forms""")
            Location += 1
            NamespaceIndex = 1
            For Each ControlName As String In ActiveXControlList
                ' The prefix before the first dot names both namespace and assembly. For Lib.Ctl
                ' that is Lib, while a name without a dot, or with one only at index 0, is used
                ' whole.
                DotIndex = ControlName.IndexOf(".")
                If DotIndex > 0 Then
                    ControlNamespace = ControlName.Substring(0, DotIndex)
                Else
                    ControlNamespace = ControlName
                End If
                ActiveXData = New ActiveXControlData
                ActiveXData.ControlNamespace = ControlNamespace
                ActiveXData.ControlAssembly = ControlNamespace

                ' The written values are whatever ControlNamespace and ControlAssembly hold after
                ' this call, not necessarily the raw prefix.
                ActiveXCleanup.CleanupNamespaces(ActiveXData)

                ' The first control gets the prefix ax and later ones ax2, ax3 and so on,
                ' following list order. Two entries with the same prefix still produce two
                ' separate declarations.
                If NamespaceIndex = 1 Then
                    LinePack.Insert(Location, TabSequence(TabCount) & "xmlns:ax=""clr-namespace:Ax" & ActiveXData.ControlNamespace & ";assembly=Ax" & ActiveXData.ControlAssembly & """")
                Else
                    LinePack.Insert(Location, TabSequence(TabCount) & "xmlns:ax" & NamespaceIndex & "=""clr-namespace:Ax" & ActiveXData.ControlNamespace & ";assembly=Ax" & ActiveXData.ControlAssembly & """")
                End If
                Location += 1
                NamespaceIndex += 1
            Next
        End If
        Return Location
    End Function

    Private Sub AddResourceNamespacesToLinePack(ByVal LinePack As List(Of String), ByVal ResourceList As Dictionary(Of String, ResourceData), ByVal Location As Integer, ByVal TabCount As Integer)
        ' The System prefix is declared once whenever any resource exists, regardless of how many
        ' there are.
        If ResourceList.Count > 0 Then
            'xmlns:System="clr-namespace:System;assembly=mscorlib"
            LinePack.Insert(Location, TabSequence(TabCount) & "xmlns:System=""clr-namespace:System;assembly=mscorlib""")
        End If
    End Sub

    ''' <summary>
    ''' Opens a container only when ContentCount exceeds 1, since the generated element holds a
    ''' single child. AddContentEndInfoToLinePack must later see the same IsToolbarButton key so it
    ''' closes with the matching tag.
    ''' </summary>
    Private Function AddContentStartInfoToLinePack(ByVal ElementInfo As Dictionary(Of String, String), ByVal TabCount As Integer, ByVal DesignerLinesList As List(Of List(Of String)), ByVal Location As Integer) As Integer
        If ElementInfo.ContainsKey("ContentCount") AndAlso Convert.ToInt32(ElementInfo("ContentCount"), CultureInfo.InvariantCulture) > 1 Then
            Dim Lines As List(Of String)
            Lines = New List(Of String)
            If ElementInfo.ContainsKey("IsToolbarButton") Then
                ' A TextAlignment of exactly 1 lays a toolbar button's image and text side by
                ' side, and any other value or a missing key stacks them vertically.
                If ElementInfo.ContainsKey("TextAlignment") AndAlso Convert.ToInt32(ElementInfo("TextAlignment"), CultureInfo.InvariantCulture) = 1 Then
                    Lines.Add(TabSequence(TabCount) & "<StackPanel Orientation=""Horizontal"">")
                Else
                    Lines.Add(TabSequence(TabCount) & "<StackPanel Orientation=""Vertical"">")
                End If
            Else
                Lines.Add(TabSequence(TabCount) & "<Grid>")
            End If
            DesignerLinesList.Insert(Location, Lines)
            Location += 1
        End If
        Return Location
    End Function

    Private Function AddContentInfoToLinePack(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String), ByVal TabCount As Integer, ByVal DesignerLinesList As List(Of List(Of String)), ByVal Location As Integer, ByVal CurrentElementType As String) As Integer
        If ElementInfo.ContainsKey("Content") Then
            ' Content starting with a brace is written as an attribute rather than as a child, so
            ' it stays a single expression on the opening tag.
            If ElementInfo("Content").Trim().StartsWith("{") Then
                Dim NeedCloseTag As Boolean

                NeedCloseTag = False
                ' If the opening tag was already closed, its final > is cut off so the attribute
                ' lands inside the tag and is then restored. For example, <Button> becomes <Button
                ' Content={x}>.
                If LinePack(LinePack.Count - 1).EndsWith(">") Then
                    NeedCloseTag = True
                    LinePack(LinePack.Count - 1) = LinePack(LinePack.Count - 1).Substring(0, LinePack(LinePack.Count - 1).Length - 1)
                End If

                AddLiteralToLinePack(LinePack, " Content=")
                AddTextToLinePack(LinePack, ElementInfo("Content"))
                If NeedCloseTag Then
                    AddLiteralToLinePack(LinePack, ">")
                End If

            Else
                Dim ContentString As String

                ' Plain text is escaped for XML and its surrounding quotes are removed. Text that
                ' is empty or whitespace after that produces no child lines and leaves Location
                ' unchanged.
                ContentString = ValidXMLText(ElementInfo("Content"), True)
                ContentString = RemoveStartEndQuotesFromValidXML(ContentString)
                If ContentString.Trim() <> "" Then
                    Location = AddContentToDesignerLinesList(ContentString, DesignerLinesList, ElementInfo, Location, TabCount, "", CurrentElementType)
                End If
            End If
        End If
        Return Location
    End Function

    Private Function AddContentEndInfoToLinePack(ByVal ElementInfo As Dictionary(Of String, String), ByVal TabCount As Integer, ByVal DesignerLinesList As List(Of List(Of String)), ByVal Location As Integer) As Integer
        ' Mirrors AddContentStartInfoToLinePack, using the same ContentCount and IsToolbarButton
        ' tests so the closing tag matches the one opened.
        If ElementInfo.ContainsKey("ContentCount") AndAlso Convert.ToInt32(ElementInfo("ContentCount"), CultureInfo.InvariantCulture) > 1 Then
            Dim Lines As List(Of String)
            Lines = New List(Of String)
            If ElementInfo.ContainsKey("IsToolbarButton") Then
                Lines.Add(TabSequence(TabCount) & "</StackPanel>")
            Else
                Lines.Add(TabSequence(TabCount) & "</Grid>")
            End If
            DesignerLinesList.Insert(Location, Lines)
            Location += 1
        End If
        Return Location
    End Function

    ''' <summary>
    ''' Returns either the single word at WordsList(Location) or everything from that word's start
    ''' to the end of the line. When the text is a resource reference, it is replaced by a
    ''' StaticResource expression and registered in ResourceList.
    ''' </summary>
    Private Function ReadTextFromLine(ByVal Line As String, ByVal WordsList As List(Of WordData), ByVal Location As Integer,
                                      ByVal ToEndOfLine As Boolean, ByVal ResourceList As Dictionary(Of String, ResourceData),
                                      ByVal ElementInfo As Dictionary(Of String, String), ByVal ElementInfoKey As String, ByVal CheckEndingTag As Boolean) As String
        Dim Text As String
        Dim TrimmedText As String
        Dim ResourceType As Boolean
        Dim ResourceIndex As String
        Dim ResourceName As String
        Dim StartPosIndex As Integer
        Dim RD As ResourceData

        If ToEndOfLine Then
            Text = Line.Substring(WordsList(Location).Start)
        Else
            Text = Line.Substring(WordsList(Location).Start, WordsList(Location).Word.Length)
        End If

        ' Passing Nothing for ResourceList turns off resource detection, and the raw text is
        ' returned as read.
        If ResourceList IsNot Nothing Then
            TrimmedText = Text.Trim()
            ' A leading $" marks a resource. StartPosIndex 1 skips the $ so the name parsing
            ' starts at the opening quote.
            ResourceType = TrimmedText.StartsWith("$""")
            If ResourceType Then
                StartPosIndex = 1
            Else
                StartPosIndex = 0
            End If
            ' With CheckEndingTag set, text that has a quote followed by a colon after its first
            ' character also counts as a resource, even without the $ prefix.
            If CheckEndingTag Then
                If ResourceType OrElse TrimmedText.IndexOf(""":") > 0 Then
                    ResourceType = True
                Else
                    ResourceType = False
                End If
            End If
            If ResourceType Then
                ResourceName = TrimmedText.Substring(StartPosIndex, TrimmedText.LastIndexOf(":") - 1).Trim().Replace("""", "")
                ResourceName = System.IO.Path.GetFileNameWithoutExtension(ResourceName)
                ResourceIndex = TrimmedText.Substring(Text.LastIndexOf(":") + 1)
                Text = "{StaticResource " & ResourceName & "ResourceAt" & ResourceIndex & "}"
                RD = New ResourceData
                RD.Type = "String"
                RD.ElementInfo = ElementInfo
                ' Dictionary.Add throws if this index is already registered, and ElementInfo.Add
                ' throws if ElementInfoKey already exists. Each resource index may therefore be
                ' read only once per list.
                ResourceList.Add(ResourceIndex, RD)
                ' An empty ElementInfoKey registers the resource without recording its index on
                ' the element.
                If ElementInfoKey <> "" Then
                    ElementInfo.Add(ElementInfoKey, ResourceIndex)
                End If
            End If
        End If
        Return Text
    End Function

    ''' <summary>
    ''' Only VB.FORM elements get window attributes, and any other type leaves LinePack unchanged.
    ''' Missing properties default to BorderStyle 2 with both buttons enabled, which yields a
    ''' resizable window with a grip.
    ''' </summary>
    Private Sub AddTopLevelInfoToLinePack(ByVal LinePack As List(Of String), ByVal ElementInfo As Dictionary(Of String, String), ByVal CurrentElementType As String)
        Dim BS As Integer

        If CurrentElementType = "VB.FORM" Then
            Dim MaxButton As Integer
            Dim MinButton As Integer

            If ElementInfo.ContainsKey("BorderStyle") Then
                BS = Convert.ToInt32(ElementInfo("BorderStyle"), CultureInfo.InvariantCulture)
            Else
                BS = 2
            End If
            If ElementInfo.ContainsKey("MaxButton") Then
                MaxButton = Convert.ToInt32(ElementInfo("MaxButton"), CultureInfo.InvariantCulture)
            Else
                MaxButton = 1
            End If
            If ElementInfo.ContainsKey("MinButton") Then
                MinButton = Convert.ToInt32(ElementInfo("MinButton"), CultureInfo.InvariantCulture)
            Else
                MinButton = 1
            End If
            ' BorderStyle values outside 0 to 5 match no case, so no WindowStyle or ResizeMode is
            ' written. For example, BorderStyle 1 with MinButton 0 gives SingleBorderWindow plus
            ' NoResize.
            Select Case BS
                Case 0 'None
                    AddLiteralToLinePack(LinePack, " WindowStyle=""None"" ResizeMode=""NoResize""")
                Case 1 'Fixed Single
                    AddLiteralToLinePack(LinePack, " WindowStyle=""SingleBorderWindow""")
                    If MinButton > 0 Then
                        AddLiteralToLinePack(LinePack, " ResizeMode=""CanMinimize""")
                    Else
                        AddLiteralToLinePack(LinePack, " ResizeMode=""NoResize""")
                    End If
                Case 2 'Sizable
                    AddLiteralToLinePack(LinePack, " WindowStyle=""SingleBorderWindow""")
                    ' A sizable border loses resizing only when both buttons are 0. Either button
                    ' alone keeps CanResizeWithGrip.
                    If MinButton > 0 OrElse MaxButton > 0 Then
                        AddLiteralToLinePack(LinePack, " ResizeMode=""CanResizeWithGrip""")
                    Else
                        AddLiteralToLinePack(LinePack, " ResizeMode=""NoResize""")
                    End If
                Case 3 'Fixed Dialog
                    AddLiteralToLinePack(LinePack, " WindowStyle=""SingleBorderWindow"" ResizeMode=""NoResize""")
                Case 4 'Fixed ToolWindow
                    AddLiteralToLinePack(LinePack, " WindowStyle=""ToolWindow"" ResizeMode=""NoResize""")
                Case 5 'Sizable ToolWindow
                    AddLiteralToLinePack(LinePack, " WindowStyle=""ToolWindow"" ResizeMode=""CanResizeWithGrip""")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Wraps the collected comment lines in a single XML comment. The markers sit at TabCount and
    ''' the text one level deeper. The delimiters are added to CommentsLinePack itself, so the
    ''' caller's list grows by two.
    ''' </summary>
    Private Sub AddCommentsToDesignerLinesList(ByVal CommentsLinePack As List(Of String), ByVal DesignerLinesList As List(Of List(Of String)), ByVal Location As Integer, ByVal TabCount As Integer)
        If CommentsLinePack.Count > 0 Then
            CommentsLinePack.Insert(0, "<!--")
            CommentsLinePack.Add("-->")
            For LineNbr As Integer = 0 To CommentsLinePack.Count - 1
                Dim Lines As List(Of String)
                Lines = New List(Of String)
                ' Index 0 and the last index are the inserted <!-- and --> markers, so only they
                ' use the outer indent.
                If LineNbr = 0 OrElse LineNbr = CommentsLinePack.Count - 1 Then
                    Lines.Add(TabSequence(TabCount) & CommentsLinePack(LineNbr))
                Else
                    Lines.Add(TabSequence(TabCount + 1) & CommentsLinePack(LineNbr))
                End If
                DesignerLinesList.Insert(Location, Lines)
                Location += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends rather than inserts at a position, so it must run after all of the element's lines
    ''' have been written.
    ''' </summary>
    Private Sub AddElementEnding(ByVal elm As String, ByVal DesignerLinesList As List(Of List(Of String)), ByVal TabCount As Integer, ByVal ElementInfo As Dictionary(Of String, String))
        Dim Lines As List(Of String)
        ' When EndElementBelow is "1", the closing tag gets its own indented line, as for elements
        ' with children. Otherwise it is appended to the last existing line, producing <Label
        ' ...>text</Label> on one line.
        If ElementInfo.ContainsKey("EndElementBelow") AndAlso ElementInfo("EndElementBelow") = "1" Then
            Lines = New List(Of String)
            Lines.Add(TabSequence(TabCount) & "</" & elm & ">")
            DesignerLinesList.Add(Lines)
        Else
            Lines = DesignerLinesList(DesignerLinesList.Count - 1)
            AddLiteralToLinePack(Lines, "</" & elm & ">")
        End If
    End Sub

End Class
