Public Class DatabaseSettingTests

    Public Sub New()
        Connect()
    End Sub

    <Fact>
    Public Sub SavesReadsAndDeletesByPattern()
        MySetting.R_CurrentUserID = 7
        MySetting.SqlDeleteSetting("j3.%", MySetting.SettingType.Program)
        MySetting.SqlSaveSetting("J3.Width", "700")
        MySetting.SqlSaveSetting("J3.Width", "800")
        MySetting.SqlSaveSetting("j3.width", "1024", MySetting.SettingType.Program)
        MySetting.SqlSaveSetting("j3.height", "600")
        Assert.Equal("800", MySetting.SqlGetSetting("j3.width"))
        Assert.Equal("1024", MySetting.SqlGetSetting("J3.Width", Nothing, MySetting.SettingType.Program))
        MySetting.SqlDeleteSetting("j3.%")
        Assert.Equal("none", MySetting.SqlGetSetting("j3.width", "none"))
        Assert.Equal("none", MySetting.SqlGetSetting("j3.height", "none"))
        Assert.Equal("1024", MySetting.SqlGetSetting("j3.width", Nothing, MySetting.SettingType.Program))
    End Sub

    <Fact>
    Public Sub OldKeyMovesToTheNewKey()
        MySetting.R_CurrentUserID = 8
        MySetting.SqlDeleteSetting("j4.%")
        MySetting.SqlSaveSetting("j4.old", "blue")
        Assert.Equal("blue", MySetting.SqlGetSetting("j4.new", "none", OldKey:="j4.old"))
        Assert.Equal("gone", MySetting.SqlGetSetting("j4.old", "gone"))
        MySetting.SqlSaveSetting("j4.new", "red")
        Assert.Equal("red", MySetting.SqlGetSetting("j4.new", "none", OldKey:="j4.old"))
        Assert.Equal("none", MySetting.SqlGetSetting("j4.other", "none", OldKey:="j4.missing"))
        Assert.Equal("none", MySetting.SqlGetSetting("j4.other"))
    End Sub

    <Fact>
    Public Sub CopiesMatchingSettingsToAnotherUser()
        For Each Id As Integer In {11, 12}
            MySetting.R_CurrentUserID = Id
            MySetting.SqlDeleteSetting("%j5%")
        Next
        MySetting.SqlSaveSetting("j5.a", "1")
        MySetting.R_CurrentUserID = 11
        MySetting.SqlSaveSetting("j5.a", "2")
        MySetting.SqlSaveSetting("j5.b", "3")
        MySetting.SqlSaveSetting("other.j5", "4")
        MySetting.SqlCopySetting("j5.%", 11, 12)
        MySetting.R_CurrentUserID = 12
        Assert.Equal("2", MySetting.SqlGetSetting("j5.a"))
        Assert.Equal("3", MySetting.SqlGetSetting("j5.b"))
        Assert.Equal("none", MySetting.SqlGetSetting("other.j5", "none"))
    End Sub
End Class
