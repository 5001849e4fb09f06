Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Prepara la carpeta de datos del usuario (Application.UserAppDataPath) como la deja el programa
''' tras bajar el modelo de datos: config.xml y files/ con los ficheros que sirve el servicio.
''' </summary>
Module Datos

    Function Raiz() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(dir.FullName, "001_SEDGenerator"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

    Function Carpeta() As String
        Return Application.UserAppDataPath & "/"
    End Function

    ''' <summary>
    ''' Deja la carpeta de datos recién configurada con el modelo enviado y devuelve su config.
    ''' </summary>
    Function Preparar() As cParams
        If Directory.Exists(Carpeta() & "files") Then Directory.Delete(Carpeta() & "files", True)
        Directory.CreateDirectory(Carpeta() & "files")
        For Each fichero As String In Directory.GetFiles(Path.Combine(Raiz(), "001_SEDGenerator", "files"))
            File.Copy(fichero, Carpeta() & "files/" & Path.GetFileName(fichero))
        Next
        File.Delete(Carpeta() & cConst.CONST_FILE_EXCEL)
        File.Copy(Path.Combine(Raiz(), "001_SEDGenerator", "src", "config.xml"), Carpeta() & cConst.CONST_FILE_CONFIG, True)
        Return New cParams().LoadParam()
    End Function

    ''' <summary>
    ''' Construye SEDProfile.xsd y SEDEmpresa.xsd como buildSchema: el esquema común con los campos
    ''' obligatorios de los perfiles y, en el de empresa, además los campos opcionales elegidos.
    ''' </summary>
    Sub ConstruirEsquemas(ByVal param As cParams, ByVal ParamArray perfiles() As String)
        File.Copy(Carpeta() & cConst.CONST_FILE_SEDCOMUN, Carpeta() & cConst.CONST_FILE_SEDPROFILE, True)
        Dim sch As New CSchema(Carpeta() & cConst.CONST_FILE_SEDPROFILE)
        For Each perfil As String In perfiles
            For Each nodo As cSchemaNode In New CSchema(Carpeta() & "files/" & perfil).getMandatoryFields(True)
                sch.setMandatoryField(nodo)
            Next
        Next
        sch.saveSchematoFile()
        File.Copy(Carpeta() & cConst.CONST_FILE_SEDPROFILE, Carpeta() & cConst.CONST_FILE_SEDEMPRESA, True)
        Dim empresa As New CSchema(Carpeta() & cConst.CONST_FILE_SEDEMPRESA)
        For Each campo As String In param.OptionFields
            empresa.setMandatoryField(campo)
        Next
        empresa.saveSchematoFile()
    End Sub

    Function Campos(ByVal lista As ArrayList) As String()
        Dim nombres As New List(Of String)
        For Each nodo As cSchemaNode In lista
            nombres.Add(nodo.group & "." & nodo.field)
        Next
        Return nombres.ToArray()
    End Function
End Module
