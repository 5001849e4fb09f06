Imports System.IO

Module SEDUpdater

    Sub Main(ByVal args() As String)
        System.Threading.Thread.Sleep(2000)
        
        Dim webserviceURL As String
        Dim returnExe As String
        Dim strip As String
        Dim strdomain As String
        Dim struser As String
        Dim strpass As String
        Dim intport As Integer

        ' At least two arguments are needed: the service URL and the return executable. With
        ' exactly two, the proxy values stay Nothing and the port stays 0, so mainForm skips the
        ' proxy setup.
        If (args.Length > 1) Then
            webserviceURL = args(0)
            returnExe = args(1)
            If (args.Length > 2) Then
                strip = args(2)
                strdomain = args(3)
                struser = args(4)
                strpass = args(5)
                intport = Integer.Parse(args(6))
            End If

            ' Hay que abrir ventana que monitoriza el proceso
            Dim updateWindow As New mainForm(webserviceURL, returnExe, strip, strdomain, struser, strpass, intport)
            ' ShowDialog blocks Main until the update window closes, so the process ends only
            ' after the window is closed.
            updateWindow.ShowDialog()
        Else
            ' Si llamamos SIN parámetros escribimos el error al log.
            Dim error_log As New System.IO.StreamWriter("log.txt", True)
            error_log.WriteLine("LLAMADA A UPDATER SIN PARAMETRO URL DE WEBSERVICE O EJECUTABLE DE RETORNO")
            error_log.Close()
        End If

    End Sub

End Module
