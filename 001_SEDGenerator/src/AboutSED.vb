''' <summary>
''' About box that, on load, chooses its product name and which labels show from the eci_mode flag
''' of the parameters returned by cParams.LoadParam, then builds its window caption from that
''' product name.
''' </summary>
Public NotInheritable Class AboutSED

    Private Sub AboutSED_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim myParams As New cParams
        myParams = myParams.LoadParam

        If myParams.eci_mode = True Then
            Me.LabelProductName.Text = "Carga de Datos para Almacenes Delta"
        Else
            Me.LabelProductName.Text = "Servicio Entrada de Datos"
        End If
        Me.LabelCopyright.Visible = Not myParams.eci_mode
        Me.LabelCompanyName.Visible = Not myParams.eci_mode
        Me.TextBoxDescription.Visible = Not myParams.eci_mode
        Me.Text = "Acerca de " & Me.LabelProductName.Text
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
