Imports System.Net
Imports System.IO
Imports SEDUpdater.SEDWebservice

Public Class SEDWSWrapper

    ''' <summary>
    ''' A single client shared by every method. The URL set in New and any proxy from setProxy apply
    ''' to all later listing and download calls, so setProxy must run before them.
    ''' </summary>
    Private SEDWS As SED

    Public Sub New(ByVal url As String)

        SEDWS = New SEDWebservice.SED
        SEDWS.Url = url

    End Sub

    Public Sub setProxy(ByVal ip As String, ByVal domain As String, ByVal user As String, ByVal pass As String, Optional ByVal port As Integer = 80)
        Dim ProxyCredential As New NetworkCredential(user, pass, domain)
        Dim ProxyConfigured As New WebProxy(ip, port)
        ProxyConfigured.Credentials = ProxyCredential
        SEDWS.Proxy = ProxyConfigured
    End Sub

    ''' <summary>
    ''' Returns only the server files whose date is newer than the last write time of the file with
    ''' the same name under path.
    ''' </summary>
    Public Function obtenerListadoFiltradoPrograma(ByVal path As String) As Archivo()
        Dim archivos() As SEDWebservice.Archivo

        archivos = SEDWS.ListadoFicherosPrograma()

        ' Filtrado: Para cada archivo, obtenemos su FileDateTime, y comparamos con el
        ' WriteDateTime del fichero que intenta descargarse.
        Dim arr_temp() As SEDWebservice.Archivo
        ReDim arr_temp(archivos.Length - 1)
        Dim index As Integer = 0
        For x As Integer = 0 To archivos.Length - 1
            Dim nombreArchivo As String = archivos(x).Nombre
            Dim fecha As String = archivos(x).Fecha
            ' For a missing local file, LastWriteTime reports the earliest file time .NET uses, so
            ' it always compares earlier and the file is included.
            Dim obj As New System.IO.FileInfo(path + "\" + nombreArchivo)
            If (obj.LastWriteTime.CompareTo(DateTime.Parse(fecha)) < 0) Then
                arr_temp(index) = archivos(x)
                index += 1
            End If
        Next
        ' Trims the array to the matches kept. With none kept, index is 0, and ReDim to -1 yields
        ' an empty array.
        ReDim Preserve arr_temp(index - 1)
        Return arr_temp
    End Function

    ''' <summary>
    ''' Obtiene el archivo del SED.
    ''' </summary>
    ''' <returns>Estado de la operación</returns>
    Public Function bajarArchivoPrograma(ByVal Path As String, ByVal archivo As String) As Boolean
        Dim exito As Boolean = True
        Try
            ' Obtenemos el archivo
            Dim archivoBytes() As Byte = SEDWS.descargaArchivoPrograma(archivo)

            ' Comprobamos que el destino queda dentro de la carpeta de la aplicación
            Dim carpetaBase As String = Global.System.IO.Path.GetFullPath(Global.System.IO.Path.GetFullPath(Path).TrimEnd("\"c) + "\")
            Dim rutaDestino As String = Global.System.IO.Path.GetFullPath(Path + "\" + archivo)
            If Not rutaDestino.StartsWith(carpetaBase, StringComparison.OrdinalIgnoreCase) Then
                Throw New IOException("Ruta de archivo no válida: " + archivo)
            End If

            'Creamos el archivo
            Using MyFile As New FileStream(rutaDestino, FileMode.Create)
                ' Lo volcamos a disco
                MyFile.Write(archivoBytes, 0, archivoBytes.Length)
                ' Cerramos
            End Using
        Catch ex As Exception
            ' Any failure, including the path check, is appended as a stack trace to log.txt in
            ' the working directory and becomes a False result instead of an exception.
            Dim error_log As New System.IO.StreamWriter("log.txt", True)
            error_log.WriteLine(ex.StackTrace)
            error_log.Close()
            exito = False
        End Try
        bajarArchivoPrograma = exito
    End Function

End Class
