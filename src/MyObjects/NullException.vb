Namespace MyObjects

    ''' <summary>
    ''' Stops an operation with no message: the user has already chosen to stop.
    ''' </summary>
    Public Class NullException
        Inherits Exception
    End Class
End Namespace
