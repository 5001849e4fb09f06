Imports System.IO

Public Class CSchemaTests

    <Fact>
    Public Sub UnPerfilHaceObligatoriosSusCamposYElEsquemaLoGuarda()
        ' Preparar deletes and recopies the files folder and the config, so each test starts from
        ' the shipped model; the tests share that folder, which is why Datos turns off parallel
        ' test runs.
        Dim param As cParams = Datos.Preparar()
        ' Passing "ProfileALIM.xsd" merges that profile's mandatory fields into SEDProfile.xsd,
        ' which starts as a copy of the common schema; SEDEmpresa.xsd is then derived from the
        ' result.
        Datos.ConstruirEsquemas(param, "ProfileALIM.xsd")

        Dim perfil As New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDPROFILE)
        ' getMandatoryFields returns cSchemaNode items; Campos turns each one into a "group.field"
        ' string so that Assert.Contains can match plain names.
        Dim obligatorios() As String = Datos.Campos(perfil.getMandatoryFields(False))
        Assert.Contains("TradeItemIdentification.gtin", obligatorios)
        Assert.Contains("TradeItemMeasurements.netContent", obligatorios)
        Assert.Contains("TradeItemDateInformation.startAvailabilityDate", obligatorios)
        ' Merging the ALIM profile must not make these two fields mandatory.
        Assert.DoesNotContain("TradeItemDescriptionInformation1.brandName", obligatorios)
        Assert.DoesNotContain("ChildTradeItem.gtinOfChildTradeItem", obligatorios)

        ' The common schema is read again after the build to show that the merge wrote only to the
        ' profile copy, so netContent is still optional in SEDComun.
        Dim comun() As String = Datos.Campos(New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDCOMUN).getMandatoryFields(False))
        Assert.DoesNotContain("TradeItemMeasurements.netContent", comun)
    End Sub

    <Fact>
    Public Sub LosCamposOpcionalesElegidosYElGrupoDeUnidadesPasanAlEsquemaDeEmpresa()
        Dim param As cParams = Datos.Preparar()
        ' The list mixes a full "group.field" entry, a bare group name and two malformed entries
        ' (no dot, empty group); each string goes to setMandatoryField, so the build must not fail
        ' on the malformed ones.
        param.OptionFields = New ArrayList From {"TradeItemDescriptionInformation1.brandName", "ChildTradeItem", "SinPunto", ".campo"}
        ' SaveXml stores the config as the program does; ConstruirEsquemas itself reads only
        ' param.OptionFields.
        param.SaveXml()
        Datos.ConstruirEsquemas(param)

        Dim empresa() As String = Datos.Campos(New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDEMPRESA).getMandatoryFields(False))
        Assert.Contains("TradeItemDescriptionInformation1.brandName", empresa)
        ' Choosing only the group name "ChildTradeItem" is expected to make its
        ' gtinOfChildTradeItem field mandatory in the company schema.
        Assert.Contains("ChildTradeItem.gtinOfChildTradeItem", empresa)
        ' A field that was not chosen stays optional even though gtin in the same group is
        ' mandatory.
        Assert.DoesNotContain("TradeItemIdentification.additionalTradeItemIdentification", empresa)
    End Sub

    <Fact>
    Public Sub LosCamposOpcionalesSeListanConSusGruposYFormatos()
        Datos.Preparar()
        ' getNonMandatoryFields(True) is expected to return mandatory fields as well (gtin has
        ' fieldmanda set); nodes are keyed by "group.field", so a repeated key would silently keep
        ' the last node.
        Dim opcionales As ArrayList = New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDCOMUN).getNonMandatoryFields(True)
        Dim porNombre As New Dictionary(Of String, cSchemaNode)
        For Each nodo As cSchemaNode In opcionales
            porNombre(nodo.group & "." & nodo.field) = nodo
        Next
        Assert.True(porNombre("TradeItemIdentification.gtin").fieldmanda)
        Assert.True(porNombre("TradeItemIdentification.gtin").groupmanda)
        Assert.False(porNombre("ChildTradeItem.gtinOfChildTradeItem").groupmanda)
        Assert.False(porNombre("TradeItemMeasurements.netContent").fieldmanda)
        ' The format column comes in several shapes: "an..13" and "an1..13", a bare length "35",
        ' an enumeration rendered as "Posibles valores: 724, 620, 250", "n..8", "decimal" and
        ' "Date AAAA-MM-DD".
        Assert.Equal("an..13", porNombre("TradeItemIdentification.gtin").format)
        Assert.Equal("an1..13", porNombre("InformationProviderOfTradeItem.informationProvider").format)
        Assert.Equal("35", porNombre("TradeItemDescriptionInformation1.brandName").format)
        Assert.Equal("Posibles valores: 724, 620, 250", porNombre("TargetMarketInformation.targetMarketCountryCode").format)
        Assert.Equal("n..8", porNombre("TradeItemUnitIndicator.numberOfItems").format)
        Assert.Equal("decimal", porNombre("TradeItemMeasurements.netContent").format)
        Assert.Equal("Date AAAA-MM-DD", porNombre("TradeItemDateInformation.startAvailabilityDate").format)
        Assert.True(porNombre.ContainsKey("ExtensionECI.departmentCode"))
    End Sub
End Class
