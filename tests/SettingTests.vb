''' <summary>
''' Checks how MySetting keeps user and program settings apart in the registry and in a local
''' settings file, and how it turns a rectangle into text and back. The registry and file facts set
''' the shared MySetting.R_CurrentUserID. The file facts also point R_AppCurrentDir at a fresh
''' folder from NewFolder, so no fact sees another's file.
''' </summary>
Public Class SettingTests

    <Fact>
    Public Sub RegistryKeepsUserAndProgramValuesApart()
        MySetting.R_CurrentUserID = 5
        MySetting.RegSaveSetting("Width", "800")
        MySetting.RegSaveSetting("Width", "1024", MySetting.SettingType.Program)
        Assert.Equal("800", MySetting.RegGetSetting("Width"))
        Assert.Equal("1024", MySetting.RegGetSetting("Width", Nothing, MySetting.SettingType.Program))
        MySetting.RegDeleteSetting("Width")
        Assert.Equal("none", MySetting.RegGetSetting("Width", "none"))
        ' Deleting the user value leaves the program value of the same name in place.
        Assert.Equal("1024", MySetting.RegGetSetting("Width", Nothing, MySetting.SettingType.Program))
    End Sub

    <Fact>
    Public Sub FileSettingIsReplacedReadAndDeleted()
        MySetting.R_AppCurrentDir = NewFolder()
        MySetting.R_CurrentUserID = 5
        Assert.Equal("none", MySetting.FileGetSetting("Color", "none"))
        MySetting.FileSaveSetting("Color", "red")
        MySetting.FileSaveSetting("COLOR", "blue")
        MySetting.FileSaveSetting("Color", "green", MySetting.SettingType.Program)
        Assert.Equal({"5*/color/*blue", "0*/color/*green"}, MySetting.GetAllLocalSettingLines())
        Assert.Equal("blue", MySetting.FileGetSetting("Color"))
        MySetting.FileDeleteSetting("Color")
        Assert.Equal("none", MySetting.FileGetSetting("Color", "none"))
        Assert.Equal("green", MySetting.FileGetSetting("Color", Nothing, MySetting.SettingType.Program))
    End Sub

    <Fact>
    Public Sub FileDeleteRemovesOnlyTheFirstMatchingLine()
        MySetting.R_AppCurrentDir = NewFolder()
        MySetting.R_CurrentUserID = 5
        MySetting.SaveAllLocalSettingLines({"5*/a/*1", "5*/b/*2", "5*/a/*3"})
        ' "A" matches the lower-case "a" lines, but only the first of the two is removed.
        MySetting.FileDeleteSetting("A")
        Assert.Equal({"5*/b/*2", "5*/a/*3"}, MySetting.GetAllLocalSettingLines())
    End Sub

    <Fact>
    Public Sub BoundsRoundTrip()
        Dim Bounds As New Rectangle(10, 20, 800, 600)
        Assert.Equal("10;20;800;600", MySetting.ConvertBoundToSrting(Bounds))
        Assert.Equal(Bounds, MySetting.ConvertSrtingToBound("10;20;800;600"))
        ' With only three parts, reading the fourth throws.
        Assert.Throws(Of IndexOutOfRangeException)(Function() MySetting.ConvertSrtingToBound("10;20;800"))
    End Sub
End Class
