''' <summary>
''' Checks the database store through MySetting. Keys match without regard to case, and a second
''' save replaces the value, so "Window.Width" saved as 700 and then 800 reads back as "800". User
''' and Program settings share a key without touching each other, and a delete with no type removes
''' only user rows. Delete patterns use % as a wildcard. A read with OldKey returns the old key's
''' value and removes the old key, but once the new key exists its value wins. Copy overwrites the
''' target user's matching keys and skips keys outside the pattern. Each test clears its keys first
''' and uses its own user ID.
''' </summary>
Public Class DatabaseSettingTests

    Public Sub New()
        Connect()
    End Sub

    <Fact>
    Public Sub SavesReadsAndDeletesByPattern()
        MySetting.R_CurrentUserID = 7
        MySetting.SqlDeleteSetting("window.%", MySetting.SettingType.Program)
        MySetting.SqlSaveSetting("Window.Width", "700")
        MySetting.SqlSaveSetting("Window.Width", "800")
        MySetting.SqlSaveSetting("window.width", "1024", MySetting.SettingType.Program)
        MySetting.SqlSaveSetting("window.height", "600")
        Assert.Equal("800", MySetting.SqlGetSetting("window.width"))
        Assert.Equal("1024", MySetting.SqlGetSetting("Window.Width", Nothing, MySetting.SettingType.Program))
        MySetting.SqlDeleteSetting("window.%")
        Assert.Equal("none", MySetting.SqlGetSetting("window.width", "none"))
        Assert.Equal("none", MySetting.SqlGetSetting("window.height", "none"))
        Assert.Equal("1024", MySetting.SqlGetSetting("window.width", Nothing, MySetting.SettingType.Program))
    End Sub

    <Fact>
    Public Sub OldKeyMovesToTheNewKey()
        MySetting.R_CurrentUserID = 8
        MySetting.SqlDeleteSetting("renamed.%")
        MySetting.SqlSaveSetting("renamed.old", "blue")
        Assert.Equal("blue", MySetting.SqlGetSetting("renamed.new", "none", OldKey:="renamed.old"))
        Assert.Equal("gone", MySetting.SqlGetSetting("renamed.old", "gone"))
        MySetting.SqlSaveSetting("renamed.new", "red")
        Assert.Equal("red", MySetting.SqlGetSetting("renamed.new", "none", OldKey:="renamed.old"))
        Assert.Equal("none", MySetting.SqlGetSetting("renamed.other", "none", OldKey:="renamed.missing"))
        Assert.Equal("none", MySetting.SqlGetSetting("renamed.other"))
    End Sub

    <Fact>
    Public Sub CopiesMatchingSettingsToAnotherUser()
        For Each Id As Integer In {11, 12}
            MySetting.R_CurrentUserID = Id
            MySetting.SqlDeleteSetting("%toolbar%")
        Next
        MySetting.SqlSaveSetting("toolbar.a", "1")
        MySetting.R_CurrentUserID = 11
        MySetting.SqlSaveSetting("toolbar.a", "2")
        MySetting.SqlSaveSetting("toolbar.b", "3")
        MySetting.SqlSaveSetting("other.toolbar", "4")
        MySetting.SqlCopySetting("toolbar.%", 11, 12)
        MySetting.R_CurrentUserID = 12
        Assert.Equal("2", MySetting.SqlGetSetting("toolbar.a"))
        Assert.Equal("3", MySetting.SqlGetSetting("toolbar.b"))
        Assert.Equal("none", MySetting.SqlGetSetting("other.toolbar", "none"))
    End Sub
End Class
