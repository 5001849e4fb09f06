Imports System.Xml
Imports SEDGenerator.ExpressionEvaluation

Public Class ExpressionEvalTests

    ''' <summary>
    ''' A single article at row 10 with gtin 8412345678905, netContent 0 and unit KGM; it has no
    ''' TradeItemDescriptionInformation1 group, which the missing-field test relies on.
    ''' </summary>
    Private Shared Function articulo() As XmlDocument
        Dim xml As New XmlDocument
        xml.LoadXml("<FicheroSED><ArticuloSED row='10'><TradeItemIdentification><gtin>8412345678905</gtin></TradeItemIdentification>" &
                    "<TradeItemMeasurements><netContent>0</netContent><unit>KGM</unit></TradeItemMeasurements></ArticuloSED></FicheroSED>")
        Return xml
    End Function

    Private Shared Function evaluar(ByVal formula As String) As Boolean
        Dim xml As XmlDocument = articulo()
        ' The context node is the first ArticuloSED, and "group.field" paths in the formula are
        ' resolved against it.
        Return New ExpressionEval(formula, xml, xml.DocumentElement.FirstChild).EvaluateBool()
    End Function

    <Fact>
    Public Sub UnaReglaQueSeCumpleMarcaElError()
        ' True means the rule is met: netContent is 0, so "<= 0 and unit = 'KGM'" holds, while the
        ' second formula is false on both sides.
        Assert.True(evaluar("TradeItemMeasurements.netContent <= 0 and TradeItemMeasurements.unit = 'KGM'"))
        Assert.False(evaluar("TradeItemMeasurements.netContent > 0 or not (TradeItemMeasurements.unit = 'KGM')"))
    End Sub

    <Fact>
    Public Sub LosNumerosSeComparanComoNumerosYElRestoComoTexto()
        ' Multiplication binds first: 0 + 2 * 5 gives 10.
        Assert.True(evaluar("TradeItemMeasurements.netContent + 2 * 5 = 10"))
        ' The gtin 8412345678905 is compared as a number against 900, so the comparison is true.
        Assert.True(evaluar("TradeItemIdentification.gtin > 900"))
        ' Quoted operands compare as text: '10' < '9' because '1' sorts before '9', and "KGM" >
        ' "KG".
        Assert.True(evaluar("TradeItemMeasurements.unit > 'KG' and '10' < '9'"))
    End Sub

    <Fact>
    Public Sub UnCampoQueElArticuloNoTieneLanzaNotFoundNodeException()
        ' A field the article lacks raises NotFoundNodeException, which callers can tell apart
        ' from the syntax errors in the next test.
        Assert.Throws(Of NotFoundNodeException)(Function() evaluar("TradeItemDescriptionInformation1.descriptionText = ''"))
    End Sub

    <Fact>
    Public Sub UnaFormulaMalEscritaONoLogicaLanzaUnaExcepcionConMensaje()
        For Each formula As String In New String() {"TradeItemMeasurements.netContent = ", "(1 = 1", "1 + 2", "'abierta = 1", "1 = 1 $"}
            Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() evaluar(formula))
            Assert.IsNotType(Of NotFoundNodeException)(ex)
            Assert.NotEmpty(ex.Message)
        Next
    End Sub
End Class
