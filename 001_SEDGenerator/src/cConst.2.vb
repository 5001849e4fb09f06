Module cConst
    Public Const CONST_CFG_FROM_INI As String = "ficheros.ini"
    Public Const CONST_SCHEMA_MODE_TAG As String = "TAG"
    Public Const CONST_SCHEMA_MODE_STRUCT As String = "STRUCT"

    Public Const CONST_TAG_ARTICULOSED As String = ";LAZO=ROOT;CAMPO;""ArticuloSED"";;;;"
    Public Const CONST_CAMPO_OBLIGATORIO_XSD As String = "<xs:element name='@IdField' />"
    Public Const CONST_CAMPO_OPCIONAL_XSD As String = "<xs:element minOccurs='0' maxOccurs='1' name='@IdField' />"
    Public Const CONST_LABEL_ETIQUETA_XSD As String = "<xs:documentation>@Etiqueta</xs:documentation>"
    Public Const CONST_LABEL_ETIQUETAM_XSD As String = "<xs:documentation>@EtiquetaM</xs:documentation>"
    Public Const CONST_LABEL_TIPO_DATOS_STRING_XSD As String = "<xs:simpleType><xs:restriction base='xs:string'><xs:maxLength value='@Longitud'/></xs:restriction></xs:simpleType>"
    Public Const CONST_LABEL_TIPO_DATOS_DECIMAL_XSD As String = "<xs:simpleType><xs:restriction base='xs:decimal'><xs:totalDigits value='@Longitud'/></xs:restriction></xs:simpleType>"
    Public Const CONST_LABEL_TIPO_DATOS_DATE_XSD As String = "<xs:simpleType><xs:restriction base='xs:date'><xs:pattern value='@Longitud'/></xs:restriction></xs:simpleType>"
    Public Const CONST_LABEL_TIPO_DATOS_INTEGER_XSD As String = "<xs:simpleType><xs:restriction base='xs:integer'><xs:totalDigits value='@Longitud'/></xs:restriction></xs:simpleType>"
    Public Const CONST_LABEL_COMENTARIO_XSD As String = "<xs:documentation>@Comentario</xs:documentation>"
    ''' <summary>
    ''' Not a Const, so it can be changed at run time. cSchemaNode splits "group¬field" lookup
    ''' strings on it, so both sides must use the same character.
    ''' </summary>
    Public CONST_FIELDS_SEPARATOR As Char = "¬"

    Public Enum INICellType
        ctypeText
        ctypeCode
        ctypeComment
        ctypeFormat
    End Enum
    Public Const CONST_POS_CONTROL_CSV_FROM_INI As Integer = 3
    Public Const CONST_POS_CONTROL_XSL As Integer = 2
    ''' <summary>
    ''' In rows with code 295, 215, 220 or 225, column 3 is still written but is left out of the
    ''' xsl:if test.
    ''' </summary>
    Public Const CONST_POS_CONTROL_XSL295 As Integer = 3
    Public Const CONST_POS_CONTROL_TREEVIEW As Integer = 3
End Module
