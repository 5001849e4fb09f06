Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.Office.Interop

Public Class frmParent
    ''' <summary>
    ''' Exposed through the FieldsChanged property; nothing in this class reads or sets it
    ''' otherwise.
    ''' </summary>
    Private m_fieldschanged As Boolean = False
    ''' <summary>
    ''' Counter for the titles of windows opened by ShowNewForm; it is never decremented, so numbers
    ''' keep rising even after windows are closed.
    ''' </summary>
    Private m_ChildFormNumber As Integer
    ''' <summary>
    ''' Per-user application data folder with a trailing "/", set in FRMParent_Load before Shown
    ''' runs. Every data file is reached by appending a cConst file name to it.
    ''' </summary>
    Private m_baseDataPath As String
    ''' <summary>
    ''' Last CSV path chosen in the save dialog. It is offered again as the default name next time,
    ''' and BgWorkerBuildCSV_DoWork reads it on the worker thread.
    ''' </summary>
    Private m_filecsv As String = ""
    ''' <summary>
    ''' Set by ToolStripButton1_Click_1 when the workbook has to be built first.
    ''' BgWorkerUpdateFiles_RunWorkerCompleted then opens the workbook once and clears the flag.
    ''' </summary>
    Private m_openexcel As Boolean = False
    ''' <summary>
    ''' Passed to cSchema.updateExcel by updateExcel, which sets it back to True after every update.
    ''' </summary>
    Private m_forceupdate As Boolean = True
    ''' <summary>
    ''' Error messages shared between validatefile on a worker thread and the RunWorkerCompleted
    ''' handlers on the UI thread. Nothing or an empty list means no errors; the handlers reset it
    ''' to Nothing after showing it.
    ''' </summary>
    Private arrErr As ArrayList = Nothing

    Public Property FieldsChanged() As Boolean
        Get
            FieldsChanged = m_fieldschanged
        End Get
        Set(ByVal Value As Boolean)
            m_fieldschanged = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens an empty MDI child window; the counter is incremented before use, so the first window
    ''' is titled "Ventana 1".
    ''' </summary>
    Private Sub ShowNewForm(ByVal sender As Object, ByVal e As EventArgs)
        ' Create a new instance of the form to be created.
        Dim ChildForm As New System.Windows.Forms.Form

        ' Set the Parent Form of the Child window.
        ChildForm.MdiParent = Me

        ' Display the new form.
        m_ChildFormNumber += 1
        ChildForm.Text = "Ventana " & m_ChildFormNumber
        ChildForm.Show()
    End Sub

    Private Sub ExitToolsStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub StatusBarToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Make the StatusBar visible.
        StatusStrip.Visible = StatusBarToolStripMenuItem.Checked
    End Sub

    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Apply a cascade format.
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub TileVerticleToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Apply a vertically tiled format.
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Apply a horizontally tiled format.
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub ArrangeIconsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Apply an arrageent of icons to child windows.
        Me.LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub

    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Closing a child removes it from MdiChildren, but For Each walks the array returned by
        ' the property, so every child present at the start is visited.
        Dim ChildForm As Form
        ' Close all child forms of the parent.
        For Each ChildForm In Me.MdiChildren
            ChildForm.Close()
        Next
    End Sub

    Private Sub OptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionsToolStripMenuItem.Click
        ' The config dialog gets the data folder; on OK the schema and workbook are rebuilt in the
        ' background from the new settings.
        Dim dlg As New frmConfig(m_baseDataPath)
        Dim ret As DialogResult = dlg.ShowDialog
        If ret = Windows.Forms.DialogResult.OK Then
            BgWorkerUpdateFiles.RunWorkerAsync()
        End If
    End Sub

    Private Sub frmParent_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Startup sequence. Make sure a config file exists, apply branding, check for a program
        ' update (which may close the form), download changed data files, then rebuild or ask for
        ' configuration as needed.
        Try
            Dim bNeedUpdate As Boolean
            Dim ArchCfg As New IO.FileInfo(m_baseDataPath & cConst.CONST_FILE_CONFIG)
            ' On first run the per-user folder has no config, so the copy shipped in the install
            ' folder is copied in. If that copy fails, startup stops here with no branding or
            ' downloads.
            If Not ArchCfg.Exists Then
                ArchCfg = New IO.FileInfo(Application.StartupPath & "/" & cConst.CONST_FILE_CONFIG)
                Try
                    ArchCfg.CopyTo(m_baseDataPath & cConst.CONST_FILE_CONFIG)
                Catch ex As Exception
                    MessageBox.Show("ERROR: No se tiene acceso al directorio de datos, consulte con su administrador del sistema", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End Try
            End If
            ' Runs after the config file is guaranteed to exist, because setMode and
            ' checkForProgramUpdates both load parameters from it.
            setMode()
            checkForProgramUpdates()
            ' checkForProgramUpdates closes the form when it starts the updater.
            If Me.IsDisposed Then Return
            ' searchModifications is called without a worker, so progress is shown by setting the
            ' status strip directly and forcing a repaint, since the UI thread is busy.
            ToolStripProgressBar1.Visible = True
            ToolStripProgressBar1.Value = 20
            ToolStripStatusLabel1.Visible = True
            ToolStripStatusLabel1.Text = "Buscando actualizaciones en el servidor"
            Me.Refresh()

            ' CreateDirectory does nothing if the folder already exists, so this is harmless on
            ' every start.
            IO.Directory.CreateDirectory(m_baseDataPath & cConst.CONST_BASE_DIR)
            bNeedUpdate = searchModifications(Nothing)
            ToolStripProgressBar1.Visible = False
            ToolStripProgressBar1.Value = 100
            ToolStripStatusLabel1.Visible = True
            ToolStripStatusLabel1.Text = ""
            Dim ArchEmpresa As New IO.FileInfo(m_baseDataPath & cConst.CONST_FILE_SEDEMPRESA)
            ' A missing company schema means the schema has never been built. The user is asked to
            ' configure, and then the full rebuild runs whatever the dialog result was.
            If Not ArchEmpresa.Exists Then
                MessageBox.Show("Debe configurar el aplicativo para empezar a trabajar.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Dim dlg As New frmConfig(m_baseDataPath)
                dlg.ShowDialog()
                hidemenus()
                BgWorkerUpdateFiles.RunWorkerAsync()
            ElseIf bNeedUpdate Then
                hidemenus()
                m_forceupdate = True
                BgWorkerUpdateFiles.RunWorkerAsync()
            End If
            Me.MenuStrip.Focus()
        Catch ex As Exception
            MessageBox.Show("Error: " + ex.Message)
        End Try
    End Sub

    Private Sub FRMParent_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Set here because Load fires before Shown, and everything else builds its paths from
            ' this value.
            m_baseDataPath = Application.UserAppDataPath & "/"
            ' KeyPreview lets the form's KeyDown and KeyUp handlers see the Ctrl+Shift+F7 mode
            ' switch even when a child control has focus.
            Me.KeyPreview = True
            Dim ctl As Control
            ' The MDI client area is a child control of the form; only its background is changed,
            ' so the MDI background is white.
            For Each ctl In Controls
                If TypeOf ctl Is MdiClient Then
                    ctl.BackColor = Color.White
                End If
            Next

            ToolStripProgressBar1.Visible = False

        Catch ex As Exception
            MessageBox.Show("Error: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the data model in three stages. First, copy the common schema to the profile schema
    ''' and merge in the mandatory fields of each selected extension profile. Next, copy that result
    ''' to the company schema and mark the user's optional fields. Last, create or update the Excel
    ''' template from the company schema. Progress goes 0, 20, 40, 50, then 60 and 80 from
    ''' updateExcel, then 100.
    ''' </summary>
    Private Sub buildSchema(ByVal worker As BackgroundWorker)
        Dim Arch As IO.FileInfo
        Dim param As cParams
        Dim sch As cSchema
        Dim schemaProfiles As cSchema
        Try
            If Not worker Is Nothing Then
                worker.ReportProgress(0, "Construyendo modelo de datos")
            End If

            Arch = New IO.FileInfo(m_baseDataPath & cConst.CONST_FILE_SEDCOMUN)
            If Not Arch.Exists Then
                MessageBox.Show("Error: No se encuentra el esquema base.")
                Exit Sub
            End If
            ' Overwrite is True, so each rebuild starts from the common schema and earlier profile
            ' merges do not accumulate.
            Arch.CopyTo(m_baseDataPath & cConst.CONST_FILE_SEDPROFILE, True)

            sch = New cSchema(m_baseDataPath & cConst.CONST_FILE_SEDPROFILE)
            param = New cParams
            param = param.LoadParam()
            If Not worker Is Nothing Then
                worker.ReportProgress(20, "Revisando perfiles")
            End If
            ' GDSNProfile holds extension IDs, each ending with ";". The loop only handles a
            ' segment followed by a ";". For example, "A;B;" processes A and then B, while in
            ' "A;B" only A is processed. A leading ";" (pos 0) ends the loop at once.
            If param.GDSNProfile.Trim.Length > 0 Then
                Dim pos As Integer
                Dim arrProfileTmp As String
                arrProfileTmp = param.GDSNProfile
                pos = arrProfileTmp.IndexOf(";")
                While pos > 0
                    Dim id As String = arrProfileTmp.Substring(0, pos)
                    Try
                        ' When the ";" is the last character, Substring(pos + 1) returns an empty
                        ' string, IndexOf then gives -1 and the loop ends.
                        arrProfileTmp = arrProfileTmp.Substring(pos + 1)
                    Catch ex As Exception
                        arrProfileTmp = ""
                    End Try

                    Dim xmlExt As New Xml.XmlDocument
                    xmlExt.XmlResolver = Nothing
                    ' The extension catalog is reloaded for each ID. Each Extension entry must
                    ' have exactly one match by its ID child; zero or several matches abort the
                    ' whole rebuild through the outer Catch.
                    xmlExt.Load(m_baseDataPath & cConst.CONST_FILE_SEDS)
                    Dim nodeMain As Xml.XmlElement = xmlExt.DocumentElement
                    Dim nodeList As Xml.XmlNodeList = nodeMain.SelectNodes("Extension[ID='" & id & "']")
                    If Not nodeList Is Nothing Then
                        If nodeList.Count = 0 Then
                            Throw New Exception("No se encuentra el perfil seleccionado.")
                        ElseIf nodeList.Count > 1 Then
                            Throw New Exception("Fichero de configuración de perfiles erroneo.")
                        Else
                            Dim xNodeFile As XmlNode = nodeList.Item(0).SelectSingleNode("File")
                            ' The extension's File element names a schema file inside the base
                            ' directory where downloaded files are kept.
                            schemaProfiles = New cSchema(m_baseDataPath & cConst.CONST_BASE_DIR & xNodeFile.InnerText.Trim)

                            Dim arrFieldsAdd As ArrayList = schemaProfiles.getMandatoryFields(True)
                            Dim fld As cSchemaNode
                            ' Each mandatory field of the profile schema is marked mandatory in
                            ' the profile schema being built, so several profiles add up their
                            ' requirements.
                            For Each fld In arrFieldsAdd
                                sch.setMandatoryField(fld)
                            Next fld
                        End If
                    Else
                        Throw New Exception("No se encuentra el perfil en el fichero de configuración.")
                    End If
                    pos = arrProfileTmp.IndexOf(";")
                End While

            End If
            ' The profile schema is saved before it is copied, because the next stage reads it
            ' back from disk.
            sch.saveSchematoFile()

            'hacemos el schema ampliado que se usará para construir los templates

            Arch = New IO.FileInfo(m_baseDataPath & cConst.CONST_FILE_SEDPROFILE)
            If Not Arch.Exists Then
                MessageBox.Show("Error: No se encuentra el esquema base.")
                Exit Sub
            End If
            ' The company schema is rebuilt from the just-saved profile schema, so user options
            ' never leak into the profile schema used for validation.
            Arch.CopyTo(m_baseDataPath & cConst.CONST_FILE_SEDEMPRESA, True)
            schemaProfiles = New cSchema(m_baseDataPath & cConst.CONST_FILE_SEDEMPRESA)
            If Not worker Is Nothing Then
                worker.ReportProgress(40, "Añadimos campos opcionales")
            End If
            ' User-chosen optional fields are marked mandatory only in the company schema. They
            ' appear as template columns but are not required by the profile schema that checkXML
            ' validates against.
            For Each field As String In param.OptionFields
                schemaProfiles.setMandatoryField(field)
            Next

            schemaProfiles.saveSchematoFile()

            If Not worker Is Nothing Then
                worker.ReportProgress(50, "Generando plantilla de entrada de datos... Este proceso puede tardar unos minutos")
            End If

            ' BuildExcel runs last because it reads the company schema saved just above.
            BuildExcel(worker)

            If Not worker Is Nothing Then
                worker.ReportProgress(100, "")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            worker.ReportProgress(100, "")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses between generating a fresh workbook and updating the existing one, so the user's
    ''' entered data survives a rebuild whenever the file already exists.
    ''' </summary>
    Private Sub BuildExcel(ByVal worker As BackgroundWorker)
        Dim Arch As IO.FileInfo
        Arch = New IO.FileInfo(m_baseDataPath & cConst.CONST_FILE_EXCEL)

        If Not Arch.Exists Then 'Creamos el fichero excel con los datos actuales
            newExcel(worker)
        Else
            updateExcel(worker) 'Actualizamos la información del Excel
        End If
    End Sub

    ''' <summary>
    ''' Writes the whole template from the company schema; the worker argument is not used here.
    ''' </summary>
    Private Sub newExcel(ByVal worker As BackgroundWorker)
        Dim schemaProfiles As cSchema
        schemaProfiles = New cSchema(m_baseDataPath & cConst.CONST_FILE_SEDEMPRESA)
        schemaProfiles.toExcel(m_baseDataPath & cConst.CONST_FILE_EXCEL)
    End Sub

    Private Sub updateExcel(ByVal worker As BackgroundWorker)
        Dim arrfields As ArrayList
        Dim schemaProfiles As cSchema
        schemaProfiles = New cSchema(m_baseDataPath & cConst.CONST_FILE_SEDEMPRESA)
        ' Asks the schema which workbook fields must be removed when compared with the current
        ' company schema.
        arrfields = schemaProfiles.getDeleteFieldsExcel(m_baseDataPath & cConst.CONST_FILE_EXCEL)

        If Not worker Is Nothing Then
            worker.ReportProgress(60, "Generando plantilla de entrada de datos... Este proceso puede tardar unos minutos")
        End If

        ' When columns would be removed, the user confirms them in frmDeleteList and only the
        ' returned selection is deleted. If the user cancels, the workbook is left untouched for
        ' this rebuild.
        If arrfields.Count > 0 Then
            'formamos una lista de los campos que se borrarán en el excel
            Dim dlg As New frmDeleteList(arrfields)
            Dim ret As DialogResult = dlg.ShowDialog
            If ret = Windows.Forms.DialogResult.OK Then
                'borramos del excel los campos de borrado

                If Not worker Is Nothing Then
                    worker.ReportProgress(80, "Generando plantilla de entrada de datos... Este proceso puede tardar unos minutos")
                End If
                schemaProfiles.updateExcel(m_baseDataPath & cConst.CONST_FILE_EXCEL, dlg.retArr, m_forceupdate)
            End If
        Else
            'Añadimos los campos obligatorios que faltan
            If Not worker Is Nothing Then
                worker.ReportProgress(80, "Generando plantilla de entrada de datos... Este proceso puede tardar unos minutos")
            End If
            ' No removals, so the empty list is passed and the update only adds the mandatory
            ' fields still missing.
            schemaProfiles.updateExcel(m_baseDataPath & cConst.CONST_FILE_EXCEL, arrfields, m_forceupdate)
        End If
        m_forceupdate = True
    End Sub

    'Construimos el fichero XML de entrada de datos a partir del fichero Excel
    Private Sub buildXML()
        ' The workbook is converted to the data XML using the profile schema. A non-empty return
        ' string is an error message, which is thrown so validatefile can collect it.
        Dim sch As New cSchema(m_baseDataPath & cConst.CONST_FILE_SEDPROFILE)
        Dim result As String = sch.GenerateXMLfromExcel(m_baseDataPath & cConst.CONST_FILE_EXCEL, m_baseDataPath & cConst.CONST_FILE_XML)

        If Not result.Trim.Length = 0 Then
            Throw New Exception(result)
        End If
    End Sub

    ' Búsqueda de si existe alguna actualización del programa
    Private Sub checkForProgramUpdates()
        ' The install folder is sent so the service can report which program files differ. Any
        ' returned file means an update is pending, and control passes to the external updater.
        Dim path As String = Application.StartupPath & "\"
        Dim param As New cParams
        param = param.LoadParam()
        Dim sedWS As SEDWSWrapper = New SEDWSWrapper(param.URLWebService)
        If param.proxy Then
            sedWS.setProxy(param.proxyIP, param.proxyDomain, param.proxyUser, param.proxyPass, param.proxyPort)
        End If
        Dim arrFileList() As SEDWebservice.Archivo = sedWS.obtenerListadoFiltradoPrograma(path)
        If arrFileList.Length > 0 Then
            For idx As Integer = 0 To arrFileList.Length - 1
                ' Only the updater itself is downloaded here; the updater replaces the other
                ' program files after this process exits.
                If arrFileList(idx).Nombre.ToUpper.Equals("SEDUPDATER.EXE") Then
                    sedWS.bajarArchivoPrograma(Application.StartupPath, arrFileList(idx).Nombre)
                    ' Pauses one second after the download before the updater is started from
                    ' disk.
                    System.Threading.Thread.Sleep(1000)
                End If
            Next
            Dim proxyData As String = ""
            If param.proxy Then proxyData = " " & param.proxyIP & " " & param.proxyDomain & " " & param.proxyUser & " " & param.proxyPass & " " & param.proxyPort
            ' Arguments are the service URL, then the quoted path of this executable, then the
            ' five proxy values when a proxy is configured, all separated by single spaces.
            Dim startinfo As New ProcessStartInfo(IO.Path.GetFullPath(path & "SEDUpdater.exe"), param.URLWebService & " " & """" & Application.ExecutablePath & """" & proxyData)
            Process.Start(startinfo)
            ' Closing the main form ends the application so the updater can replace its files.
            ' frmParent_Shown checks IsDisposed right after this call.
            Me.Close()
        End If
    End Sub

    'Proceso de búsqueda de ficheros modificados
    'Se bajan uno a uno y devuelve true si uno de ellos necesita generar el excel
    Private Function searchModifications(ByVal worker As BackgroundWorker) As Boolean
        Try
            Dim result() As SEDGenerator.SEDWebservice.Archivo
            Dim strFilesLoad As String
            If Not worker Is Nothing Then
                worker.ReportProgress(0, "Buscando fichero modificados...")
            End If
            Dim param As New cParams
            param = param.LoadParam()
            Dim sedWS As SEDWSWrapper = New SEDWSWrapper(param.URLWebService)
            If param.proxy Then
                sedWS.setProxy(param.proxyIP, param.proxyDomain, param.proxyUser, param.proxyPass, param.proxyPort)
            End If
            Dim filedir As String = m_baseDataPath & "\files"
            result = sedWS.obtenerListadoFiltrado(filedir)
            strFilesLoad = ""
            If Not worker Is Nothing Then
                worker.ReportProgress(50, "Buscando fichero modificados...")
            End If
            Dim arch As SEDGenerator.SEDWebservice.Archivo
            For Each arch In result
                Dim filename As String
                filename = arch.Nombre
                ' OrElse means a name that resolves outside the folder is rejected before any
                ' download is tried; either case aborts the remaining downloads.
                If Not isInsideFolder(filedir, filename) OrElse Not sedWS.bajarArchivo(filedir, filename) Then
                    Throw New Exception("Fallo al bajar el archivo " & filename)
                End If
                ' Names are joined with a leading ";". For example, a.xml then b.xsd gives
                ' ";a.xml;b.xsd", which makes the check below return True.
                strFilesLoad = strFilesLoad & ";" & filename

            Next
            If Not worker Is Nothing Then
                worker.ReportProgress(100, "")
            End If

            ' The test is a plain substring match, case-sensitive, anywhere in the joined names.
            If strFilesLoad.Contains(".xsd") Or strFilesLoad.Contains("Dictionary.") Then
                Return True
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK)
        End Try
    End Function

    ''' <summary>
    ''' Resolves the combined path and checks that it stays under the folder. For example, folder
    ''' "C:\d\files" with "..\x.txt" resolves to "C:\d\x.txt", which does not start with
    ''' "C:\d\files\", so the result is False. The trailing separator stops "C:\d\files2\..." from
    ''' counting as inside.
    ''' </summary>
    Private Function isInsideFolder(ByVal folder As String, ByVal fileName As String) As Boolean
        Dim basePath As String = IO.Path.GetFullPath(folder).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim fullPath As String = IO.Path.GetFullPath(IO.Path.Combine(folder, fileName))
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Validation in two passes, with the outcome left in arrErr. First, build the XML from the
    ''' workbook and check it against the profile schema. Only if that is clean, evaluate the
    ''' formula rules article by article, stopping at the first article that breaks a rule.
    ''' </summary>
    Private Sub validatefile(ByVal worker As System.ComponentModel.BackgroundWorker)
        Try
            Dim msgError As String = ""

            worker.ReportProgress(0, "Inicio proceso")
            Try
                buildXML()
            Catch ex As Exception
                ' "GENERAR" from buildXML is not treated as an error, so validation goes on with
                ' the XML file on disk.
                If Not ex.Message.CompareTo("GENERAR") = 0 Then
                    msgError = ex.Message
                End If
            End Try

            Dim sc As New cSchema(m_baseDataPath & cConst.CONST_FILE_SEDPROFILE)
            Dim xml As New Xml.XmlDocument
            xml.XmlResolver = Nothing
            xml.Load(m_baseDataPath & cConst.CONST_FILE_XML)

            worker.ReportProgress(20, "Validando contra esquema")
            ' checkXML returns the schema validation messages; a new list replaces any earlier
            ' contents of arrErr.
            arrErr = sc.checkXML(xml)
            If arrErr.Count > 0 Or msgError.Length > 0 Then
                worker.ReportProgress(100, "")
                If msgError.Length > 0 Then
                    If arrErr.Count = 0 Then
                        arrErr.Add(msgError)
                    Else
                        ' When schema errors exist, the build message is trimmed to the text after
                        ' its first "-" (only if that "-" is past index 1) and placed second. For
                        ' example, "E12 - Campo X" becomes "Campo X".
                        Dim pos As Integer = msgError.IndexOf("-")
                        If pos > 1 Then
                            msgError = msgError.Substring(pos + 1).Trim
                        End If
                        arrErr.Insert(1, msgError)
                    End If
                End If

                Exit Sub
            End If

            Dim nodeMain As Xml.XmlElement = xml.DocumentElement
            worker.ReportProgress(50, "Validando formulas")
            ' Each ArticuloSED element is one data row; formulas are evaluated with that row as
            ' context.
            Dim nodeList As Xml.XmlNodeList = nodeMain.SelectNodes("ArticuloSED")
            For Each xNodeArt As Xml.XmlNode In nodeList
                Dim xmlFormula As New Xml.XmlDocument
                xmlFormula.XmlResolver = Nothing
                ' The rules file is reloaded and arrErr emptied for each article, so the list only
                ' ever holds the errors of the row being reported.
                xmlFormula.Load(m_baseDataPath & cConst.CONST_FILE_VALIDATE)
                arrErr.Clear()
                Dim nodeMainF As Xml.XmlElement = xmlFormula.DocumentElement
                Dim nodeListF As Xml.XmlNodeList = nodeMainF.SelectNodes("Formula")
                Dim param As New cParams
                param = param.LoadParam()
                Dim arrProfile() As String = Nothing
                Try
                    ' Profile IDs are split on ";" with empty entries dropped, so "A;B;" yields A
                    ' and B, the same IDs buildSchema merged.
                    arrProfile = param.GDSNProfile.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                Catch ex As Exception

                End Try

                For Each xNodeFormula As Xml.XmlNode In nodeListF
                    Dim formula As String = xNodeFormula.SelectSingleNode("Value").FirstChild.InnerText
                    Try
                        Dim arrProfileFormula() As String
                        If Not xNodeFormula.Attributes("Extensions") Is Nothing Then
                            arrProfileFormula = xNodeFormula.Attributes("Extensions").Value.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        Else
                            arrProfileFormula = Nothing
                        End If
                        Dim ruleOn As Boolean = False
                        ' A rule with no Extensions attribute, or an empty one, applies to every
                        ' profile. Otherwise it applies when any configured profile ID appears in
                        ' its comma-separated list.
                        If arrProfileFormula Is Nothing OrElse arrProfileFormula.Length = 0 Then
                            ruleOn = True
                        Else
                            For idx As Integer = 0 To arrProfile.Length - 1
                                If Array.IndexOf(Of String)(arrProfileFormula, arrProfile(idx)) >= 0 Then
                                    ruleOn = True
                                    Exit For
                                End If
                            Next idx
                        End If
                        Try
                            If ruleOn Then
                                Dim exp As New ExpressionEvaluation.ExpressionEval(formula, xml, xNodeArt)
                                ' A formula that evaluates to True marks a violation, and the
                                ' rule's Message text is reported.
                                If exp.EvaluateBool Then
                                    arrErr.Add(xNodeFormula.SelectSingleNode("Message").FirstChild.InnerText)
                                End If
                            End If
                        Catch ex3 As ExpressionEvaluation.NotFoundNodeException
                            'No hacemos nada ...
                        End Try
                    Catch ex2 As Exception
                        ' Any other failure, including a missing Value or Message element, is
                        ' reported with the formula text so the bad rule can be found.
                        arrErr.Add(ex2.Message & "(Expresion: " & formula & ")")
                    End Try
                Next
                If arrErr.Count > 0 Then
                    ' The row label comes from the article's first attribute and goes at the head
                    ' of the list, ahead of that row's messages.
                    arrErr.Insert(0, "Error en fila " & xNodeArt.Attributes(0).Value)
                    worker.ReportProgress(100, "")
                    Exit Sub
                End If

            Next
            worker.ReportProgress(100, "")

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK)
            ' An unexpected failure becomes a one-entry error list, so the completed handlers
            ' still report it.
            arrErr = New ArrayList From {ex.Message}
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same rebuild as the toolbar button, but does not disable the menus while it runs.
    ''' </summary>
    Private Sub ReconstruirDatosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            BgWorkerUpdateFiles.RunWorkerAsync()
        Catch ex As Exception
            MessageBox.Show("ERROR construcción esquema" & ex.Message)
        End Try
    End Sub

    Private Sub ValidarDatosToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValidarDatosToolStripMenuItem.Click
        Try
            BgWorkerValidate.RunWorkerAsync()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    Private Sub CamposOpcionalesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Field selection opens as a non-modal MDI child. HandleTheClose expects the closing
        ' frmTreeFields as its sender.
        Dim frm As New frmTreeFields(m_baseDataPath)
        frm.MdiParent = Me
        frm.Show()

    End Sub

    Private Sub ConfiguraciónConexiónToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfiguraciónConexiónToolStripMenuItem.Click
        Dim frm As New frmConfigConexion
        frm.ShowDialog()

    End Sub

    Private Sub BuscarFicherosModificadosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            BgWorkerDown.RunWorkerAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ERROR")
        End Try
    End Sub

    Private Sub BgWorkerUpdateFiles_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BgWorkerUpdateFiles.DoWork
        Dim worker As BackgroundWorker = sender
        buildSchema(worker)
    End Sub

    ''' <summary>
    ''' One progress handler for all four workers. It runs on the UI thread, shows the worker's
    ''' message, and hides the bar when a worker reports 100.
    ''' </summary>
    Private Sub BgWorkerUpdateFiles_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BgWorkerUpdateFiles.ProgressChanged, BgWorkerValidate.ProgressChanged, _
                                                                                                     BgWorkerBuildCSV.ProgressChanged, _
                                                                                                     BgWorkerDown.ProgressChanged

        ToolStripProgressBar1.Visible = True
        ToolStripProgressBar1.Value = e.ProgressPercentage
        ToolStripStatusLabel1.Visible = True
        ' UserState is the message string each worker passes to ReportProgress.
        ToolStripStatusLabel1.Text = e.UserState
        Me.Refresh()
        If e.ProgressPercentage = 100 Then
            ToolStripProgressBar1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shared by the rebuild and download workers. It re-enables the menus that callers disabled,
    ''' and opens the workbook if a build was started only to create it.
    ''' </summary>
    Private Sub BgWorkerUpdateFiles_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BgWorkerUpdateFiles.RunWorkerCompleted, BgWorkerDown.RunWorkerCompleted
        ToolStripProgressBar1.Visible = False
        ToolStripStatusLabel1.Visible = True
        showmenus()
        If m_openexcel Then
            m_openexcel = False
            Dim app As New Excel.Application
            ' The Excel automation object is only used to find Excel's install folder. The
            ' workbook is opened by launching Excel.exe as a separate process, and the automation
            ' instance is then closed.
            Shell(app.Path & "/Excel.exe """ & m_baseDataPath & cConst.CONST_FILE_EXCEL & """", AppWinStyle.MaximizedFocus)
            app.Quit()
            app = Nothing
        End If
    End Sub

    Private Sub BgWorkerValidate_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BgWorkerValidate.DoWork
        Dim worker As ComponentModel.BackgroundWorker = sender
        validatefile(worker)
    End Sub

    Private Sub hidemenus()
        Me.MenuStrip.Enabled = False
        Me.ToolStrip1.Enabled = False
    End Sub

    Private Sub showmenus()
        Me.MenuStrip.Enabled = True
        Me.ToolStrip1.Enabled = True
    End Sub

    Private Sub GenerarCsvToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GenerarCsvToolStripMenuItem.Click
        Try
            ' Reuses the toolbar's CSV flow, so both entry points share the same dialog and
            ' worker.
            ToolStripButton4_Click(sender, e)
        Catch ex2 As System.Xml.Xsl.XsltException
            System.Windows.Forms.MessageBox.Show(ex2.Message)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim aAbout As New AboutSED
        aAbout.ShowDialog()
    End Sub

    Private Sub BgWorkerDown_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BgWorkerDown.DoWork
        Dim worker As BackgroundWorker = sender
        searchModifications(worker)
    End Sub

    Private Sub BgWorkerBuildCSV_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BgWorkerBuildCSV.DoWork

        Dim worker As BackgroundWorker = sender
        ' Uses the path stored by ToolStripButton4_Click before it started this worker.
        buildCSV(m_filecsv, worker)
    End Sub

    ''' <summary>
    ''' Validates first and writes nothing if validation produced errors;
    ''' BgWorkerBuildCSV_RunWorkerCompleted then shows arrErr. If clean, it generates an XSL
    ''' stylesheet from the CSV transform definition and applies it to the data XML to write the
    ''' chosen file.
    ''' </summary>
    Private Sub buildCSV(ByVal filecsv As String, ByVal worker As System.ComponentModel.BackgroundWorker)
        worker.ReportProgress(20, "Inicio proceso")
        Try
            'Primero validamos

            Me.validatefile(worker)
            ' arrErr is left as Nothing or empty by a clean validation, so only real errors stop
            ' the export.
            If Not arrErr Is Nothing AndAlso arrErr.Count > 0 Then
                worker.ReportProgress(100, "")
                Exit Sub
            End If
            'Creamos el fichero xsl
            Dim xsl As New cXSL(m_baseDataPath & cConst.CONST_FILE_XSL)
            ' The stylesheet is regenerated on each export from the transform definition file, so
            ' changes to that file apply without a rebuild.
            xsl.csvToXSL(m_baseDataPath & cConst.CONST_FILE_TRANSFORM_CSV)

            'Creamos el fichero csv
            Dim transform As New System.Xml.Xsl.XslCompiledTransform
            worker.ReportProgress(60, "Generando CSV")
            transform.Load(m_baseDataPath & cConst.CONST_FILE_XSL)
            worker.ReportProgress(80, "Cargada xsl")
            transform.Transform(m_baseDataPath & cConst.CONST_FILE_XML, filecsv)
            worker.ReportProgress(90, "Transformación aplicada")

        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Error generación CSV", MessageBoxButtons.OK)
        End Try
        ' Runs even after an error, so the progress handler hides the bar.
        worker.ReportProgress(100, "")
    End Sub

    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        ' Same as the Options menu, but the menus stay disabled until the rebuild worker
        ' completes.
        Dim frm As New frmConfig(m_baseDataPath)
        Dim ret As DialogResult = frm.ShowDialog
        If ret = Windows.Forms.DialogResult.OK Then
            hidemenus()
            BgWorkerUpdateFiles.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' When the field selection form closes with OK, the template is rebuilt so the new optional
    ''' fields become columns.
    ''' </summary>
    Private Sub HandleTheClose(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frm As frmTreeFields = sender
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
            hidemenus()
            BgWorkerUpdateFiles.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Download check without the startup rebuild logic; the return value of searchModifications is
    ''' ignored on this path.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        hidemenus()
        BgWorkerDown.RunWorkerAsync()
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        hidemenus()
        Try
            BgWorkerUpdateFiles.RunWorkerAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        hidemenus()
        BgWorkerValidate.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Menus are disabled before the dialog. Cancelling re-enables them here; otherwise
    ''' BgWorkerBuildCSV_RunWorkerCompleted re-enables them after the export.
    ''' </summary>
    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        hidemenus()
        If m_filecsv.Length <> 0 Then
            SaveFileCSV.FileName = m_filecsv
        End If
        SaveFileCSV.Filter = "Fichero csv(*.csv)|*.csv"

        Dim ret As DialogResult = SaveFileCSV.ShowDialog
        If ret = Windows.Forms.DialogResult.OK Then
            m_filecsv = SaveFileCSV.FileName
            BgWorkerBuildCSV.RunWorkerAsync()
        Else
            showmenus()
        End If
    End Sub

    Private Sub BgWorkerValidate_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BgWorkerValidate.RunWorkerCompleted
        If Not arrErr Is Nothing Then
            If arrErr.Count > 0 Then
                Dim msg As New frmMessages(arrErr)
                msg.MdiParent = Me
                msg.Show()
            Else
                MessageBox.Show("Formato de fichero correcto", "Mensaje", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Formato de fichero correcto", "Mensaje", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        arrErr = Nothing
        ToolStripProgressBar1.Visible = False
        ToolStripStatusLabel1.Visible = True
        showmenus()

    End Sub

    Private Sub ToolBarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ToolStrip1.Visible = ToolBarToolStripMenuItem.Checked
    End Sub

    Private Sub ReconstruirDatosToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        hidemenus()
        Try
            BgWorkerUpdateFiles.RunWorkerAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BuscarFicherosModificadosToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuscarFicherosModificadosToolStripMenuItem.Click
        hidemenus()
        BgWorkerDown.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Opens the data-entry workbook. If it does not exist yet, it is built in the background and
    ''' opened by the completed handler through m_openexcel. Otherwise a notice may be shown first,
    ''' depending on the saved DontShowAlert setting.
    ''' </summary>
    Private Sub ToolStripButton1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Dim ArchEmpresa As New IO.FileInfo(m_baseDataPath & cConst.CONST_FILE_EXCEL)
        Dim doOpen As Boolean
        If Not ArchEmpresa.Exists Then
            hidemenus()
            m_openexcel = True
            BgWorkerUpdateFiles.RunWorkerAsync()
        Else
            Dim param As New cParams
            param = param.LoadParam()
            If param.DontShowAlert = False Then
                Dim frm As New dlgAlert

                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    doOpen = True
                    ' Unticking "show more" in the notice saves DontShowAlert as True, so later
                    ' clicks open the workbook directly. The setting is saved only when the notice
                    ' is accepted.
                    If Not frm.ShowMore Then
                        param.DontShowAlert = True
                    Else
                        param.DontShowAlert = False
                    End If
                    param.SaveXml()

                End If
            Else
                doOpen = True
            End If
            ' doOpen stays False when the notice is cancelled, so nothing is opened.
            If doOpen Then
                Dim app As New Excel.Application
                Shell(app.Path & "/Excel.exe """ & m_baseDataPath & cConst.CONST_FILE_EXCEL & """", AppWinStyle.MaximizedFocus)
                app.Quit()
                app = Nothing
            End If
        End If

    End Sub

    Private Sub BgWorkerBuildCSV_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BgWorkerBuildCSV.RunWorkerCompleted
        ' Shows validation or export errors in an MDI message window; a clean export shows
        ' nothing.
        If Not arrErr Is Nothing AndAlso arrErr.Count > 0 Then
            Dim msg As New frmMessages(arrErr)
            msg.MdiParent = Me
            msg.Show()
        End If
        arrErr = Nothing
        ToolStripProgressBar1.Visible = False
        ToolStripStatusLabel1.Visible = True
        showmenus()
    End Sub

    Private Sub StatusBarToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusBarToolStripMenuItem.Click
        ' Make the StatusBar visible.
        StatusStrip.Visible = StatusBarToolStripMenuItem.Checked
    End Sub

    Private Sub ToolBarToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolBarToolStripMenuItem.Click
        ToolStrip1.Visible = ToolBarToolStripMenuItem.Checked
    End Sub

    ''' <summary>
    ''' Ctrl+Shift+F7 is caught on key release from the menu, the toolbar or the form (through
    ''' KeyPreview) and triggers the mode switch.
    ''' </summary>
    Private Sub MenuStrip_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MenuStrip.KeyUp, ToolStrip1.KeyUp, Me.KeyUp
        If e.Control = True And e.Shift = True And e.KeyCode = Keys.F7 Then
            changeMode()
        End If
    End Sub

    ''' <summary>
    ''' Applies title, background logo and icon visibility from the saved eci_mode flag; it only
    ''' reads parameters.
    ''' </summary>
    Private Sub setMode()
        Dim param As New cParams
        param = param.LoadParam
        If param.eci_mode Then
            Me.Text = "Carga de Datos para Almacenes Modelo"
            Me.BackgroundImage = My.Resources.logoeci
            Me.ShowIcon = False
        Else
            Me.Text = "Servicio Entrada de Datos"
            Me.BackgroundImage = My.Resources.logoaecocdata
            Me.ShowIcon = True
        End If

    End Sub

    Private Sub frmParent_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Control = True And e.Shift = True And e.KeyCode = Keys.F7 Then
            changeMode()
        End If
    End Sub

    ''' <summary>
    ''' The switch only goes from eci_mode True to False, after the user confirms the warning.
    ''' Nothing here sets it back, and the change is saved before the branding is reapplied.
    ''' </summary>
    Public Sub changeMode()
        Dim param As New cParams
        param = param.LoadParam()
        If param.eci_mode Then
            If MessageBox.Show("Está desbloqueando el programa SED - Servicio de Entrada de Datos, para poder utilizarlo con otros clientes. " & vbCrLf & vbCrLf & _
                               "Aceptando, podrá utilizar modelos de datos y validaciones de otros clientes, pero no podrá volver a la versión del SED exclusiva para Almacenes Modelo." & vbCrLf & _
                               vbCrLf & "¿Desea continuar? ", "Cambio modo", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                param.eci_mode = Not param.eci_mode
                param.SaveXml()
                setMode()
            End If
        End If

    End Sub
End Class
