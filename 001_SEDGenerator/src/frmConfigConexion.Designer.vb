<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigConexion
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigConexion))
        Me.ButSave = New System.Windows.Forms.Button
        Me.ButCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.TxtWebService = New System.Windows.Forms.TextBox
        Me.GroupBoxProxy = New System.Windows.Forms.GroupBox
        Me.chkProxy = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtIpProxy = New System.Windows.Forms.TextBox
        Me.txtPassProxy = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtUserProxy = New System.Windows.Forms.TextBox
        Me.txtDomainProxy = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtPuertoProxy = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBoxProxy.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButSave
        '
        Me.ButSave.Location = New System.Drawing.Point(298, 137)
        Me.ButSave.Name = "ButSave"
        Me.ButSave.Size = New System.Drawing.Size(75, 23)
        Me.ButSave.TabIndex = 8
        Me.ButSave.Text = "Aplicar"
        Me.ButSave.UseVisualStyleBackColor = True
        '
        'ButCancel
        '
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButCancel.Location = New System.Drawing.Point(379, 137)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.TabIndex = 9
        Me.ButCancel.Text = "Cancelar"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "URL Web Service"
        Me.Label1.Visible = False
        '
        'TxtWebService
        '
        Me.TxtWebService.Location = New System.Drawing.Point(113, 5)
        Me.TxtWebService.Name = "TxtWebService"
        Me.TxtWebService.Size = New System.Drawing.Size(341, 20)
        Me.TxtWebService.TabIndex = 1
        Me.TxtWebService.Visible = False
        '
        'GroupBoxProxy
        '
        Me.GroupBoxProxy.Controls.Add(Me.Label6)
        Me.GroupBoxProxy.Controls.Add(Me.txtPuertoProxy)
        Me.GroupBoxProxy.Controls.Add(Me.chkProxy)
        Me.GroupBoxProxy.Controls.Add(Me.Label4)
        Me.GroupBoxProxy.Controls.Add(Me.txtIpProxy)
        Me.GroupBoxProxy.Controls.Add(Me.txtPassProxy)
        Me.GroupBoxProxy.Controls.Add(Me.Label2)
        Me.GroupBoxProxy.Controls.Add(Me.Label3)
        Me.GroupBoxProxy.Controls.Add(Me.txtUserProxy)
        Me.GroupBoxProxy.Controls.Add(Me.txtDomainProxy)
        Me.GroupBoxProxy.Controls.Add(Me.Label5)
        Me.GroupBoxProxy.Location = New System.Drawing.Point(16, 31)
        Me.GroupBoxProxy.Name = "GroupBoxProxy"
        Me.GroupBoxProxy.Size = New System.Drawing.Size(438, 100)
        Me.GroupBoxProxy.TabIndex = 4
        Me.GroupBoxProxy.TabStop = False
        Me.GroupBoxProxy.Text = "Datos proxy"
        '
        'chkProxy
        '
        Me.chkProxy.AutoSize = True
        Me.chkProxy.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkProxy.Location = New System.Drawing.Point(6, 18)
        Me.chkProxy.Name = "chkProxy"
        Me.chkProxy.Size = New System.Drawing.Size(52, 17)
        Me.chkProxy.TabIndex = 2
        Me.chkProxy.Text = "Proxy"
        Me.chkProxy.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(111, 74)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(61, 13)
        Me.Label4.TabIndex = 34
        Me.Label4.Text = "Contraseña"
        '
        'txtIpProxy
        '
        Me.txtIpProxy.Location = New System.Drawing.Point(114, 16)
        Me.txtIpProxy.Name = "txtIpProxy"
        Me.txtIpProxy.Size = New System.Drawing.Size(92, 20)
        Me.txtIpProxy.TabIndex = 3
        '
        'txtPassProxy
        '
        Me.txtPassProxy.Location = New System.Drawing.Point(194, 71)
        Me.txtPassProxy.Name = "txtPassProxy"
        Me.txtPassProxy.Size = New System.Drawing.Size(92, 20)
        Me.txtPassProxy.TabIndex = 7
        Me.txtPassProxy.UseSystemPasswordChar = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(66, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "IP"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(66, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Dominio"
        '
        'txtUserProxy
        '
        Me.txtUserProxy.Location = New System.Drawing.Point(284, 45)
        Me.txtUserProxy.Name = "txtUserProxy"
        Me.txtUserProxy.Size = New System.Drawing.Size(92, 20)
        Me.txtUserProxy.TabIndex = 6
        '
        'txtDomainProxy
        '
        Me.txtDomainProxy.Location = New System.Drawing.Point(114, 42)
        Me.txtDomainProxy.Name = "txtDomainProxy"
        Me.txtDomainProxy.Size = New System.Drawing.Size(92, 20)
        Me.txtDomainProxy.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(215, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(43, 13)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "Usuario"
        '
        'txtPuertoProxy
        '
        Me.txtPuertoProxy.Location = New System.Drawing.Point(284, 16)
        Me.txtPuertoProxy.Name = "txtPuertoProxy"
        Me.txtPuertoProxy.Size = New System.Drawing.Size(92, 20)
        Me.txtPuertoProxy.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(215, 19)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(38, 13)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "Puerto"
        '
        'frmConfigConexion
        '
        Me.AcceptButton = Me.ButSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(457, 161)
        Me.Controls.Add(Me.GroupBoxProxy)
        Me.Controls.Add(Me.TxtWebService)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButCancel)
        Me.Controls.Add(Me.ButSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigConexion"
        Me.Text = "Configuración conexión"
        Me.GroupBoxProxy.ResumeLayout(False)
        Me.GroupBoxProxy.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButSave As System.Windows.Forms.Button
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtWebService As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxProxy As System.Windows.Forms.GroupBox
    Friend WithEvents chkProxy As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtIpProxy As System.Windows.Forms.TextBox
    Friend WithEvents txtPassProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtUserProxy As System.Windows.Forms.TextBox
    Friend WithEvents txtDomainProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPuertoProxy As System.Windows.Forms.TextBox
End Class
