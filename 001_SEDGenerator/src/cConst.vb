Option Strict Off
Option Explicit On 

Public Class cConst


    ''' <summary>
    ''' Only paths built here follow this folder. The dictionary and related-fields loaders write
    ''' "/files/" into their own paths.
    ''' </summary>
    Public Shared CONST_BASE_DIR As String = "files/"

    ''' <summary>
    ''' This name has no folder; cParams puts it straight under Application.UserAppDataPath.
    ''' </summary>
    Public Shared CONST_FILE_CONFIG As String = "config.xml"

    ''' <summary>
    ''' Shared fields are joined once, at type initialisation, so later changes to CONST_BASE_DIR do
    ''' not reach these paths.
    ''' </summary>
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

    Public Shared CONST_FIELDS_SEPARATOR As String = "."

    Public Shared CONST_FILE_VALIDATE As String = CONST_BASE_DIR & "Validation.xml"

    Public Shared CONST_INI_XML As Integer = 10

    Public Shared CONST_NUM_ROWS_CELLS As Integer = 250

    Public Shared CONST_POS_CONTROL_XSL As Integer = 5
    Public Shared CONST_POS_CONTROL_XSL295 As Integer = 8


    Public Shared CONST_POSIBLES_VALORES As String = "Posibles valores:"


    Public Shared CONST_FILE_OUT_CSV As String = "SED.CSV"

    Public Shared CONST_SHEET_NAME As String = "GrupoDeDatos"

End Class
