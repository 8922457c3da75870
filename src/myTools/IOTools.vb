Namespace myTools

    Public Class IOTools
        ''' <summary>
        ''' The program's folder, ending in a separator.
        ''' </summary>
        Public Shared Function AppCurrentDir() As String
            Return AppDomain.CurrentDomain.BaseDirectory
        End Function
    End Class
End Namespace
