Imports System.Data.Common

Namespace MySqlServer

    ''' <summary>
    ''' A database's connection string and the provider that opens its connections.
    ''' </summary>
    Public Class MyConnection

        ''' <summary>
        ''' The connection that CustomCommand uses, set by the program.
        ''' </summary>
        Public Shared R_CurrentConnection As MyConnection

        ''' <summary>
        ''' Resolved once from the provider name; each OpenConnection call asks this factory for a
        ''' new connection object.
        ''' </summary>
        Private Factory As DbProviderFactory
        ''' <summary>
        ''' Keeps the connection string parsed into keyword entries, so ComputerServer and
        ''' DatabaseName can read single values from it.
        ''' </summary>
        Private Builder As New DbConnectionStringBuilder
        Public Sub New(ByVal ConnectionString As String, Optional ByVal ProviderName As String = "System.Data.SqlClient")
            Factory = DbProviderFactories.GetFactory(ProviderName)
            Builder.ConnectionString = ConnectionString
        End Sub
        Public ReadOnly Property ComputerServer() As String
            Get
                ' Keywords are matched without regard to case, and the getter throws when the
                ' string has no such entry.
                Return Builder("Data Source")
            End Get
        End Property
        Public ReadOnly Property DatabaseName() As String
            Get
                Return Builder("Initial Catalog")
            End Get
        End Property
        ''' <summary>
        ''' Every call opens a separate connection that the caller owns and must dispose;
        ''' CustomCommand disposes its connection in Dispose.
        ''' </summary>
        Public Function OpenConnection() As DbConnection
            Dim Cnn As DbConnection = Factory.CreateConnection()
            Cnn.ConnectionString = Builder.ConnectionString
            Cnn.Open()
            Return Cnn
        End Function
    End Class
End Namespace
