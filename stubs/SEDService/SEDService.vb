' Stand-in for the SED web service (SED.asmx), a server that can't be had here. It answers the
' SOAP 1.1 document/literal operations of the service (namespace http://tempuri.org/) on
' http://localhost:49290/SED/SED.asmx: ListadoFicheros and descargaArchivo over a data folder,
' ListadoFicherosPrograma and descargaArchivoPrograma over a program folder.
'   mono SEDService.exe <carpeta de datos> [<carpeta de programa>]
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Module Programa

    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.WriteLine("Uso: SEDService.exe <carpeta de datos> [<carpeta de programa>]")
            Return 1
        End If
        Dim servicio As New Servidor(args(0), If(args.Length > 1, args(1), Nothing), Servidor.PREFIJO)
        servicio.Iniciar()
        Console.WriteLine("Servicio SED en " & Servidor.PREFIJO & "SED.asmx (datos: " & args(0) & ")")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function

End Module

''' <summary>
''' Servidor HTTP que atiende las peticiones SOAP hasta que se detiene.
''' </summary>
Public Class Servidor
    Public Const PREFIJO As String = "http://localhost:49290/SED/"
    Private Const SOAP As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const TEMPURI As String = "http://tempuri.org/"

    Private m_datos As String
    Private m_programa As String
    Private m_listener As New HttpListener

    ''' <summary>
    ''' programa Nothing: el listado de programa sale vacío.
    ''' </summary>
    Public Sub New(ByVal datos As String, ByVal programa As String, ByVal prefijo As String)
        m_datos = datos
        m_programa = programa
        m_listener.Prefixes.Add(prefijo)
    End Sub

    Public Sub Iniciar()
        m_listener.Start()
        Dim hilo As New Threading.Thread(AddressOf atender)
        hilo.IsBackground = True
        hilo.Start()
    End Sub

    Public Sub Detener()
        m_listener.Close()
    End Sub

    Private Sub atender()
        While m_listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = m_listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Dim estado As Integer = 200
            Dim respuesta As String
            Try
                Dim peticion As New XmlDocument
                peticion.XmlResolver = Nothing
                ' Only a SOAP envelope posted in the request body is handled; a GET, such as the
                ' ?WSDL request or help page that ASP.NET answers for an .asmx service, has no
                ' envelope to load and gets a SOAP fault with status 500.
                peticion.Load(ctx.Request.InputStream)
                Dim ns As New XmlNamespaceManager(peticion.NameTable)
                ns.AddNamespace("soap", SOAP)
                Dim operacion As XmlElement = CType(peticion.SelectSingleNode("/soap:Envelope/soap:Body/*", ns), XmlElement)
                respuesta = responder(operacion)
            Catch ex As Exception
                estado = 500
                respuesta = sobre("<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & Global.System.Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>")
            End Try
            Dim datos() As Byte = Encoding.UTF8.GetBytes(respuesta)
            ctx.Response.StatusCode = estado
            ctx.Response.ContentType = "text/xml; charset=utf-8"
            ctx.Response.ContentLength64 = datos.Length
            ctx.Response.OutputStream.Write(datos, 0, datos.Length)
            ctx.Response.Close()
        End While
    End Sub

    Private Function responder(ByVal operacion As XmlElement) As String
        ' The operation is chosen by the name of the body's first element and the SOAPAction
        ' header is ignored, whereas an ASP.NET .asmx service routes by that header by default.
        Dim nombre As String = operacion.LocalName
        Dim resultado As String
        Select Case nombre
            Case "ListadoFicheros"
                resultado = listado(m_datos)
            Case "ListadoFicherosPrograma"
                resultado = listado(m_programa)
            Case "descargaArchivo"
                resultado = descarga(m_datos, operacion)
            Case "descargaArchivoPrograma"
                resultado = descarga(m_programa, operacion)
            Case Else
                Throw New Exception("Operación desconocida: " & nombre)
        End Select
        Return sobre("<" & nombre & "Response xmlns=""" & TEMPURI & """><" & nombre & "Result>" & resultado & "</" & nombre & "Result></" & nombre & "Response>")
    End Function

    Private Shared Function sobre(ByVal cuerpo As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SOAP & """><soap:Body>" & cuerpo & "</soap:Body></soap:Envelope>"
    End Function

    Private Shared Function ficheros(ByVal carpeta As String) As String()
        If carpeta Is Nothing Then Return New String() {}
        Return Directory.GetFiles(carpeta)
    End Function

    ''' <summary>
    ''' Fecha: la última escritura del fichero en formato ISO, que DateTime.Parse lee en cualquier
    ''' cultura; Tamanyo: su longitud.
    ''' </summary>
    Private Shared Function listado(ByVal carpeta As String) As String
        Dim texto As New StringBuilder
        For Each fichero As String In ficheros(carpeta)
            Dim info As New FileInfo(fichero)
            texto.Append("<Archivo><Nombre>" & Global.System.Security.SecurityElement.Escape(info.Name) & "</Nombre><Fecha>" & info.LastWriteTime.ToString("s") &
                         "</Fecha><Tamanyo>" & info.Length & "</Tamanyo></Archivo>")
        Next
        Return texto.ToString()
    End Function

    ''' <summary>
    ''' Solo se sirven los ficheros que están en la carpeta; otro nombre da un fallo SOAP.
    ''' </summary>
    Private Shared Function descarga(ByVal carpeta As String, ByVal operacion As XmlElement) As String
        Dim nodo As XmlNode = operacion.SelectSingleNode("*[local-name()='archivo']")
        Dim nombre As String = If(nodo Is Nothing, "", nodo.InnerText)
        For Each fichero As String In ficheros(carpeta)
            If Path.GetFileName(fichero) = nombre Then Return Convert.ToBase64String(File.ReadAllBytes(fichero))
        Next
        Throw New FileNotFoundException("No existe el archivo " & nombre)
    End Function
End Class
