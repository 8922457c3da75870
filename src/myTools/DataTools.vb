Namespace myTools

    Public Class DataTools
        ''' <summary>
        ''' DefaultValue where Value is Nothing or DBNull, else Value.
        ''' </summary>
        Public Shared Function NullFilter(ByVal Value As Object, ByVal DefaultValue As Object) As Object
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DefaultValue
            Return Value
        End Function
    End Class
End Namespace
