Namespace MySqlServer

    ''' <summary>
    ''' Lists the scripts whose output SQLDataBaseUpdate logged.
    ''' </summary>
    Public Class SqlUpdateLog
        Inherits Form

        ''' <summary>
        ''' Filled by CustomShow with one row per logged script: the script name, the error type and
        ''' the result text.
        ''' </summary>
        Private LogList As New ListView
        Private CloseButton As New Button
        Public Sub New()
            Text = "Database update log"
            Size = New Size(800, 400)
            LogList.Dock = DockStyle.Fill
            LogList.View = View.Details
            LogList.FullRowSelect = True
            LogList.Columns.Add("Script", 100)
            LogList.Columns.Add("Type", 100)
            LogList.Columns.Add("Result", 580)
            ' The list is added first, so it is Controls(0); DatabaseUpdateTests finds it by that
            ' index.
            Controls.Add(LogList)
            CloseButton.Text = "Close"
            CloseButton.Dock = DockStyle.Bottom
            ' A modal form closes when this button is clicked, and AcceptButton and CancelButton
            ' let Enter and Esc close it too.
            CloseButton.DialogResult = DialogResult.OK
            Controls.Add(CloseButton)
            AcceptButton = CloseButton
            CancelButton = CloseButton
        End Sub
        ''' <summary>
        ''' Shows each item's ScriptName, ErrorType and Resault, read by late binding, modally.
        ''' </summary>
        Public Shared Sub CustomShow(ByVal Resaults As Collection)
            Dim Log As New SqlUpdateLog
            For Each R As Object In Resaults
                ' CR is dropped and LF becomes a space, so "a" CR LF "b" shows as "a b" on one
                ' row; an item without these members fails at run time.
                Log.LogList.Items.Add(New ListViewItem(New String() {R.ScriptName, R.ErrorType, R.Resault.Replace(vbCr, "").Replace(vbLf, " ")}))
            Next
            ' Blocks until the window closes, so CustomShow returns only after that.
            Log.ShowDialog()
        End Sub
    End Class
End Namespace
