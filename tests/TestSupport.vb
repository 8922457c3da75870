Imports PelvaVel.MySqlServer

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestSupport
    ''' <summary>
    ''' Connects to the database stand-in as the program does, from its App.config.
    ''' </summary>
    Public Sub Connect()
        MyConnection.R_CurrentConnection = New MyConnection(Configuration.ConfigurationManager.ConnectionStrings("PelvaVel").ConnectionString, "MySqlConnector")
    End Sub

    Public Function NewFolder() As String
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        Return Folder
    End Function
End Module
