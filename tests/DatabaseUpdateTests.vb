Imports PelvaVel.MySqlServer

Public Class DatabaseUpdateTests
    ''' <summary>
    ''' Counts the open forms other than the update log that the timer finds.
    ''' </summary>
    Private Boxes As Integer
    ''' <summary>
    ''' Each row of the update log, stored as "script|type|result".
    ''' </summary>
    Private Logged As New List(Of String)

    Public Sub New()
        Connect()
        ' Clears the Program settings the scripts write, so each test starts with them absent.
        MySetting.SqlDeleteSetting("update.%", MySetting.SettingType.Program)
    End Sub

    ''' <summary>
    ''' Runs the update on a folder of the given scripts, answering each message box with Answer
    ''' and closing the update log after reading its rows.
    ''' </summary>
    Private Function RunUpdate(ByVal Answer As DialogResult, ByVal ParamArray NamesAndScripts() As String) As Boolean
        ' Takes the arguments as name/content pairs; a trailing unpaired name is ignored.
        Dim Folder As String = NewFolder()
        For i As Integer = 0 To NamesAndScripts.Length - 2 Step 2
            IO.File.WriteAllText(IO.Path.Combine(Folder, NamesAndScripts(i)), NamesAndScripts(i + 1))
        Next
        ' Tick means this is the Windows Forms timer, which still fires while a modal dialog runs
        ' its message loop, so it can answer dialogs that Update opens.
        Dim Closer As New Timer With {.Interval = 200}
        AddHandler Closer.Tick, Sub()
                                    ' The list is copied first, because closing a form changes
                                    ' OpenForms while the loop runs.
                                    For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If TypeOf F Is SqlUpdateLog Then
                                            For Each Item As ListViewItem In CType(F.Controls(0), ListView).Items
                                                Logged.Add(Item.SubItems(0).Text & "|" & Item.SubItems(1).Text & "|" & Item.SubItems(2).Text)
                                            Next
                                        Else
                                            Boxes += 1
                                        End If
                                        ' Setting DialogResult closes the modal form and makes
                                        ' ShowDialog return Answer.
                                        F.DialogResult = Answer
                                    Next
                                End Sub
        Closer.Start()
        Try
            Return New SQLDataBaseUpdate(MyConnection.R_CurrentConnection, Folder).Update()
        Finally
            ' Runs even when Update throws, so no tick reaches a later test.
            Closer.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub RunsNumberedScriptsInNumericOrder()
        Assert.True(RunUpdate(DialogResult.OK,
                              "10.sql", "UPDATE DataBaseSetting SET SettingValue = SettingValue || ',10' WHERE SettingKey = 'update.order';",
                              "2.sql", "CALL stpcreatedatabasesetting('update.order', '2', 0);",
                              "notes.sql", "CALL stpcreatedatabasesetting('update.order', 'notes', 0);"))
        ' "2,10" needs 2.sql to create the key before 10.sql appends to it, so the scripts run in
        ' numeric order, not in text order where "10.sql" comes first.
        Assert.Equal("2,10", MySetting.SqlGetSetting("update.order", Nothing, MySetting.SettingType.Program))
        Assert.Equal(1, Boxes)
        Assert.Empty(Logged)
    End Sub

    <Fact>
    Public Sub CriticalOutputStopsTheUpdate()
        ' Output starting with 'ERROR:CRITICAL' makes Update return False before 2.sql runs, so
        ' update.ran stays unset and one box is counted.
        Assert.False(RunUpdate(DialogResult.OK,
                               "1.sql", "SELECT 'ERROR:CRITICALThe database is too old.';",
                               "2.sql", "CALL stpcreatedatabasesetting('update.ran', '2', 0);"))
        Assert.Null(MySetting.SqlGetSetting("update.ran", Nothing, MySetting.SettingType.Program))
        Assert.Equal(1, Boxes)
    End Sub

    <Theory>
    <InlineData(DialogResult.No, False, Nothing, 1)>
    <InlineData(DialogResult.Yes, True, "2", 2)>
    Public Sub WarningOutputAsksWhetherToGoOn(ByVal Answer As DialogResult, ByVal Result As Boolean, ByVal Ran As String, ByVal BoxCount As Integer)
        ' With No, Update returns False and 2.sql is skipped after one box. With Yes, it returns
        ' True, 2.sql sets "2" and two boxes are counted.
        Assert.Equal(Result, RunUpdate(Answer,
                                       "1.sql", "SELECT 'ERROR:WARNINGGo on?';",
                                       "2.sql", "CALL stpcreatedatabasesetting('update.ran', '2', 0);"))
        Assert.Equal(Ran, MySetting.SqlGetSetting("update.ran", Nothing, MySetting.SettingType.Program))
        Assert.Equal(BoxCount, Boxes)
        Assert.Empty(Logged)
    End Sub

    <Fact>
    Public Sub ErrorOutputIsClassifiedInTheLog()
        ' Database errors do not stop the update. The missing-table insert is logged as WARNING
        ' and the existing-table create with an empty type, while 3.sql and 4.sql add no rows.
        Assert.True(RunUpdate(DialogResult.OK,
                              "1.sql", "INSERT INTO NoSuchTable VALUES (1);",
                              "2.sql", "CREATE TABLE DataBaseSetting (Id INT);",
                              "3.sql", "CALL stpcreatedatabasesetting('update.ran', '3', 0);",
                              "4.sql", "SELECT 'Script ignored: already done';"))
        Assert.Equal(2, Logged.Count)
        Assert.StartsWith("1.sql|WARNING|Msg 1146, Level 16", Logged(0))
        Assert.StartsWith("2.sql||Msg 2714, Level 16", Logged(1))
        Assert.Equal(1, Boxes)
    End Sub
End Class
