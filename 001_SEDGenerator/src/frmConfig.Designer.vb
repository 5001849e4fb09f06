<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComBoxIdioma = New System.Windows.Forms.ComboBox()
        Me.ListBoxPro = New System.Windows.Forms.ListBox()
        Me.LblProfile = New System.Windows.Forms.Label()
        Me.TreeViewFields = New System.Windows.Forms.TreeView()
        Me.ButSaveClose = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TreeViewExtensions = New System.Windows.Forms.TreeView()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CheckUnits = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtRowsExcel = New System.Windows.Forms.TextBox()
        Me.TxtSearchFields = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ButClear = New System.Windows.Forms.Button()
        Me.ButSearch = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ButCancel
        '
        Me.ButCancel.Location = New System.Drawing.Point(710, 351)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.TabIndex = 8
        Me.ButCancel.Text = "Cancelar"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(0, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 13)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "Seleccione idioma"
        '
        'ComBoxIdioma
        '
        Me.ComBoxIdioma.FormattingEnabled = True
        Me.ComBoxIdioma.Location = New System.Drawing.Point(117, 7)
        Me.ComBoxIdioma.Name = "ComBoxIdioma"
        Me.ComBoxIdioma.Size = New System.Drawing.Size(156, 21)
        Me.ComBoxIdioma.TabIndex = 1
        '
        'ListBoxPro
        '
        Me.ListBoxPro.FormattingEnabled = True
        Me.ListBoxPro.Location = New System.Drawing.Point(319, 7)
        Me.ListBoxPro.Name = "ListBoxPro"
        Me.ListBoxPro.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.ListBoxPro.Size = New System.Drawing.Size(308, 43)
        Me.ListBoxPro.TabIndex = 3
        '
        'LblProfile
        '
        Me.LblProfile.AutoSize = True
        Me.LblProfile.Location = New System.Drawing.Point(283, 10)
        Me.LblProfile.Name = "LblProfile"
        Me.LblProfile.Size = New System.Drawing.Size(30, 13)
        Me.LblProfile.TabIndex = 41
        Me.LblProfile.Text = "Perfil"
        '
        'TreeViewFields
        '
        Me.TreeViewFields.CheckBoxes = True
        Me.TreeViewFields.FullRowSelect = True
        Me.TreeViewFields.Location = New System.Drawing.Point(3, 105)
        Me.TreeViewFields.Name = "TreeViewFields"
        Me.TreeViewFields.Size = New System.Drawing.Size(432, 240)
        Me.TreeViewFields.TabIndex = 5
        '
        'ButSaveClose
        '
        Me.ButSaveClose.Location = New System.Drawing.Point(632, 351)
        Me.ButSaveClose.Name = "ButSaveClose"
        Me.ButSaveClose.Size = New System.Drawing.Size(75, 23)
        Me.ButSaveClose.TabIndex = 7
        Me.ButSaveClose.Text = "Guardar"
        Me.ButSaveClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 58)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 13)
        Me.Label1.TabIndex = 43
        Me.Label1.Text = "Campos opcionales"
        '
        'TreeViewExtensions
        '
        Me.TreeViewExtensions.CheckBoxes = True
        Me.TreeViewExtensions.FullRowSelect = True
        Me.TreeViewExtensions.Location = New System.Drawing.Point(441, 79)
        Me.TreeViewExtensions.Name = "TreeViewExtensions"
        Me.TreeViewExtensions.Size = New System.Drawing.Size(344, 266)
        Me.TreeViewExtensions.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(441, 63)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 13)
        Me.Label5.TabIndex = 44
        Me.Label5.Text = "Extensiones"
        '
        'CheckUnits
        '
        Me.CheckUnits.AutoSize = True
        Me.CheckUnits.Location = New System.Drawing.Point(266, 57)
        Me.CheckUnits.Name = "CheckUnits"
        Me.CheckUnits.Size = New System.Drawing.Size(169, 17)
        Me.CheckUnits.TabIndex = 4
        Me.CheckUnits.Text = "Incluir unidades de expedición"
        Me.CheckUnits.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(0, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(162, 13)
        Me.Label3.TabIndex = 42
        Me.Label3.Text = "Número de artículos en catálogo"
        '
        'TxtRowsExcel
        '
        Me.TxtRowsExcel.Location = New System.Drawing.Point(217, 31)
        Me.TxtRowsExcel.Name = "TxtRowsExcel"
        Me.TxtRowsExcel.Size = New System.Drawing.Size(56, 20)
        Me.TxtRowsExcel.TabIndex = 2
        Me.TxtRowsExcel.Text = "100"
        Me.TxtRowsExcel.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxtSearchFields
        '
        Me.TxtSearchFields.Location = New System.Drawing.Point(46, 78)
        Me.TxtSearchFields.Name = "TxtSearchFields"
        Me.TxtSearchFields.Size = New System.Drawing.Size(310, 20)
        Me.TxtSearchFields.TabIndex = 45
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(0, 82)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 13)
        Me.Label6.TabIndex = 46
        Me.Label6.Text = "Buscar"
        '
        'ButClear
        '
        Me.ButClear.Enabled = False
        Me.ButClear.Image = My.Resources.Resources.remove
        Me.ButClear.Location = New System.Drawing.Point(392, 75)
        Me.ButClear.Name = "ButClear"
        Me.ButClear.Size = New System.Drawing.Size(24, 23)
        Me.ButClear.TabIndex = 48
        Me.ButClear.UseVisualStyleBackColor = True
        '
        'ButSearch
        '
        Me.ButSearch.AccessibleDescription = "Buscar"
        Me.ButSearch.Image = My.Resources.Resources.search
        Me.ButSearch.Location = New System.Drawing.Point(362, 75)
        Me.ButSearch.Name = "ButSearch"
        Me.ButSearch.Size = New System.Drawing.Size(24, 23)
        Me.ButSearch.TabIndex = 47
        Me.ButSearch.UseVisualStyleBackColor = False
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(787, 376)
        Me.Controls.Add(Me.ButClear)
        Me.Controls.Add(Me.ButSearch)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtSearchFields)
        Me.Controls.Add(Me.TxtRowsExcel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CheckUnits)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TreeViewExtensions)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButSaveClose)
        Me.Controls.Add(Me.TreeViewFields)
        Me.Controls.Add(Me.LblProfile)
        Me.Controls.Add(Me.ListBoxPro)
        Me.Controls.Add(Me.ComBoxIdioma)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.Text = "Modelo de datos"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComBoxIdioma As System.Windows.Forms.ComboBox
    Friend WithEvents ListBoxPro As System.Windows.Forms.ListBox
    Friend WithEvents LblProfile As System.Windows.Forms.Label
    Friend WithEvents TreeViewFields As System.Windows.Forms.TreeView
    Friend WithEvents ButSaveClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TreeViewExtensions As System.Windows.Forms.TreeView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CheckUnits As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtRowsExcel As System.Windows.Forms.TextBox
    Friend WithEvents TxtSearchFields As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ButSearch As System.Windows.Forms.Button
    Friend WithEvents ButClear As System.Windows.Forms.Button
End Class
