' Stand-in for Excel.exe (Excel is a host program that can't be had here): it hands the workbook
' it is given to LibreOffice Calc, or says that none is installed.
Module Excel

    Function Main(ByVal args() As String) As Integer
        Dim fichero As String = String.Join(" ", args)
        Try
            Dim info As New System.Diagnostics.ProcessStartInfo("soffice", "--calc """ & fichero & """")
            info.UseShellExecute = False
            System.Diagnostics.Process.Start(info)
            System.Console.WriteLine("Abriendo " & fichero & " con LibreOffice Calc")
            Return 0
        Catch ex As System.ComponentModel.Win32Exception
            System.Console.WriteLine("No hay ningún programa de hojas de cálculo instalado (LibreOffice Calc) para abrir " & fichero)
            Return 1
        End Try
    End Function

End Module
