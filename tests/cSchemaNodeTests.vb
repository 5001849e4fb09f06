''' <summary>
''' Checks that a cSchemaNode matches a "group.field" string, which lets ArrayList.Contains find
''' nodes by name, and that sorting orders the nodes by group.
''' </summary>
Public Class cSchemaNodeTests

    <Fact>
    Public Sub UnNodoCoincideConSuCadenaGrupoPuntoCampo()
        Dim nodos As New ArrayList From {New cSchemaNode(2, "TradeItemIdentification", "gtin", False), New cSchemaNode(1, "TargetMarketInformation", "targetMarketCountryCode", False)}
        Assert.True(nodos.Contains("TradeItemIdentification.gtin"))
        Assert.False(nodos.Contains("TradeItemIdentification.gtinx"))
        Assert.False(nodos.Contains("TradeItemIdentificationgtin.x"))
        Assert.Equal(0, CType(nodos(0), cSchemaNode).CompareTo("TradeItemIdentification.gtin"))
        ' The test expects 0 for a full match, 10 when only the field differs and -10 when the
        ' group differs.
        Assert.Equal(10, CType(nodos(0), cSchemaNode).CompareTo("TradeItemIdentification.otro"))
        Assert.Equal(-10, CType(nodos(0), cSchemaNode).CompareTo("Otro.gtin"))
        ' After Sort, TargetMarketInformation comes first although it was added second.
        nodos.Sort()
        Assert.Equal("TargetMarketInformation", CType(nodos(0), cSchemaNode).group)
    End Sub
End Class
