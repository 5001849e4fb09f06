' Central store of the file names, XSD snippet templates, column positions and labels the
' generator shares. The Const members are fixed at compile time. The Public Shared ones are
' ordinary mutable fields, initialised once and in declaration order when the class is first used.
' The XSD strings carry @-prefixed placeholder tokens such as @IdField, @Etiqueta and @Longitud.
Option Strict Off
Option Explicit On 

Public Class cConst
    Public Const CONST_CFG_FROM_INI As String = "ficheros.ini"
    Public Const CONST_SCHEMA_MODE_TAG As String = "TAG"
    Public Const CONST_SCHEMA_MODE_STRUCT As String = "STRUCT"

    Public Const CONST_TAG_ARTICULOSED As String = ";LAZO=ROOT;CAMPO;""ArticuloSED"";;;;"
    ''' <summary>
    ''' With no minOccurs attribute, XSD's default of exactly one occurrence applies, so this form
    ''' makes the field required; the optional form below differs only by minOccurs='0'
    ''' maxOccurs='1'.
    ''' </summary>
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
    ''' Members take the default values 0 to 3 in the order listed.
    ''' </summary>
    Public Enum INICellType
        ctypeText
        ctypeCode
        ctypeComment
        ctypeFormat
    End Enum
    Public Const CONST_POS_CONTROL_CSV_FROM_INI As Integer = 3
    Public Const CONST_POS_CONTROL_TREEVIEW As Integer = 3

    ''' <summary>
    ''' The paths below concatenate this value once, at type initialisation, so reassigning it
    ''' afterwards leaves CONST_FILE_SEDPROFILE and the others pointing at the old folder.
    ''' </summary>
    Public Shared CONST_BASE_DIR As String = "files/"

    ''' <summary>
    ''' Only a file name; cParams joins it to the user application-data folder.
    ''' </summary>
    Public Shared CONST_FILE_CONFIG As String = "config.xml"

    Public Shared CONST_FILE_SEDPROFILE As String = CONST_BASE_DIR & "SEDProfile.xsd"
    Public Shared CONST_FILE_SEDEMPRESA As String = CONST_BASE_DIR & "SEDEmpresa.xsd"
    Public Shared CONST_FILE_SEDCOMUN As String = CONST_BASE_DIR & "SED_GDSN.xsd"
    Public Shared CONST_FILE_SEDS As String = CONST_BASE_DIR & "GDSNExtensions.xml"
    Public Shared CONST_FILE_LANGUAGES As String = CONST_BASE_DIR & "Languajes.xml"

    Public Shared CONST_FILE_EXCEL As String = "sedEmpresa.xls"
    Public Shared CONST_FILE_TRANSFORM_CSV As String = CONST_BASE_DIR & "XSLTTransformacion.csv"
    Public Shared CONST_FILE_XML As String = CONST_BASE_DIR & "xmldoc.xml"
    Public Shared CONST_FILE_XSL As String = CONST_BASE_DIR & "xlstocsv.xsl"
    Public Shared CONST_FILE_CSV As String = "GDSNExport.csv"

    ''' <summary>
    ''' cSchemaNode splits "group.field" lookup strings on it, so both sides must use the same
    ''' character.
    ''' </summary>
    Public Shared CONST_FIELDS_SEPARATOR As String = "."

    Public Shared CONST_FILE_VALIDATE As String = CONST_BASE_DIR & "Validation.xml"

    Public Shared CONST_INI_XML As Integer = 10

    Public Shared CONST_NUM_COLS_SHEET As Integer = 250

    Public Shared CONST_POS_CONTROL_XSL As Integer = 5
    ''' <summary>
    ''' In rows with code 295, 215, 220 or 225, column 8 is still written but is left out of the
    ''' xsl:if test.
    ''' </summary>
    Public Shared CONST_POS_CONTROL_XSL295 As Integer = 8


    Public Shared CONST_POSIBLES_VALORES As String = "Posibles valores:"


    Public Shared CONST_FILE_OUT_CSV As String = "SED.CSV"

    Public Shared CONST_SHEET_NAME As String = "GrupoDeDatos"

End Class
