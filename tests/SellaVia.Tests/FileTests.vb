''' <summary>A caller's document: records what LoadSave asks of it.</summary>
Public Class TestDocument
    Implements ILoadSave

    ''' <summary>
    ''' Set after the LoadSave is built, because LoadSave needs this document and this document
    ''' needs Owner to read FileName.
    ''' </summary>
    Public Owner As LoadSave
    Public Loaded As New List(Of String)
    Public Saved As New List(Of String)
    ''' <summary>
    ''' Decides the result of both LoadFile and SaveFile, so failures can be simulated.
    ''' </summary>
    Public Works As Boolean = True

    Public Function LoadFile() As Boolean Implements ILoadSave.LoadFile
        ' FileName is recorded at call time, which shows whether LoadSave set it before calling.
        Loaded.Add(Owner.FileName)
        Return Works
    End Function

    Public Function SaveFile() As Boolean Implements ILoadSave.SaveFile
        Saved.Add(Owner.FileName)
        Return Works
    End Function

    Public Function DataChanged() As Boolean Implements ILoadSave.DataChanged
        ' Never reports changes, so SecurityQuestion can pass without asking.
        Return False
    End Function
End Class

Public Class LoadSaveTests

    ''' <summary>
    ''' Open is the anchor, at most three entries are kept, and name is the settings key. Each test
    ''' uses a new GUID name so that no stored list carries over from another test.
    ''' </summary>
    Private Shared Function NewList(ByVal menu As ToolStripMenuItem, ByVal name As String) As RecentFile_List
        Dim open As New ToolStripMenuItem("Open")
        menu.DropDownItems.Add(open)
        Return New RecentFile_List(menu, open, 3, name)
    End Function

    <Fact()> Public Sub LoadSetsFileNameFirstAndAddsItToTheRecentList()
        Dim doc As New TestDocument()
        Dim list As RecentFile_List = NewList(New ToolStripMenuItem("File"), "Test_" & Guid.NewGuid.ToString("N"))
        doc.Owner = New LoadSave(doc, list)

        Assert.True(doc.Owner.SecurityQuestion())
        Assert.True(doc.Owner.Load("/tmp/a.txt"))
        Assert.Equal({"/tmp/a.txt"}, doc.Loaded)
        ' Each recent entry reads as its accelerator number, a space and the path.
        Assert.Equal("&1 /tmp/a.txt", list(1).Text)

        Assert.True(doc.Owner.Save())
        Assert.Equal({"/tmp/a.txt"}, doc.Saved)
    End Sub

    <Fact()> Public Sub FailedLoadOrSaveIsReportedAndNotListed()
        Dim doc As New TestDocument()
        Dim list As RecentFile_List = NewList(New ToolStripMenuItem("File"), "Test_" & Guid.NewGuid.ToString("N"))
        doc.Owner = New LoadSave(doc, list)
        doc.Works = False

        Assert.False(doc.Owner.Load("/tmp/broken.txt"))
        Assert.False(doc.Owner.Save())
        ' Save still goes through and uses the name of the failed load, even though that name was
        ' never added to the list.
        Assert.Equal({"/tmp/broken.txt"}, doc.Saved)
        ' After a failed load the first slot keeps its text, with no accelerator and no path.
        Assert.Equal("1 File", list(1).Text)
    End Sub

    <Fact()> Public Sub TextsComeFromTheResourcesUntilSet()
        ' A LoadSave may be built without a recent list.
        Dim ls As New LoadSave(New TestDocument(), Nothing)
        Assert.Equal("All Files (*.*)|*.*", ls.Filter)
        Assert.Equal("Save changes", ls.MessageText)
        Assert.Equal("Save", ls.CaptionText)
        ls.MessageText = "Keep?"
        Assert.Equal("Keep?", ls.MessageText)
    End Sub

    <Fact()> Public Sub RecentListKeepsNewestOnTopAndDropsTheOldest()
        Dim list As RecentFile_List = NewList(New ToolStripMenuItem("File"), "Test_" & Guid.NewGuid.ToString("N"))
        list.Add("/a")
        list.Add("/b")
        list.Add("/c")
        list.Add("/B")
        ' "/B" replaces "/b" and moves it to the top, so entries are compared without regard to
        ' case.
        Assert.Equal({"&1 /B", "&2 /c", "&3 /a"}, {list(1).Text, list(2).Text, list(3).Text})
        list.Add("/d")
        ' A fourth name pushes out the oldest, "/a". Slots start at 1, and index 0 gives Nothing.
        Assert.Equal({"&1 /d", "&2 /B", "&3 /c"}, {list(1).Text, list(2).Text, list(3).Text})
        Assert.Null(list(0))
    End Sub

    <Fact()> Public Sub RecentListIsSavedAndLoadedAgain()
        Dim name As String = "Test_" & Guid.NewGuid.ToString("N")
        Dim list As RecentFile_List = NewList(New ToolStripMenuItem("File"), name)
        list.Add("/x")
        list.Add("/y")
        list.Save()

        Dim again As RecentFile_List = NewList(New ToolStripMenuItem("File"), name)
        ' A new list under the same name reads back what Save stored, newest first.
        Assert.Equal({"&1 /y", "&2 /x"}, {again(1).Text, again(2).Text})
    End Sub

    <Fact()> Public Sub ClickOnARecentFileLoadsIt()
        Dim doc As New TestDocument()
        Dim menu As New ToolStripMenuItem("File")
        Dim open As New ToolStripMenuItem("Open")
        menu.DropDownItems.Add(open)
        doc.Owner = New LoadSave(doc, menu, open)
        doc.Owner.Load("/tmp/first.txt")
        doc.Owner.Load("/tmp/second.txt")

        ' Open, the separator, then the recent files.
        menu.DropDownItems(3).PerformClick()
        Assert.Equal("/tmp/first.txt", doc.Owner.FileName)
        ' The click is the third load, so it lands at index 2.
        Assert.Equal("/tmp/first.txt", doc.Loaded(2))
    End Sub
End Class
