Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop

Public Class PlantillaTests

    Private Shared Function libro() As String
        Return Datos.Carpeta() & cConst.CONST_FILE_EXCEL
    End Function

    ''' <summary>
    ''' Escribe los artículos en el fichero guardado, fila a fila desde la 10, como lo haría una
    ''' hoja de cálculo.
    ''' </summary>
    Private Shared Sub rellenar(ByVal ParamArray filas()() As String)
        ' Each call starts its own Excel instance and quits it after saving, so the workbook is
        ' closed again before the code under test opens it.
        Dim app As New Excel.ApplicationClass
        app.Workbooks.Open(libro())
        Dim hoja As Excel._Worksheet = CType(app.ActiveWorkbook.Worksheets("GrupoDeDatos1"), Excel._Worksheet)
        ' Array row f goes to sheet row 10 + f and array column c to sheet column c + 1, so a
        ' second article lands in row 11; Nothing leaves a cell untouched.
        For f As Integer = 0 To filas.Length - 1
            For c As Integer = 0 To filas(f).Length - 1
                If filas(f)(c) IsNot Nothing Then hoja.Cells(10 + f, c + 1) = filas(f)(c)
            Next
        Next
        app.ActiveWorkbook.Save()
        app.Quit()
    End Sub

    Private Shared Function plantillaBasica() As CSchema
        Dim param As cParams = Datos.Preparar()
        ' No profiles are passed, so SEDProfile.xsd is a plain copy of the common schema and
        ' SEDEmpresa.xsd adds the config's optional fields.
        Datos.ConstruirEsquemas(param)
        Dim empresa As New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDEMPRESA)
        ' The workbook is built from the company schema, but the profile schema is returned, and
        ' the tests convert and validate with it.
        empresa.toExcel(libro())
        Return New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDPROFILE)
    End Function

    ''' <summary>
    ''' La plantilla con el campo opcional Marca elegido.
    ''' </summary>
    Private Shared Function plantillaConMarca() As cParams
        Dim param As cParams = Datos.Preparar()
        ' Choosing brandName adds one column to the template, which pushes the unit descriptor to
        ' column 6 in the update test.
        param.OptionFields = New ArrayList From {"TradeItemDescriptionInformation1.brandName"}
        param.SaveXml()
        Datos.ConstruirEsquemas(param)
        Call New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDEMPRESA).toExcel(libro())
        Return param
    End Function

    <Fact>
    Public Sub UnLibroRellenadoSeConvierteEnXmlValido()
        Dim perfil As CSchema = plantillaBasica()
        ' The columns are gtin, informationProvider, targetMarketCountryCode, descriptionText,
        ' tradeItemUnitDescriptor and numberOfItems; a list value such as "620 - Portugal" ends up
        ' in the XML as the code "620".
        rellenar(New String() {"8412345000019", "8400000000017", "724 - España", "Leche entera", "CASE - Caja", "6"},
                 New String() {"8412345000026", "8400000000017", "620 - Portugal", "Leche 1L", "BASE_UNIT_OR_EACH - Unidad", "1"})
        Dim salida As String = Datos.Carpeta() & cConst.CONST_FILE_XML
        ' An empty result means success, and the output holds one ArticuloSED per filled row, each
        ' tagged with its sheet row in the row attribute.
        Assert.Equal("", perfil.GenerateXMLfromExcel(libro(), salida))
        Dim xml As New XmlDocument
        xml.Load(salida)
        Assert.Equal(2, xml.SelectNodes("/FicheroSED/ArticuloSED").Count)
        Assert.Equal("11", xml.SelectSingleNode("/FicheroSED/ArticuloSED[2]/@row").Value)
        Assert.Equal("620", xml.SelectSingleNode("/FicheroSED/ArticuloSED[2]/TargetMarketInformation/targetMarketCountryCode").InnerText)
        Assert.Empty(perfil.checkXML(xml))
    End Sub

    <Fact>
    Public Sub UnErrorDeEsquemaSeDaConLaFilaYLaEtiquetaDelDiccionario()
        Dim perfil As CSchema = plantillaBasica()
        rellenar(New String() {"8412345000019", "8400000000017", "724 - España", "Leche entera", "CASE - Caja", "6"},
                 New String() {"84123", "8400000000017", "724 - España", "", "CASE - Caja", "6"})
        Dim salida As String = Datos.Carpeta() & cConst.CONST_FILE_XML
        ' A short GTIN and an empty description make the conversion return "GENERAR" instead of
        ' "", yet it still writes the output file, which is then loaded and checked.
        Assert.Equal("GENERAR", perfil.GenerateXMLfromExcel(libro(), salida))
        Dim xml As New XmlDocument
        xml.Load(salida)
        Dim errores As ArrayList = perfil.checkXML(xml)
        ' The first entry names the sheet row, and the messages use the dictionary label 'GTIN'
        ' rather than the "group.field" path.
        Assert.Equal("Error en fila 11", errores(0))
        Dim texto As String = String.Join(" ", errores.ToArray())
        Assert.Contains("'GTIN'", texto)
        Assert.DoesNotContain("TradeItemIdentification.gtin", texto)
    End Sub

    <Fact>
    Public Sub UnaCeldaConSaltoDeLineaOComaSeRechaza()
        Dim perfil As CSchema = plantillaBasica()
        ' A line feed inside a cell makes the conversion return a message about line breaks
        ' instead of "".
        rellenar(New String() {"8412345000019", "8400000000017", "724 - España", "Leche" & vbLf & "entera", "CASE - Caja", "6"})
        Assert.Contains("saltos de línea", perfil.GenerateXMLfromExcel(libro(), Datos.Carpeta() & cConst.CONST_FILE_XML))
        ' This refills row 10 of the same workbook, replacing the earlier description with one
        ' that contains a comma; that message carries the row number.
        rellenar(New String() {"8412345000019", "8400000000017", "724 - España", "Leche, entera", "CASE - Caja", "6"})
        Dim mensaje As String = perfil.GenerateXMLfromExcel(libro(), Datos.Carpeta() & cConst.CONST_FILE_XML)
        Assert.Contains("Error en fila 10", mensaje)
        Assert.Contains("coma", mensaje)
    End Sub

    <Fact>
    Public Sub UnLibroQueNoSePuedeAbrirDaSuPropioError()
        Dim perfil As CSchema = plantillaBasica()
        Dim perdido As String = Datos.Carpeta() & "perdido.xls"
        ' Each of the three entry points names the missing file: GenerateXMLfromExcel in its
        ' returned text, the other two in the message of the exception they throw.
        Assert.Contains("perdido.xls", perfil.GenerateXMLfromExcel(perdido, Datos.Carpeta() & cConst.CONST_FILE_XML))
        Assert.Contains("perdido.xls", Assert.Throws(Of Exception)(Function() perfil.getDeleteFieldsExcel(perdido)).Message)
        Assert.Contains("perdido.xls", Assert.Throws(Of Exception)(Sub() perfil.updateExcel(perdido, New ArrayList, True)).Message)
    End Sub

    <Fact>
    Public Sub LaPlantillaTieneCabecerasListasYFilasOcultas()
        plantillaBasica()
        Dim app As New Excel.ApplicationClass
        app.Workbooks.Open(libro())
        Dim hoja As Excel._Worksheet = CType(app.ActiveWorkbook.Worksheets("GrupoDeDatos1"), Excel._Worksheet)
        ' Header rows carry, in order, the group (1), the field (2), the group label with its (M)
        ' mark (3), the field label (5), the format type (7) and the M/O flag (9).
        Assert.Equal("TargetMarketInformation", hoja.Cells(1, 3).Value)
        Assert.Equal("targetMarketCountryCode", hoja.Cells(2, 3).Value)
        Assert.Equal("Mercado de destino(M)", hoja.Cells(3, 3).Value)
        Assert.Equal("País de destino", hoja.Cells(5, 3).Value)
        Assert.Equal("an", hoja.Cells(7, 3).Value)
        Assert.Equal("M", hoja.Cells(9, 3).Value)
        Assert.Equal(Excel.XlDVType.xlValidateList, hoja.Cells(10, 3).Validation.Type)
        ' The country column has list validation from row 10 through row 100, and reading the
        ' validation type of row 101 is expected to throw.
        Assert.Equal(Excel.XlDVType.xlValidateList, hoja.Cells(100, 3).Validation.Type)
        Assert.Throws(Of InvalidOperationException)(Function() hoja.Cells(101, 3).Validation.Type)
        ' Rows 1 and 2 hold the group and field names that the code reads back, and they are
        ' hidden from the user.
        Assert.True(hoja.Rows(1).Hidden)
        Assert.True(hoja.Rows(2).Hidden)
        Dim aux As Excel._Worksheet = CType(app.ActiveWorkbook.Worksheets("Aux"), Excel._Worksheet)
        Assert.Equal(Excel.XlSheetVisibility.xlSheetHidden, aux.Visible)
        ' The hidden Aux sheet holds the dropdown values in the same "code - text" form that
        ' rellenar types into column 3.
        Assert.Equal("724 - España", aux.Cells(51, 3).Value)
        Assert.Equal("250 - Francia", aux.Cells(53, 3).Value)
        app.Quit()
    End Sub

    ''' <summary>
    ''' Un modelo con dos grupos de 244 y 3 campos obligatorios no cabe en una hoja: el segundo
    ''' grupo y la unidad del artículo pasan a la hoja 2, que repite las columnas clave.
    ''' </summary>
    <Fact>
    Public Sub UnModeloQueNoCabeEnUnaHojaSigueEnLaSegunda()
        Dim param As cParams = Datos.Preparar()
        Dim grupos As New Text.StringBuilder
        ' ExtraA gets fields c1 to c244 and ExtraB gets c1 to c3, all strings, which is enough to
        ' overflow the first sheet.
        For Each grupo As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From {{"ExtraA", 244}, {"ExtraB", 3}}
            grupos.Append("<xs:element name=""" & grupo.Key & """><xs:complexType><xs:sequence>")
            For k As Integer = 1 To grupo.Value
                grupos.Append("<xs:element name=""c" & k & """ type=""xs:string"" />")
            Next
            grupos.Append("</xs:sequence></xs:complexType></xs:element>")
        Next
        Dim comun As String = Datos.Carpeta() & cConst.CONST_FILE_SEDCOMUN
        ' The new groups are spliced into the common schema as text just before
        ' TradeItemUnitIndicator; if that exact element tag is not found, Replace leaves the file
        ' unchanged.
        File.WriteAllText(comun, File.ReadAllText(comun).Replace("<xs:element name=""TradeItemUnitIndicator"">", grupos.ToString() & "<xs:element name=""TradeItemUnitIndicator"">"))
        Datos.ConstruirEsquemas(param)
        Call New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDEMPRESA).toExcel(libro())

        Dim app As New Excel.ApplicationClass
        app.Workbooks.Open(libro())
        Dim hoja As Excel._Worksheet = CType(app.ActiveWorkbook.Worksheets("GrupoDeDatos2"), Excel._Worksheet)
        ' Column A of sheet 2 mirrors the key column of sheet 1 by formula and stays blank while
        ' the source cell is empty.
        Assert.Equal("=IF(GrupoDeDatos1!A10<>"""",GrupoDeDatos1!A10,"""")", hoja.Cells(10, 1).Formula)
        ' ExtraB starts at column 5 after the repeated key columns 1 to 4, and its three fields
        ' fill columns 5 to 7, so TradeItemUnitIndicator begins at column 8.
        Assert.Equal("ExtraB", hoja.Cells(1, 5).Value)
        Assert.Equal("TradeItemUnitIndicator", hoja.Cells(1, 8).Value)
        Assert.Equal("Unidad del artículo(M)", hoja.Cells(3, 8).Value)
        ' The group label in row 3 is a merged cell spanning the group's columns.
        Assert.True(hoja.Cells(3, 8).MergeCells)
        app.Quit()
    End Sub

    <Fact>
    Public Sub AlCambiarElModeloSeOfreceBorrarLaColumnaYSeInsertanLasNuevas()
        Dim param As cParams = plantillaConMarca()
        rellenar(New String() {"8412345000019", "8400000000017", "724 - España", "Leche entera", "Marca", "CASE - Caja", "6"})

        ' The new option set drops brandName and adds the TradeItemMeasurements group with its
        ' netContent field.
        param.OptionFields = New ArrayList From {"TradeItemMeasurements", "TradeItemMeasurements.netContent"}
        param.SaveXml()
        Datos.ConstruirEsquemas(param)
        Dim empresa As New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDEMPRESA)
        ' The existing workbook's columns are compared with the new company schema, and only the
        ' column that is no longer in it, brandName, is reported as a "group.field" string.
        Dim borrar As ArrayList = empresa.getDeleteFieldsExcel(libro())
        Assert.Equal(New Object() {"TradeItemDescriptionInformation1.brandName"}, borrar.ToArray())

        ' Sin marcar nada para conservar: la columna se borra y la nueva se inserta en su sitio.
        empresa.updateExcel(libro(), borrar, True)
        Dim app As New Excel.ApplicationClass
        app.Workbooks.Open(libro())
        Dim hoja As Excel._Worksheet = CType(app.ActiveWorkbook.Worksheets("GrupoDeDatos1"), Excel._Worksheet)
        Dim cabecera As New List(Of String)
        For c As Integer = 1 To 8
            cabecera.Add(Convert.ToString(hoja.Cells(2, c).Value))
        Next
        ' With brandName removed, the unit descriptor moves back from column 6 to column 5,
        ' netContent is inserted at column 7 and column 8 is empty.
        Assert.Equal(New String() {"gtin", "informationProvider", "targetMarketCountryCode", "descriptionText", "tradeItemUnitDescriptor", "numberOfItems", "netContent", ""}, cabecera.ToArray())
        Assert.Equal("CASE - Caja", hoja.Cells(10, 5).Value)
        Assert.Equal("6", hoja.Cells(10, 6).Value)
        ' The inserted column gets the schema's metadata: the optional flag "O" and the format
        ' "decimal".
        Assert.Equal("O", hoja.Cells(9, 7).Value)
        Assert.Equal("decimal", hoja.Cells(7, 7).Value)
        app.Quit()
    End Sub

    <Fact>
    Public Sub UnaColumnaQueSeDecideConservarSeQueda()
        Dim param As cParams = plantillaConMarca()
        ' Clearing the optional fields makes brandName a deletion candidate again.
        param.OptionFields = New ArrayList
        param.SaveXml()
        Datos.ConstruirEsquemas(param)
        Dim empresa As New CSchema(Datos.Carpeta() & cConst.CONST_FILE_SEDEMPRESA)
        ' updateExcel gets an empty list instead of the deletion candidates, and the column is
        ' kept: getDeleteFieldsExcel still reports brandName afterwards.
        empresa.updateExcel(libro(), New ArrayList, True)
        Assert.Equal(New Object() {"TradeItemDescriptionInformation1.brandName"}, empresa.getDeleteFieldsExcel(libro()).ToArray())
    End Sub
End Class
