''' <summary>
''' ActiveXCleanup, called as ReadDesignerElement calls it for a hosted control.
''' </summary>
Public Class ActiveXCleanupTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so ResourceList starts empty and ElementInfo
    ''' holds only Name in every test.
    ''' </summary>
    Private ReadOnly ResourceList As New Dictionary(Of String, ResourceData)
    Private ReadOnly ElementInfo As New Dictionary(Of String, String) From {{"Name", "grdData"}}

    ''' <summary>
    ''' Cleans one property line and returns the value that ReadDesignerElement writes, or
    ''' Nothing where it keeps the line as a comment.
    ''' </summary>
    Private Function Cleanup(ByVal ControlType As String, ByVal BlockName As String, ByVal Name As String, ByVal Value As String) As String
        ActiveXCleanup.CleanupProperties(ControlType, BlockName, Name, Value, ResourceList, ElementInfo)
        Return Value
    End Function

    <Fact>
    Public Sub CleanupNamespacesPointsAtTheInteropWrapper()
        Dim ActiveXData As New ActiveXControlData
        ActiveXData.ControlNamespace = "MSFlexGridLib"
        ActiveXData.ControlAssembly = "MSFlexGridLib"
        ActiveXCleanup.CleanupNamespaces(ActiveXData)
        Assert.Equal("MSFlexGridLib", ActiveXData.ControlNamespace)
        Assert.Equal("Interop.MSFlexGridLib", ActiveXData.ControlAssembly)
    End Sub

    <Fact>
    Public Sub APictureInTheResourceFileBecomesAnImageResource()
        ' ElementInfo is shared, so the resource entry is expected to point at this very
        ' dictionary with these image list keys.
        ElementInfo.Add("ImageListName", "imlTools")
        ElementInfo.Add("ImageListIndex", "1")
        ' The text after the colon, 0A1C, becomes the ResourceList key, and the line itself
        ' returns Nothing.
        Assert.Null(Cleanup("LISTIMAGE1", "LISTIMAGE1", "Picture", """frmMain.frx"":0A1C"))
        Assert.Equal("Image", ResourceList("0A1C").Type)
        Assert.Same(ElementInfo, ResourceList("0A1C").ElementInfo)
    End Sub

    <Fact>
    Public Sub ALineOfAPropertyBlockStaysAComment()
        Assert.Null(Cleanup("FONT", "FONT", "Name", """MS Sans Serif"""))
        Assert.Empty(ResourceList)
    End Sub

    <Fact>
    Public Sub PositionAndSizeGoToTheHost()
        ' Position and size move into ElementInfo and leave no property line behind.
        Assert.Null(Cleanup("MSFLEXGRIDLIB.MSFLEXGRID", "", "Height", "1215"))
        Assert.Null(Cleanup("MSFLEXGRIDLIB.MSFLEXGRID", "", "LEFT", "3240"))
        Assert.Equal("1215", ElementInfo("Height"))
        ' "LEFT" was passed in upper case but is read back as "Left", so the stored key is
        ' expected to have its case normalized.
        Assert.Equal("3240", ElementInfo("Left"))
    End Sub

    <Fact>
    Public Sub Vb6PersistenceDataStaysAComment()
        Assert.Null(Cleanup("MSFLEXGRIDLIB.MSFLEXGRID", "", "_ExtentX", "4683"))
    End Sub

    <Fact>
    Public Sub BooleansBecomeTrueOrFalse()
        ' VB6 stores 0 for False and -1 for True.
        Assert.Equal("False", Cleanup("MSFLEXGRIDLIB.MSFLEXGRID", "", "Enabled", "0"))
        Assert.Equal("True", Cleanup("MSFLEXGRIDLIB.MSFLEXGRID", "", "TabStop", "-1"))
    End Sub

    <Fact>
    Public Sub OtherPropertiesStayAsTheyAre()
        Assert.Equal("4", Cleanup("MSFLEXGRIDLIB.MSFLEXGRID", "", "Rows", "4"))
        ' Rows is written as a property line and does not go into ElementInfo, so only the Name
        ' entry remains.
        Assert.Equal(1, ElementInfo.Count)
    End Sub

End Class
