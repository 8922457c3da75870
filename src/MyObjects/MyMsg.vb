Namespace MyObjects

    Public Class MyMsg
        ''' <summary>
        ''' Shows a message box. The button, icon and default-button bits of MsgBoxStyle, and the
        ''' values of MsgBoxResult, are those of MessageBox.
        ''' </summary>
        Public Shared Function MyMsgBox(ByVal Prompt As String, ByVal Buttons As MsgBoxStyle, ByVal Title As String, ByVal Owner As IWin32Window) As MsgBoxResult
            Return MessageBox.Show(Owner, Prompt, Title, CType(Buttons And &H7, MessageBoxButtons), _
                                   CType(Buttons And &H70, MessageBoxIcon), CType(Buttons And &H300, MessageBoxDefaultButton))
        End Function

        ''' <summary>
        ''' Shows the exception's message, or its full text when ShowDetails is True. A
        ''' NullException shows nothing.
        ''' </summary>
        Public Shared Sub MyErrorMsgBox(ByVal ex As Exception, ByVal Title As String, ByVal ShowDetails As Boolean)
            If TypeOf ex Is NullException Then Return
            MyMsgBox(IIf(ShowDetails, ex.ToString, ex.Message), MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, Title, Nothing)
        End Sub
    End Class
End Namespace
