''' <summary>
''' Dialog whose OK button records in ShowMore whether the hide checkbox was left unchecked and then
''' closes with OK; Cancel leaves ShowMore unchanged and closes.
''' </summary>
Public Class dlgAlert
    Public ShowMore As Boolean = False
    Private Sub OK_Button_Click(sender As Object, e As System.EventArgs) Handles OK_Button.Click
        ShowMore = Not Me.ChkHide.Checked
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
