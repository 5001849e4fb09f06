Imports System.Reflection

''' <summary>
''' El diálogo Modelo de datos (frmConfig), abierto y manejado como lo hace el usuario. Necesita
''' una pantalla X, como el programa.
''' </summary>
Public Class ModeloDeDatosTests

    Private Const OPCIONAL As String = "InformationProviderOfTradeItem.nameOfInformationProvider"

    Private Shared Function miembro(ByVal frm As frmConfig, ByVal nombre As String) As Object
        Return GetType(frmConfig).GetProperty(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm, Nothing)
    End Function

    Private Shared Function nodo(ByVal arbol As TreeView, ByVal tag As String) As TreeNode
        For Each grupo As TreeNode In arbol.Nodes
            For Each campo As TreeNode In grupo.Nodes
                If CStr(campo.Tag) = tag Then Return campo
            Next
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub CambiarDePerfilYGuardarConservaSoloLoElegido()
        Dim param As cParams = Datos.Preparar()
        param.GDSNProfile = "ALIM;"
        param.OptionFields = New ArrayList From {OPCIONAL}
        param.SaveXml()

        Dim frm As New frmConfig(Datos.Carpeta())
        frm.Show()
        Dim perfiles As ListBox = miembro(frm, "ListBoxPro")
        Dim arbol As TreeView = miembro(frm, "TreeViewFields")
        Assert.True(nodo(arbol, OPCIONAL).Checked)

        ' De Alimentación a Almacenes Modelo: primero se marca el nuevo y luego se desmarca el otro.
        perfiles.SetSelected(perfiles.Items.IndexOf("Almacenes Modelo"), True)
        perfiles.SetSelected(perfiles.Items.IndexOf("Alimentación"), False)
        Dim obligatorios() As String = Datos.Campos(New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDPROFILE).getMandatoryFields(True))
        Assert.Contains("TradeItemDescriptionInformation1.brandName", obligatorios)
        Assert.DoesNotContain("TradeItemMeasurements.netContent", obligatorios)

        ' El usuario desmarca el campo opcional sin texto de búsqueda, busca, elige inglés y guarda.
        Dim campo As TreeNode = nodo(arbol, OPCIONAL)
        campo.Checked = False
        GetType(frmConfig).GetMethod("TreeViewFields_AfterCheck", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {arbol, New TreeViewEventArgs(campo, TreeViewAction.ByMouse)})
        CType(miembro(frm, "TxtSearchFields"), TextBox).Text = "Marca"
        CType(miembro(frm, "ButSearch"), Button).PerformClick()
        CType(miembro(frm, "ComBoxIdioma"), ComboBox).SelectedItem = "English"
        CType(miembro(frm, "ButSaveClose"), Button).PerformClick()

        Assert.Equal(DialogResult.OK, frm.DialogResult)
        Dim guardado As cParams = New cParams().LoadParam()
        Assert.Equal("ECI;", guardado.GDSNProfile)
        Assert.Equal("EN", guardado.language)
        Assert.DoesNotContain(OPCIONAL, guardado.OptionFields.ToArray())
    End Sub
End Class
