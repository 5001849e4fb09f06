<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTreeFields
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
        Me.TreeViewFields = New System.Windows.Forms.TreeView
        Me.ButSave = New System.Windows.Forms.Button
        Me.ButCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'TreeViewFields
        '
        Me.TreeViewFields.CheckBoxes = True
        Me.TreeViewFields.FullRowSelect = True
        Me.TreeViewFields.Location = New System.Drawing.Point(1, 1)
        Me.TreeViewFields.Name = "TreeViewFields"
        Me.TreeViewFields.Size = New System.Drawing.Size(290, 253)
        Me.TreeViewFields.TabIndex = 0
        '
        'ButSave
        '
        Me.ButSave.Location = New System.Drawing.Point(119, 260)
        Me.ButSave.Name = "ButSave"
        Me.ButSave.Size = New System.Drawing.Size(91, 23)
        Me.ButSave.TabIndex = 1
        Me.ButSave.Text = "Guardar"
        Me.ButSave.UseVisualStyleBackColor = True
        '
        'ButCancel
        '
        Me.ButCancel.Location = New System.Drawing.Point(216, 260)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.TabIndex = 2
        Me.ButCancel.Text = "Cancelar"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'frmTreeFields
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 287)
        Me.Controls.Add(Me.ButCancel)
        Me.Controls.Add(Me.ButSave)
        Me.Controls.Add(Me.TreeViewFields)
        Me.Name = "frmTreeFields"
        Me.Text = "Nodos esquema"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TreeViewFields As System.Windows.Forms.TreeView
    Friend WithEvents ButSave As System.Windows.Forms.Button
    Friend WithEvents ButCancel As System.Windows.Forms.Button
End Class
