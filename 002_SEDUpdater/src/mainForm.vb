''' <summary>
''' Window that runs the update for the return executable. The constructor stores the service URL
''' and proxy settings before InitializeComponent. The Shown event starts UpdateWorker, whose DoWork
''' handler calls updateFiles. updateFiles builds a SEDWSWrapper, sets a proxy only when an address
''' was given, and lists the outdated files in the startup folder. It downloads each file while
''' advancing the progress bar, then starts the return executable and closes. Any exception ends the
''' loop, is shown in lblInfo and a message box, and is appended to log.txt, and in that case the
''' window stays open and the return executable is not started.
''' </summary>
Public Class mainForm

    Private webserviceURL As String
    Private goBackTo As String
    Private m_strip As String
    Private m_strdomain As String
    Private m_struser As String
    Private m_strpass As String
    Private m_intport As Integer

    ''' <summary>
    ''' Constructor de la ventana de actualización
    ''' </summary>
    ''' <param name="wsURL">Dirección URL del webservice</param>
    ''' <param name="returnExe">Ejecutable al que hay que volver tras actualizar</param>
    Public Sub New(ByVal wsURL As String, ByVal returnExe As String, ByVal strip As String, ByVal strdomain As String, ByVal struser As String, ByVal strpass As String, ByVal intport As Integer)

        Me.webserviceURL = wsURL
        Me.m_strip = strip
        Me.m_strdomain = strdomain
        Me.m_struser = struser
        Me.m_strpass = strpass
        Me.m_intport = intport
        Me.goBackTo = returnExe

        ' Llamada necesaria para diseñador.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Starting the worker from Shown lets the window appear before any network work begins.
    ''' </summary>
    Private Sub mainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        UpdateWorker.RunWorkerAsync()
    End Sub

    Private Sub updateFiles()
        ' Resolves the URL, proxy settings and startup folder, lists outdated files, downloads
        ' each one while advancing the progress bar, and on success restarts the return executable
        ' and closes.
        Try

            Dim strAplicacion As String
            Dim objSEDWrapper As SEDWSWrapper
            Dim archivos() As SEDWebservice.Archivo
            Dim archivo As SEDWebservice.Archivo
            Dim nombreFichero As String

            objSEDWrapper = New SEDWSWrapper(Me.webserviceURL)

            ' A proxy is set only when a non-blank address was passed. Otherwise the client keeps
            ' its default proxy handling.
            If (m_strip IsNot Nothing) AndAlso (m_strip.Trim.Length > 0) Then
                objSEDWrapper.setProxy(m_strip, m_strdomain, m_struser, m_strpass, m_intport)
            End If

            strAplicacion = System.Windows.Forms.Application.StartupPath
            Me.lblInfo.Text = "Buscando archivos programa actualizados"
            archivos = objSEDWrapper.obtenerListadoFiltradoPrograma(strAplicacion)
            Me.lblInfo.Text = "Descargando " & archivos.Length & " archivos"
            updateProgressBar.Maximum = archivos.Length
            updateProgressBar.Value = 0

            For Each archivo In archivos
                nombreFichero = archivo.Nombre
                ' AndAlso short-circuits, so no download runs for names that appear in the running
                ' executable's path. The match is case-insensitive and on a substring. Those files
                ' are not written, yet they still advance the progress bar.
                If Not System.Windows.Forms.Application.ExecutablePath.ToUpper.Contains(nombreFichero.ToUpper) AndAlso Not objSEDWrapper.bajarArchivoPrograma(strAplicacion, nombreFichero) Then
                    ' One failed download aborts the remaining files. The Catch block shows and
                    ' logs the error, and the return executable is not started.
                    Throw New Exception("Fallo al descargar el archivo " + nombreFichero)
                End If
                updateProgressBar.Value += 1
            Next

            MessageBox.Show("Finalizada la actualización del programa", "Mensaje", MessageBoxButtons.OK)
            Dim startInfo As ProcessStartInfo
            startInfo = New ProcessStartInfo(Me.goBackTo)
            Process.Start(startInfo)
            Me.Close()

        Catch ex As Exception
            Me.lblInfo.Text = ex.Message
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK)
            Dim error_log As New System.IO.StreamWriter("log.txt", True)
            error_log.WriteLine(ex.StackTrace)
            error_log.Close()
        End Try
    End Sub

    Private Sub UpdateWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles UpdateWorker.DoWork
        updateFiles()
    End Sub
End Class
