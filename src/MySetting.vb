' Stores and reads named settings in three backends: the HKEY_CURRENT_USER registry, a local text
' file, and SQL Server stored procedures run through CustomCommand. Every key is scoped by a user
' id that UIDSetting picks from the SettingType: the current user's id or 0 for program-wide
' settings. The file backend reads and rewrites the whole file on each call, with one line per
' setting. SqlGetSetting can move a value from an old key to a new one. The rectangle helpers turn
' window bounds into strings so they can be stored by any backend.
Imports PelvaVel.MyObjects
Imports PelvaVel.myTools
Imports PelvaVel.MySqlServer

Public Class MySetting

    Public Enum SettingType
        User
        Program
    End Enum

    Private Const RegStr As String = "Software\fabrikam\"

    Public Const ProgramStr As String = "Program."
    Public Const InterfaceStr As String = "Interface."
    Public Const StyleStr As String = "Style."

    ''' <summary>
    ''' Must be set before any User-type call; until then User settings are keyed under 0, the same
    ''' id Program settings use.
    ''' </summary>
    Public Shared R_CurrentUserID As Integer
    Private Shared _AppCurrentDir As String = IOTools.AppCurrentDir()
    ''' <summary>
    ''' Adds a trailing backslash so that LocalFilePath can simply concatenate, e.g. "C:\App"
    ''' becomes "C:\App\LocalSetting.inf".
    ''' </summary>
    Public Shared WriteOnly Property R_AppCurrentDir() As String
        Set(ByVal value As String)
            _AppCurrentDir = value
            If Not _AppCurrentDir.EndsWith("\") Then
                _AppCurrentDir &= "\"
            End If
        End Set
    End Property
    Private Const _LocalFile As String = "LocalSetting.inf"

    ''' <summary>
    ''' Program settings share id 0, so every user sees the same value; User settings are kept apart
    ''' per R_CurrentUserID.
    ''' </summary>
    Private Shared Function UIDSetting(ByVal Type As SettingType) As Integer
        Return IIf(Type = SettingType.User, R_CurrentUserID, 0)
    End Function
    Private Shared Function LocalFilePath() As String
        Return _AppCurrentDir & _LocalFile
    End Function

#Region "Save Settings"
    Public Shared Sub RegSaveSetting(ByVal Key As String, ByVal Value As String, Optional ByVal Type As SettingType = SettingType.User)
        ' The value name is built as RegStr, then the user id, a dot and Key, e.g. id 7 and key
        ' "Width" give a name ending in "7.Width".
        My.Computer.Registry.CurrentUser.SetValue(RegStr + UIDSetting(Type).ToString() & "." & Key, Value)
    End Sub
    Public Shared Sub FileSaveSetting(ByVal Key As String, ByVal Value As String, Optional ByVal Type As SettingType = SettingType.User)
        Key = UIDSetting(Type).ToString & "*/" & Key & "/*"
        Key = Key.ToLower
        Dim AllLines As String() = GetAllLocalSettingLines()
        ' Only the first line whose prefix matches is replaced, and the file is written at once; a
        ' later duplicate line would be left untouched.
        For i As Integer = 0 To AllLines.Length - 1
            If AllLines(i).ToLower.StartsWith(Key) Then
                AllLines(i) = Key & Value
                SaveAllLocalSettingLines(AllLines)
                Return
            End If
        Next

        ' No line matched, so the setting is appended as a new last line.
        Array.Resize(AllLines, AllLines.Length + 1)
        AllLines(AllLines.Length - 1) = Key & Value
        SaveAllLocalSettingLines(AllLines)
    End Sub
    Public Overloads Shared Sub SqlSaveSetting(ByVal Key As String, ByVal Value As String, Optional ByVal Type As SettingType = SettingType.User)
        Dim Command As New CustomCommand("stpcreatedatabasesetting")
        With Command
            ' The key is lowercased so that SqlGetSetting, which also lowercases, finds it
            ' whatever case the caller used.
            .Parameters("keyname", LCase(Key), _
                        "keyvalue", Value, _
                        "userid", UIDSetting(Type))
            .Execute(True)
            .Dispose()
        End With
    End Sub

    Public Shared Sub SaveAllLocalSettingLines(ByVal AllLines As String())
        IO.File.WriteAllLines(LocalFilePath, AllLines)
    End Sub
    ''' <summary>
    ''' A missing file reads as no settings, so the first save creates it.
    ''' </summary>
    Public Shared Function GetAllLocalSettingLines() As String()
        Dim FilePath As String = LocalFilePath()
        If IO.File.Exists(FilePath) Then
            Return IO.File.ReadAllLines(FilePath)
        End If
        Return New String() {}
    End Function
#End Region
#Region "Delete Setting"
    Public Overloads Shared Sub SqlDeleteSetting(ByVal KeyPattern As String, Optional ByVal Type As SettingType = SettingType.User)
        Dim CCmd As New MySqlServer.CustomCommand("[STPDeleteDataBaseSetting]")
        With CCmd
            ' The pattern is passed as given, not lowercased, unlike the save and get keys.
            .Parameters("@Pattern", KeyPattern, _
                                "@UserId", UIDSetting(Type))
            .Execute(False)
            .Dispose()
        End With
    End Sub
    Public Shared Sub FileDeleteSetting(ByVal KeyPattern As String, Optional ByVal Type As SettingType = SettingType.User)
        ' KeyPattern is matched here as a literal key prefix, the same way FileSaveSetting builds
        ' it.
        Dim Key As String = UIDSetting(Type).ToString & "*/" & KeyPattern & "/*"
        Key = Key.ToLower
        Dim AllLines As String() = GetAllLocalSettingLines()
        Dim Del As Integer = -1
        For i As Integer = 0 To AllLines.Length - 1
            If AllLines(i).ToLower.StartsWith(Key) Then
                Del = i
                Exit For
            End If
        Next
        If Del = -1 Then
            Exit Sub
        Else
            Dim NewLines(AllLines.Length - 2) As String
            Array.Copy(AllLines, 0, NewLines, 0, Del)
            Array.Copy(AllLines, Del + 1, NewLines, Del, AllLines.Length - Del - 1)
            SaveAllLocalSettingLines(NewLines)
            Return
        End If

    End Sub
    Public Shared Sub RegDeleteSetting(ByVal KeyPattern As String, Optional ByVal Type As SettingType = SettingType.User)
        My.Computer.Registry.CurrentUser.DeleteValue(RegStr + UIDSetting(Type).ToString & "." & KeyPattern)
    End Sub

#End Region
#Region "Get Setting"

    Public Shared Function FileGetSetting(ByVal Key As String, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal Type As SettingType = SettingType.User, Optional ByVal OldKey As String = Nothing) As Object
        Key = UIDSetting(Type).ToString & "*/" & Key & "/*"
        Key = Key.ToLower
        Dim AllLines As String() = GetAllLocalSettingLines()
        For i As Integer = 0 To AllLines.Length - 1
            If AllLines(i).ToLower.StartsWith(Key) Then
                Return AllLines(i).Remove(0, Key.Length)
            End If
        Next
        Return DefaultValue
    End Function
    Public Shared Function RegGetSetting(ByVal Key As String, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal Type As SettingType = SettingType.User, Optional ByVal OldKey As String = Nothing) As Object
        Return My.Computer.Registry.CurrentUser.GetValue(RegStr + UIDSetting(Type).ToString & "." & Key, DefaultValue)
    End Function
    Public Overloads Shared Function SqlGetSetting(ByVal Key As String, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal Type As SettingType = SettingType.User, Optional ByVal OldKey As String = Nothing) As Object
        Dim V As Object
        ' A non-Nothing OldKey turns the read into a migration via SqlCheckNewSetting instead of a
        ' direct lookup.
        If OldKey IsNot Nothing Then ' for any changes in some settings
            Return SqlCheckNewSetting(OldKey, Key, Type, DefaultValue)
        End If
        Dim Command As New CustomCommand("stpGetdatabasesetting")
        With Command
            .Parameters("keyname", LCase(Key), _
                        "userid", UIDSetting(Type))
            ' The value comes back through an output parameter sized to 4000 characters.
            .Parameter("Keyvalue", "", 4000, ParameterDirection.Output)
            .Execute(False)
            V = DataTools.NullFilter(.Parameter("keyvalue"), DefaultValue)
            .Dispose()
        End With
        Return V
    End Function

    Private Shared Function SqlCheckNewSetting(ByVal OldSetting As String, ByVal NewSetting As String, ByVal Type As SettingType, ByVal DefaultVal As Object) As Object
        ' These inner calls pass no OldKey, so they do plain lookups and cannot recurse into
        ' another migration.
        Dim V As String = SqlGetSetting(NewSetting, Nothing, Type)
        If V Is Nothing Then
            ' If the new key is absent, the old key's value (or DefaultVal) is copied to the new
            ' key and the old key is deleted. Later reads then hit the new key directly.
            V = SqlGetSetting(OldSetting, DefaultVal, Type)
            SqlSaveSetting(NewSetting, V, Type)
            SqlDeleteSetting(OldSetting, Type)
        End If
        Return V
    End Function

    Public Shared Sub SqlCopySetting(ByVal KeyPattern As String, ByVal FromUserId As Integer, ByVal ToUserId As Integer)
        Dim CCmd As New MySqlServer.CustomCommand("[STPCopyDataBaseSettingGroup]")
        With CCmd
            .Parameters("@Pattern", KeyPattern, _
                        "@FromUserId", FromUserId, _
                        "@ToUserId", ToUserId)
            .Execute(False)
            .Dispose()
        End With
    End Sub
#End Region
#Region "Rectangle Setting"
    Public Shared Function ConvertBoundToSrting(ByVal B As Rectangle) As String
        ' Stored as "X;Y;Width;Height", e.g. a Rectangle at 10,20 sized 300×200 gives
        ' "10;20;300;200".
        Return B.X & ";" & B.Y & ";" & B.Width & ";" & B.Height
    End Function
    Public Shared Function ConvertSrtingToBound(ByVal S As String) As Rectangle
        ' Input with fewer than four parts throws on indexing, and a non-numeric part throws in
        ' CInt.
        Dim SS() As String = S.Split(";"c)
        Return New Rectangle(CInt(SS(0)), CInt(SS(1)), CInt(SS(2)), CInt(SS(3)))
    End Function
#End Region
   
End Class
