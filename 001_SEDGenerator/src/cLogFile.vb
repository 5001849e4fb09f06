' Appends timestamped error lines to a log file named after the date on which the instance was
' created.
Imports System.IO

Public Class cLogFile


    Private sLogFormat As String
    Private sErrorTime As String

    Sub New()

        Dim Day As String, Month As String, Year As String

        'Use current date for file name
        Year = System.DateTime.Now.Year.ToString
        ' Left-padding and then keeping the last two characters yields two digits: month 7 gives
        ' "0007", hence "07".
        Month = "000" + System.DateTime.Now.Month.ToString
        Day = "000" + System.DateTime.Now.Day.ToString

        sErrorTime = Year + Month.Substring(Month.Length - 2, 2) & Day.Substring(Day.Length - 2, 2)

    End Sub

    Public Sub ErrorLog(ByVal sErrMsg As String)

        ' Append mode plus Close on every call keeps adding to one file per instance, even after
        ' midnight.
        Dim sw As New StreamWriter("c:\CP" & sErrorTime & ".log", True)

        'Log creation date/time

        sLogFormat = System.DateTime.Now.ToShortDateString() + " " + System.DateTime.Now.ToLongTimeString() + " ==> "

        'Log error
        sw.WriteLine(sLogFormat & sErrMsg)
        sw.Flush()

        'Close stream
        sw.Close()

    End Sub
    Public Sub ErrorLog(ByVal ex As Exception)
        ErrorLog("EXEC " & ex.Message)
    End Sub

End Class
