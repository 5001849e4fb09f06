<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeleteList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDeleteList))
        Me.Label1 = New System.Windows.Forms.Label
        Me.ButCancel = New System.Windows.Forms.Button
        Me.ButSave = New System.Windows.Forms.Button
        Me.TreeViewFields = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(468, 43)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "La operación de actualización va a eliminar los siguientes datos. Seleccione los " & _
            "que no quiere eliminar"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButCancel
        '
        Me.ButCancel.Location = New System.Drawing.Point(405, 244)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.TabIndex = 2
        Me.ButCancel.Text = "Cancelar"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'ButSave
        '
        Me.ButSave.Location = New System.Drawing.Point(320, 244)
        Me.ButSave.Name = "ButSave"
        Me.ButSave.Size = New System.Drawing.Size(79, 23)
        Me.ButSave.TabIndex = 3
        Me.ButSave.Text = "Aceptar"
        Me.ButSave.UseVisualStyleBackColor = True
        '
        'TreeViewFields
        '
        Me.TreeViewFields.CheckBoxes = True
        Me.TreeViewFields.Location = New System.Drawing.Point(12, 55)
        Me.TreeViewFields.Name = "TreeViewFields"
        Me.TreeViewFields.Size = New System.Drawing.Size(468, 183)
        Me.TreeViewFields.TabIndex = 4
        '
        'frmDeleteList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 269)
        Me.Controls.Add(Me.TreeViewFields)
        Me.Controls.Add(Me.ButSave)
        Me.Controls.Add(Me.ButCancel)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDeleteList"
        Me.Text = "Campos a eliminar"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents ButSave As System.Windows.Forms.Button
    Friend WithEvents TreeViewFields As System.Windows.Forms.TreeView
End Class
