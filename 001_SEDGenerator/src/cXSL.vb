' Reads a semicolon-separated CSV and writes an XSLT 1.0 stylesheet to the path given at
' construction, which renders a FicheroSED document as text. Each CSV row becomes one output line:
' the first column is a three-digit code, and the rest are literals prefixed with # or XPath
' selects, joined by commas. The 000 row is written once as a header relative to ArticuloSED and
' opens a for-each over ArticuloSED elements, so the rows after it are written inside that loop.
' Other rows are wrapped in xsl:if when they have tested fields, so empty lines are skipped.
Imports System.IO
Public Class cXSL

    ''' <summary>
    ''' This is the path of the stylesheet to write. Any existing file there is overwritten, because
    ''' the writer is opened with append False.
    ''' </summary>
    Private m_path As String
    Public Sub New(ByVal pPath As String)
        m_path = pPath
    End Sub

    Public Sub csvToXSL(ByVal pPathcsv As String)
        Dim lsError As String = ""
        Dim numRow As Integer = 1
        Dim numColumn As Integer = 1

        Try
            Dim fichero As StreamReader
            fichero = New StreamReader(pPathcsv)
            Dim flujoSalida As StreamWriter
            flujoSalida = New StreamWriter(m_path, False, System.Text.Encoding.UTF8)
            flujoSalida.WriteLine("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
            flujoSalida.WriteLine("<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">")
            flujoSalida.WriteLine("<xsl:output method=""text"" encoding=""UTF-8""/>")
            flujoSalida.Write("<xsl:template match=""/FicheroSED"">")
            Dim first As Boolean
            Dim lblTemp As String
            Dim rango As String
            first = True
            numColumn = 1
            numRow = 1
            Dim esRaiz As Boolean = False
            Dim tiene295 As Boolean = False
            ' This value is kept across rows: it prefixes selects with ArticuloSED/ only while the
            ' 000 row is built, and it is cleared once that row is written.
            Dim relativo As String = ""
            Try
                ' Peek returns -1 at end of stream, so the loop stops there; it also stops early
                ' if the next character has code 0.
                While fichero.Peek > 0
                    Dim linea As String
                    Dim cell() As String

                    linea = fichero.ReadLine

                    numColumn = 1
                    first = True
                    lblTemp = ""
                    rango = ""
                    esRaiz = False
                    tiene295 = False
                    ' This is a plain split with no quote handling, so a semicolon inside a value
                    ' starts a new cell.
                    cell = linea.Split(";")
                    For Each celda As String In cell
                        Dim contenido As String
                        'Buscamos si tiene root
                        If numColumn = 1 Then
                            ' For example, " 5" becomes "0005" and then "005", and "1234" becomes
                            ' "234", so only the last three characters count.
                            lblTemp = "000" & celda.Trim 'rellenamos con ceros a la izquierda para que todos siempre ocupen 3
                            lblTemp = lblTemp.Substring(lblTemp.Length - 3) 'obtenemos el campo con los ultimos 3 caracteres
                            If lblTemp.CompareTo("000") = 0 Then
                                esRaiz = True
                                relativo = "ArticuloSED/"
                            ElseIf lblTemp.CompareTo("295") = 0 Or lblTemp.CompareTo("215") = 0 Or lblTemp.CompareTo("220") = 0 Or lblTemp.CompareTo("225") = 0 Then
                                tiene295 = True
                            End If

                        Else

                            ' Cells before the control position are always emitted, even when
                            ' empty, so those columns keep their commas.
                            If numColumn < CONST_POS_CONTROL_XSL Then
                                contenido = celda.Trim
                                lblTemp = lblTemp & ","
                                If contenido.StartsWith("#") Then
                                    ' A literal drops its first and last characters, so "#N#"
                                    ' gives "N"; a lone "#" throws, because the length passed is
                                    ' -1.
                                    lblTemp = lblTemp & contenido.Substring(1, contenido.Length - 2).Trim
                                Else

                                    lblTemp = lblTemp & "<xsl:value-of select=""" & relativo & contenido & """/>"
                                End If
                            Else

                                contenido = celda.Trim
                                ' Empty cells from the control position on are dropped with no
                                ' comma, and only these later cells can feed the test.
                                If contenido.Length > 0 Then
                                    lblTemp = lblTemp & ","

                                    If contenido.StartsWith("#") Then
                                        lblTemp = lblTemp & contenido.Substring(1, contenido.Length - 2).Trim
                                    Else
                                        lblTemp = lblTemp & "<xsl:value-of select=""" & relativo & contenido & """ />"

                                        ' A row is tested only on its data fields, never on the
                                        ' control column 8 of the 295/215/220/225 codes.
                                        If tiene295 = False Or numColumn <> CONST_POS_CONTROL_XSL295 Then 'ultima columna bplog con 220 y 225
                                            If first Then
                                                rango = rango & contenido
                                                first = False
                                            Else
                                                ' Fields A and B give the test "A!='' or B!=''".
                                                rango = rango & "!='' or " & contenido
                                            End If
                                        End If
                                    End If
                                End If

                            End If

                        End If
                        numColumn = numColumn + 1
                    Next
                    If esRaiz Then
                        flujoSalida.WriteLine(lblTemp.Trim & "<xsl:text>&#xd;</xsl:text>") 'ponemos el punto final a la etiqueta
                        flujoSalida.Write("<xsl:for-each select=""ArticuloSED"">")
                        esRaiz = False
                        relativo = ""
                    Else

                        If rango.Length <> 0 Then
                            ' rango ends on a bare field name, so !='' is appended here; a row
                            ' with no tested fields is written unconditionally.
                            flujoSalida.Write("<xsl:if test=""" & rango & "!=''"">")
                        End If

                        ' Write is used, not WriteLine, so rows follow one another in the XSL
                        ' file; line breaks in the text output come only from the carriage return
                        ' in xsl:text.
                        flujoSalida.Write(lblTemp.Trim & "<xsl:text>&#xd;</xsl:text>") 'ponemos el punto final a la etiqueta

                        If rango.Length <> 0 Then
                            flujoSalida.Write("</xsl:if>")
                        End If
                    End If
                    flujoSalida.Flush()
                    numColumn = 1
                    numRow = numRow + 1
                End While
            Catch ex As Exception
                ' Both streams are closed before rethrowing, so a partly written stylesheet is
                ' left without its closing tags.
                fichero.Close()
                flujoSalida.Close()
                Throw ex
            End Try
            flujoSalida.WriteLine("</xsl:for-each>")
            flujoSalida.WriteLine("</xsl:template>")
            flujoSalida.WriteLine("</xsl:stylesheet>")
            flujoSalida.Flush()
            flujoSalida.Close()
            fichero.Close()

        Catch ex As Exception
            lsError = ex.Message
        Finally
        End Try

        ' Any failure caught above surfaces as a plain Exception holding only the message, so the
        ' original exception type and stack trace are lost.
        If lsError.Length <> 0 Then Throw New Exception(lsError)

    End Sub

End Class
