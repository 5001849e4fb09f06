Option Explicit On
''' <summary>
''' m_baseDataPath is set in the constructor before Load runs, where it locates the profile schema
''' file.
''' </summary>
Public Class frmTreeFields
    Dim m_baseDataPath As String

    Private Sub frmTreeFields_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arraySchemaOpt As ArrayList
        Dim arraySchema As ArrayList
        Dim l_Schema As New CSchema(m_baseDataPath & cConst.CONST_FILE_SEDPROFILE)
        arraySchema = l_Schema.getNonMandatoryFields(True)
        Dim l_dicci As cDictionary
        Dim l_field As String
        Dim l_group As String
        Dim l_nodeGroup As TreeNode
        Dim l_prevGroup As String
        Dim l_param As New cParams()

        l_param = l_param.LoadParam()
        arraySchemaOpt = l_param.OptionFields
        l_dicci = New cDictionary(l_param.language)


        TreeViewFields.BeginUpdate()
        TreeViewFields.Nodes.Clear()
        l_prevGroup = ""


        ' A group node is created only when the group changes from the previous entry, so the
        ' schema list must keep each group's fields together; otherwise the same group appears as
        ' several nodes.
        For Each schemaNode As cSchemaNode In arraySchema
            ' obtenemos el grupo y el campo
            l_group = schemaNode.group
            l_field = schemaNode.field
            'si son diferentes creamos el nodo
            If l_prevGroup <> l_group Then
                l_nodeGroup = New TreeNode(l_dicci.getDictionaryEntry(l_group))
                TreeViewFields.Nodes.Add(l_nodeGroup)
            End If
            Dim NodeField As New TreeNode(l_dicci.getDictionaryEntry(l_group, l_field))
            ' The Tag "group + separator + field" is the key compared with the saved OptionFields
            ' and written back by guardarTree.
            NodeField.Tag = l_group & cConst.CONST_FIELDS_SEPARATOR & l_field
            If arraySchemaOpt.Contains(l_group & cConst.CONST_FIELDS_SEPARATOR & l_field) Then
                ' Setting Checked from code raises AfterCheck with Action Unknown, so the handler
                ' does not cascade here. A group is checked when any of its fields is saved.
                NodeField.Checked = True
                l_nodeGroup.Checked = True
            End If
            l_nodeGroup.Nodes.Add(NodeField)
            l_prevGroup = l_group
        Next
        TreeViewFields.EndUpdate()
    End Sub
    ''' <summary>
    ''' Only field nodes one level below the groups are read, so a group's own check mark is never
    ''' stored. Parameters are reloaded first so that only OptionFields changes before saving.
    ''' </summary>
    Private Sub guardarTree()
        Dim profile As New ArrayList
        Dim l_param As cParams
        For Each nodeGroup As TreeNode In TreeViewFields.Nodes
            For Each nodeField As TreeNode In nodeGroup.Nodes
                If nodeField.Checked Then
                    profile.Add(Convert.ToString(nodeField.Tag))
                End If

            Next
        Next
        l_param = New cParams()
        l_param = l_param.LoadParam()
        l_param.OptionFields = profile
        l_param.SaveXml()
    End Sub
    Private Sub frmTreeFields_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'Resize dinámico de forms
        ButCancel.Top = ClientRectangle.Height - ButCancel.Height
        ' Puts Cancel in the bottom-right corner with Save to its left, and lets the tree fill the
        ' space above them.
        ButCancel.Left = ClientRectangle.Width - ButCancel.Width
        ButSave.Top = ButCancel.Top
        ButSave.Left = ButCancel.Left - ButSave.Width
        TreeViewFields.Width = ClientRectangle.Width
        TreeViewFields.Height = ClientRectangle.Height - ButCancel.Height


    End Sub
    Private Sub TreeViewFields_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFields.AfterCheck
        ' The code only executes if the user caused the checked state to change.
        If (e.Action <> TreeViewAction.Unknown) Then
            If (e.Node.Nodes.Count > 0) Then
                ' Calls the CheckAllChildNodes method, passing in the current 
                ' Checked value of the TreeNode whose checked state changed.
                Me.CheckAllChildNodes(e.Node, e.Node.Checked)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Pushes one checked state down to every descendant; unchecking a child never updates its
    ''' parent.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByVal treeNode As TreeNode, ByVal nodeChecked As Boolean)
        Dim node As TreeNode

        For Each node In treeNode.Nodes
            node.Checked = nodeChecked
            If (node.Nodes.Count > 0) Then
                ' If the current node has child nodes, call the CheckAllChildsNodes method recursively.
                Me.CheckAllChildNodes(node, nodeChecked)
            End If
        Next node
    End Sub

    Public Sub New(ByVal path As String)
        MyBase.New()
        ' Llamada necesaria para el Diseñador
        InitializeComponent()
        ' Agregar cualquier inicialización después de la llamada a InitializeComponent().
        m_baseDataPath = path
    End Sub

    Private Sub ButSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSave.Click
        ' Saves the selection before closing, so the caller only sees OK after it has been
        ' written.
        guardarTree()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        ' Closes without saving; the stored selection stays as it was.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
