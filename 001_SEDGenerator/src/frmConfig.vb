' Runs a settings dialog where the user picks a language, GDSN profiles, optional schema groups
' and fields, and a catalogue row count, then writes them through cParams.SaveXml. On load it
' reads the saved parameters, the language list and the profile list. loadFields then rebuilds the
' profile schema through buildSchema and fills two trees, with groups whose name starts with
' "Extension" going to the second. Italic, WhiteSmoke nodes are mandatory and stay checked.
' Profile changes and searches rebuild the trees, so the user's checks are carried across rebuilds
' in arrTemp, which loadArrTemp fills and the AfterCheck handlers keep current.
Imports System.Xml
Imports System.IO
Public Class frmConfig

    ''' <summary>
    ''' Folder prefix for the schema and profile files. Every use appends a cConst file name
    ''' straight onto it, with no separator added.
    ''' </summary>
    Private m_baseDataPath As String
    ''' <summary>
    ''' Settings being edited. guardarTree writes the language, profiles, options and row count into
    ''' it and saves it, while loadFields reads its own fresh copy from disk.
    ''' </summary>
    Private m_pa As cParams
    ''' <summary>
    ''' Language list, kept so the chosen caption can be mapped back to its ID when saving.
    ''' </summary>
    Private m_xmllang As XmlDocument
    ''' <summary>
    ''' Profile and extension catalogue read from the user data folder. applyfields maps the
    ''' selected list captions to IDs through it.
    ''' </summary>
    Private m_xmlext As XmlDocument
    Public changesextensions As String
    Public changeprofile As String
    ''' <summary>
    ''' True while Load fills the profile list, so the SelectedIndexChanged raised by each
    ''' pre-selection neither runs applyfields nor rebuilds the trees.
    ''' </summary>
    Private m_isLoad As Boolean = False
    ''' <summary>
    ''' Checked tags carried across tree rebuilds. Nothing means loadFields uses the saved
    ''' OptionFields instead. It is created by a search, a cleared search or a profile change, and
    ''' reset to Nothing only by loadFields(True).
    ''' </summary>
    Private arrTemp As ArrayList


    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Pantallas() As System.Windows.Forms.Screen = System.Windows.Forms.Screen.AllScreens

        Dim anchopantalla = Pantallas(0).Bounds.Width
        Dim altopantalla = Pantallas(0).Bounds.Height

        ' The width comes from the first screen in AllScreens and is capped at 1024, so a
        ' 1920-wide screen gives a 1024-wide form and an 800-wide one gives an 800-wide form.
        If anchopantalla > 1024 Then anchopantalla = 1024

        Me.Width = anchopantalla

        m_pa = New cParams()
        ' LoadParam returns the loaded settings object, which replaces the empty instance.
        m_pa = m_pa.LoadParam()

        'se carga el fichero de idiomas
        m_xmllang = New XmlDocument
        m_xmllang.Load(Application.UserAppDataPath + "/files/languajes.xml")
        Dim RootNodeLang As XmlElement = m_xmllang.DocumentElement
        Dim nodeslist As XmlNodeList = RootNodeLang.SelectNodes("/Languages/Language")
        Dim pos As Integer
        ' Index 0 is the placeholder caption, so real languages start at 1. When no ID matches the
        ' saved one, numsel stays 1, the first language.
        Dim numsel As Integer = 1
        Me.ComBoxIdioma.Items.Add("Seleccione idioma")
        For Each node As XmlNode In nodeslist
            Dim nodeid As XmlNode = node.SelectSingleNode("ID")
            Dim nodename As XmlNode = node.SelectSingleNode("Name")
            pos = Me.ComBoxIdioma.Items.Add(nodename.InnerText.Trim())
            If m_pa.language.CompareTo(nodeid.InnerText.Trim()) = 0 Then
                numsel = pos
            End If
        Next
        Me.ComBoxIdioma.SelectedIndex = numsel

        'se carga el fichero de extensiones
        m_xmlext = New XmlDocument
        m_xmlext.Load(Application.UserAppDataPath + "/" + cConst.CONST_FILE_SEDS)
        RootNodeLang = m_xmlext.DocumentElement
        ' Only Extension entries whose Type child is 'Profile' are offered in the list.
        nodeslist = RootNodeLang.SelectNodes("Extension[Type='Profile']")

        Dim tmp As New cParams
        tmp = tmp.LoadParam
        If tmp.eci_mode Then
            tmp.GDSNProfile = "ECI;"
        End If

        'carga el perfil
        m_isLoad = True
        For Each node As XmlNode In nodeslist
            Dim nodeid As XmlNode = node.SelectSingleNode("ID")
            Dim nodename As XmlNode = node.SelectSingleNode("Name")
            ' In ECI mode only the entry with ID 'ECI' is listed. Otherwise every profile is
            ' listed, and each is pre-selected when its ID plus ';' occurs in the saved string;
            ' for example 'A;B;' selects A and B.
            If tmp.eci_mode Then
                If nodeid.InnerText = "ECI" Then
                    pos = Me.ListBoxPro.Items.Add(nodename.InnerText.Trim())
                    If m_pa.GDSNProfile.Contains(nodeid.InnerText.Trim() + ";") Then
                        Me.ListBoxPro.SelectedIndices.Add(pos)
                    End If
                End If
            Else
                pos = Me.ListBoxPro.Items.Add(nodename.InnerText.Trim())
                If m_pa.GDSNProfile.Contains(nodeid.InnerText.Trim() + ";") Then
                    Me.ListBoxPro.SelectedIndices.Add(pos)
                End If
            End If
        Next
        m_isLoad = False

        ' In ECI mode the list and its label are hidden, so the user cannot change the profile.
        ListBoxPro.Visible = Not tmp.eci_mode
        LblProfile.Visible = Not tmp.eci_mode

        Me.TxtRowsExcel.Text = Convert.ToString(m_pa.RowsExcel)

        ' This runs after m_isLoad is cleared, because loadFields does nothing while it is set.
        ' True makes loadFields drop arrTemp afterwards, so the saved OptionFields drive the first
        ' display.
        loadFields(True)
    End Sub

    'guarda la configuracion tree
    Private Function guardarTree() As Boolean
        ' Builds the settings from the dialog and saves them, returning False without saving when
        ' the row count is not a number. Only checked nodes not coloured WhiteSmoke are taken as
        ' optional choices, so the trees must be complete and free of search highlights when this
        ' runs.
        Dim arr As ArrayList
        Dim arrRel As ArrayList
        Dim fsedsDocument As XmlDocument = New XmlDocument()
        fsedsDocument.Load(m_baseDataPath + cConst.CONST_FILE_SEDS)
        Dim RootNodeFsed As XmlElement = fsedsDocument.DocumentElement

        ' Index 0 is the placeholder, so the saved language is left unchanged when no language is
        ' chosen. Otherwise the caption is mapped back to its ID.
        If Me.ComBoxIdioma.SelectedIndex > 0 Then m_pa.language = m_xmllang.DocumentElement.SelectSingleNode("Language[Name='" + Me.ComBoxIdioma.Text + "']/ID").InnerText.Trim()
        ' The profile string is rebuilt from scratch, starting with 'ECI;' in ECI mode. Each
        ' selected caption adds its ID plus ';' only once, so selecting ECI in ECI mode still
        ' gives 'ECI;'.
        m_pa.GDSNProfile = ""
        If m_pa.eci_mode Then
            m_pa.GDSNProfile = "ECI;"
        End If
        Dim pos As Integer
        For i As Integer = 0 To Me.ListBoxPro.SelectedIndices.Count - 1
            pos = Me.ListBoxPro.SelectedIndices.Item(i)
            Dim nodeExtensionFsed As XmlNode = RootNodeFsed.SelectSingleNode("Extension[Name='" + Convert.ToString(ListBoxPro.Items.Item(pos)) + "']")
            Dim nodeIdFsed As XmlNode = nodeExtensionFsed.SelectSingleNode("ID")
            If Not m_pa.GDSNProfile.Contains(nodeIdFsed.InnerText.Trim() + ";") Then m_pa.GDSNProfile = m_pa.GDSNProfile + nodeIdFsed.InnerText.Trim() + ";"
        Next


        ' getRelated may return Nothing or a list of extra tags. Each extra tag is added once, so
        ' entries that depend on a checked node are saved with it.
        Dim rfiles As New cRelatedFiles
        arr = New ArrayList

        ' WhiteSmoke nodes are mandatory and are left out of the saved options. A group tag is
        ' added only when non-empty, since only optional groups carry one. Related tags are
        ' deduplicated, but the node's own tag is added without that check.
        For Each nodo As TreeNode In TreeViewFields.Nodes
            If nodo.Checked And Not nodo.BackColor = Color.WhiteSmoke Then
                Try
                    If Convert.ToString(nodo.Tag).Length <> 0 Then
                        arr.Add(Convert.ToString(nodo.Tag))
                        arrRel = rfiles.getRelated(Convert.ToString(nodo.Tag))
                        If arrRel IsNot Nothing Then
                            For Each str As String In arrRel
                                If Not arr.Contains(str) Then
                                    arr.Add(str)
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            ' Child fields are taken whenever they are checked, even if their group is not.
            For Each nodo2 As TreeNode In nodo.Nodes
                If nodo2.Checked And Not nodo2.BackColor = Color.WhiteSmoke Then
                    arr.Add(Convert.ToString(nodo2.Tag))
                    arrRel = rfiles.getRelated(Convert.ToString(nodo2.Tag))
                    If arrRel IsNot Nothing Then
                        For Each str As String In arrRel
                            If Not arr.Contains(str) Then
                                arr.Add(str)
                            End If
                        Next
                    End If
                End If
            Next

        Next

        ' The same walk is made over the extensions tree.
        For Each nodo As TreeNode In TreeViewExtensions.Nodes
            If nodo.Checked And Not nodo.BackColor = Color.WhiteSmoke Then
                Try
                    If Convert.ToString(nodo.Tag).Length <> 0 Then
                        arr.Add(Convert.ToString(nodo.Tag))
                        arrRel = rfiles.getRelated(Convert.ToString(nodo.Tag))
                        If arrRel IsNot Nothing Then
                            For Each str As String In arrRel
                                If Not arr.Contains(str) Then
                                    arr.Add(str)
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            For Each nodo2 As TreeNode In nodo.Nodes
                If nodo2.Checked And Not nodo2.BackColor = Color.WhiteSmoke Then
                    arr.Add(Convert.ToString(nodo2.Tag))
                    arrRel = rfiles.getRelated(Convert.ToString(nodo2.Tag))
                    If arrRel IsNot Nothing Then
                        For Each str As String In arrRel
                            If Not arr.Contains(str) Then
                                arr.Add(str)
                            End If
                        Next
                    End If
                End If
            Next
        Next

        ' The units checkbox stands for the ChildTradeItem group, which is added here whether or
        ' not the tree walk already picked it up.
        If CheckUnits.Checked Then
            arr.Add("ChildTradeItem")
        End If

        ' OptionFields replaces the previous list as a whole, so anything not checked now is
        ' dropped.
        m_pa.OptionFields = arr

        Try
            m_pa.RowsExcel = Convert.ToInt32(TxtRowsExcel.Text)
            ' Fewer than 100 rows is raised to 100; for example, "50" becomes 100. Non-numeric
            ' text shows the message and returns False before SaveXml, so the dialog stays open.
            If m_pa.RowsExcel < 100 Then m_pa.RowsExcel = 100
        Catch ex As Exception
            MessageBox.Show("El número de artículos en catálogo debe ser numérico", "Error")
            Return False
        End Try


        m_pa.SaveXml()
        Return True
    End Function


    'aplica cambios de profile
    Private Sub applyfields()
        ' Rebuilds the trees for the newly selected profiles without saving. It rewrites
        ' m_pa.GDSNProfile from the list selection, snapshots the current checks into a fresh
        ' arrTemp, and then loadFields(False) regenerates the schema and re-applies those checks.
        ' Save is disabled meanwhile so a half-built tree cannot be saved.
        If Not m_isLoad Then
            ' A language must be chosen first. Otherwise the handler returns and leaves the trees
            ' as they were.
            If Me.ComBoxIdioma.SelectedIndex < 1 Then
                MessageBox.Show("Debe seleccionar un idioma")
                Exit Sub
            End If
            Me.ButSaveClose.Enabled = False
            Dim RootNodeLang As XmlElement = m_xmllang.DocumentElement
            Dim nodeaux As XmlNode = RootNodeLang.SelectSingleNode("Language[Name='" + Convert.ToString(Me.ComBoxIdioma.Items(Me.ComBoxIdioma.SelectedIndex)) + "']")

            ' From here on the variable points at the extension catalogue, not the language list.
            RootNodeLang = m_xmlext.DocumentElement

            ' The string is built only from the selected captions, each as its ID plus ';', so
            ' selections A and B give 'A;B;'. buildSchema reads this value.
            m_pa.GDSNProfile = ""
            Dim pos As Integer
            Dim nodeExtension As XmlNode
            Dim nodeId As XmlNode
            For i As Integer = 0 To Me.ListBoxPro.SelectedIndices.Count - 1
                pos = Me.ListBoxPro.SelectedIndices.Item(i)
                nodeExtension = RootNodeLang.SelectSingleNode("Extension[Name='" + Convert.ToString(ListBoxPro.Items.Item(pos)) + "']")
                nodeId = nodeExtension.SelectSingleNode("ID")
                m_pa.GDSNProfile = m_pa.GDSNProfile + nodeId.InnerText.Trim() + ";"
            Next

            ' A new list is used, so checks recorded before the profile change are replaced by
            ' what the trees show now.
            arrTemp = New ArrayList
            loadArrTemp()

            loadFields(False)
            Me.ButSaveClose.Enabled = True
        End If
    End Sub

    'Cogera el listado de uris existentes y generara el esquema
    Private Sub buildSchema()
        ' Regenerates the profile schema file from the common one. A profile string with no ';'
        ' just copies the common schema, or warns and stops if that file is missing. Otherwise
        ' each ';'-terminated ID is looked up in the catalogue, and the mandatory fields of that
        ' profile's own schema are marked mandatory in the copy.
        Dim profiles As String
        Dim id As String
        Dim where As Int32
        profiles = m_pa.GDSNProfile
        where = profiles.IndexOf(";")
        If where = -1 Then
            Dim _fileOrig As New FileInfo(m_baseDataPath + cConst.CONST_FILE_SEDCOMUN)
            If Not _fileOrig.Exists Then
                MessageBox.Show("Error: No se encuentra el esquema base.")
                Exit Sub
            End If
            _fileOrig.CopyTo(m_baseDataPath + cConst.CONST_FILE_SEDPROFILE, True)
        Else
            File.Copy(m_baseDataPath + cConst.CONST_FILE_SEDCOMUN, m_baseDataPath + cConst.CONST_FILE_SEDPROFILE, True)
            Dim sc As New CSchema(m_baseDataPath + cConst.CONST_FILE_SEDPROFILE)
            ' For 'ECI;X;' the loop takes id 'ECI' with rest 'X;', then id 'X' with rest ''.
            ' IndexOf then returns -1 and the loop ends. A ';' at position 0 also stops the loop,
            ' so an empty ID is never looked up.
            While where > 0
                id = profiles.Substring(0, where)
                Try
                    ' Substring at exactly the string's length returns an empty string, so the
                    ' trailing ';' leaves profiles empty.
                    profiles = profiles.Substring(where + 1)
                Catch ex As Exception
                    profiles = ""
                End Try
                'cargar mandatorys
                Dim fsedsDocument As XmlDocument = New XmlDocument()
                fsedsDocument.Load(m_baseDataPath + cConst.CONST_FILE_SEDS)
                Dim RootNodeFsed As XmlElement = fsedsDocument.DocumentElement
                Dim list As XmlNodeList = RootNodeFsed.SelectNodes("Extension[ID='" + id + "']")
                If list IsNot Nothing Then
                    ' Zero or several matches for an ID throw out of buildSchema and loadFields to
                    ' the calling handler. By then the profile file has already been overwritten
                    ' with the common copy, and the trees are not rebuilt.
                    If list.Count = 0 Then
                        Throw New Exception("No se encuentra el perfil seleccionado.")
                    ElseIf list.Count > 1 Then
                        Throw New Exception("Fichero de configuración de perfiles erroneo.")
                    Else
                        Dim nodeScheme As XmlNode = list.Item(0).SelectSingleNode("File")
                        ' The profile's own schema is found under CONST_BASE_DIR in the data
                        ' folder, using the name in its File child.
                        Dim schema As New CSchema(Me.m_baseDataPath + cConst.CONST_BASE_DIR + nodeScheme.InnerText.Trim)
                        Dim arr As ArrayList
                        arr = schema.getMandatoryFields(True)
                        For Each shn As cSchemaNode In arr
                            sc.setMandatoryField(shn)
                        Next
                    End If
                Else
                    Throw New Exception("No se encuentra el perfil en el fichero de configuración.")
                End If
                where = profiles.IndexOf(";")
            End While
            ' Mandatory fields of every listed profile are merged into a fresh copy of the common
            ' schema before loadFields reads it.
            sc.saveSchematoFile()
        End If
    End Sub

    ''' <summary>
    ''' Fills both trees from the profile schema and is the only place in this form that builds
    ''' them. It regenerates the schema through buildSchema and reads the nodes with their mandatory
    ''' flags. Checks come from arrTemp when it is set, otherwise from the saved OptionFields, and
    ''' captions come from the dictionary of the saved language. Does nothing while m_isLoad is set.
    ''' </summary>
    Private Sub loadFields(ByVal clearTemp As Boolean)

        If Not m_isLoad Then
            ButSaveClose.Enabled = False
            Dim _file As New FileInfo(m_baseDataPath + cConst.CONST_FILE_SEDPROFILE)
            If Not _file.Exists Then
                _file = New FileInfo(m_baseDataPath + cConst.CONST_FILE_SEDCOMUN)
                _file.CopyTo(m_baseDataPath + cConst.CONST_FILE_SEDPROFILE, True)
            End If
            buildSchema()

            Dim schema As New CSchema(m_baseDataPath + cConst.CONST_FILE_SEDPROFILE)
            Dim arr As ArrayList
            Dim arrt As ArrayList
            arr = schema.getNonMandatoryFields(True)
            Dim ut As New cParams
            ' Parameters are read again from disk, so the language and options used here are the
            ' saved ones, not unsaved choices in the dialog.
            ut = ut.LoadParam()

            If arrTemp IsNot Nothing Then
                arrt = arrTemp
            Else
                arrt = ut.OptionFields
            End If

            Dim dict As New cDictionary(ut.language)

            TreeViewFields.BeginUpdate()
            ' BeginUpdate suspends repainting until the EndUpdate calls at the end, while all
            ' nodes are cleared and re-added.
            TreeViewFields.Nodes.Clear()
            TreeViewExtensions.BeginUpdate()
            TreeViewExtensions.Nodes.Clear()

            ' Nodes are expected to arrive grouped. A new group node starts whenever the group
            ' name differs from the previous node's, so a group that reappears later gets a second
            ' node.
            Dim grAnt As String = ""
            Dim gr As String
            Dim fie As String
            Dim nodegr As TreeNode = Nothing
            Dim nodef As TreeNode
            Dim extensions As Boolean = False

            ' Italic marks a mandatory node; the AfterCheck handlers and the units checkbox rely
            ' on that style.
            Dim fontgr As Font = New Font(Label1.Font.Name, Label1.Font.Size, FontStyle.Italic)

            Dim searched As Boolean = False
            For Each shn As cSchemaNode In arr
                ' With an empty search every group counts as matched. Any caption also contains
                ' the empty string, which is why the field highlight below also requires non-empty
                ' text.
                If TxtSearchFields.Text.Trim().Length = 0 Then
                    searched = True
                End If
                gr = shn.group
                fie = shn.field

                If gr.StartsWith("Extension") Then extensions = True Else extensions = False

                ' A group is judged when the next group begins, and the last one after the loop.
                ' It is kept if the search is empty, its caption contains the text, or one of its
                ' fields matched. Otherwise it is removed.
                If grAnt <> gr Then

                    If Not searched Then
                        If nodegr IsNot Nothing AndAlso nodegr.Text.ToUpper().Contains(TxtSearchFields.Text.Trim().ToUpper()) Then
                            nodegr.BackColor = Color.YellowGreen
                            searched = True
                        End If
                    End If

                    If Not searched Then
                        If nodegr IsNot Nothing Then
                            nodegr.Remove()
                        End If
                    End If

                    ' The caption comes from the dictionary. A mandatory group is made italic,
                    ' checked and WhiteSmoke, so saving skips it.
                    nodegr = New TreeNode(dict.getDictionaryEntry(gr))
                    If shn.groupmanda Then
                        nodegr.NodeFont = fontgr
                        nodegr.Checked = True
                        nodegr.BackColor = Color.WhiteSmoke
                    End If

                    If extensions Then
                        TreeViewExtensions.Nodes.Add(nodegr)
                    Else
                        TreeViewFields.Nodes.Add(nodegr)
                    End If

                    ' Only optional groups get their name as a tag. The others get an empty tag,
                    ' which guardarTree, loadArrTemp and the AfterCheck handlers never record.
                    If shn.optiongroup Then
                        nodegr.Tag = gr
                    Else
                        nodegr.Tag = ""
                    End If

                    ' A saved or pending group check is restored. For ChildTradeItem the units
                    ' checkbox is set too, which runs CheckUnits_CheckedChanged against the tree
                    ' built so far.
                    If arrt.Contains(gr) Then
                        nodegr.Checked = True
                        If gr = "ChildTradeItem" Then
                            CheckUnits.Checked = True
                        End If
                    End If

                    ' Reset for the new group; a matching field, or an empty search on the next
                    ' node, sets it again.
                    searched = False

                End If

                ' Schema nodes with a blank field name only start or continue a group and add no
                ' child.
                If Not fie.Trim().Length = 0 Then
                    nodef = New TreeNode(dict.getDictionaryEntry(gr, fie))
                    nodef.Tag = gr + cConst.CONST_FIELDS_SEPARATOR + fie
                    If nodef.Text.ToUpper().Contains(TxtSearchFields.Text.Trim().ToUpper()) Then
                        If TxtSearchFields.Text.Trim().Length > 0 Then
                            nodef.BackColor = Color.YellowGreen
                        End If
                        searched = True
                    End If

                    ' A mandatory field is forced checked and italic. When it matches the search
                    ' it stays YellowGreen instead of WhiteSmoke, which is why saving clears the
                    ' search first.
                    If shn.fieldmanda Then
                        nodef.Checked = True
                        If nodef.BackColor <> Color.YellowGreen Then
                            nodef.BackColor = Color.WhiteSmoke
                        End If
                        nodef.NodeFont = fontgr
                    End If

                    ' A pending or saved field check also checks its group, so a group with chosen
                    ' fields is never shown unchecked.
                    If arrt.Contains(gr + cConst.CONST_FIELDS_SEPARATOR + fie) Then
                        nodef.Checked = True
                        nodegr.Checked = True
                    End If
                    nodegr.Nodes.Add(nodef)
                End If

                grAnt = gr
            Next
            ' The last group has no following group to trigger its check, so it is judged here.
            ' Searching 'PESO', for example, keeps it only if its caption or a field caption
            ' contains that text, compared in upper case.
            If Not searched AndAlso nodegr IsNot Nothing Then
                If nodegr.Text.ToUpper().Contains(TxtSearchFields.Text.Trim().ToUpper()) Then nodegr.BackColor = Color.YellowGreen Else nodegr.Remove()
            End If

            ' With True the pending list is dropped after use. Later displays then fall back to
            ' the saved options until a search or a profile change creates a new list.
            If clearTemp Then arrTemp = Nothing

            TreeViewFields.EndUpdate()
            TreeViewExtensions.EndUpdate()
            ButSaveClose.Enabled = True
        End If

    End Sub

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        ' Nothing is saved, although a profile change may already have regenerated the profile
        ' schema file on disk.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Reacts only to user clicks. Checks set from code arrive with Action Unknown and are ignored,
    ''' which also stops the re-check and parent update below from looping.
    ''' </summary>
    Private Sub TreeViewFields_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFields.AfterCheck
        If e.Action <> TreeViewAction.Unknown Then
            ' Italic marks a mandatory node, so a user click cannot clear it. Mono gives every
            ' node the tree's font, so the style is what tells them apart.
            If e.Node.NodeFont IsNot Nothing AndAlso e.Node.NodeFont.Style = FontStyle.Italic Then
                e.Node.Checked = True
            Else
                ' Changes are recorded in arrTemp whenever it is set, after a search or a profile
                ' change. Tags are added once, and an empty tag is never recorded.
                If arrTemp IsNot Nothing Then
                    If e.Node.Checked Then
                        If Not Convert.ToString(e.Node.Tag).Length = 0 Then
                            If Not arrTemp.Contains(Convert.ToString(e.Node.Tag)) Then
                                arrTemp.Add(Convert.ToString(e.Node.Tag))
                            End If
                        End If
                    Else
                        If Not Convert.ToString(e.Node.Tag).Length = 0 Then
                            arrTemp.Remove(Convert.ToString(e.Node.Tag))
                        End If
                    End If
                End If
            End If

            ' Checking or clearing the ChildTradeItem group keeps the units checkbox in step.
            If e.Node.Nodes.Count > 0 Then
                If CStr(e.Node.Tag) = "ChildTradeItem" Then
                    CheckUnits.Checked = e.Node.Checked
                End If
            End If

            ' Checking a field checks its group. Clearing a field leaves the group checked, and
            ' clearing a group leaves its fields unchanged.
            If e.Node.Parent IsNot Nothing Then
                If e.Node.Checked Then
                    e.Node.Parent.Checked = e.Node.Checked
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets every descendant of treeNode to nodeChecked, going depth-first by recursion.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByVal treeNode As TreeNode, ByVal nodeChecked As Boolean)
        Dim node As TreeNode
        For Each node In treeNode.Nodes
            node.Checked = nodeChecked
            If node.Nodes.Count > 0 Then
                'If the current node has child nodes, call the  
                'CheckAllChildNodes method recursively.  

                Me.CheckAllChildNodes(node, nodeChecked)
            End If
        Next
    End Sub

    Private Sub ButSaveClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSaveClose.Click
        ' The search is cleared first so every group is back in the tree and no mandatory field
        ' keeps a highlight. Otherwise checks in removed groups would be missing from the saved
        ' options, and highlighted mandatory fields would be saved as optional.
        If TxtSearchFields.Text.Trim().Length > 0 Then
            doClearSearch()
        End If
        ' A False result, such as a non-numeric row count, keeps the dialog open.
        If Not guardarTree() Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Datapath becomes m_baseDataPath, the prefix for the schema and profile files.
    ''' </summary>
    Public Sub New(ByVal Datapath As String)
        InitializeComponent()
        m_baseDataPath = Datapath
    End Sub


    ''' <summary>
    ''' Same as the fields tree handler, but without the units checkbox sync.
    ''' </summary>
    Private Sub TreeViewExtensions_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewExtensions.AfterCheck
        If e.Action <> TreeViewAction.Unknown Then
            If e.Node.NodeFont IsNot Nothing AndAlso e.Node.NodeFont.Style = FontStyle.Italic Then
                e.Node.Checked = True
            Else
                If arrTemp IsNot Nothing Then
                    If e.Node.Checked Then
                        If Not Convert.ToString(e.Node.Tag).Length = 0 Then
                            If Not arrTemp.Contains(Convert.ToString(e.Node.Tag)) Then
                                arrTemp.Add(Convert.ToString(e.Node.Tag))
                            End If
                        End If
                    Else
                        If Not Convert.ToString(e.Node.Tag).Length = 0 Then
                            arrTemp.Remove(Convert.ToString(e.Node.Tag))
                        End If
                    End If
                End If
            End If

        End If
        ' This lies outside the user-action test, so checking a child from code also checks its
        ' group.
        If e.Node.Parent IsNot Nothing Then
            If e.Node.Checked Then
                e.Node.Parent.Checked = e.Node.Checked
            End If
        End If
    End Sub

    Private Sub ListBoxPro_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxPro.SelectedIndexChanged
        ' The search box is cleared so the rebuilt trees show every group of the new profiles.
        TxtSearchFields.Text = ""
        applyfields()
    End Sub

    ''' <summary>
    ''' Mirrors the checkbox onto the ChildTradeItem group in the fields tree and onto that group's
    ''' italic children. These checks are set from code, so the italic lock in AfterCheck does not
    ''' re-check them when the box is cleared.
    ''' </summary>
    Private Sub CheckUnits_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckUnits.CheckedChanged
        For Each nodo As TreeNode In TreeViewFields.Nodes
            If CStr(nodo.Tag).CompareTo("ChildTradeItem") = 0 Then
                nodo.Checked = CheckUnits.Checked
                For Each nodo2 As TreeNode In nodo.Nodes
                    If nodo2.NodeFont IsNot Nothing Then
                        If nodo2.NodeFont.Style = FontStyle.Italic Then
                            nodo2.Checked = CheckUnits.Checked
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub frmConfig_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Width / 2 is a Double rounded to Integer on assignment, so 1025 gives 512. A 1024-wide
        ' form gives a 512-wide fields tree, and the extensions tree starts at 522 with width 492.
        Dim width2 As Integer = Me.Width / 2
        Me.TreeViewFields.Width = width2
        Me.Label5.Left = width2 + 10
        Me.TreeViewExtensions.Left = width2 + 10
        Me.TreeViewExtensions.Width = width2 - 20
        ' Cancel sits 20 pixels from the right edge, with Save directly to its left.
        Me.ButCancel.Left = Me.Width - Me.ButCancel.Width - 20
        Me.ButSaveClose.Left = Me.ButCancel.Left - Me.ButSaveClose.Width
    End Sub

    Private Sub ButSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSearch.Click
        doSearch()
    End Sub

    Private Sub ButClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButClear.Click
        doClearSearch()
    End Sub

    ''' <summary>
    ''' Snapshots the checks into arrTemp before rebuilding, so choices made on a filtered view
    ''' survive. An existing arrTemp is kept because it also holds checks in groups the search had
    ''' removed.
    ''' </summary>
    Private Sub doClearSearch()
        Me.TxtSearchFields.Text = ""
        If arrTemp Is Nothing Then arrTemp = New ArrayList
        loadArrTemp()
        loadFields(False)
        ' Clear is enabled only while a search is active.
        ButClear.Enabled = False
        ButSaveClose.Enabled = True
    End Sub

    ''' <summary>
    ''' Same snapshot and rebuild as clearing, but loadFields applies the search text.
    ''' </summary>
    Private Sub doSearch()
        If arrTemp Is Nothing Then arrTemp = New ArrayList
        loadArrTemp()
        loadFields(False)
        ButClear.Enabled = True
    End Sub

    ''' <summary>
    ''' Only adds to arrTemp, never removes: checked optional groups with a tag and checked optional
    ''' fields whose group is also checked, from both trees, plus ChildTradeItem when the units box
    ''' is ticked. Unchecked tags leave the list only through the AfterCheck handlers, and only
    ''' while the list exists.
    ''' </summary>
    Private Sub loadArrTemp()
        For Each nodo As TreeNode In TreeViewFields.Nodes
            If nodo.Checked And Not nodo.BackColor = Color.WhiteSmoke Then
                Try
                    If Convert.ToString(nodo.Tag).Length <> 0 Then
                        If Not arrTemp.Contains(Convert.ToString(nodo.Tag)) Then
                            arrTemp.Add(Convert.ToString(nodo.Tag))
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            For Each nodo2 As TreeNode In nodo.Nodes
                ' A checked field under an unchecked group is not carried over.
                If nodo2.Checked And nodo.Checked And Not nodo2.BackColor = Color.WhiteSmoke Then
                    If Not arrTemp.Contains(Convert.ToString(nodo2.Tag)) Then
                        arrTemp.Add(Convert.ToString(nodo2.Tag))
                    End If
                End If
            Next
        Next

        For Each nodo As TreeNode In TreeViewExtensions.Nodes
            If nodo.Checked And Not nodo.BackColor = Color.WhiteSmoke Then
                Try
                    If Convert.ToString(nodo.Tag).Length <> 0 Then
                        If Not arrTemp.Contains(Convert.ToString(nodo.Tag)) Then
                            arrTemp.Add(Convert.ToString(nodo.Tag))
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            For Each nodo2 As TreeNode In nodo.Nodes
                If nodo2.Checked And nodo.Checked And Not nodo2.BackColor = Color.WhiteSmoke Then
                    If Not arrTemp.Contains(Convert.ToString(nodo2.Tag)) Then
                        arrTemp.Add(Convert.ToString(nodo2.Tag))
                    End If
                End If
            Next
        Next

        If (CheckUnits.Checked) Then
            If Not arrTemp.Contains("ChildTradeItem") Then
                arrTemp.Add("ChildTradeItem")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Enter in the search box runs the same search as the button.
    ''' </summary>
    Private Sub TxtSearchFields_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtSearchFields.KeyDown
        If e.KeyCode = Keys.Enter Then
            doSearch()
        End If
    End Sub
End Class
