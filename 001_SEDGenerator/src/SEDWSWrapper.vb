Imports System.Net
Imports System.IO

Imports System.Web.Services.Protocols

Public Class SEDWSWrapper
    ''' <summary>
    ''' Holds the single web service client; the constructor and setProxy configure it, and every
    ''' listing and download call goes through it.
    ''' </summary>
    Private SEDWS As New SEDWebservice.SED
    Sub New(ByVal url As String)
        SEDWS.Url = url
    End Sub

    ''' <summary>
    ''' Builds a proxy at ip:port (port 80 when omitted) that authenticates with the given domain
    ''' account, then routes all later web service calls through it.
    ''' </summary>
    Sub setProxy(ByVal ip As String, ByVal domain As String, ByVal user As String, ByVal pass As String, Optional ByVal port As Integer = 80)
        'Instanciamos nuestro objeto credencial
        Dim cred As NetworkCredential = _
          New NetworkCredential(user, _
          pass, domain)

        'Instanciamos nuestro objeto proxy
        Dim wp As WebProxy = New WebProxy(ip, port)

        'Proporcionamos nuestras credenciales al proxy
        wp.Credentials = cred

        'Proporcionamos nuestro proxy al webservice
        SEDWS.Proxy = wp
    End Sub

    Function obtenerListado() As SEDWebservice.Archivo()
        obtenerListado = SEDWS.ListadoFicheros
    End Function
    Function obtenerListadoPrograma() As SEDWebservice.Archivo()
        obtenerListadoPrograma = SEDWS.ListadoFicherosPrograma
    End Function
    ''' <summary>
    ''' Keeps only the listed files whose copy under path was last written before the date the
    ''' service reports. A file missing locally reports the earliest file time, so it is always
    ''' kept. Fecha is parsed with the current culture, and an unparsable date throws. Example:
    ''' server 10/05, local copy 01/05, so it is kept.
    ''' </summary>
    Function obtenerListadoFiltrado(ByVal path As String) As SEDWebservice.Archivo()
        Dim temp As SEDWebservice.Archivo()
        temp = SEDWS.ListadoFicheros
        ' Sized for the worst case in which every entry is kept; pos counts the entries actually
        ' kept.
        Dim final(temp.Length - 1) As SEDWebservice.Archivo
        Dim oFileInfo As FileInfo
        dim i As Integer =0
        dim pos As Integer =0
        Dim archivo As String
        Dim fecha As String
        For i = 0 To temp.Length - 1
            archivo = temp(i).Nombre
            fecha = temp(i).Fecha
            oFileInfo = New FileInfo(path & "\" & archivo)
            If oFileInfo.LastWriteTime.CompareTo(DateTime.Parse(fecha)) < 0 Then
                final(pos) = temp(i)
                pos = pos + 1
            End If
        Next
        ' Trims to the kept count; with none kept, final(-1) leaves an empty array, not Nothing.
        ReDim Preserve final(pos - 1)
        obtenerListadoFiltrado = final
    End Function

    ''' <summary>
    ''' Same filtering as obtenerListadoFiltrado, applied to the program file listing.
    ''' </summary>
    Function obtenerListadoFiltradoPrograma(ByVal path As String) As SEDWebservice.Archivo()
        Dim temp As SEDWebservice.Archivo()
        temp = SEDWS.ListadoFicherosPrograma
        Dim final(temp.Length - 1) As SEDWebservice.Archivo
        Dim oFileInfo As FileInfo
        dim i As Integer =0
        dim pos As Integer =0
        Dim archivo As String
        Dim fecha As String
        For i = 0 To temp.Length - 1
            archivo = temp(i).Nombre
            fecha = temp(i).Fecha
            oFileInfo = New FileInfo(path & "\" & archivo)
            If oFileInfo.LastWriteTime.CompareTo(DateTime.Parse(fecha)) < 0 Then
                final(pos) = temp(i)
                pos = pos + 1
            End If
        Next
        ReDim Preserve final(pos - 1)
        obtenerListadoFiltradoPrograma = final
    End Function


    ''' <summary>
    ''' Downloads one file into Path, overwriting any existing file of the same name. Any failure,
    ''' including a rejected name from rutaDestino, appends the stack trace to log.txt in the
    ''' current directory and returns False instead of throwing.
    ''' </summary>
    Function bajarArchivo(ByVal Path As String, ByVal archivo As String) As Boolean
        Dim resul As Boolean = True
        Try
            Dim destino As String = rutaDestino(Path, archivo)
            Dim binario() As Byte = SEDWS.descargaArchivo(archivo) 'llamamos al Webservice y se almacena el archivo en un array de bytes
            Using flujo As New FileStream(destino, FileMode.Create) 'creamos el fichero.
                flujo.Write(binario, 0, binario.Length)
            End Using
        Catch ex As Exception
            Dim writer As New StreamWriter("log.txt", True) 'creamos el fichero de log
            writer.WriteLine(ex.StackTrace) 'escribimos el error
            writer.Close() ' cerramos el fichero de log
            resul = False
        End Try
        Return resul
    End Function
    ''' <summary>
    ''' Same as bajarArchivo but fetches from the program file download call.
    ''' </summary>
    Function bajarArchivoPrograma(ByVal Path As String, ByVal archivo As String) As Boolean
        Dim resul As Boolean = True
        Try
            Dim destino As String = rutaDestino(Path, archivo)
            Dim binario() As Byte = SEDWS.descargaArchivoPrograma(archivo) 'llamamos al Webservice y se almacena el archivo en un array de bytes
            Using flujo As New FileStream(destino, FileMode.Create) 'creamos el fichero.
                flujo.Write(binario, 0, binario.Length)
            End Using
        Catch ex As Exception
            Dim writer As New StreamWriter("log.txt", True) 'creamos el fichero de log
            writer.WriteLine(ex.StackTrace) 'escribimos el error
            writer.Close() ' cerramos el fichero de log
            resul = False
        End Try
        Return resul
    End Function

    ''' <summary>
    ''' Resolves the final path and rejects names that escape carpeta after normalisation. Example:
    ''' carpeta "C:\d" with archivo "..\x" resolves to "C:\x", which does not start with "C:\d\", so
    ''' it throws. The trailing separator on baseDir keeps "C:\d2\x" from matching.
    ''' </summary>
    Private Shared Function rutaDestino(ByVal carpeta As String, ByVal archivo As String) As String
        Dim baseDir As String = System.IO.Path.GetFullPath(carpeta & "\")
        Dim destino As String = System.IO.Path.GetFullPath(carpeta & "\" & archivo)
        If Not destino.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New UnauthorizedAccessException("El archivo queda fuera de la carpeta de destino: " & archivo)
        End If
        Return destino
    End Function
End Class
