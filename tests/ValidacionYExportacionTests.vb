Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports SEDGenerator.ExpressionEvaluation

Public Class ValidacionYExportacionTests

    ''' <summary>
    ''' Row 10 is a base unit with numberOfItems 3 and netContent 0; row 11 is a case of 6 with a
    ''' child item and no TradeItemMeasurements group.
    ''' </summary>
    Private Const ARTICULOS As String = "<FicheroSED>" &
        "<ArticuloSED row='10'><TradeItemIdentification><gtin>8412345000019</gtin></TradeItemIdentification>" &
        "<InformationProviderOfTradeItem><informationProvider>8400000000017</informationProvider></InformationProviderOfTradeItem>" &
        "<TargetMarketInformation><targetMarketCountryCode>724</targetMarketCountryCode></TargetMarketInformation>" &
        "<TradeItemDescriptionInformation1><descriptionText>Leche</descriptionText></TradeItemDescriptionInformation1>" &
        "<TradeItemUnitIndicator><tradeItemUnitDescriptor>BASE_UNIT_OR_EACH</tradeItemUnitDescriptor><numberOfItems>3</numberOfItems></TradeItemUnitIndicator>" &
        "<TradeItemMeasurements><netContent>0</netContent></TradeItemMeasurements></ArticuloSED>" &
        "<ArticuloSED row='11'><TradeItemIdentification><gtin>8412345000026</gtin></TradeItemIdentification>" &
        "<InformationProviderOfTradeItem><informationProvider>8400000000017</informationProvider></InformationProviderOfTradeItem>" &
        "<TargetMarketInformation><targetMarketCountryCode>620</targetMarketCountryCode></TargetMarketInformation>" &
        "<TradeItemDescriptionInformation1><descriptionText>Caja</descriptionText></TradeItemDescriptionInformation1>" &
        "<TradeItemUnitIndicator><tradeItemUnitDescriptor>CASE</tradeItemUnitDescriptor><numberOfItems>6</numberOfItems></TradeItemUnitIndicator>" &
        "<ChildTradeItem><gtinOfChildTradeItem>8412345000019</gtinOfChildTradeItem><quantityOfChildTradeItem>6</quantityOfChildTradeItem></ChildTradeItem></ArticuloSED>" &
        "</FicheroSED>"

    ''' <summary>
    ''' Los mensajes de las fórmulas de Validation.xml que se cumplen en el artículo, para los
    ''' perfiles dados, como los recorre validatefile.
    ''' </summary>
    Private Shared Function errores(ByVal articulo As XmlNode, ByVal perfiles() As String) As List(Of String)
        ' The formulas are read from the repository's files folder, not from the prepared user
        ' folder.
        Dim formulas As New XmlDocument
        formulas.Load(Path.Combine(Datos.Raiz(), "001_SEDGenerator", "files", "Validation.xml"))
        Dim mensajes As New List(Of String)
        For Each formula As XmlNode In formulas.DocumentElement.SelectNodes("Formula")
            Dim extensiones As XmlAttribute = formula.Attributes("Extensions")
            ' A formula with an Extensions attribute runs only if one of its comma-separated
            ' profiles is requested; a formula without the attribute always runs, so an empty
            ' profile array runs only those.
            If extensiones IsNot Nothing AndAlso Not extensiones.Value.Split(","c).Any(Function(p) perfiles.Contains(p)) Then Continue For
            ' A formula that refers to a field the article lacks throws NotFoundNodeException and
            ' is skipped without adding a message.
            Try
                If New ExpressionEval(formula.SelectSingleNode("Value").InnerText, articulo.OwnerDocument, articulo).EvaluateBool() Then
                    mensajes.Add(formula.SelectSingleNode("Message").InnerText)
                End If
            Catch ex As NotFoundNodeException
            End Try
        Next
        Return mensajes
    End Function

    <Fact>
    Public Sub LasFormulasDeValidacionSeAplicanSegunLosPerfiles()
        Dim xml As New XmlDocument
        xml.LoadXml(ARTICULOS)
        Dim primero As XmlNode = xml.DocumentElement.ChildNodes(0)
        ' With no profiles, row 10 raises only the base-unit message, because it is
        ' BASE_UNIT_OR_EACH with 3 items.
        Assert.Equal(New String() {"Una unidad base contiene una sola unidad"}, errores(primero, New String() {}).ToArray())
        ' Requesting ALIM adds the net-content rule, which fires because netContent is 0.
        Assert.Contains("El contenido neto debe ser mayor que cero", errores(primero, New String() {"ALIM"}))
        ' Row 11 is expected to raise no message even with both profiles.
        Assert.Empty(errores(xml.DocumentElement.ChildNodes(1), New String() {"ALIM", "ECI"}))
    End Sub

    <Fact>
    Public Sub ElCsvTieneLaFilaRaizYLosRegistrosConDatosDeCadaArticulo()
        Datos.Preparar()
        Dim xmlPath As String = Datos.Carpeta() & cConst.CONST_FILE_XML
        ' La caja trae el contenido neto vacío: su registro 002 no tiene datos y no se escribe.
        File.WriteAllText(xmlPath, ARTICULOS.Replace("<ChildTradeItem>", "<TradeItemMeasurements><netContent></netContent></TradeItemMeasurements><ChildTradeItem>"))
        ' The XSL is generated from the transform CSV definition and written to CONST_FILE_XSL,
        ' then compiled and applied to the article XML.
        Dim xsl As New cXSL(Datos.Carpeta() & cConst.CONST_FILE_XSL)
        xsl.csvToXSL(Datos.Carpeta() & cConst.CONST_FILE_TRANSFORM_CSV)
        Dim transform As New XslCompiledTransform
        transform.Load(Datos.Carpeta() & cConst.CONST_FILE_XSL)
        Dim csv As String = Path.Combine(Path.GetTempPath(), "sed-export.csv")
        transform.Transform(xmlPath, csv)

        ' The byte order mark is stripped, and splitting on both CR and LF with empty entries
        ' removed turns CRLF endings into clean lines.
        Dim lineas() As String = File.ReadAllText(csv).TrimStart(ChrW(&HFEFF)).Split(New Char() {ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
        ' One 000 header carries the provider; each article gets a 001 record, row 10 adds a 002
        ' record with netContent 0, and row 11 adds a 003 child record; empty values stay as empty
        ' fields between commas.
        Assert.Equal(New String() {
            "000,CAB,SED,8400000000017",
            "001,8412345000019,8400000000017,724,Leche,,BASE_UNIT_OR_EACH,3",
            "002,8412345000019,8400000000017,724,0,",
            "001,8412345000026,8400000000017,620,Caja,,CASE,6",
            "003,8412345000026,8400000000017,620,8412345000019,6"}, lineas)
    End Sub
End Class
