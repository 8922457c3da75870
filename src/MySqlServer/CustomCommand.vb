Imports System.Data.Common

Namespace MySqlServer

    ''' <summary>
    ''' One stored-procedure call on MyConnection.R_CurrentConnection.
    ''' </summary>
    Public Class CustomCommand
        Implements IDisposable

        Private Cnn As DbConnection
        Private Cmd As DbCommand
        Public Sub New(ByVal ProcedureName As String)
            Cnn = MyConnection.R_CurrentConnection.OpenConnection()
            Cmd = Cnn.CreateCommand()
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = ProcedureName
        End Sub
        ''' <summary>
        ''' Adds input parameters given as name, value, name, value...
        ''' </summary>
        Public Sub Parameters(ByVal ParamArray NameValuePairs() As Object)
            For i As Integer = 0 To NameValuePairs.Length - 2 Step 2
                Parameter(NameValuePairs(i), NameValuePairs(i + 1))
            Next
        End Sub
        Public Sub Parameter(ByVal Name As String, ByVal Value As Object, Optional ByVal Size As Integer = 0, Optional ByVal Direction As ParameterDirection = ParameterDirection.Input)
            Dim P As DbParameter = Cmd.CreateParameter()
            P.ParameterName = Name
            P.Value = IIf(Value Is Nothing, DBNull.Value, Value)
            P.Size = Size
            P.Direction = Direction
            Cmd.Parameters.Add(P)
        End Sub
        ''' <summary>
        ''' A parameter's value after Execute; the provider matches the name without regard to case.
        ''' </summary>
        Public Function Parameter(ByVal Name As String) As Object
            Return Cmd.Parameters(Name).Value
        End Function
        ''' <summary>
        ''' Runs the procedure, inside a transaction when InTransaction is True.
        ''' </summary>
        Public Sub Execute(ByVal InTransaction As Boolean)
            If InTransaction Then Cmd.Transaction = Cnn.BeginTransaction()
            Cmd.ExecuteNonQuery()
            If InTransaction Then Cmd.Transaction.Commit()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Cmd.Dispose()
            Cnn.Dispose()
        End Sub
    End Class
End Namespace
