Namespace MyObjects

    ''' <summary>
    ''' An error whose message is for the user.
    ''' </summary>
    Public Class CustomException
        Inherits Exception
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class
End Namespace
