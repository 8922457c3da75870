' Brings a database up to date by running every numerically named .sql file in a script folder
' through the sqlcmd tool, in numeric order. Update collects the scripts and runs each one with
' RunSql, which writes sqlcmd output to a file and reads it back. CheckCustomResault then reacts
' to "ERROR:" markers the script printed itself, and CheckResault sorts any other output into an
' error or a warning. Non-empty results are gathered as ScriptRunningResault objects and shown in
' a log after a summary message. Any exception stops the run at that script and makes Update
' return False.
Imports PelvaVel.MyObjects
Imports PelvaVel.myTools

Namespace MySqlServer

    Public Class SQLDataBaseUpdate

        Private CurCnn As MyConnection
        Private ScrPath As String
        Public Sub New(ByVal CrCnn As MyConnection, ByVal ScriptPath As String)
            CurCnn = CrCnn
            ScrPath = ScriptPath
            If Not ScrPath.EndsWith("\") Then ScrPath &= "\"
        End Sub
        Public Function Update() As Boolean
            Try
                Dim AllResaults As New Collection

                Dim AllFiles As String() = System.IO.Directory.GetFiles(ScrPath, "*.sql")
                ' There is one slot per .sql file. A slot is left at 0 when its file name is not a
                ' positive number, and 0 sorts first and is skipped by ScriptNumber > 0.
                Dim ScriptNumbers(AllFiles.GetUpperBound(0)) As Int16
                Dim FileCount As Int16 = 0
                For Each F As String In AllFiles
                    If Val(System.IO.Path.GetFileNameWithoutExtension(F)) > 0 Then
                        ScriptNumbers(FileCount) = CShort(Val(System.IO.Path.GetFileNameWithoutExtension(F)))
                    End If
                    FileCount += 1
                Next
                ' Sorting numbers rather than names gives numeric order, e.g. files 3, 10 and
                ' readme produce {0, 3, 10}, so 3.sql runs before 10.sql and readme is skipped.
                Array.Sort(ScriptNumbers)
                ' With no .sql files the array is empty, so Update returns True without showing a
                ' message.
                If ScriptNumbers.Length = 0 Then Return True
                Dim Count As Integer = 0
                For Each ScriptNumber As Integer In ScriptNumbers
                    If ScriptNumber > 0 Then
                        ' The file name is rebuilt from the number, so the script read is
                        ' "<number>.sql" in ScrPath.
                        Dim FileScript As String = ScriptNumber.ToString & ".sql"
                        Dim ScriptResault As String = RunSql(ScrPath, FileScript)
                        ' Runs before classification because it may throw to abort the whole
                        ' update, or clear the result to hide an accepted warning.
                        CheckCustomResault(ScriptResault)
                        Count += 1
                        ' An empty result or one starting with "script ignored" counts as run but
                        ' is not logged.
                        If ScriptResault <> "" And Not ScriptResault.ToLower.StartsWith("script ignored") Then
                            Dim CurResault As ScriptRunningResault = New ScriptRunningResault(FileScript, ScriptResault)
                            CheckResault(CurResault)
                            AllResaults.Add(CurResault)
                        End If
                    End If
                Next
                If AllResaults.Count > 0 Then
                    MyMsg.MyMsgBox(String.Format(My.Resources.MsgUploadSuccessforScriptsButSomeErrors, Count.ToString), MsgBoxStyle.OkOnly, "", Nothing)
                    SqlUpdateLog.CustomShow(AllResaults)
                Else
                    MyMsg.MyMsgBox(String.Format(My.Resources.MsgUploadSuccessforScripts, Count.ToString), MsgBoxStyle.OkOnly, "", Nothing)
                End If
                Return True
            Catch ex As Exception
                MyMsg.MyErrorMsgBox(ex, "", False)
                Return False
            End Try
        End Function

        Private Function RunSql(ByVal Path As String, ByVal FileScript As String) As String


            Dim PrmStr As String
            Dim CurDirect As String = System.IO.Directory.GetCurrentDirectory
            If Not CurDirect.EndsWith("\") Then CurDirect &= "\"
            Dim ResFile As String = CurDirect & "\resault"

            ' Quotes are stripped from the server and database names so they cannot break the
            ' quoted arguments; -o sends the output to ResFile, where it is read back below.
            PrmStr = "-t15  -l15   -o """ & ResFile & """ -S """ & CurCnn.ComputerServer.Replace("""", "") & """ -i """ & Path & FileScript & """ -d """ & CurCnn.DatabaseName.Replace("""", "") & """ -t 600"

            Dim P As Process
            Dim PSI As New ProcessStartInfo("sqlcmd.exe")
            PSI.Arguments = PrmStr
            PSI.UseShellExecute = True
            PSI.WindowStyle = ProcessWindowStyle.Hidden
            P = Process.Start(PSI)
            ' Blocks until sqlcmd exits so that the output file is complete before it is read.
            Do While Not P.HasExited

            Loop
            P.Dispose()
            ' The file is read with the system default encoding and trimmed, so output that is
            ' only whitespace becomes "" and is treated as success.
            Return IO.File.ReadAllText(ResFile, System.Text.Encoding.Default).Trim
        End Function

        Private Sub CheckResault(ByVal R As ScriptRunningResault)

            ' The specific message patterns are tested before the generic "msg/level/state" test;
            ' otherwise they would all be classed as warnings. The first three patterns set
            ' nothing, so ErrorType stays Nothing for them.
            If R.Resault.ToLower.Contains("msg 2705, level 16, state") Then

            ElseIf R.Resault.ToLower.Contains("msg 2714, level 16, state") Then

            ElseIf R.Resault.ToLower.Contains("msg 2627, level 14, state") Then

            ElseIf R.Resault.ToLower.Contains("msg 17142, level 14, state") Then
                R.ErrorType = ScriptRunningResault.ErrorValue

            ElseIf R.Resault.ToLower.Contains("msg 4060, level 11, state") Then
                R.ErrorType = ScriptRunningResault.ErrorValue


            ElseIf R.Resault.ToLower.Contains("msg 18456, level 14, state") Then
                R.ErrorType = ScriptRunningResault.ErrorValue

            ElseIf R.Resault.ToLower.Contains("hresult 0xffffffff, level 16, state") Then
                R.ErrorType = ScriptRunningResault.ErrorValue

            ElseIf R.Resault.ToLower.Contains("hresult 0x274d, level 16, state") Then
                R.ErrorType = ScriptRunningResault.ErrorValue

            ElseIf R.Resault.ToLower.Contains("timeout expired") Then
                R.ErrorType = ScriptRunningResault.ErrorValue

            ElseIf R.Resault.ToLower.Contains("msg ") And R.Resault.ToLower.Contains(", level ") And R.Resault.ToLower.Contains(", state ") Then
                R.ErrorType = ScriptRunningResault.WarningValue
            ElseIf R.Resault.ToLower.StartsWith("sqlcmd:") Then
                R.ErrorType = ScriptRunningResault.ErrorValue

            End If
        End Sub

        ''' <summary>
        ''' ByRef lets Update see the result with its marker removed. For example, "ERROR:WARNING
        ''' Old data" asks the user " Old data", and answering Yes clears the result so the script
        ''' is not logged.
        ''' </summary>
        Private Sub CheckCustomResault(ByRef Res As String)
            If Res.StartsWith("ERROR:") Then
                Res = Res.Remove(0, "ERROR:".Length)
                ' A critical marker aborts the update with the remaining text as the exception
                ' message.
                If Res.StartsWith("CRITICAL") Then
                    Res = Res.Remove(0, "CRITICAL".Length)
                    Throw New CustomException(Res)
                ElseIf Res.StartsWith("WARNING") Then
                    Res = Res.Remove(0, "WARNING".Length)
                    If MyMsg.MyMsgBox(Res, MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, "", Nothing) = MsgBoxResult.No Then
                        ' Answering No stops the whole update through Update's Catch, so later
                        ' scripts do not run.
                        Throw New NullException
                    Else
                        Res = ""
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Holds one script's file name and trimmed output. ErrorType is set only by CheckResault,
        ''' to WarningValue, ErrorValue or nothing.
        ''' </summary>
        Private Class ScriptRunningResault
            Private _Resault As String
            Private _ScriptName As String
            Private _ErrorType As String
            Public Const WarningValue As String = "WARNING"
            Public Const ErrorValue As String = "ERROR"
            Public ReadOnly Property ScriptName() As String
                Get
                    Return _ScriptName
                End Get
            End Property
            Public ReadOnly Property Resault() As String
                Get
                    Return _Resault
                End Get
            End Property
            Public Property ErrorType() As String
                Get
                    Return _ErrorType
                End Get
                Set(ByVal value As String)
                    _ErrorType = value
                End Set
            End Property
            Public Sub New(ByVal ScriptName As String, ByVal Resault As String)
                _ScriptName = ScriptName
                _Resault = Resault

            End Sub
        End Class

    End Class
End Namespace
