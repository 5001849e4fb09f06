''' <summary>
''' Shows a list of message strings as the lines of a text box, with one button that closes the form
''' and another that copies the text to the clipboard. A resize handler keeps the text box filling
''' the form above the buttons.
''' </summary>
Public Class frmMessages

    Private m_errlist As New ArrayList
    Private Sub frmMessages_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ToArray with GetType(String) needs every element of the list to be a String. Any other
        ' element type raises an InvalidCastException.
        TxtRes.Lines = m_errlist.ToArray(GetType(String))
    End Sub
    Public Sub New(ByVal pArr As ArrayList)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_errlist = pArr


    End Sub

    Private Sub frmMessages_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Leaves a 10-pixel gap above the button row. Both buttons sit at the bottom right, with
        ' ButPorta placed directly to the left of ButCancel.
        TxtRes.Height = Me.ClientRectangle.Height - ButCancel.Height - 10
        TxtRes.Width = Me.ClientRectangle.Width
        ButCancel.Top = Me.ClientSize.Height - ButCancel.Height
        ButCancel.Left = Me.ClientSize.Width - ButCancel.Width
        ButPorta.Top = Me.ClientSize.Height - ButPorta.Height
        ButPorta.Left = ButCancel.Left - ButPorta.Width
    End Sub

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        Me.Close()
    End Sub

    Private Sub ButPorta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButPorta.Click
        ' When the text box is empty, the copy is skipped.
        If TxtRes.Text.Length > 0 Then Clipboard.SetText(TxtRes.Text)
    End Sub
End Class
