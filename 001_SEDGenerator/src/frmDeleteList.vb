''' <summary>
''' Shows a checkable tree of fields grouped under their tables and returns the fields the user
''' leaves unchecked. The constructor stores a list of table-separator-field strings. Load splits
''' each string and builds one parent node per run of the same table, with captions translated
''' through the dictionary for the configured language. Checking a parent cascades to all of its
''' descendants. Save appends the tags of unchecked leaf nodes to retArr in tree order, sets the
''' result to OK and closes the form.
''' </summary>
Public Class frmDeleteList
    ''' <summary>
    ''' Each entry must contain cConst.CONST_FIELDS_SEPARATOR and the entries must be ordered so
    ''' that fields of the same table are adjacent.
    ''' </summary>
    Private m_arrfields As ArrayList
    Public retArr As New ArrayList
    Private Sub frmDeleteList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim prms As cParams
        Dim dic As cDictionary
        Dim strField, strTable As String
        Dim TVNode, TVNodeCh As TreeNode
        Dim strOldTable As String


        'cargar el diccionario del idioma vigente
        prms = New cParams
        prms = prms.LoadParam
        dic = New cDictionary(prms.language)

        'agregar los campos en cuestión
        TreeViewFields.BeginUpdate()
        TreeViewFields.Nodes.Clear()

        strOldTable = ""
        For Each strAct As String In m_arrfields
            ' Splits at the first separator, so the table is the text before it and the field is
            ' everything after it. An entry without a separator makes IndexOf return -1, and
            ' Substring then throws.
            strTable = strAct.Substring(0, strAct.IndexOf(cConst.CONST_FIELDS_SEPARATOR))
            strField = strAct.Substring(strAct.IndexOf(cConst.CONST_FIELDS_SEPARATOR) + 1)
            ' A parent node is created only when the table changes from the previous entry. If a
            ' table's fields are not adjacent, that table gets a second parent node with the same
            ' caption.
            If strOldTable <> strTable Then
                TVNode = New TreeNode(dic.getDictionaryEntry(strTable))
                TreeViewFields.Nodes.Add(TVNode)
            End If
            TVNodeCh = New TreeNode(dic.getDictionaryEntry(strTable, strField))
            ' The tag rebuilds the untranslated table-separator-field key, so retArr returns
            ' entries in the same format the constructor received.
            TVNodeCh.Tag = strTable & cConst.CONST_FIELDS_SEPARATOR & strField
            TVNode.Nodes.Add(TVNodeCh)
            strOldTable = strTable
        Next

        TreeViewFields.EndUpdate()
    End Sub
    Public Sub New(ByVal pArrfi As ArrayList)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_arrfields = pArrfi

    End Sub

    Private Sub ButSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSave.Click

        Dim TV1, TV2 As TreeNode

        ' Only the second level is read, so a parent's own check state counts only through the
        ' cascade to its children.
        For Each TV1 In TreeViewFields.Nodes
            For Each TV2 In TV1.Nodes
                If TV2.Checked = False Then
                    retArr.Add(Convert.ToString(TV2.Tag))
                End If
            Next
        Next
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub TreeViewFields_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFields.AfterCheck

        ' Setting Checked in code raises AfterCheck again with Action Unknown. Skipping that case
        ' means only a user's check starts the cascade, and the recursion below does not re-enter
        ' this handler.
        If e.Action <> TreeViewAction.Unknown Then
            If e.Node.Nodes.Count > 0 Then
                Me.CheckAllChildNodes(e.Node, e.Node.Checked)
            End If
        End If

    End Sub
    Private Sub CheckAllChildNodes(ByVal treeNode As TreeNode, ByVal nodeChecked As Boolean)
        Dim node As TreeNode
        For Each node In treeNode.Nodes
            node.Checked = nodeChecked
            If node.Nodes.Count > 0 Then
                Me.CheckAllChildNodes(node, nodeChecked)
            End If
        Next node
    End Sub
End Class
