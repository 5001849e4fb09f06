''' <summary>
''' Edits the web service URL and proxy settings held in a cParams object: Load fills the text boxes
''' and checkbox from the stored parameters, Save copies the controls back into that same object and
''' persists it with SaveXml, and Cancel closes without saving. Save relies on the object that Load
''' created.
''' </summary>
Public Class frmConfigConexion

    Private m_pa As cParams
    Dim m_xmllang As Xml.XmlDocument
    Dim m_xmlext As Xml.XmlDocument

    Public changesextensions As String
    Public changeprofile As String

	Private Sub frmConfigConexion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		m_pa = New cParams
		' The instance returned by LoadParam replaces the one just created, and it is what Save
		' later writes back.
		m_pa = m_pa.LoadParam()

        TxtWebService.Text = m_pa.URLWebService
        chkProxy.Checked = m_pa.proxy
        txtIpProxy.Text = m_pa.proxyIP
        txtPuertoProxy.Text = Convert.ToString(m_pa.proxyPort)
        txtDomainProxy.Text = m_pa.proxyDomain
        txtUserProxy.Text = m_pa.proxyUser
        txtPassProxy.Text = m_pa.proxyPass


    End Sub

    Private Sub ButSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSave.Click

        m_pa.URLWebService = TxtWebService.Text
        m_pa.proxy = chkProxy.Checked
        m_pa.proxyIP = txtIpProxy.Text
        ' A blank port keeps the loaded proxyPort. Text such as "80a" shows an error and exits
        ' before SaveXml, so nothing is saved, even though the URL, proxy flag and IP are already
        ' set on m_pa.
        If txtPuertoProxy.Text.Trim.Length > 0 Then
            Dim puerto As Integer
            If Not Int32.TryParse(txtPuertoProxy.Text, puerto) Then
                MessageBox.Show("Puerto incorrecto", "ERROR", MessageBoxButtons.OK)
                Exit Sub
            End If
            m_pa.proxyPort = puerto
        End If

        m_pa.proxyDomain = txtDomainProxy.Text
        m_pa.proxyUser = txtUserProxy.Text
        m_pa.proxyPass = txtPassProxy.Text


		m_pa.SaveXml()

        MessageBox.Show("Debe reiniciar la aplicación para que los cambios surjan efecto", "Atención", MessageBoxButtons.OK)
        Me.Close()

    End Sub

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click

        Me.Close()

    End Sub
End Class
