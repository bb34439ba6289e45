Imports System.IO

Public Class SettingTests
    ''' <summary>
    ''' The Guid folder does not exist yet, so the first Save in a test has to create it.
    ''' </summary>
    Private ReadOnly FileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "settings.cfg")

    <Fact>
    Public Sub NestedValuesAreReadBackAfterSaveAndLoad()
        Setting.Load(FileName, "Test User")
        Setting.SetValue("Window\Main", "Left", "12")
        ' Setting the same key again overwrites it, and 14 is read back.
        Setting.SetValue("Window\Main", "Left", "14")
        Setting.SetValue("Window", "State", "Max")
        Setting.Save()
        Setting.Load(FileName, "Other")
        ' Another user in the same file sees none of Test User's values and gets the default.
        Assert.Equal("none", Setting.GetValue("Window\Main", "Left", "none"))
        Setting.Load(FileName, "Test User")
        Assert.Equal("14", Setting.GetValue("Window\Main", "Left", "none"))
        Assert.Equal("Max", Setting.GetValue("Window", "State", "none"))
        ' Whitespace is removed before matching. The space in the user name is encoded as _x0020_,
        ' each backslash in the section path opens a nested element, and a key is an element with
        ' a Value attribute.
        Assert.Contains("<Test_x0020_User><Window><Main><LeftValue=""14""/>", String.Concat(File.ReadAllText(FileName).Where(Function(c) Not Char.IsWhiteSpace(c))))
    End Sub

    <Fact>
    Public Sub AFileThatCannotBeReadFailsTheLoad()
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        File.WriteAllText(FileName, "<DOCUMENT><Tester>")
        ' A truncated document makes Load throw an XmlException, or a subtype, instead of starting
        ' empty.
        Assert.ThrowsAny(Of Xml.XmlException)(Sub() Setting.Load(FileName, "Tester"))
    End Sub

    <Fact>
    Public Sub MissingSectionOrKeyGivesTheDefault()
        Setting.Load(FileName, "Tester")
        Setting.SetValue("A\B", "Key", "v")
        ' A missing child section, a missing top section and a missing key each return the
        ' default.
        Assert.Equal(7, Setting.GetValue("A\C", "Key", 7))
        Assert.Equal(7, Setting.GetValue("X", "Key", 7))
        Assert.Equal(7, Setting.GetValue("A\B", "Other", 7))
    End Sub

    <Fact>
    Public Sub DeleteRemovesAKeyOrAWholeSection()
        Setting.Load(FileName, "Tester")
        Setting.SetValue("A\B", "K1", "1")
        Setting.SetValue("A\B", "K2", "2")
        Setting.SetValue("A", "K3", "3")
        Setting.Delete("A\B", "K1")
        ' Deleting from a missing section changes nothing, so K3 in A survives (checked below).
        Setting.Delete("A\Missing", "K3")
        Assert.Equal("-", Setting.GetValue("A\B", "K1", "-"))
        Assert.Equal("2", Setting.GetValue("A\B", "K2", "-"))
        ' Without a key, Delete removes the whole B section, while the parent A keeps its own key.
        Setting.Delete("A\B")
        Assert.Equal("-", Setting.GetValue("A\B", "K2", "-"))
        Assert.Equal("3", Setting.GetValue("A", "K3", "-"))
    End Sub

    <Fact>
    Public Sub TheDefaultFileLiesInLocalApplicationDataUnderTheProgramsName()
        Dim Name = Path.GetFileNameWithoutExtension(Application.ExecutablePath)
        Dim Expected = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), Name, Name & ".cfg")
        ' Deleting first ensures the Exists check proves that this Save wrote the file.
        File.Delete(Expected)
        ' Without arguments, Load uses LocalApplicationData\<exe name>\<exe name>.cfg and
        ' Environment.UserName, and that user name appears in the saved file.
        Setting.Load()
        Setting.SetValue("S", "K", "v")
        Setting.Save()
        Assert.True(File.Exists(Expected), Expected)
        Assert.Contains(Environment.UserName, File.ReadAllText(Expected))
        File.Delete(Expected)
    End Sub
End Class
