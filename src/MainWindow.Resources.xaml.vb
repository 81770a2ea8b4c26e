' Builds the Resources section of a WPF designer file from a binary resource file whose entries
' are addressed by hexadecimal byte offsets. AddResourcesToDesigner reads the whole file and
' treats each entry as running from its offset up to the next offset or the end of the file. It
' turns each entry into a string, content, image or placeholder resource inside a
' TopLevelElement.Resources block, then adds any prebuilt extra resources. Image entries are also
' written out as separate files under DestinationPath. Each output unit is a list of strings
' inserted into DesignerLinesList at a running position, which is returned so the caller can keep
' inserting after the block.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Returns the position just after the last pack inserted; when both ResourceList and
    ''' AdditionalResources are empty nothing is inserted and Location comes back unchanged.
    ''' </summary>
    Private Function AddResourcesToDesigner(DesignerLinesList As List(Of List(Of String)), ResourceList As Dictionary(Of String, ResourceData), AdditionalResources As List(Of List(Of String)), ResourceFile As String, SourcePath As String, DestinationPath As String, Location As Integer, TabCount As Integer, ElementInfo As Dictionary(Of String, String), TopLevelElement As String, CurrentElementType As String) As Integer
        ' Add resources related to the specific Element
        If (ResourceList.Count + AdditionalResources.Count) > 0 Then
            Dim ResourceInfoPack As List(Of String)
            If ResourceList.Count > 0 Then
                Dim FileContentAllBytes() As Byte
                ' The whole file is held in memory because every resource key is an offset into it
                ' and each entry's extent depends on the next offset.
                Using ResourceFileReader As FileStream = File.OpenRead(ResourceFile)
                    ReDim FileContentAllBytes(ResourceFileReader.Length - 1)
                    ResourceFileReader.Read(FileContentAllBytes, 0, CInt(ResourceFileReader.Length))
                End Using
                Dim StartLocations As New SortedDictionary(Of Integer, String)
                Dim StartAndEndLocations As New SortedDictionary(Of Integer, Integer)
                For Each ResourcePair As KeyValuePair(Of String, ResourceData) In ResourceList
                    ' Keys are hexadecimal offsets, kept alongside their original text for
                    ' building key names; two keys that parse to the same number make
                    ' SortedDictionary.Add throw.
                    StartLocations.Add(CInt(CLng("&H" & ResourcePair.Key)), ResourcePair.Key)
                Next
                ' Despite its name, StartAndEndLocations maps each offset to a length, not an end
                ' position. For offsets 0x10 and 0x40 in a 0x60-byte file the lengths are 0x30 and
                ' 0x20.
                For StartIndex As Integer = 0 To StartLocations.Count - 1
                    If StartIndex = (StartLocations.Count - 1) Then
                        StartAndEndLocations.Add(StartLocations.Keys(StartIndex), FileContentAllBytes.Length - StartLocations.Keys(StartIndex))
                    Else
                        StartAndEndLocations.Add(StartLocations.Keys(StartIndex), StartLocations.Keys(StartIndex + 1) - StartLocations.Keys(StartIndex))
                    End If
                Next
                ' Every generated key is ResFileName & "ResourceAt" & the original key text, so
                ' "Form1.frx" with key "1A" gives "Form1ResourceAt1A".
                Dim ResFileName As String = Path.GetFileNameWithoutExtension(ResourceFile)
                ' Open Resources element
                ResourceInfoPack = New List(Of String)
                ResourceInfoPack.Add(TabSequence(TabCount) & "<" & TopLevelElement & ".Resources>")
                ' Location counts inserted packs, not text lines, so it advances by one per pack
                ' however many strings the pack holds.
                DesignerLinesList.Insert(Location, ResourceInfoPack)
                Location += 1
                ' Entries are emitted in ResourceList's enumeration order; the sorted offsets are
                ' used only to work out lengths.
                For Each ResourcePair As KeyValuePair(Of String, ResourceData) In ResourceList
                    Dim StartLocation As Integer = CInt(CLng("&H" & ResourcePair.Key))
                    Dim ResourceElementType As String = ResourcePair.Value.Type
                    ' An entry whose ElementInfo names this exact key text as its ContentLocation
                    ' is treated as Content, whatever type it was given.
                    If Not (ResourcePair.Value.ElementInfo Is Nothing) AndAlso ResourcePair.Value.ElementInfo.ContainsKey("ContentLocation") AndAlso (ResourcePair.Value.ElementInfo("ContentLocation") = StartLocations(StartLocation)) Then
                        ResourceElementType = "Content"
                    End If
                    If ResourceElementType = "String" Then
                        Dim ContentStart As Integer
                        Dim ContentLength As Integer
                        ' Files of 256 bytes or less have a one-byte prefix before each string,
                        ' larger files a four-byte prefix. For offset 16 and length 12 in a
                        ' 300-byte file, reading starts at 20 with 8 bytes left.
                        If FileContentAllBytes.Length <= 256 Then
                            ContentStart = StartLocation + 1
                            ContentLength = StartAndEndLocations(StartLocation) - 1
                        Else
                            ContentStart = StartLocation + 4
                            ContentLength = StartAndEndLocations(StartLocation) - 4
                        End If
                        ' Leading zero bytes are skipped, and they use up the entry's length as
                        ' they go.
                        Do While (ContentLength > 0) AndAlso (FileContentAllBytes(ContentStart) = 0)
                            ContentStart += 1
                            ContentLength -= 1
                        Loop
                        Dim ContainsUnusualCharacters As Boolean = False
                        Dim ContentStringBuilder As New StringBuilder
                        ' Each byte becomes one character with no encoding conversion; any byte
                        ' below 32 marks the text as holding control characters.
                        Do While ContentLength > 0
                            If FileContentAllBytes(ContentStart) < 32 Then ContainsUnusualCharacters = True
                            ContentStringBuilder.Append(ChrW(FileContentAllBytes(ContentStart)))
                            ContentStart += 1
                            ContentLength -= 1
                        Loop
                        Dim ContentString As String = ContentStringBuilder.ToString
                        ' An empty result is emitted as a reference to String.Empty rather than an
                        ' empty String element.
                        If ContentString = "" Then
                            ' Add resource
                            ResourceInfoPack = New List(Of String) From {
                                TabSequence(TabCount + 1) & "<x:Static x:Key=""" & ResFileName & "ResourceAt" & StartLocations(StartLocation) & """ Member=""System:String.Empty"" />"
                                }
                            DesignerLinesList.Insert(Location, ResourceInfoPack)
                            Location += 1
                        Else
                            ' Add string resource.
                            ResourceInfoPack = New List(Of String) From {
                                TabSequence(TabCount + 1) & "<System:String x:Key=""" & ResFileName & "ResourceAt" & StartLocations(StartLocation) & """>"
                                }
                            ' Only text that contains control characters and both "(Format)" and
                            ' "(Text)" goes through FormatStringText; all other text is just
                            ' escaped for XML.
                            If ContainsUnusualCharacters AndAlso ContentString.Contains("(Format)") AndAlso ContentString.Contains("(Text)") Then
                                AddLiteralToLinePack(ResourceInfoPack, FormatStringText(ContentString))
                            Else
                                AddLiteralToLinePack(ResourceInfoPack, ValidXMLText(ContentString, False))
                            End If
                            AddLiteralToLinePack(ResourceInfoPack, "</System:String>")
                            DesignerLinesList.Insert(Location, ResourceInfoPack)
                            Location += 1
                            ' This repeats the condition above so that the escaped raw text
                            ' follows the converted string as an XML comment.
                            If ContainsUnusualCharacters AndAlso ContentString.Contains("(Format)") AndAlso ContentString.Contains("(Text)") Then
                                ' Include the original text in the Designer file just in case the conversion built in to VB6 to WPF didn't work properly.
                                ResourceInfoPack = New List(Of String)
                                AddLiteralToLinePack(ResourceInfoPack, TabSequence(TabCount + 1) & "<!-- Original: " & ValidXMLText(ContentString, False) & " -->")
                                DesignerLinesList.Insert(Location, ResourceInfoPack)
                                Location += 1
                            End If
                        End If
                    ElseIf ResourceElementType = "Content" Then
                        ' Content entries always skip a four-byte prefix and keep any zero bytes,
                        ' unlike strings.
                        Dim ContentStart As Integer = StartLocation + 4
                        Dim ContentLength As Integer = StartAndEndLocations(StartLocation) - 4
                        Dim ContentStringBuilder As New StringBuilder
                        Do While ContentLength > 0
                            ContentStringBuilder.Append(ChrW(FileContentAllBytes(ContentStart)))
                            ContentStart += 1
                            ContentLength -= 1
                        Loop
                        ' AddContentToDesignerLinesList may insert several packs, so Location is
                        ' taken from its return value.
                        Location = AddContentToDesignerLinesList(ValidXMLText(ContentStringBuilder.ToString, False), DesignerLinesList, ResourcePair.Value.ElementInfo, Location, TabCount + 1, ResFileName & "ResourceAt" & StartLocations(StartLocation), CurrentElementType)
                    ElseIf ResourceElementType = "Image" Then
                        ' Below handles an apparent bug with the VB6 RichText control - the image data starts 16 bytes after it should.
                        Dim ContentStart As Integer
                        Dim ContentLength As Integer
                        If ContainsData(FileContentAllBytes, StartLocation + 12, 16, {&H4B, &HB8, &H51, &H6C, &H74}) Then
                            ContentStart = StartLocation + 28
                            ContentLength = StartAndEndLocations(StartLocation) - 28
                        Else
                            ContentStart = StartLocation + 12
                            ContentLength = StartAndEndLocations(StartLocation) - 12
                        End If
                        ' Takes ResourceFile's path relative to SourcePath by skipping
                        ' SourcePath's characters and any separators after them. ResourceFile must
                        ' begin with SourcePath and be longer than it, or Chars throws.
                        Dim ResFileNamePartOfResourceFile As Integer = SourcePath.Length
                        Do While ResourceFile.Chars(ResFileNamePartOfResourceFile) = Path.DirectorySeparatorChar OrElse ResourceFile.Chars(ResFileNamePartOfResourceFile) = Path.AltDirectorySeparatorChar
                            ResFileNamePartOfResourceFile += 1
                        Loop
                        ' With SourcePath "src" and ResourceFile "src\forms\Form1.frx", this gives
                        ' DestinationPath\forms\Form1.frx, whose directory then receives the
                        ' image.
                        Dim ImageFileString As String = Path.Combine(DestinationPath, ResourceFile.Substring(ResFileNamePartOfResourceFile))
                        Dim DirectorySeparatorIndex As Integer = ImageFileString.LastIndexOfAny({Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar})
                        Dim FileExt As String
                        ' The leading bytes are matched against the bitmap, GIF, JPEG (with a JFIF
                        ' marker in the next 32 bytes) and PNG signatures; anything else is saved
                        ' with the .ico extension.
                        If FileContentAllBytes(ContentStart) = &H42 AndAlso FileContentAllBytes(ContentStart + 1) = &H4D Then
                            FileExt = ".bmp"
                        ElseIf FileContentAllBytes(ContentStart) = &H47 AndAlso FileContentAllBytes(ContentStart + 1) = &H49 AndAlso FileContentAllBytes(ContentStart + 2) = &H46 Then
                            FileExt = ".gif"
                        ElseIf (FileContentAllBytes(ContentStart) = &HFF) AndAlso (FileContentAllBytes(ContentStart + 1) = &HD8) AndAlso ContainsData(FileContentAllBytes, ContentStart + 2, 32, {&H4A, &H46, &H49, &H46}) Then
                            FileExt = ".jpg"
                        ElseIf FileContentAllBytes(ContentStart) = &H89 AndAlso FileContentAllBytes(ContentStart + 1) = &H50 AndAlso FileContentAllBytes(ContentStart + 2) = &H4E AndAlso FileContentAllBytes(ContentStart + 3) = &H47 AndAlso FileContentAllBytes(ContentStart + 4) = &HD AndAlso FileContentAllBytes(ContentStart + 5) = &HA AndAlso FileContentAllBytes(ContentStart + 6) = &H1A AndAlso FileContentAllBytes(ContentStart + 7) = &HA Then
                            FileExt = ".png"
                        Else
                            FileExt = ".ico"
                        End If
                        ' The image replaces the resource file's name within the mirrored
                        ' directory, taking the generated key name plus the detected extension.
                        ImageFileString = Path.Combine(ImageFileString.Substring(0, DirectorySeparatorIndex), ResFileName & "ResourceAt" & StartLocations(StartLocation) & FileExt)
                        ' Create directory if it hasn't yet been created
                        Directory.CreateDirectory(Path.GetDirectoryName(ImageFileString))
                        ' Write the image (or associated control) data to the image file.
                        Using ImageFileWriter As FileStream = File.Create(ImageFileString)
                            ' File.Create truncates an existing file, so a repeated run overwrites
                            ' the same image rather than appending to it.
                            ImageFileWriter.Write(FileContentAllBytes, ContentStart, ContentLength)
                        End Using
                        ' Add image resource
                        ResourceInfoPack = New List(Of String)
                        Dim KeyName As String
                        ' Image-list entries are keyed ImageListName_Key, with Key escaped and its
                        ' surrounding quotes removed. If Key is missing or only quotes and spaces,
                        ' ImageListIndex is used instead. Other images keep the generated name.
                        If Not (ResourcePair.Value.ElementInfo Is Nothing) AndAlso ResourcePair.Value.ElementInfo.ContainsKey("ImageListName") Then
                            KeyName = ResourcePair.Value.ElementInfo("ImageListName") & "_"
                            If ResourcePair.Value.ElementInfo.ContainsKey("Key") AndAlso Not (ResourcePair.Value.ElementInfo("Key").Replace("""", "").Trim = "") Then
                                KeyName &= RemoveStartEndQuotesFromValidXML(ValidXMLText(ResourcePair.Value.ElementInfo("Key"), True))
                            Else
                                KeyName &= ResourcePair.Value.ElementInfo("ImageListIndex")
                            End If
                        Else
                            KeyName = ResFileName & "ResourceAt" & StartLocations(StartLocation)
                        End If
                        ResourceInfoPack.Add(TabSequence(TabCount + 1) & "<ImageSource x:Key=""" & KeyName & """>")
                        ' The element holds just the written file's name, not its full path, so it
                        ' refers to the file placed beside the other images from the same resource
                        ' file.
                        AddLiteralToLinePack(ResourceInfoPack, ResFileName & "ResourceAt" & StartLocations(StartLocation) & FileExt)
                        AddLiteralToLinePack(ResourceInfoPack, "</ImageSource>")
                        DesignerLinesList.Insert(Location, ResourceInfoPack)
                        Location += 1
                    Else
                        ' Any other type is kept only as an XML comment recording its offset and
                        ' declared type, so the entry is not lost silently.
                        ResourceInfoPack = New List(Of String) From {
                            TabSequence(TabCount + 1) & "<!-- Location: " & StartLocations(StartLocation) & ", Type: " & ResourcePair.Value.Type & " -->"
                            }
                        DesignerLinesList.Insert(Location, ResourceInfoPack)
                        Location += 1
                    End If
                Next
            Else
                ' Add Resources Info - start
                ResourceInfoPack = New List(Of String) From {
                    TabSequence(TabCount) & "<" & TopLevelElement & ".Resources>"
                    }
                ' Without file entries the Resources element is still opened here, because this
                ' branch is reached only when AdditionalResources has items.
                DesignerLinesList.Insert(Location, ResourceInfoPack)
                Location += 1
            End If
            For Each AdditionalResource As List(Of String) In AdditionalResources
                ' Each extra resource is copied into a new list so the inserted pack is not the
                ' caller's own list object.
                Dim AdditionalResourceInfoPack As New List(Of String)
                For Each AdditionalResourceLine As String In AdditionalResource
                    AdditionalResourceInfoPack.Add(AdditionalResourceLine)
                Next
                DesignerLinesList.Insert(Location, AdditionalResourceInfoPack)
                Location += 1
            Next
            ' The closing tag uses the same TabCount as the opening one, while entries sit one
            ' level deeper.
            ResourceInfoPack = New List(Of String) From {
                TabSequence(TabCount) & "</" & TopLevelElement & ".Resources>"
                }
            DesignerLinesList.Insert(Location, ResourceInfoPack)
            Location += 1
        End If
        Return Location
    End Function

End Class
