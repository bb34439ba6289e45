Imports System.IO

Public Class RecentFileListTests
    ''' <summary>
    ''' Each test gets a fresh File menu holding Open and Exit, and the list inserts its items
    ''' between them.
    ''' </summary>
    Private ReadOnly FileMenu As New MenuItem("&File")
    Private ReadOnly OpenItem As MenuItem = FileMenu.MenuItems.Add("&Open")
    Private ReadOnly ExitItem As MenuItem = FileMenu.MenuItems.Add("E&xit")

    Public Sub New()
        ' A new Guid folder gives each test its own settings file for the user "Tester", so no
        ' saved list carries over between tests.
        Setting.Load(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "recent.cfg"), "Tester")
    End Sub

    Private Function Shown() As String()
        ' Only visible items are returned, because unused slots stay in the menu hidden, as
        ' Again(3) shows.
        Return FileMenu.MenuItems.Cast(Of MenuItem).Where(Function(m) m.Visible).Select(Function(m) m.Text).ToArray()
    End Function

    <Fact>
    Public Sub AddedFilesAreListedAfterTheSeparatorAndAClickRaisesClick()
        Dim List As New RecentFile_List(FileMenu, OpenItem, 3)
        Dim Clicked As String = Nothing
        AddHandler List.Click, Sub(f) Clicked = f
        Assert.Equal({"&Open", "E&xit"}, Shown())
        List.Add("C:\data\one.txt")
        List.Add("C:\data\two.txt")
        ' The separator appears only once a file is listed, and the newest file is always numbered
        ' &1.
        Assert.Equal({"&Open", "-", "&1 C:\data\two.txt", "&2 C:\data\one.txt", "E&xit"}, Shown())
        ' The index starts at 1, so List(2) is one.txt, and Click passes the full path.
        List(2).PerformClick()
        Assert.Equal("C:\data\one.txt", Clicked)
    End Sub

    <Fact>
    Public Sub AListedFileMovesToTheTopAndTheListStopsAtMaxCount()
        ' The integer form gives a menu position; 1 lands after Open, the same place OpenItem
        ' gave.
        Dim List As New RecentFile_List(FileMenu, 1, 3)
        For Each f In {"a.txt", "b.txt", "c.txt", "d.txt"}
            List.Add(f)
        Next
        Assert.Equal({"&Open", "-", "&1 d.txt", "&2 c.txt", "&3 b.txt", "E&xit"}, Shown())
        ' Re-adding b.txt in another case moves it to the top under the new spelling instead of
        ' duplicating it, so names match without regard to case. The oldest entry, a.txt, had
        ' already dropped off when d.txt became the fourth.
        List.Add("B.TXT")
        Assert.Equal({"&Open", "-", "&1 B.TXT", "&2 d.txt", "&3 c.txt", "E&xit"}, Shown())
        Assert.Equal(3, List.MaxCount)
    End Sub

    <Fact>
    Public Sub ALongPathIsShortened()
        Dim List As New RecentFile_List(FileMenu, OpenItem)
        List.Add("C:\Projects\Customers\Example Fixing Systems\2026\Offers\offer.txt")
        ' The drive and the last folders and file name are kept, with "..." in place of the
        ' middle.
        Assert.Equal("&1 C:\...\2026\Offers\offer.txt", List(1).Text)
        List.Add("C:\" & New String("x"c, 60) & ".txt")
        ' A name too long even by itself is cut to 40 characters followed by "...".
        Assert.Equal("&1 C:\...\" & New String("x"c, 40) & "...", List(1).Text)
    End Sub

    <Fact>
    Public Sub TheListIsSavedAndLoadedThroughSetting()
        ' "Recent" names the Setting section, and Save stores the newest file as File_1.
        Dim List As New RecentFile_List(FileMenu, OpenItem, 3, "Recent")
        List.Add("one.txt")
        List.Add("two.txt")
        List.Save()
        Assert.Equal("two.txt", Setting.GetValue("Recent", "File_1", ""))
        Dim Other As New MenuItem("&File")
        ' A new list built on the same section reads the saved entries when it is constructed.
        Dim Again As New RecentFile_List(Other, 0, 3, "Recent")
        Assert.Equal("&1 two.txt", Again(1).Text)
        Assert.Equal("&2 one.txt", Again(2).Text)
        Assert.False(Again(3).Visible)
    End Sub
End Class
