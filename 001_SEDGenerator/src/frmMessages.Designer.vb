<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessages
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMessages))
        Me.TxtRes = New System.Windows.Forms.TextBox()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButPorta = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtRes
        '
        Me.TxtRes.Location = New System.Drawing.Point(1, 2)
        Me.TxtRes.Multiline = True
        Me.TxtRes.Name = "TxtRes"
        Me.TxtRes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtRes.Size = New System.Drawing.Size(481, 234)
        Me.TxtRes.TabIndex = 4
        '
        'ButCancel
        '
        Me.ButCancel.ForeColor = System.Drawing.Color.Black
        Me.ButCancel.Location = New System.Drawing.Point(407, 242)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.TabIndex = 5
        Me.ButCancel.Text = "Cancelar"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'ButPorta
        '
        Me.ButPorta.BackColor = System.Drawing.SystemColors.Control
        Me.ButPorta.ForeColor = System.Drawing.Color.Black
        Me.ButPorta.Location = New System.Drawing.Point(268, 243)
        Me.ButPorta.Name = "ButPorta"
        Me.ButPorta.Size = New System.Drawing.Size(135, 23)
        Me.ButPorta.TabIndex = 6
        Me.ButPorta.Text = "Copiar al portapapeles"
        Me.ButPorta.UseVisualStyleBackColor = False
        '
        'frmMessages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(483, 266)
        Me.Controls.Add(Me.ButPorta)
        Me.Controls.Add(Me.ButCancel)
        Me.Controls.Add(Me.TxtRes)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMessages"
        Me.Text = "Mensajes del validador"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtRes As System.Windows.Forms.TextBox
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents ButPorta As System.Windows.Forms.Button
End Class
