''' <summary>
''' The string rules of Common that every conversion rests on.
''' </summary>
Public Class CommonTests

    <Fact>
    Public Sub ConvertColorTurnsVb6ColoursIntoWpfColours()
        ' &HBBGGRR& keeps its low six digits and is turned around.
        Assert.Equal("#0080FF", Common.ConvertColor("&H00FF8000&"))
        ' A decimal value goes through Hex and is padded: 255 is pure red.
        Assert.Equal("#FF0000", Common.ConvertColor("255"))
    End Sub

    <Fact>
    Public Sub ValidXMLTextEscapesEntitiesAndUnusualCharacters()
        Assert.Equal("&amp;&lt;&gt;&apos;&quot;", Common.ValidXMLText("&<>'""", False))
        Assert.Equal("a&#32;b&#9;&#233;", Common.ValidXMLText("a b" & vbTab & ChrW(233), False))
        ' Inside a quoted VB6 literal a doubled quote stands for one.
        Assert.Equal("&quot;x&quot;&quot;", Common.ValidXMLText("""x""""""", True))
    End Sub

    <Fact>
    Public Sub RemoveStartEndQuotesFromValidXMLRemovesOneEntityAtEachEnd()
        Assert.Equal("&quot;a&quot;", Common.RemoveStartEndQuotesFromValidXML("&quot;&quot;a&quot;&quot;"))
    End Sub

    <Fact>
    Public Sub FormatStringTextKeepsTheTextAfterItsMarker()
        Assert.Equal("|", Common.FormatStringText("(Format)abc"))
        ' Control characters before the first printable one are dropped, a later tab splits
        ' the columns, and other control characters are dropped.
        Assert.Equal("Name|Size", Common.FormatStringText("(Format)(Text)" & vbTab & ChrW(1) & "Name" & vbTab & "Size" & ChrW(0)))
    End Sub

    <Fact>
    Public Sub ConvertBooleanReadsVb6Booleans()
        Assert.Equal("False", Common.ConvertBoolean("0"))
        Assert.Equal("True", Common.ConvertBoolean("-1"))
    End Sub

    <Fact>
    Public Sub CopyElementCopiesOnlyPresentKeys()
        Dim Source As New Dictionary(Of String, String) From {{"ImageListName", "imlTools"}}
        Dim Target As New Dictionary(Of String, String)
        Common.CopyElement("ButtonWidth", Source, Target)
        Common.CopyElement("ImageListName", Source, Target)
        Assert.Equal(1, Target.Count)
        Assert.Equal("imlTools", Target("ImageListName"))
    End Sub

End Class
