Imports System.Xml
Imports System.Xml.Schema
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

Public Class CSchema
    ''' <summary>
    ''' Path of the XSD; loadSchemafromFile reads it and saveSchematoFile overwrites it in place.
    ''' </summary>
    Private m_path As String
    ''' <summary>
    ''' Last schema enumerated from m_schemaSet after compilation. Every traversal starts from its
    ''' global Elements, setMandatoryField edits its objects, and saveSchematoFile writes it out.
    ''' </summary>
    Private m_schema As XmlSchema
    ''' <summary>
    ''' Compiled set that each loadSchemafromFile call rebuilds; checkXML attaches it to documents
    ''' for validation.
    ''' </summary>
    Private m_schemaSet As XmlSchemaSet
    ''' <summary>
    ''' Messages collected by ValidationEventHandler while checkXML validates. checkXML replaces the
    ''' list on each call and clears it before each article, so a returned list holds one article's
    ''' errors.
    ''' </summary>
    Private m_errvalidation As ArrayList

    ''' <summary>
    ''' Loads and compiles the schema at once, so m_schema is set before any other member runs; a
    ''' schema warning or error makes construction throw through ValidationCallback.
    ''' </summary>
    Sub New(ByVal pPath As String)
        m_path = pPath
        loadSchemafromFile()
    End Sub

    ''' <summary>
    ''' Builds a fresh XmlSchemaSet from m_path, so calling it again discards in-memory MinOccurs
    ''' edits that were not saved first.
    ''' </summary>
    Public Sub loadSchemafromFile()
        Dim schema As XmlSchema
        m_schemaSet = New XmlSchemaSet
        ' The handler is attached before Add and Compile so that load and compile diagnostics
        ' reach ValidationCallback, which turns the first one into an exception.
        AddHandler m_schemaSet.ValidationEventHandler, New ValidationEventHandler(AddressOf ValidationCallback)
        m_schemaSet.Add("", m_path)
        ' Compile fills post-compilation properties such as ElementSchemaType and
        ' ContentTypeParticle, which every traversal below reads.
        m_schemaSet.Compile()

        ' Only the last schema the set enumerates is kept; when the set holds more than one
        ' schema, the elements of the others are never walked.
        For Each schema In m_schemaSet.Schemas
            m_schema = schema
        Next
    End Sub

    ''' <summary>
    ''' Writes m_schema back over m_path as indented UTF-8, including MinOccurs values changed by
    ''' setMandatoryField.
    ''' </summary>
    Public Sub saveSchematoFile()
        Dim fs As System.IO.FileStream
        ' FileMode.Truncate needs the file to exist and empties it before anything is written.
        fs = New System.IO.FileStream(m_path, IO.FileMode.Truncate, IO.FileAccess.Write)
        Dim writer As XmlTextWriter = New XmlTextWriter(fs, New System.Text.UTF8Encoding)
        writer.Formatting = Formatting.Indented
        m_schema.Write(writer)
        ' Closing the writer also closes the FileStream it wraps.
        writer.Close()
    End Sub

    ''' <summary>
    ''' Searches global element, child, group, field for a group named groupname and, under it, a
    ''' field named fieldname, then sets that field's MinOccurs to 1 and returns at the first match.
    ''' With isgmanda True, each group with the matching name visited before the field is found also
    ''' gets MinOccurs 1. Only schema objects in memory change, and saveSchematoFile persists them.
    ''' When nothing matches, nothing changes and no error is raised.
    ''' </summary>
    Public Sub setMandatoryField(ByVal groupname As String, ByVal fieldname As String, ByVal groupmanda As Boolean, ByVal isgmanda As Boolean)
        Dim complextype As XmlSchemaComplexType
        Dim element As XmlSchemaElement
        Dim xse As Exception
        For Each element In m_schema.Elements.Values
            Try
                ' A simple element type is not an XmlSchemaComplexType, so the cast throws and the
                ' Catch skips the element by setting Nothing; an element without a type casts to
                ' Nothing directly.
                complextype = CType(element.ElementSchemaType, XmlSchemaComplexType)
            Catch xse
                'el tipo no tiene atributos
                complextype = Nothing
            End Try
            If Not complextype Is Nothing Then
                ' Only sequence content models are walked. This cast sits outside any Try, so a
                ' choice or all model here ends the call with InvalidCastException. A sequence
                ' item that is not an element has the same effect at the item casts below.
                Dim complexSequence As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                If Not complexSequence Is Nothing Then
                    Dim childElement1 As XmlSchemaElement
                    Dim senum As XmlSchemaObjectEnumerator
                    senum = complexSequence.Items.GetEnumerator()
                    While senum.MoveNext()
                        childElement1 = CType(senum.Current, XmlSchemaElement)
                        Try
                            complextype = CType(childElement1.ElementSchemaType, XmlSchemaComplexType)
                        Catch xse
                            'el tipo no tiene atributos
                            complextype = Nothing
                        End Try
                        If Not complextype Is Nothing Then
                            Dim complexsequence2 As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                            If Not complexsequence2 Is Nothing Then
                                Dim childElement2 As XmlSchemaElement
                                Dim senum2 As XmlSchemaObjectEnumerator
                                senum2 = complexsequence2.Items.GetEnumerator()
                                While senum2.MoveNext()
                                    childElement2 = CType(senum2.Current, XmlSchemaElement)
                                    ' Group names are matched only at the third level, and
                                    ' CompareTo returning 0 means the names are equal; isgmanda
                                    ' then makes the group itself required.
                                    If childElement2.Name.CompareTo(groupname) = 0 Then
                                        If isgmanda Then
                                            childElement2.MinOccurs = 1
                                        End If
                                        Try
                                            complextype = CType(childElement2.ElementSchemaType, XmlSchemaComplexType)
                                        Catch xse
                                            'el tipo no tiene atributos
                                            complextype = Nothing
                                        End Try
                                        If Not complextype Is Nothing Then
                                            Dim complexsequence3 As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                                            If Not complexsequence2 Is Nothing Then
                                                Dim childElement3 As XmlSchemaElement
                                                Dim senum3 As XmlSchemaObjectEnumerator
                                                senum3 = complexsequence3.Items.GetEnumerator()
                                                While senum3.MoveNext()
                                                    childElement3 = CType(senum3.Current, XmlSchemaElement)
                                                    ' The first field with this name under a matching
                                                    ' group ends the search; later groups with the same
                                                    ' names are left as they were.
                                                    If childElement3.Name.CompareTo(fieldname) = 0 Then
                                                        childElement3.MinOccurs = 1
                                                        Exit Sub
                                                    End If
                                                End While
                                            End If
                                        End If
                                    End If
                                End While
                            End If
                        End If
                    End While
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes one 'group.field' string and marks the field mandatory. It passes isgmanda False, so
    ''' the group's MinOccurs is left as it is.
    ''' </summary>
    Public Sub setMandatoryField(ByVal pfieldname As String)
        ' A name without a dot gives IndexOf -1 and one starting with a dot gives 0; both are
        ' ignored. Example: 'Grp.fld' splits into 'Grp' and 'fld', and 'a.b.c' splits at the first
        ' dot into 'a' and 'b.c'.
        If pfieldname.IndexOf(".") > 0 Then
            Dim groupname As String = pfieldname.Substring(0, pfieldname.IndexOf("."))
            Dim fieldname As String = pfieldname.Substring(pfieldname.IndexOf(".") + 1)
            setMandatoryField(groupname, fieldname, True, False)
        End If
    End Sub

    ''' <summary>
    ''' The node's optiongroup goes into the groupmanda slot and its groupmanda into isgmanda, so
    ''' the node's groupmanda flag decides whether the group also becomes required.
    ''' </summary>
    Public Sub setMandatoryField(ByVal pschnode As cSchemaNode)
        setMandatoryField(pschnode.group, pschnode.field, pschnode.optiongroup, pschnode.groupmanda)
    End Sub

    ''' <summary>
    ''' Devulve los campos no obligatorios del XSD
    ''' </summary>
    ''' <returns>ArrayList Numfila,Grupo,Campo</returns>
    ''' <remarks></remarks>
    Public Function getNonMandatoryFields(ByVal parall As Boolean) As ArrayList
        ' numOccurs 0 selects fields with MinOccurs 0 in every group, optional or required.
        ' pargroup True flags groups with MinOccurs 1 in the result, and parall True returns every
        ' field of each selected group.
        Return getFields(0, True, parall)
    End Function

    ''' <summary>
    ''' Devulve los campos obligatorios del XSD
    ''' </summary>
    ''' <returns>ArrayList Numfila,Grupo,Campo</returns>
    ''' <remarks></remarks>
    Public Function getMandatoryFields(ByVal pargroup As Boolean) As ArrayList
        ' numOccurs 1 selects fields with MinOccurs exactly 1; an optional group is included only
        ' when cParams.OptionFields lists its name.
        Return getFields(1, pargroup, False)
    End Function

    ''' <summary>
    ''' Walks global element, child, group (childElement3) and field (childElement4) and returns
    ''' cSchemaNode entries for the selected fields. A group is taken when it is required, when
    ''' numOccurs is 0, or when numOccurs is 1 and OptionFields contains its name. Within it, a
    ''' field is taken when parall is True or its MinOccurs equals numOccurs. Each node records its
    ''' running number, group and field names, cumple, the format from getFormatString, and whether
    ''' group and field are required. Fields with MinOccurs above 1 match neither 0 nor 1, so they
    ''' appear only with parall.
    ''' </summary>
    Public Function getFields(ByVal numOccurs As Integer, ByVal pargroup As Boolean, ByVal parall As Boolean) As ArrayList
        Dim narrFields As New ArrayList
        Dim narrNode As cSchemaNode
        Dim complextype As XmlSchemaComplexType
        Dim csomod As Boolean
        Dim oParams As cParams

        ' Running field number over the whole walk. It grows for every field visited, selected or
        ' not, so node numbers follow schema order with gaps. Example: a group whose fields have
        ' MinOccurs 1, 0, 1 under numOccurs 1 yields nodes numbered 1 and 3.
        Dim ind As Integer = 1
        oParams = New cParams
        ' LoadParam returns the loaded parameters; the instance created above only serves to call
        ' it.
        oParams = oParams.LoadParam
        Dim childElement1 As XmlSchemaElement
        For Each childElement1 In m_schema.Elements.Values
            Try
                complextype = CType(childElement1.ElementSchemaType, XmlSchemaComplexType)
            Catch xse As Exception
                'el tipo no tiene atributos
                complextype = Nothing
            End Try
            If Not complextype Is Nothing Then
                Dim complexSequence As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                If Not complexSequence Is Nothing Then
                    Dim childElement2 As XmlSchemaElement
                    Dim senum As XmlSchemaObjectEnumerator
                    senum = complexSequence.Items.GetEnumerator()
                    While senum.MoveNext()
                        childElement2 = CType(senum.Current, XmlSchemaElement)
                        Try
                            complextype = CType(childElement2.ElementSchemaType, XmlSchemaComplexType)
                        Catch xse As Exception
                            'el tipo no tiene atributos
                            complextype = Nothing
                        End Try
                        If Not complextype Is Nothing Then
                            Dim complexsequence2 As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                            If Not complexsequence2 Is Nothing Then
                                Dim childElement3 As XmlSchemaElement
                                Dim senum2 As XmlSchemaObjectEnumerator
                                senum2 = complexsequence2.Items.GetEnumerator()
                                While senum2.MoveNext()
                                    childElement3 = CType(senum2.Current, XmlSchemaElement)
                                    ' pargroup2 marks a required group only when pargroup asks for
                                    ' it. cumple starts True, so required groups are always
                                    ' selected.
                                    Dim pargroup2 As Boolean = False
                                    Dim cumple As Boolean = True
                                    Try
                                        ' MinOccurs is a Decimal. The conversion and the type cast
                                        ' share one Try, so a failure in either drops the whole
                                        ' group.
                                        If Convert.ToInt32(childElement3.MinOccurs) = 0 Then
                                            If numOccurs = 0 Then
                                                cumple = True
                                            Else
                                                cumple = False
                                                ' An optional group is kept only for numOccurs 1
                                                ' with its name in OptionFields; any other non-zero
                                                ' numOccurs, such as 2, selects no optional group.
                                                If oParams.OptionFields.Contains(childElement3.Name) AndAlso numOccurs = 1 Then
                                                    cumple = True
                                                End If
                                            End If
                                        Else
                                            ' Only MinOccurs equal to 1 sets the flag; a group
                                            ' with a larger minimum stays unflagged.
                                            If pargroup AndAlso childElement3.MinOccurs = 1 Then
                                                pargroup2 = True
                                            End If
                                        End If
                                        complextype = CType(childElement3.ElementSchemaType, XmlSchemaComplexType)
                                    Catch xse As Exception
                                        'el tipo no tiene atributos
                                        complextype = Nothing
                                    End Try
                                    If Not complextype Is Nothing Then
                                        If cumple Then
                                            Dim complexsequence3 As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                                            csomod = False
                                            If Not complexsequence2 Is Nothing Then
                                                Dim childElement4 As XmlSchemaElement
                                                Dim senum3 As XmlSchemaObjectEnumerator
                                                senum3 = complexsequence3.Items.GetEnumerator()
                                                While senum3.MoveNext()
                                                    childElement4 = CType(senum3.Current, XmlSchemaElement)
                                                    ' parall bypasses the MinOccurs test and keeps every
                                                    ' field of the group.
                                                    Dim minocc As Integer = Convert.ToInt32(childElement4.MinOccurs)
                                                    If parall Or minocc = numOccurs Then
                                                        ' cumple is True at this point, because only
                                                        ' selected groups reach the field loop.
                                                        narrNode = New cSchemaNode(ind, childElement3.Name, childElement4.Name, cumple)
                                                        narrNode.format = getFormatString(childElement4)
                                                        narrNode.groupmanda = pargroup2
                                                        narrNode.fieldmanda = minocc > 0
                                                        narrFields.Add(narrNode)
                                                        csomod = True
                                                    End If
                                                    ind = ind + 1
                                                End While
                                                ' An optional group whose fields were all filtered
                                                ' out still appears once. It is a node with an empty
                                                ' field name and the number the next field would
                                                ' get, and updateExcel skips such nodes.
                                                If Convert.ToInt32(childElement3.MinOccurs) = 0 And Not csomod Then
                                                    narrNode = New cSchemaNode(ind, childElement3.Name, "", cumple)
                                                    narrFields.Add(narrNode)
                                                End If
                                            End If
                                        End If
                                    End If
                                End While
                            End If
                        End If
                    End While
                End If
            End If
        Next
        Return narrFields
    End Function
    ''' <summary>
    ''' Creates a new workbook with one column for each required field of every group that is
    ''' required or listed in OptionFields. It then lays out the sheets with FormatendExcel and
    ''' saves to pPathOut in xlWorkbookNormal format. Optional fields are never written here, even
    ''' inside an option group. Any failure is captured, Excel is closed without saving in Finally,
    ''' and the message is thrown again as a plain Exception, so the method either returns True or
    ''' throws.
    ''' </summary>
    Public Function toExcel(ByVal pPathOut As String) As Boolean
        Dim complextype As XmlSchemaComplexType
        Dim mens As String = ""
        Dim oParams As cParams
        Dim oSheet As Microsoft.Office.Interop.Excel._Worksheet
        Dim oBook As Microsoft.Office.Interop.Excel._Workbook
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        ' Next free column on the current sheet; it starts at 1 and goes back to 1 on each new
        ' sheet.
        Dim colsheet As Long = 1
        Dim numsheets As Integer = 1
        oParams = New cParams
        oParams = oParams.LoadParam

        Dim dic As New cDictionary(oParams.language)
        oExcel = New Microsoft.Office.Interop.Excel.ApplicationClass
        ' DisplayAlerts False keeps SaveAs and Close from stopping on dialogs.
        ' IgnoreRemoteRequests is an application-wide Excel setting, which is why Finally turns it
        ' back off.
        oExcel.DisplayAlerts = False
        oExcel.IgnoreRemoteRequests = True
        oBook = oExcel.Workbooks.Add

        Try
            oSheet = oBook.Worksheets.Item(1)
            ' Sheets are named CONST_SHEET_NAME plus a counter starting at 1, and every later
            ' lookup builds its sheet names the same way.
            oSheet.Name = CONST_SHEET_NAME & numsheets


            'Se recorre para crear los campos
            Dim childElement1 As XmlSchemaElement
            For Each childElement1 In m_schema.Elements.Values
                Try
                    complextype = CType(childElement1.ElementSchemaType, XmlSchemaComplexType)
                Catch xse As Exception
                    'el tipo no tiene atributos
                    complextype = Nothing
                End Try
                If Not complextype Is Nothing Then
                    Dim complexSequence As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                    If Not complexSequence Is Nothing Then
                        Dim childElement2 As XmlSchemaElement
                        Dim senum As XmlSchemaObjectEnumerator
                        senum = complexSequence.Items.GetEnumerator()
                        While senum.MoveNext()
                            childElement2 = CType(senum.Current, XmlSchemaElement)
                            Try
                                complextype = CType(childElement2.ElementSchemaType, XmlSchemaComplexType)
                            Catch xse As Exception
                                'el tipo no tiene atributos
                                complextype = Nothing
                            End Try
                            If Not complextype Is Nothing Then
                                Dim complexsequence2 As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                                If Not complexsequence2 Is Nothing Then
                                    Dim childElement3 As XmlSchemaElement
                                    Dim senum2 As XmlSchemaObjectEnumerator
                                    senum2 = complexsequence2.Items.GetEnumerator()
                                    While senum2.MoveNext()
                                        childElement3 = CType(senum2.Current, XmlSchemaElement)
                                        ' optionfield lets an optional group through when
                                        ' OptionFields contains its name; required groups pass on
                                        ' MinOccurs alone.
                                        Dim optionfield As Boolean = oParams.OptionFields.Contains(childElement3.Name)
                                        If childElement3.MinOccurs > 0L Or optionfield Then
                                            Try
                                                complextype = CType(childElement3.ElementSchemaType, XmlSchemaComplexType)
                                            Catch xse As Exception
                                                'el tipo no tiene atributos
                                                complextype = Nothing
                                            End Try
                                            If Not complextype Is Nothing Then
                                                Dim complexsequence3 As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                                                If Not complexsequence2 Is Nothing Then
                                                    Dim childElement4 As XmlSchemaElement
                                                    Dim senum3 As XmlSchemaObjectEnumerator
                                                    senum3 = complexsequence3.Items.GetEnumerator()
                                                    While senum3.MoveNext()
                                                        childElement4 = CType(senum3.Current, XmlSchemaElement)
                                                        If childElement4.MinOccurs > 0L Then
                                                            ' The field's O/M flag comes from
                                                            ' OptionFields holding "group" & separator &
                                                            ' "field". The group's flag comes from OptionFields
                                                            ' holding the group name.
                                                            writedatatoExcel(oSheet, dic, colsheet, childElement3, childElement4, oParams.OptionFields.Contains(childElement3.Name & CONST_FIELDS_SEPARATOR & childElement4.Name), True, numsheets, oParams.RowsExcel, optionfield)
                                                            colsheet = colsheet + 1
                                                            ' Column CONST_NUM_COLS_SHEET is never used. At that
                                                            ' count a new sheet is added after the current one
                                                            ' and filling restarts at column 1.
                                                            If colsheet >= CONST_NUM_COLS_SHEET Then
                                                                colsheet = 1
                                                                ' The new sheet is added after the current one, so
                                                                ' the sheet order follows the counter.
                                                                oSheet = oBook.Worksheets.Add(, oSheet, , )
                                                                numsheets = numsheets + 1
                                                                oSheet.Name = CONST_SHEET_NAME & numsheets
                                                            End If
                                                        End If
                                                    End While
                                                End If
                                            End If
                                        End If
                                    End While
                                End If
                            End If
                        End While
                    End If
                End If
            Next

            Dim arrsheets As New ArrayList
            ' oSheet may point at the last sheet created in the loop, but counting and formatting
            ' must start from sheet 1.
            oSheet = CType(oBook.Worksheets.Item(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet)
            ' getSheetsLength fills arrsheets with per-sheet counts, which FormatendExcel reads
            ' and updates as it moves columns.
            getSheetsLength(oSheet, arrsheets)
            FormatendExcel(oSheet, arrsheets, oParams.RowsExcel)
            ' Saving happens only if every step above succeeded; Finally then closes the book
            ' without saving again.
            oBook.SaveAs(pPathOut, Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal, , , False, False, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlExclusive, False, False)
        Catch xse As Exception
            ' Only the message survives; cleanup runs first and the message is rethrown below.
            mens = xse.Message
        Finally
            oExcel.IgnoreRemoteRequests = False
            ' Close(False) discards anything SaveAs has not already written.
            oBook.Close(False)
            oExcel.Workbooks.Close()
            oExcel.Quit()
            If Marshal.IsComObject(oExcel) Then Marshal.ReleaseComObject(oExcel)
            If Marshal.IsComObject(oSheet) Then Marshal.ReleaseComObject(oSheet)
            If Marshal.IsComObject(oBook) Then Marshal.ReleaseComObject(oBook)
            oSheet = Nothing
            oBook = Nothing
            oExcel = Nothing
        End Try
        ' A non-empty captured message is rethrown only after Excel has quit and the COM objects
        ' were released.
        If mens.Length > 0 Then
            Throw New Exception(mens)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Finds the first group named groupname at the third level that holds a field named fieldname,
    ''' and writes that pair through the element overload. When no such pair exists, nothing is
    ''' written and no error is raised.
    ''' </summary>
    Private Sub writedatatoExcel(ByRef oSheet As Microsoft.Office.Interop.Excel._Worksheet, ByRef dic As cDictionary, ByVal ccol As Integer, ByVal groupname As String, ByVal fieldname As String, ByVal optionalfield As Boolean, ByVal isnew As Boolean, ByVal numSheets As Integer, ByVal numrowscell As Long, ByVal optionalgroup As Boolean)
        Dim complextype As XmlSchemaComplexType
        Dim childElement1 As XmlSchemaElement
        'Recorremos el Schema para obtener el grupo de campos
        For Each childElement1 In m_schema.Elements.Values
            Try
                complextype = CType(childElement1.ElementSchemaType, XmlSchemaComplexType)
            Catch xse As Exception
                'el tipo no tiene atributos
                complextype = Nothing
            End Try
            If Not complextype Is Nothing Then
                Dim complexSequence As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                If Not complexSequence Is Nothing Then
                    Dim childElement2 As XmlSchemaElement
                    Dim senum As XmlSchemaObjectEnumerator
                    senum = complexSequence.Items.GetEnumerator()
                    While senum.MoveNext()
                        childElement2 = CType(senum.Current, XmlSchemaElement)
                        Try
                            complextype = CType(childElement2.ElementSchemaType, XmlSchemaComplexType)
                        Catch xse As Exception
                            'el tipo no tiene atributos
                            complextype = Nothing
                        End Try
                        If Not complextype Is Nothing Then
                            Dim complexsequence2 As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                            If Not complexsequence2 Is Nothing Then
                                Dim childElement3 As XmlSchemaElement
                                Dim senum2 As XmlSchemaObjectEnumerator
                                senum2 = complexsequence2.Items.GetEnumerator()
                                While senum2.MoveNext()
                                    childElement3 = CType(senum2.Current, XmlSchemaElement)
                                    If childElement3.Name.CompareTo(groupname) = 0 Then
                                        Try
                                            complextype = CType(childElement3.ElementSchemaType, XmlSchemaComplexType)
                                        Catch xse As Exception
                                            'el tipo no tiene atributos
                                            complextype = Nothing
                                        End Try
                                        If Not complextype Is Nothing Then
                                            Dim complexsequence3 As XmlSchemaSequence = CType(complextype.ContentTypeParticle, XmlSchemaSequence)
                                            If Not complexsequence2 Is Nothing Then
                                                Dim childElement4 As XmlSchemaElement
                                                Dim senum3 As XmlSchemaObjectEnumerator
                                                senum3 = complexsequence3.Items.GetEnumerator()
                                                While senum3.MoveNext()
                                                    childElement4 = CType(senum3.Current, XmlSchemaElement)
                                                    If childElement4.Name.CompareTo(fieldname) = 0 Then
                                                        writedatatoExcel(oSheet, dic, ccol, childElement3, childElement4, optionalfield, isnew, numSheets, numrowscell, optionalgroup)
                                                        Exit Sub
                                                    End If
                                                End While
                                            End If
                                        End If
                                    End If
                                End While
                            End If
                        End If
                    End While
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one column for a group and field pair. Row 1 gets the group name, row 2 the field
    ''' name, row 5 the field label, row 6 its definition, row 7 the format and row 8 remarks. Row 3
    ''' gets the group label with (M) or (O), row 4 the group definition, and row 9 'O' or 'M'. The
    ''' data rows from CONST_INI_XML to numRowsExcel get list validation, a number format or a text
    ''' format. With isnew False, used by updateExcel's forced rewrite, non-list columns only have
    ''' their validation cleared.
    ''' </summary>
    Private Sub writedatatoExcel(ByRef oSheet As Microsoft.Office.Interop.Excel._Worksheet, ByRef dic As cDictionary, ByVal ccol As Integer, ByVal childElement2 As XmlSchemaElement, ByVal childElement3 As XmlSchemaElement, ByVal optionalfield As Boolean, ByVal isnew As Boolean, ByVal numSheet As Integer, ByVal numRowsExcel As Long, ByVal optionalgroup As Boolean)
        oSheet.Cells(1, ccol) = childElement2.Name
        oSheet.Cells(2, ccol) = childElement3.Name
        oSheet.Cells(5, ccol) = dic.getDictionaryEntry(childElement2.Name, childElement3.Name)
        oSheet.Cells(6, ccol) = dic.getDefinitionEntry(childElement2.Name, childElement3.Name)
        Dim formato As String = getFormatString(childElement3)

        'Validable si es una lista
        If formato.StartsWith(CONST_POSIBLES_VALORES) Then
            ' The remainder is a comma-separated list of values. Example: a Boolean gives 'Y, N',
            ' which the loop below splits into 'Y' and 'N'; enumeration lists start with a space
            ' that Trim removes.
            Dim list As String = formato.Substring(CONST_POSIBLES_VALORES.Length)
            Dim oSheetAux As Microsoft.Office.Interop.Excel._Worksheet
            Try
                ' Worksheets(name) throws when the sheet is missing, so the Catch creates the
                ' 'Aux' sheet that holds the list values of every list column.
                oSheetAux = CType(oSheet.Application.Worksheets("Aux"), Microsoft.Office.Interop.Excel._Worksheet)
            Catch xs As Exception
                oSheetAux = CType(oSheet.Application.Worksheets.Add(, , , ), Microsoft.Office.Interop.Excel._Worksheet)
                oSheetAux.Name = "Aux"
            End Try
            Dim index As Integer = 1
            Dim rngHide As Microsoft.Office.Interop.Excel.Range
            rngHide = oSheet.Range(oSheet.Cells(numSheet * 50, ccol), oSheet.Cells(numSheet * 50 + 40, ccol))
            ' Each value goes to the 'Aux' sheet in column ccol, from row numSheet * 50 + 1
            ' downwards. Example: numSheet 2 and three values fill rows 101 to 103.
            While list.Length > 0
                Dim pos As Integer = list.IndexOf(",")
                Dim valueval As String
                If pos = -1 Then
                    valueval = list.Trim
                    list = ""
                Else
                    valueval = list.Substring(0, pos).Trim
                    list = list.Substring(pos + 1).Trim
                End If
                Dim valuedic As String = ""
                ' Value labels are looked up under the key group, CONST_FIELDS_SEPARATOR, field,
                ' with the raw value as the entry.
                valuedic = dic.getDictionaryEntry(childElement2.Name & CONST_FIELDS_SEPARATOR & childElement3.Name, valueval)
                If valuedic.Length > 0 Then
                    ' With a label, the cell shows 'value - label'. GenerateXMLfromExcel cuts list
                    ' cells at ' - ' to recover the value, so values must not contain that text.
                    valuedic = " - " & valuedic
                End If
                oSheetAux.Cells(index + numSheet * 50, ccol) = valueval & valuedic
                index = index + 1
            End While
            'Crear rangos nombrados
            oSheetAux.Application.ActiveWorkbook.Names.Add("l" & childElement2.Name & childElement3.Name, oSheetAux.Range(oSheetAux.Cells(1 + numSheet * 50, ccol), oSheetAux.Cells(index + numSheet * 50 - 1, ccol)))

            ' The Aux cells just written are named 'l' plus group name plus field name, and the
            ' data rows of this column are validated against that name. Row 7 then shows 'an',
            ' because the cells hold text.
            Dim rngvalid As Microsoft.Office.Interop.Excel.Range
            rngvalid = oSheet.Range(oSheet.Cells(CONST_INI_XML, ccol), oSheet.Cells(numRowsExcel, ccol))
            rngvalid.Validation.Delete()
            rngvalid.Validation.Add(Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, 1, "l" & childElement2.Name & childElement3.Name)
            ' The rule added just above is deleted and replaced by one whose Formula1 is '=' plus
            ' the name. The settings below apply to that final rule, which allows empty cells and
            ' stops on any other value.
            With rngvalid.Validation
                .Delete()
                .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:= _
                Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                Formula1:="=l" & childElement2.Name & childElement3.Name)
                .IgnoreBlank = True
                .InCellDropdown = True
                .InputTitle = ""
                .ErrorTitle = "Formato incorrecto"
                .InputMessage = ""
                .ErrorMessage = ""
                .ShowInput = True
                .ShowError = True
            End With
            'Seteamos el formato a texto ya que contendra  el id y el nombre 
            formato = "an"
        Else
            ' Formats starting with 'n', such as 'n..8', get the number format '0'. Every other
            ' format, including 'decimal' and the date texts, gets the text format '@'.
            If formato.StartsWith("n") Then
                ' For a new column, the first data cell is formatted and AutoFill copies that
                ' format down to numRowsExcel.
                If isnew Then
                    Dim rngnew As Microsoft.Office.Interop.Excel.Range = oSheet.Cells(CONST_INI_XML, ccol)
                    rngnew.NumberFormat = "0"
                    rngnew.AutoFill(oSheet.Range(oSheet.Cells(CONST_INI_XML, ccol), oSheet.Cells(numRowsExcel, ccol)), Microsoft.Office.Interop.Excel.XlAutoFillType.xlFillDefault)
                Else
                    ' On a forced rewrite the existing format stays, and only the validation on
                    ' the data rows is removed.
                    Dim rngnew As Microsoft.Office.Interop.Excel.Range = oSheet.Range(oSheet.Cells(CONST_INI_XML, ccol), oSheet.Cells(numRowsExcel, ccol))
                    rngnew.Validation.Delete()
                End If
            Else
                If isnew Then
                    Dim rngnew As Microsoft.Office.Interop.Excel.Range = oSheet.Cells(CONST_INI_XML, ccol)
                    rngnew.NumberFormat = "@"
                    rngnew.AutoFill(oSheet.Range(oSheet.Cells(CONST_INI_XML, ccol), oSheet.Cells(numRowsExcel, ccol)), Microsoft.Office.Interop.Excel.XlAutoFillType.xlFillDefault)
                Else
                    Dim rngnew As Microsoft.Office.Interop.Excel.Range = oSheet.Range(oSheet.Cells(CONST_INI_XML, ccol), oSheet.Cells(numRowsExcel, ccol))
                    rngnew.Validation.Delete()
                End If
            End If
        End If
        ' Row 7 shows the format text, which is already 'an' for list columns.
        oSheet.Cells(7, ccol) = formato
        'Autoformat ancho de columna
        oSheet.Columns(ccol).EntireColumn.AutoFit()
        oSheet.Cells(8, ccol).WrapText = True

        oSheet.Cells(8, ccol) = dic.getRemarksEntry(childElement2.Name, childElement3.Name)
        Dim textgroup As String = dic.getDictionaryEntry(childElement2.Name)
        Dim textdefgroup As String = dic.getDefinitionEntry(childElement2.Name)
        Dim crange As Microsoft.Office.Interop.Excel.Range
        ' An earlier FormatendExcel may have merged rows 3 and 4 across a group. This column's
        ' cells are unmerged so its labels can be written, and FormatendExcel merges the group
        ' again later.
        crange = oSheet.Cells(4, ccol)
        crange.MergeCells = False
        crange = oSheet.Cells(3, ccol)
        crange.MergeCells = False
        crange.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft
        crange.VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlTop
        Dim manda As String = "(O)"
        ' The group gets (M) only when its MinOccurs is exactly 1.
        If Convert.ToInt32(childElement2.MinOccurs) = 1 Then
            manda = "(M)"
        End If
        oSheet.Cells(3, ccol) = textgroup & manda
        oSheet.Cells(4, ccol) = textdefgroup
        oSheet.Cells(4, ccol).WrapText = True
        ' Callers set optionalfield from OptionFields containing group, CONST_FIELDS_SEPARATOR,
        ' field.
        If optionalfield Then
            oSheet.Cells(9, ccol) = "O"
        Else
            oSheet.Cells(9, ccol) = "M"
        End If
        ' Rows 3 to 9 of the column are shaded and bordered, and any failure while setting borders
        ' is ignored.
        crange = oSheet.Range(oSheet.Cells(3, ccol), oSheet.Cells(9, ccol))
        crange.Interior.ColorIndex = 19
        Try
            crange.Borders(9).LineStyle = 1
            crange.Borders(9).Weight = 2
            crange.Borders(7).LineStyle = 1
            crange.Borders(7).Weight = 2
            crange.Borders(10).LineStyle = 1
            crange.Borders(10).Weight = 2
            crange.Borders(8).LineStyle = 1
            crange.Borders(8).Weight = 2
            crange.Borders(12).LineStyle = 1
            crange.Borders(12).Weight = 2
        Catch xe As Exception

        End Try
        ' The column ends at width 36, whatever its content.
        oSheet.Columns(ccol).ColumnWidth = 36
    End Sub

    ''' <summary>
    ''' Derives the format text shown in row 7 from the element's type: facets of a restricted
    ''' simple type build a partial text, then the TypeCode decides. Examples: minLength 1 then
    ''' maxLength 35 gives 'an1..35'; maxLength 35 alone leaves '35', returned as is for a string;
    ''' length 13 gives 'an..13'; xs:boolean gives CONST_POSIBLES_VALORES plus 'Y, N'; xs:double
    ''' gives 'n..8'. Any TypeCode not tested below, such as Token or Int, returns its number
    ''' followed by the partial text in parentheses.
    ''' </summary>
    Private Function getFormatString(ByVal childElement3 As XmlSchemaElement) As String
        Dim format As String = ""
        ' Only an exact XmlSchemaSimpleType is inspected; complex types skip straight to the
        ' TypeCode tests.
        If childElement3.ElementSchemaType.GetType Is GetType(XmlSchemaSimpleType) Then
            Dim xss As XmlSchemaSimpleType = CType(childElement3.ElementSchemaType, XmlSchemaSimpleType)
            If xss.Content.GetType Is GetType(XmlSchemaSimpleTypeList) Then
                format = format & " lista"
            End If
            If xss.Content.GetType Is GetType(XmlSchemaSimpleTypeRestriction) Then
                Dim xsr As XmlSchemaSimpleTypeRestriction = CType(xss.Content, XmlSchemaSimpleTypeRestriction)
                Dim xo As XmlSchemaObject
                For Each xo In xsr.Facets
                    ' Enumeration values are joined as CONST_POSIBLES_VALORES, a space, then the
                    ' values separated by ', '. writedatatoExcel tests for that prefix to build a
                    ' list.
                    If xo.GetType Is GetType(XmlSchemaEnumerationFacet) Then
                        Dim xefc As XmlSchemaEnumerationFacet = CType(xo, XmlSchemaEnumerationFacet)
                        If format.Trim.Length = 0 Then
                            format = CONST_POSIBLES_VALORES & " " & xefc.Value.Trim
                        Else
                            format = format & ", " & xefc.Value.Trim
                        End If
                    End If
                    ' Facets are read in schema order. With a minLength already stored, maxLength
                    ' makes 'an' min '..' max; when both values are equal it makes 'an..' plus the
                    ' value.
                    If xo.GetType Is GetType(XmlSchemaMaxLengthFacet) Then
                        Dim xefc As XmlSchemaMaxLengthFacet = CType(xo, XmlSchemaMaxLengthFacet)
                        If format.Length = 0 Then
                            format = xefc.Value
                        Else
                            If format.CompareTo(xefc.Value) <> 0 Then
                                format = "an" & format & ".." & xefc.Value
                            Else
                                format = "an.." & xefc.Value
                            End If
                        End If
                    End If
                    ' Mirror case: a stored maxLength followed by minLength also yields 'an' min
                    ' '..' max.
                    If xo.GetType Is GetType(XmlSchemaMinLengthFacet) Then
                        Dim xefc As XmlSchemaMinLengthFacet = CType(xo, XmlSchemaMinLengthFacet)
                        If format.Length = 0 Then
                            format = xefc.Value
                        Else
                            If format.CompareTo(xefc.Value) <> 0 Then
                                format = "an" & xefc.Value & ".." & format
                            Else
                                format = "an.." & xefc.Value
                            End If

                        End If
                    End If
                    ' A length facet replaces whatever was built before.
                    If xo.GetType Is GetType(XmlSchemaLengthFacet) Then
                        Dim xefc As XmlSchemaLengthFacet = CType(xo, XmlSchemaLengthFacet)
                        format = "an.." & xefc.Value
                    End If

                Next
            End If
            If xss.Content.GetType Is GetType(XmlSchemaSimpleTypeUnion) Then
                format = format & " union"
            End If
        End If
        ' Derived simple types report the TypeCode of the built-in type they restrict, so a
        ' restricted string still reaches the String branch below.
        If childElement3.ElementSchemaType.TypeCode = XmlTypeCode.Boolean Then
            Return CONST_POSIBLES_VALORES & "Y, N"
        ElseIf childElement3.ElementSchemaType.TypeCode = XmlTypeCode.String Then
            If format.Trim.Length = 0 Then
                Return "an"
            Else
                Return format
            End If
        ElseIf childElement3.ElementSchemaType.TypeCode = XmlTypeCode.Float Then
            ' Float, Integer and Double share 'n..8', which writedatatoExcel treats as numeric
            ' because it starts with 'n'.
            Return "n..8"
        ElseIf childElement3.ElementSchemaType.TypeCode = XmlTypeCode.Date Then
            Return "Date AAAA-MM-DD"
        ElseIf childElement3.ElementSchemaType.TypeCode = XmlTypeCode.DateTime Then
            Return "Date Time AAAA-MM-DDTHH:mm:ss"
        ElseIf childElement3.ElementSchemaType.TypeCode = XmlTypeCode.Integer Then
            Return "n..8"
        ElseIf childElement3.ElementSchemaType.TypeCode = XmlTypeCode.Decimal Then
            Return "decimal"
        ElseIf childElement3.ElementSchemaType.TypeCode = XmlTypeCode.Double Then
            Return "n..8"
        End If
        Return Convert.ToString(CInt(childElement3.ElementSchemaType.TypeCode)) & "(" & format & ")"
    End Function

    ''' <summary>
    ''' Opens the workbook at pPathOut and returns, as group, CONST_FIELDS_SEPARATOR, field strings,
    ''' every header pair in rows 1 and 2 that getMandatoryFields no longer reports; updateExcel
    ''' then deletes those columns. Sheet 1 is read from column 1 and later sheets from column 5,
    ''' past the four columns FormatendExcel inserts, each up to its count from getSheetsLength.
    ''' Unreadable cells and sheets are skipped silently, and a failure to open is thrown after
    ''' Excel is closed.
    ''' </summary>
    Public Function getDeleteFieldsExcel(ByVal pPathOut As String) As ArrayList
        'getMandatoryFields
        Dim mens As String = ""
        Dim oSheet As Microsoft.Office.Interop.Excel._Worksheet
        Dim oBook As Microsoft.Office.Interop.Excel._Workbook
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim arrNodes As ArrayList
        Dim arrDels As New ArrayList
        Dim col As Integer
        ' Membership below is tested with a string against cSchemaNode items, so it rests on how
        ' cSchemaNode compares itself with group, CONST_FIELDS_SEPARATOR, field.
        arrNodes = getMandatoryFields(False)
        arrNodes.Sort()
        col = 1
        Try
            oExcel = New Microsoft.Office.Interop.Excel.ApplicationClass
            oExcel.IgnoreRemoteRequests = True
            oExcel.Workbooks.Open(pPathOut)
            ' The workbook just opened is the active one.
            oBook = oExcel.ActiveWorkbook
            oSheet = CType(oBook.Worksheets.Item(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet)
            Dim arrsheets As New ArrayList
            getSheetsLength(oSheet, arrsheets)

            Dim i As Integer
            For i = 0 To arrsheets.Count - 1
                Try
                    oSheet = CType(oBook.Worksheets.Item(CONST_SHEET_NAME & (i + 1)), Microsoft.Office.Interop.Excel._Worksheet)
                    If i = 0 Then
                        col = 1
                    Else
                        col = 5
                    End If
                    ' Each count is the first free column, so the loop stops just before it.
                    Do While col < CInt(arrsheets(i))
                        Try
                            Dim g As String = Convert.ToString(oSheet.Cells(1, col).Value)
                            Dim f As String = Convert.ToString(oSheet.Cells(2, col).Value)
                            If Not arrNodes.Contains(g & CONST_FIELDS_SEPARATOR & f) Then
                                arrDels.Add(g & CONST_FIELDS_SEPARATOR & f)
                            End If
                        Catch xx As Exception

                        End Try
                        col = col + 1
                    Loop
                Catch xs As Exception

                End Try
            Next
        Catch xs As Exception
            ' Errors from opening or counting are captured here and rethrown after cleanup; errors
            ' inside a sheet or a cell are swallowed by the inner Catch blocks.
            mens = xs.Message
        Finally
            oExcel.IgnoreRemoteRequests = False
            ' oBook and oSheet can still be Nothing when Open failed, hence the checks before
            ' using them.
            If oBook IsNot Nothing Then oBook.Close(False)
            oExcel.Workbooks.Close()
            oExcel.Quit()
            If Marshal.IsComObject(oExcel) Then Marshal.ReleaseComObject(oExcel)
            If oSheet IsNot Nothing AndAlso Marshal.IsComObject(oSheet) Then Marshal.ReleaseComObject(oSheet)
            If oBook IsNot Nothing AndAlso Marshal.IsComObject(oBook) Then Marshal.ReleaseComObject(oBook)
            oSheet = Nothing
            oBook = Nothing
            oExcel = Nothing
        End Try
        If mens.Length <> 0 Then
            Throw New Exception(mens)
        End If
        Return arrDels
    End Function
    ''' <summary>
    ''' Brings an existing workbook in line with the current schema. It removes the four front
    ''' columns of later sheets and drops the columns listed in deleteFields. It then walks the
    ''' sorted mandatory fields against the columns and inserts what is missing, rebuilds the layout
    ''' with FormatendExcel and saves in place. forceS True rewrites every column already in place.
    ''' When a missing field turns up elsewhere, it stays where it is, and a non-mandatory pair at
    ''' the current position is added to OptionFields, which is then saved.
    ''' </summary>
    Public Sub updateExcel(ByVal pPathOut As String, ByVal deleteFields As ArrayList, ByVal forceS As Boolean)
        Dim mens As String = ""
        Dim oSheet As Microsoft.Office.Interop.Excel._Worksheet
        Dim oBook As Microsoft.Office.Interop.Excel._Workbook
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim saveXml As Boolean = False
        Dim arrNodes As ArrayList
        Dim col As Integer
        Dim numsheet As Integer = 1
        Dim oParams As cParams
        oParams = New cParams
        oParams = oParams.LoadParam
        Dim dic As New cDictionary(oParams.language)
        Dim arrSheets As New ArrayList
        ' Sorted by cSchemaNode's own ordering; the column walk below assumes this order matches
        ' the order of the columns on the sheets.
        arrNodes = getMandatoryFields(False)
        arrNodes.Sort()
        col = 1
        Try
            oExcel = New Microsoft.Office.Interop.Excel.ApplicationClass
            oExcel.DisplayAlerts = False
            oExcel.IgnoreRemoteRequests = True
            oExcel.Workbooks.Open(pPathOut)
            oBook = oExcel.ActiveWorkbook
            oSheet = CType(oBook.Worksheets.Item(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)
            oSheet.Cells(CONST_INI_XML, 1).Select()

            ' These first counts still include the front columns; the loop below only uses
            ' arrSheets.Count to know how many later sheets to strip.
            getSheetsLength(oSheet, arrSheets)
            Dim i As Long
            Dim oSheetDel As Microsoft.Office.Interop.Excel._Worksheet
            ' Index 0 is sheet 1, which has no front columns, so stripping starts at sheet 2.
            For i = 1 To arrSheets.Count - 1
                Try
                    oSheetDel = CType(oBook.Worksheets.Item(CONST_SHEET_NAME & (i + 1)), Microsoft.Office.Interop.Excel._Worksheet)
                    ' Four deletions of column 1 remove the columns FormatendExcel inserted. This
                    ' restores the layout with fields from column 1 that existsinExcel,
                    ' movelastField and the walk below expect, and FormatendExcel adds the columns
                    ' back at the end.
                    oSheetDel.Columns(1).Delete(Microsoft.Office.Interop.Excel.XlDeleteShiftDirection.xlShiftToLeft)
                    oSheetDel.Columns(1).Delete(Microsoft.Office.Interop.Excel.XlDeleteShiftDirection.xlShiftToLeft)
                    oSheetDel.Columns(1).Delete(Microsoft.Office.Interop.Excel.XlDeleteShiftDirection.xlShiftToLeft)
                    oSheetDel.Columns(1).Delete(Microsoft.Office.Interop.Excel.XlDeleteShiftDirection.xlShiftToLeft)
                Catch xs As Exception

                End Try
            Next
            ' A read-only book stops the update here; Finally closes it without saving, so the
            ' deletions above are not kept.
            If oBook.ReadOnly Then
                Throw New Exception("No se tiene acceso al fichero Excel de salida, si lo tiene abierto ciérrelo, si no revise el fichero Excel.")
            End If

            For Each gf As String In deleteFields

                Dim g As String
                Dim f As String
                Dim num As Integer
                Dim gnum As Integer
                ' Entries come from getDeleteFieldsExcel as group, separator, field. An entry
                ' without CONST_FIELDS_SEPARATOR makes Substring throw, which aborts the update.
                g = gf.Substring(0, gf.IndexOf(CONST_FIELDS_SEPARATOR))
                f = gf.Substring(gf.IndexOf(CONST_FIELDS_SEPARATOR) + 1)
                gnum = 1
                ' gnum must start at 1, because existsinExcel always scans from sheet 1 and adds
                ' one for every sheet it passes. Afterwards gnum is the sheet that holds column
                ' num. A num of 0 means the pair is absent and nothing is deleted.
                num = existsinExcel(oSheet, g, f, gnum)
                If num > 0 Then
                    ' The column is deleted on the sheet where it was found, shifting later
                    ' columns left; arrSheets is not adjusted here but recomputed below.
                    oSheet.Application.Worksheets(CONST_SHEET_NAME & gnum).Columns(num).Delete(Microsoft.Office.Interop.Excel.XlDeleteShiftDirection.xlShiftToLeft)
                End If
                col = col + 1
            Next
            arrSheets.Clear()
            getSheetsLength(oSheet, arrSheets)
            ' Counts are rebuilt from sheet 1 after the deletions, so arrSheets matches the
            ' current layout.
            oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet)
            arrSheets.Clear()
            getSheetsLength(oSheet, arrSheets)

            col = 1
            Dim xobj As cSchemaNode
            ' col is the column on sheet numsheet that should hold xobj. Each branch keeps,
            ' rewrites or inserts a column there, so positions and nodes advance together.
            For Each xobj In arrNodes
                Dim val As String
                Dim gval As String
                ' Placeholder nodes for optional groups with no selected field have an empty field
                ' name and never get a column.
                If xobj.field.Trim.Length = 0 Then
                    Continue For
                End If

                ' An empty row-1 cell means the walk is past the last column; the field is written
                ' here only if no sheet holds it yet.
                val = oSheet.Cells(1, col).Value
                If val Is Nothing Then
                    Dim num As Integer = 1
                    ' The ByRef sheet counter is not needed here; only whether the pair exists
                    ' matters.
                    Dim c2 As Integer = existsinExcel(CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet), xobj.group, xobj.field, num)

                    'En la primera hoja si el campo no existe lo insertamos
                    If c2 = 0 Then
                        writedatatoExcel(oSheet, dic, col, xobj.group, xobj.field, oParams.OptionFields.Contains(xobj.group & CONST_FIELDS_SEPARATOR & xobj.field), True, numsheet, oParams.RowsExcel, xobj.optiongroup)
                        arrSheets(numsheet - 1) = CInt(arrSheets(numsheet - 1)) + 1
                    End If
                    ' GoTo finbuc skips the matching tests and goes straight to advancing col.
                    GoTo finbuc
                End If

                gval = Convert.ToString(oSheet.Cells(1, col).Value)
                val = Convert.ToString(oSheet.Cells(2, col).Value)
                ' The node is compared with the string group, CONST_FIELDS_SEPARATOR, field built
                ' from rows 1 and 2; a result of 0 means this column already holds the field.
                If xobj.CompareTo(gval & CONST_FIELDS_SEPARATOR & val) = 0 Then

                    ' forceS rewrites labels with isnew False: non-list columns only have their
                    ' validation cleared, and list columns get their list rebuilt.
                    If forceS Then writedatatoExcel(oSheet, dic, col, xobj.group, xobj.field, oParams.OptionFields.Contains(xobj.group & CONST_FIELDS_SEPARATOR & xobj.field), False, numsheet, oParams.RowsExcel, xobj.optiongroup)

                Else
                    'Buscar en las hojas si el campo existe
                    Dim num2 As Integer = 1
                    Dim c2 As Integer = existsinExcel(CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet), xobj.group, xobj.field, num2)

                    'Si no existe lo insertamos en la primera hoja y pasaremos la última columna de la última hoja a la primera hoja si está completa
                    If c2 = 0 Then
                        'pasaremos la última columna de la última hoja a la primera hoja si está completa
                        If CInt(arrSheets(numsheet - 1)) >= CONST_NUM_COLS_SHEET Then
                            ' Counts are first-free-column values, so CONST_NUM_COLS_SHEET
                            ' means the sheet is full. Its last column is pushed to the next
                            ' sheet before the insert.
                            movelastField(oSheet, numsheet, arrSheets)
                        End If

                        ' Insert shifts the current column right, which opens column col for the
                        ' missing field.
                        oSheet.Columns(col).Insert(Microsoft.Office.Interop.Excel.XlInsertShiftDirection.xlShiftToRight)
                        ' The current sheet's count grows with the insert, so later full-sheet
                        ' tests stay correct.
                        arrSheets(numsheet - 1) = CInt(arrSheets(numsheet - 1)) + 1
                        Dim rngNew As Microsoft.Office.Interop.Excel.Range
                        rngNew = oSheet.Range(oSheet.Cells(CONST_INI_XML, col), oSheet.Cells(oParams.RowsExcel, col))
                        rngNew.Delete(Microsoft.Office.Interop.Excel.XlDeleteShiftDirection.xlShiftUp)
                        ' The new column is written with isnew True, so its data cells get list,
                        ' number or text setup. col then advances, and the shifted column is
                        ' compared with the next node.
                        writedatatoExcel(oSheet, dic, col, xobj.group, xobj.field, oParams.OptionFields.Contains(xobj.group & CONST_FIELDS_SEPARATOR & xobj.field), True, numsheet, oParams.RowsExcel, xobj.optiongroup)

                    Else
                        'si existe el campo pero está en un sitio diferente, este caso no se contempla por el momento dejamos que quede donde está
                        If Not arrNodes.Contains(gval & CONST_FIELDS_SEPARATOR & val) Then
                            ' The column at col holds a pair that is not mandatory; it is recorded
                            ' in OptionFields, and the parameters are saved after the walk.
                            oParams.OptionFields.Add(gval & CONST_FIELDS_SEPARATOR & val)
                            saveXml = True
                        End If

                    End If
                End If
finbuc:
                col = col + 1
                ' Column CONST_NUM_COLS_SHEET is never used, the same rule toExcel follows.
                ' The cursor restarts at 1 on the next sheet, which gets a count of 0 when it
                ' has to be created.
                If col >= CONST_NUM_COLS_SHEET Then
                    col = 1
                    numsheet = numsheet + 1

                    Try
                        ' The next sheet is used if it exists; otherwise it is created after the
                        ' current one with a count of 0.
                        oSheet = CType(oSheet.Application.Worksheets.Item(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)
                    Catch xs As Exception
                        oSheet = CType(oSheet.Application.Worksheets.Add(, oSheet, , ), Microsoft.Office.Interop.Excel._Worksheet)
                        oSheet.Name = CONST_SHEET_NAME & numsheet
                        arrSheets.Add(0)
                    End Try
                    oSheet.Activate()

                End If
            Next
            ' SaveXml runs only when OptionFields changed.
            If saveXml Then
                oParams.SaveXml()
            End If
            ' The layout is recounted from sheet 1 before the final formatting, and Save writes
            ' back to the path the book was opened from.
            oSheet = CType(oBook.Worksheets.Item(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet)
            arrSheets.Clear()
            getSheetsLength(oSheet, arrSheets)
            FormatendExcel(oSheet, arrSheets, oParams.RowsExcel)
            oBook.Save()
        Catch xs As Exception
            mens = xs.Message
        Finally
            oExcel.IgnoreRemoteRequests = False
            If oBook IsNot Nothing Then oBook.Close(False)
            oExcel.Workbooks.Close()
            oExcel.Quit()
            If Marshal.IsComObject(oExcel) Then Marshal.ReleaseComObject(oExcel)
            If oSheet IsNot Nothing AndAlso Marshal.IsComObject(oSheet) Then Marshal.ReleaseComObject(oSheet)
            If oBook IsNot Nothing AndAlso Marshal.IsComObject(oBook) Then Marshal.ReleaseComObject(oBook)
            oSheet = Nothing
            oBook = Nothing
            oExcel = Nothing
        End Try
        If mens.Length <> 0 Then
            Throw New Exception(mens)
        End If
    End Sub

    ''' <summary>
    ''' Reads the workbook at pPath and writes an XML document to pathOut: a FicheroSED root with
    ''' one ArticuloSED per data row, carrying a row attribute with the Excel row number. Inside
    ''' each article, every run of adjacent columns with the same row-1 name becomes one element,
    ''' holding one child per non-empty cell named from row 2. It returns an empty string on success
    ''' and otherwise the error message; after a validation failure it returns 'GENERAR' once the
    ''' document built so far is saved.
    ''' </summary>
    Public Function GenerateXMLfromExcel(ByVal pPath As String, ByVal pathOut As String) As String
        Dim oSheet As Microsoft.Office.Interop.Excel._Worksheet
        Dim oBook As Microsoft.Office.Interop.Excel._Workbook
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim col As Integer = 1
        ' fila walks the data rows from CONST_INI_XML, and the loop stops at the first row whose
        ' column 1 on sheet 1 is empty.
        Dim fila As Integer = CONST_INI_XML
        Dim numsheet As Integer = 1
        Dim mens As String = ""
        Dim xml As New XmlDocument

        Try
            oExcel = New Microsoft.Office.Interop.Excel.ApplicationClass
            oExcel.Workbooks.Open(pPath)
            oExcel.DisplayAlerts = False
            oExcel.IgnoreRemoteRequests = True
            oBook = oExcel.ActiveWorkbook
            oSheet = CType(oBook.Worksheets.Item(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)

            Dim valanter As String = ""
            Dim ganter As String = ""
            Dim group As XmlElement
            ' xmlgroup is the FicheroSED root, and article is the ArticuloSED being filled.
            Dim xmlgroup As XmlElement = xml.CreateElement("FicheroSED")
            Dim article As XmlElement = xml.CreateElement("ArticuloSED")
            Dim field As XmlElement = Nothing
            xml.AppendChild(xmlgroup)
            While Not CType(oSheet.Cells(fila, col).Value, String) Is Nothing
                'recorremos cabecera o nuevo articulo

                While Not CType(oSheet.Cells(1, col).Value, String) Is Nothing
                    Dim val As String = CType(oSheet.Cells(1, col).value, String).Trim
                    If val.Length > 0 Then
                        ' A header different from the previous column starts a new group element.
                        ' The previous one is added to the article only if it received a child.
                        If valanter.CompareTo(CType(oSheet.Cells(1, col).Value, String)) <> 0 Then 'Grupo
                            If (Not field Is Nothing) AndAlso field.HasChildNodes Then
                                article.AppendChild(field)
                            End If
                            ' Row-1 text is used directly as an element name, so it must be a
                            ' valid XML name; otherwise CreateElement throws and the conversion
                            ' ends with that message.
                            field = xml.CreateElement(CType(oSheet.Cells(1, col).Value, String))
                        End If

                        ' Empty cells add nothing, so blank optional fields are simply absent from
                        ' the XML.
                        If Not CType(oSheet.Cells(fila, col).Value, String) Is Nothing Then
                            Dim sval As String = CType(oSheet.Cells(fila, col).Value, String).Trim
                            If sval.Length > 0 Then
                                ' The child element is named from row 2, the field name, and takes
                                ' its text from the cell.
                                group = xml.CreateElement(CType(oSheet.Cells(2, col).Value, String))
                                Dim oCell As Microsoft.Office.Interop.Excel.Range = CType(oSheet.Cells(fila, col), Microsoft.Office.Interop.Excel.Range)
                                Try
                                    ' Reading Validation.Type throws for a cell without
                                    ' validation, and the Catch treats that cell as plain. For a
                                    ' list cell, 'value - label' is cut back to the value.
                                    If oCell.Validation.Type = Microsoft.Office.Interop.Excel.XlDVType.xlValidateList Then
                                        Dim pos As Integer = sval.IndexOf(" - ")
                                        If pos > -1 Then 'Si es una lista cogemos el valor antes de  -  (el menor)
                                            sval = sval.Substring(0, pos).Trim
                                        End If
                                    End If
                                Catch done As Exception
                                End Try
                                If sval.Length > 0 Then
                                    ' A line break or a comma aborts the whole conversion, with
                                    ' the row and column in the message.
                                    If sval.Contains(vbLf) Or sval.Contains(vbCr) Then
                                        Throw New Exception("Error en fila " & fila & vbCrLf & "Carácteres inválidos en la columna " & col & " la celda no puede contener saltos de línea")
                                    End If
                                    If sval.Contains(",") Then
                                        Throw New Exception("Error en fila " & fila & vbCrLf & "Carácteres inválidos en la columna " & col & " la celda no puede contener el caracter , (coma)")
                                    End If
                                    Dim txt As XmlText = xml.CreateTextNode(sval.Replace(",", ";"))
                                    group.AppendChild(txt)
                                End If
                                field.AppendChild(group)
                            End If
                        End If

                        valanter = CType(oSheet.Cells(1, col).Value, String)
                        col = col + 1
                        'Siguiente hoja en caso de necesitarlo
                        If col >= CONST_NUM_COLS_SHEET Then
                            ' Later sheets are read from column 5, past the four columns
                            ' FormatendExcel inserts; a missing next sheet ends the conversion
                            ' with the lookup's error message.
                            col = 5
                            numsheet = numsheet + 1
                            oSheet = CType(oSheet.Application.Worksheets.Item(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)
                            oSheet.Activate()
                        End If
                    End If
                End While

                ' The last group of the row is added, then the article is stamped with its row
                ' number and a fresh one is started.
                If Not field Is Nothing AndAlso field.HasChildNodes Then
                    article.AppendChild(field)
                End If
                field = Nothing

                ' checkXML reports the row from the article's first attribute, so 'row' must stay
                ' its only attribute.
                Dim xatt As XmlAttribute = xml.CreateAttribute("row")
                xatt.Value = fila
                article.Attributes.Append(xatt)
                xmlgroup.AppendChild(article)
                ' A new article is prepared even when the loop then ends; in that case it is never
                ' appended.
                article = xml.CreateElement("ArticuloSED")
                col = 1
                fila = fila + 1
                ' Each data row starts again at column 1 of sheet 1.
                oSheet = CType(oSheet.Application.Worksheets.Item(CONST_SHEET_NAME & 1), Microsoft.Office.Interop.Excel._Worksheet)
                oSheet.Activate()
                numsheet = 1

                Dim arrErrValidation As ArrayList
                ' The whole document built so far is validated after every row, one article at a
                ' time, so earlier rows are checked again each time.
                arrErrValidation = checkXML(xml)
                If arrErrValidation.Count > 0 Then
                    Throw New Exception("GENERAR")
                End If

            End While
            ' Reached only when every row has validated; the full document is saved.
            xml.Save(pathOut)

        Catch xs As Exception
            ' 'GENERAR' marks a validation failure. The partial document, including the failing
            ' article, is still saved to pathOut.
            If xs.Message.CompareTo("GENERAR") = 0 AndAlso (Not xml Is Nothing) Then
                xml.Save(pathOut)
            End If
            mens = xs.Message
        Finally
            oExcel.IgnoreRemoteRequests = False
            If oBook IsNot Nothing Then oBook.Close(False)
            oExcel.Workbooks.Close()
            oExcel.Quit()
            If Marshal.IsComObject(oExcel) Then Marshal.ReleaseComObject(oExcel)
            If oSheet IsNot Nothing AndAlso Marshal.IsComObject(oSheet) Then Marshal.ReleaseComObject(oSheet)
            If oBook IsNot Nothing AndAlso Marshal.IsComObject(oBook) Then Marshal.ReleaseComObject(oBook)
            oSheet = Nothing
            oBook = Nothing
            oExcel = Nothing
        End Try
        ' Empty on success, 'GENERAR' after a validation failure, or the message of any other
        ' error.
        Return mens
    End Function

    ''' <summary>
    ''' Validates each child of the document root separately against m_schemaSet and stops at the
    ''' first one with errors. It returns that article's messages with 'Error en fila ' plus the
    ''' article's first attribute value inserted at the front. An empty list means every article
    ''' passed.
    ''' </summary>
    Public Function checkXML(ByVal xmldoc As XmlDocument) As ArrayList
        m_errvalidation = New ArrayList
        ' The set loaded by the constructor is attached, so validation uses the same schema the
        ' workbook was built from.
        xmldoc.Schemas = m_schemaSet
        Dim root As XmlElement
        root = xmldoc.DocumentElement
        Dim xn As XmlNode
        For Each xn In root.ChildNodes
            ' Clearing before each article keeps a returned result limited to one row's errors.
            m_errvalidation.Clear()
            Dim eventHandler As ValidationEventHandler = New ValidationEventHandler(AddressOf ValidationEventHandler)
            ' Validate with a node checks only that subtree and reports through
            ' ValidationEventHandler, which fills m_errvalidation.
            xmldoc.Validate(eventHandler, xn)
            If m_errvalidation.Count > 0 Then
                m_errvalidation.Insert(0, "Error en fila " & xn.Attributes(0).Value)
                Return m_errvalidation
            End If
        Next
        ' Reached when no article had errors, with the list empty.
        Return m_errvalidation
    End Function

    ''' <summary>
    ''' Devuelve el número de columnas informadas en la fila 1, si se llena la hoja devuelve el número máximo CONST_NUM_COLS_SHEET para saber si se tienen que insertar en otra hoja
    ''' </summary>
    ''' <param name="oSheet">hoja con entrada XML</param>
    ''' <returns>numero de columnas</returns>
    ''' <remarks></remarks>
    Private Function rowsInSheet(ByVal oSheet As Microsoft.Office.Interop.Excel._Worksheet) As Integer
        Dim num As Long = 0
        Do Until oSheet.Cells(1, num).Value Is Nothing
            num = num + 1
            If num = CONST_NUM_COLS_SHEET Then
                Return CONST_NUM_COLS_SHEET
            End If
        Loop
        Return num
    End Function

    ''' <summary>
    ''' Moves the last used column of sheet fieldsheet, a 1-based sheet number, to column 1 of the
    ''' next sheet, creating that sheet when it is missing, and updates both counts. oSheet is ByRef
    ''' and ends pointing at sheet fieldsheet.
    ''' </summary>
    Private Sub movelastField(ByRef oSheet As Microsoft.Office.Interop.Excel._Worksheet, ByVal fieldsheet As Integer, ByRef arrSheet As ArrayList)
        Dim rngIns As Microsoft.Office.Interop.Excel.Range
        ' Counts are first-free-column values, so the last used column is one less. Example: a
        ' count of 20 moves column 19.
        Dim cini As Integer = CInt(arrSheet(fieldsheet - 1)) - 1

        oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & fieldsheet), Microsoft.Office.Interop.Excel._Worksheet)
        Dim oSheet2 As Microsoft.Office.Interop.Excel._Worksheet
        Try
            ' The next sheet is looked up by name, and the Catch creates it right after the
            ' current sheet.
            oSheet2 = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & (fieldsheet + 1)), Microsoft.Office.Interop.Excel._Worksheet)
        Catch xs As Exception
            oSheet2 = CType(oSheet.Application.Worksheets.Add(, oSheet, , ), Microsoft.Office.Interop.Excel._Worksheet)
            oSheet2.Name = CONST_SHEET_NAME & (fieldsheet + 1)
            ' A new sheet gets a count of 1, appended at index fieldsheet when arrSheet holds
            ' exactly fieldsheet entries. The increment at the end then makes it 2, the first free
            ' column after the insert.
            arrSheet.Add(1)
        End Try
        oSheet2.Activate()
        oSheet.Application.CutCopyMode = Microsoft.Office.Interop.Excel.XlCutCopyMode.xlCut
        rngIns = oSheet.Cells(3, cini)
        ' Merges on the header cells and the column are removed before the cut, so the whole
        ' column moves as one piece.
        rngIns.MergeCells = False
        rngIns = oSheet.Cells(4, cini)
        rngIns.MergeCells = False
        rngIns = CType(oSheet.Columns(cini), Microsoft.Office.Interop.Excel.Range)
        rngIns.MergeCells = False
        rngIns.Cut()
        oSheet2.Activate()
        rngIns = CType(oSheet2.Columns(1), Microsoft.Office.Interop.Excel.Range)
        rngIns.Select()
        ' With the cut pending, Insert at column 1 places the cut column there and shifts that
        ' sheet's existing columns right.
        oSheet2.Columns(1).Insert(Microsoft.Office.Interop.Excel.XlInsertShiftDirection.xlShiftToRight)
        oSheet.Activate()
        ' Counts: the source drops by 1 and the destination grows by 1, so arrSheet must already
        ' hold an entry for the next sheet.
        arrSheet(fieldsheet - 1) = CInt(arrSheet(fieldsheet - 1)) - 1
        arrSheet(fieldsheet) = CInt(arrSheet(fieldsheet)) + 1
    End Sub
    ''' <summary>
    ''' Moves column 1 of sheet fieldsheet + 2 to the first free column of sheet fieldsheet + 1 by
    ''' copying, pasting and deleting. Unlike movelastField, fieldsheet here is a 0-based index into
    ''' arrSheet, so FormatendExcel passes i = 0 to fill sheet 1 from sheet 2. oSheet is ByRef and
    ''' ends pointing at the source sheet.
    ''' </summary>
    Private Sub movefirstField(ByRef oSheet As Microsoft.Office.Interop.Excel._Worksheet, ByVal fieldsheet As Integer, ByRef arrSheet As ArrayList)
        Dim rngIns As Microsoft.Office.Interop.Excel.Range
        Dim cini As Integer = CInt(arrSheet(fieldsheet))
        Dim oSheet2 As Microsoft.Office.Interop.Excel._Worksheet
        ' With fieldsheet as index i, the destination is sheet i + 1 and the source is sheet i +
        ' 2; cini is the destination's first free column.
        oSheet2 = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & (fieldsheet + 1)), Microsoft.Office.Interop.Excel._Worksheet)
        oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & (fieldsheet + 2)), Microsoft.Office.Interop.Excel._Worksheet)
        oSheet2.Activate()
        oSheet.Application.CutCopyMode = Microsoft.Office.Interop.Excel.XlCutCopyMode.xlCopy
        ' Wrapping, shrinking and merges in the source header cells are cleared before the copy.
        rngIns = oSheet.Cells(3, 1)
        rngIns.MergeCells = False
        rngIns.WrapText = False
        rngIns.ShrinkToFit = False
        rngIns = oSheet.Cells(4, 1)
        rngIns.MergeCells = False
        rngIns.WrapText = False
        rngIns.ShrinkToFit = False
        rngIns = CType(oSheet.Columns(1), Microsoft.Office.Interop.Excel.Range)
        rngIns.MergeCells = False

        rngIns.Copy()
        oSheet2.Activate()
        rngIns = CType(oSheet2.Columns(cini), Microsoft.Office.Interop.Excel.Range)
        rngIns.Select()
        ' xlPasteAll brings values, formats and validation. Deleting the source column afterwards
        ' shifts the rest of the source sheet left.
        rngIns.PasteSpecial(Microsoft.Office.Interop.Excel.XlPasteType.xlPasteAll, Microsoft.Office.Interop.Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
        oSheet.Columns(1).Delete(Microsoft.Office.Interop.Excel.XlDeleteShiftDirection.xlShiftToLeft)
        ' Counts: the destination grows by 1 and the source drops by 1.
        arrSheet(fieldsheet) = CInt(arrSheet(fieldsheet)) + 1
        arrSheet(fieldsheet + 1) = CInt(arrSheet(fieldsheet + 1)) - 1

    End Sub

    ''' <summary>
    ''' Fills arrEx with one entry per consecutive field sheet, starting at sheet 1. Each entry
    ''' is the first column whose row-1 cell is empty, or CONST_NUM_COLS_SHEET when the row is
    ''' full. Sheet 1 is scanned from column 1 and later sheets from column 5. Example: sheet 1
    ''' full and sheet 2 with fields in columns 5 to 9 gives (CONST_NUM_COLS_SHEET, 10). The
    ''' scan stops at the first sheet number that does not exist, so sheets must be numbered
    ''' without gaps.
    ''' </summary>
    Private Sub getSheetsLength(ByVal oSheet As Microsoft.Office.Interop.Excel._Worksheet, ByRef arrEx As ArrayList)
        Dim i As Integer = 1
        Dim fin As Boolean = False
        Dim colold As Long
        Dim numsheet As Integer = 1
        arrEx.Clear()
        colold = 1
        While Not fin
            If oSheet.Cells(1, i).Value Is Nothing Then
                arrEx.Add(i)
                i = 1
                Try
                    numsheet = numsheet + 1
                    oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)
                    i = 5
                Catch xex As Exception
                    fin = True
                    Exit While
                End Try
            Else
                If CType(oSheet.Cells(1, i).Value, String).Length > 0 Then
                    i = i + 1
                    ' At the cap the next sheet is tried; a missing one sets fin, which ends the
                    ' loop on the next test.
                    If i >= CONST_NUM_COLS_SHEET Then
                        arrEx.Add(i)
                        i = 5
                        numsheet = numsheet + 1
                        Try
                            oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)
                        Catch xex As Exception
                            fin = True
                        End Try
                    End If
                Else
                    arrEx.Add(i)
                    i = 1
                    Try
                        numsheet = numsheet + 1
                        oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)
                        i = 5
                    Catch xex As Exception
                        fin = True
                        Exit While
                    End Try
                End If
            End If
        End While

    End Sub

    ''' <summary>
    ''' Finishes the layout in four passes. First it fills each sheet up to CONST_NUM_COLS_SHEET
    ''' from the front of the next one. Then it merges rows 3 and 4 over each run of equal group
    ''' names, moving a group that would straddle two sheets onto the later one. Next it deletes
    ''' stray and empty sheets and hides rows 1 and 2 and the Aux sheet. Last, when there are
    ''' several field sheets, it inserts four columns on each later sheet that mirror four key
    ''' fields of sheet 1 by formula. arrsheets is updated throughout.
    ''' </summary>
    Private Sub FormatendExcel(ByVal oSheet As Microsoft.Office.Interop.Excel._Worksheet, ByRef arrsheets As ArrayList, ByVal numrowscell As Long)

        Dim oSheet2 As Microsoft.Office.Interop.Excel._Worksheet
        Dim mergerange As Microsoft.Office.Interop.Excel.Range
        Dim i As Integer
        Dim fin As Boolean = False
        Dim namenext As String = ""
        Dim start As Integer = 1
        Dim colgroup As Integer
        'Reordenamos las sheets poniendolas a CONST_NUM_COLS_SHEET columnas antes de insertar en una nueva sheet, si no se llega se pasan los de la última hoja a la anterior (máximo 3 columnas),
        '   esto se comprueba en la función ya que si la hoja está completa no hace nada
        If arrsheets.Count > 1 Then
            ' i is an ArrayList index and is passed straight to movefirstField, which treats it as
            ' 0-based.
            For i = 0 To arrsheets.Count - 2

                ' Keeps pulling columns while sheet i + 1 is below the cap and the next sheet's
                ' count is above 0.
                Do While CInt(arrsheets(i)) < CONST_NUM_COLS_SHEET And arrsheets(i + 1) > 0
                    ' movefirstField raises arrsheets(i) and lowers arrsheets(i + 1), which moves
                    ' the loop towards its end.
                    movefirstField(oSheet, i, arrsheets)
                Loop

            Next

        End If
        start = 1
        colgroup = 1
        fin = False
        i = 1
        oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & start), Microsoft.Office.Interop.Excel._Worksheet)
        ' Counts are rebuilt after the moves, and the merging pass starts from sheet 1.
        getSheetsLength(oSheet, arrsheets)
        namenext = oSheet.Cells(1, i).value
        oSheet2 = oSheet
        Do While (Not fin)
            ' An empty header ends the merging pass: the last run on this sheet is merged and no
            ' further column is read.
            If oSheet.Cells(1, i).value Is Nothing Then
                ' Rows 3 and 4 are merged across the current group run, from colgroup, so the
                ' group label spans its fields.
                mergerange = oSheet.Range(oSheet.Cells(3, colgroup), oSheet.Cells(3, (i - 1)))
                mergerange.Merge()
                mergerange.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                Try
                    mergerange.Borders(9).LineStyle = 1
                    mergerange.Borders(9).Weight = 2
                    mergerange.Borders(7).LineStyle = 1
                    mergerange.Borders(7).Weight = 2
                    mergerange.Borders(10).LineStyle = 1
                    mergerange.Borders(10).Weight = 2
                    mergerange.Borders(8).LineStyle = 1
                    mergerange.Borders(8).Weight = 2
                Catch xe As Exception

                End Try
                mergerange = oSheet.Range(oSheet.Cells(4, colgroup), oSheet.Cells(4, (i - 1)))
                mergerange.Merge()
                fin = True
            ElseIf CType(oSheet.Cells(1, i).Value, String).CompareTo(namenext) <> 0 Then
                mergerange = oSheet.Range(oSheet.Cells(3, colgroup), oSheet.Cells(3, (i - 1)))
                mergerange.Merge()
                mergerange.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                Try
                    mergerange.Borders(9).LineStyle = 1
                    mergerange.Borders(9).Weight = 2
                    mergerange.Borders(7).LineStyle = 1
                    mergerange.Borders(7).Weight = 2
                    mergerange.Borders(10).LineStyle = 1
                    mergerange.Borders(10).Weight = 2
                    mergerange.Borders(8).LineStyle = 1
                    mergerange.Borders(8).Weight = 2
                Catch xe As Exception

                End Try
                mergerange = oSheet.Range(oSheet.Cells(4, colgroup), oSheet.Cells(4, (i - 1)))
                mergerange.Merge()
                ' The new run starts at this column, with this column's group name.
                colgroup = i
                namenext = oSheet.Cells(1, i).Value
            End If
            'recorremos la tabla, si está vacio utilizamos las siguientes filas

            If Not fin Then
                i = i + 1
                ' At the cap the pass continues on the next sheet if it exists; a missing sheet
                ' ends it.
                If i >= CONST_NUM_COLS_SHEET Then
                    Try
                        oSheet2 = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & (start + 1)), Microsoft.Office.Interop.Excel._Worksheet)
                        ' arrsheets(start - 1) - 1 is the last used column of sheet start. When
                        ' the next sheet begins with the same group, the trailing columns of that
                        ' group move over one by one with movelastField. This continues until this
                        ' sheet's last column belongs to another group.
                        If CType(oSheet2.Cells(1, 1).value, String).CompareTo(oSheet.Cells(1, CInt(arrsheets(start - 1) - 1)).value) = 0 Then
                            'movemos el último grupo informado a la siguiente hoja al principio en caso de ser necesario
                            Do While CType(oSheet2.Cells(1, 1).value, String).CompareTo(CType(oSheet.Cells(1, CInt(arrsheets(start - 1) - 1)).value, String)) = 0
                                movelastField(oSheet, start, arrsheets)
                            Loop
                        End If
                        ' Scanning resumes at column 1 of the next sheet with a fresh run.
                        start = start + 1
                        i = 1
                        colgroup = 1
                        oSheet = oSheet2
                        namenext = oSheet.Cells(1, i).value
                    Catch xs As Exception
                        fin = True
                    End Try
                End If
            End If
        Loop
        ' Sheets whose names do not start with CONST_SHEET_NAME are deleted, except Aux, which is
        ' hidden.
        For Each oSheet2 In oSheet.Application.Worksheets
            Try
                If Not oSheet2.Name.StartsWith(CONST_SHEET_NAME) And Not oSheet2.Name.CompareTo("Aux") = 0 Then
                    oSheet2.Delete()
                Else
                    If oSheet2.Name.StartsWith(CONST_SHEET_NAME) Then
                        ' A field sheet whose first header is empty has no fields and is deleted.
                        If oSheet2.Cells(1, 1).value Is Nothing Then
                            oSheet2.Delete()
                        Else
                            oSheet2.Activate()
                            ' Rows 1 and 2 hold the technical names that GenerateXMLfromExcel and
                            ' the update methods read back, so they are hidden, not removed.
                            If oSheet2.Rows(1).EntireRow.Hidden = False Then
                                oSheet2.Rows(1).EntireRow.Hidden = True
                                oSheet2.Rows(2).EntireRow.Hidden = True
                            End If

                            Dim oRng As Microsoft.Office.Interop.Excel.Range
                            ' Panes freeze at the first data row, so the label rows stay in view.
                            oRng = oSheet2.Cells(CONST_INI_XML, 1)
                            oRng.Activate()
                            oSheet2.Application.ActiveWindow.FreezePanes = True
                            oSheet2.Rows(6).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlTop
                            oSheet2.Rows(6).EntireRow.AutoFit()
                            oSheet2.Rows(6).WrapText = True
                            oSheet2.Rows(3).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                            oSheet2.Rows(3).EntireRow.AutoFit()
                            oSheet2.Rows(3).WrapText = True
                            oSheet2.Rows(3).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlTop
                            oSheet2.Rows(4).EntireRow.AutoFit()
                            oSheet2.Rows(4).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlTop
                            oSheet2.Rows(4).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                            oSheet2.Rows(5).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                            oSheet2.Rows(5).EntireRow.AutoFit()
                            oSheet2.Rows(5).WrapText = True
                            oSheet2.Rows(5).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlTop
                            oSheet2.Rows(8).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlTop
                            oSheet2.Rows(8).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft
                        End If
                    Else
                        If oSheet2.Name.CompareTo("Aux") = 0 Then
                            oSheet2.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden
                        End If
                    End If
                End If
            Catch xs As Exception

            End Try
        Next
        oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet)
        oSheet.Activate()
        ' The front columns are built only when there is more than one field sheet.
        If arrsheets.Count > 1 Then
            ' Column letters come from this string, so only key columns 1 to 26 can be addressed.
            ' A key field that existsinExcel does not find gives 0, and the indexing then throws
            ' inside the per-sheet Try, which skips the rest of that sheet.
            Dim abcarr As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
            ' The four key fields are found on sheet 1 by these literal group and field names.
            Dim iGTIN As Integer = existsinExcel(oSheet, "TradeItemIdentification", "gtin", 1)
            Dim iINFP As Integer = existsinExcel(oSheet, "InformationProviderOfTradeItem", "informationProvider", 1)
            Dim iMCC As Integer = existsinExcel(oSheet, "TargetMarketInformation", "targetMarketCountryCode", 1)
            Dim iDES As Integer = existsinExcel(oSheet, "TradeItemDescriptionInformation1", "descriptionText", 1)
            For start = 1 To arrsheets.Count - 1
                ' Sheets with a positive count get the front columns, and the others are deleted.
                If CInt(arrsheets(start)) > 0 Then
                    Try
                        oSheet2 = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & (start + 1)), Microsoft.Office.Interop.Excel._Worksheet)
                        ' Four inserted columns shift the fields to column 5, the start column
                        ' that getSheetsLength, getDeleteFieldsExcel and GenerateXMLfromExcel use
                        ' for later sheets.
                        oSheet2.Columns(1).Insert(Microsoft.Office.Interop.Excel.XlInsertShiftDirection.xlShiftToRight)
                        oSheet2.Columns(1).Insert(Microsoft.Office.Interop.Excel.XlInsertShiftDirection.xlShiftToRight)
                        oSheet2.Columns(1).Insert(Microsoft.Office.Interop.Excel.XlInsertShiftDirection.xlShiftToRight)
                        oSheet2.Columns(1).Insert(Microsoft.Office.Interop.Excel.XlInsertShiftDirection.xlShiftToRight)
                        Dim rngsheet As Microsoft.Office.Interop.Excel.Range
                        rngsheet = oSheet2.Range(oSheet2.Cells(3, 1), oSheet2.Cells(9, 4))
                        rngsheet.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                        rngsheet.Borders(9).LineStyle = 1
                        rngsheet.Borders(9).Weight = 2
                        rngsheet.Borders(7).LineStyle = 1
                        rngsheet.Borders(7).Weight = 2
                        rngsheet.Borders(10).LineStyle = 1
                        rngsheet.Borders(10).Weight = 2
                        rngsheet.Borders(8).LineStyle = 1
                        rngsheet.Borders(8).Weight = 2
                        rngsheet = oSheet2.Range(oSheet2.Cells(CONST_INI_XML, 1), oSheet2.Cells(numrowscell, 4))
                        rngsheet.NumberFormat = ""
                        For i = CONST_INI_XML To numrowscell
                            ' Each front cell shows the same row of sheet 1, or stays blank.
                            ' Example: with iGTIN 3 and row 10, the formula is
                            ' =IF(S1!C10<>"",S1!C10,""), where S stands for CONST_SHEET_NAME.
                            oSheet2.Cells(i, 1).Formula = "=IF(" & CONST_SHEET_NAME & "1!" & abcarr(iGTIN - 1) & i & "<>""""," & CONST_SHEET_NAME & "1!" & abcarr(iGTIN - 1) & i & ","""")"
                            oSheet2.Cells(i, 2).Formula = "=IF(" & CONST_SHEET_NAME & "1!" & abcarr(iINFP - 1) & i & "<>""""," & CONST_SHEET_NAME & "1!" & abcarr(iINFP - 1) & i & ","""")"
                            oSheet2.Cells(i, 3).Formula = "=IF(" & CONST_SHEET_NAME & "1!" & abcarr(iMCC - 1) & i & "<>""""," & CONST_SHEET_NAME & "1!" & abcarr(iMCC - 1) & i & ","""")"
                            oSheet2.Cells(i, 4).Formula = "=IF(" & CONST_SHEET_NAME & "1!" & abcarr(iDES - 1) & i & "<>""""," & CONST_SHEET_NAME & "1!" & abcarr(iDES - 1) & i & ","""")"

                        Next
                        rngsheet = oSheet2.Range(oSheet2.Cells(3, 1), oSheet2.Cells(9, 4))
                        rngsheet.Interior.ColorIndex = 19
                        rngsheet.Borders(9).LineStyle = 1
                        rngsheet.Borders(9).Weight = 2
                        rngsheet.Borders(7).LineStyle = 1
                        rngsheet.Borders(7).Weight = 2
                        rngsheet.Borders(10).LineStyle = 1
                        rngsheet.Borders(10).Weight = 2
                        rngsheet.Borders(8).LineStyle = 1
                        rngsheet.Borders(8).Weight = 2
                        rngsheet.Borders(12).LineStyle = 1
                        rngsheet.Borders(12).Weight = 2
                        rngsheet.Borders(11).LineStyle = 1
                        rngsheet.Borders(11).Weight = 2
                        ' The front columns show, in row 6, the labels that row 5 of the key
                        ' columns holds on sheet 1.
                        oSheet2.Cells(6, 1).value = oSheet.Cells(5, iGTIN).value
                        oSheet2.Cells(6, 2).value = oSheet.Cells(5, iINFP).value
                        oSheet2.Cells(6, 3).value = oSheet.Cells(5, iMCC).value
                        oSheet2.Cells(6, 4).value = oSheet.Cells(5, iDES).value
                        oSheet2.Cells(6, 1).WrapText = True
                        oSheet2.Cells(6, 2).WrapText = True
                        oSheet2.Cells(6, 3).WrapText = True
                        oSheet2.Cells(6, 4).WrapText = True
                        oSheet2.Columns(1).columnWidth = 14
                        oSheet2.Columns(2).columnWidth = 13
                        oSheet2.Columns(3).columnWidth = 13
                        oSheet2.Columns(4).columnWidth = 35

                        oSheet2.Activate()
                        oSheet2.Cells(3, 1).Activate()
                        oSheet2.Application.ActiveWindow.FreezePanes = False
                        ' Panes on later sheets freeze at column 5 of the first data row, so the
                        ' four key columns stay in view.
                        rngsheet = oSheet2.Range(oSheet2.Cells(CONST_INI_XML, 5), oSheet2.Cells(CONST_INI_XML + 2, 5))
                        rngsheet.Select()
                        oSheet2.Application.ActiveWindow.FreezePanes = True
                        ' The count grows by 4 to include the front columns.
                        arrsheets(start) = arrsheets(start) + 4
                    Catch xs As Exception
                    End Try
                Else
                    ' A later sheet with a count of 0 is deleted.
                    Try
                        oSheet2 = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & (start + 1)), Microsoft.Office.Interop.Excel._Worksheet)
                        oSheet2.Delete()
                    Catch xs As Exception

                    End Try

                End If

            Next
            ' Rows 3 and 4 over columns 1 to 4 of sheet 1 are each merged into one block.
            mergerange = oSheet.Range(oSheet.Cells(3, 1), oSheet.Cells(3, 4))
            mergerange.Merge()
            mergerange.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
            mergerange.Borders(9).LineStyle = 1
            mergerange.Borders(9).Weight = 2
            mergerange.Borders(7).LineStyle = 1
            mergerange.Borders(7).Weight = 2
            mergerange.Borders(10).LineStyle = 1
            mergerange.Borders(10).Weight = 2
            mergerange.Borders(8).LineStyle = 1
            mergerange.Borders(8).Weight = 2
            mergerange = oSheet.Range(oSheet.Cells(4, 1), oSheet.Cells(4, 4))
            mergerange.Merge()
        End If

        oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet)

        oSheet.Activate()
    End Sub


    ''' <summary>
    ''' Scans the row-1 headers from sheet 1 onward for the pair pgroupname, pfieldname and returns
    ''' its column, or 0 when no sheet holds it. The oSheet argument only supplies the Application,
    ''' since the scan always restarts at sheet 1. numsheet is raised by one for each sheet passed,
    ''' so it equals the sheet number only when the caller passes 1. Later sheets are read from
    ''' column 1, which fits the layout only while the four front columns are absent, as updateExcel
    ''' ensures before calling it.
    ''' </summary>
    Private Function existsinExcel(ByVal oSheet As Microsoft.Office.Interop.Excel._Worksheet, ByVal pgroupname As String, ByVal pfieldname As String, ByRef numsheet As Integer) As Integer
        Dim ind As Integer = 1
        Dim fin As Boolean = False
        Try
            oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & "1"), Microsoft.Office.Interop.Excel._Worksheet)
            While Not fin
                ' An empty header ends the current sheet and moves to the next; a missing next
                ' sheet ends the search with numsheet restored.
                If CType(oSheet.Cells(1, ind).Value, String) Is Nothing Then
                    numsheet = numsheet + 1
                    ind = 1
                    Try
                        oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)
                    Catch xx As Exception
                        fin = True
                        numsheet = numsheet - 1
                    End Try
                End If
                If Not fin Then
                    Try
                        ' When the next sheet's first header is empty, gval is Nothing, CompareTo
                        ' throws, and the Catch ends the search with 0.
                        Dim gval As String = CType(oSheet.Cells(1, ind).Value, String)

                        If gval.CompareTo(pgroupname) = 0 Then
                            Dim fval As String = CType(oSheet.Cells(2, ind).Value, String)
                            If fval.CompareTo(pfieldname) = 0 Then
                                Return ind
                            End If
                        End If
                        ind = ind + 1
                        ' At the cap the scan continues at column 1 of the next sheet; a missing
                        ' sheet ends it with numsheet restored to the last sheet read.
                        If ind >= CONST_NUM_COLS_SHEET Then
                            ind = 1
                            numsheet = numsheet + 1
                            Try
                                oSheet = CType(oSheet.Application.Worksheets(CONST_SHEET_NAME & numsheet), Microsoft.Office.Interop.Excel._Worksheet)
                            Catch xx As Exception
                                numsheet = numsheet - 1
                                'Si no tenemos más hojas nos salimos
                                fin = True
                            End Try
                        End If
                    Catch xy As Exception
                        fin = True
                    End Try
                End If
            End While
        Catch xs As Exception
            Throw xs
        End Try
        ' Excel columns start at 1, so 0 can only mean the pair was not found.
        Return 0
    End Function

    ''' <summary>
    ''' Collects schema-validation messages for checkXML. For an error on a node whose parent is not
    ''' ArticuloSED, every occurrence of the node's name in the message becomes parent.name, so
    ''' translateErr can look it up as group and field. Example: field F inside group G turns 'F'
    ''' into 'G.F'.
    ''' </summary>
    Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As ValidationEventArgs)
        Select Case e.Severity
            Case XmlSeverityType.[Error]

                Dim w As XmlSchemaValidationException = CType(e.Exception, XmlSchemaValidationException)
                Dim xtype As XmlNode = CType(w.SourceObject, XmlNode)
                ' Nodes directly under ArticuloSED are groups and keep their plain name.
                If xtype.ParentNode.Name.CompareTo("ArticuloSED") <> 0 Then
                    m_errvalidation.Add(translateErr(e.Message.Replace(xtype.Name, xtype.ParentNode.Name & "." & xtype.Name), xtype))
                Else
                    m_errvalidation.Add(translateErr(e.Message, xtype))
                End If

            ' Warnings are stored without translation.
            Case XmlSeverityType.Warning
                m_errvalidation.Add(e.Message)

        End Select
    End Sub

    ''' <summary>
    ''' Rewrites a validation message by replacing each text between a pair of apostrophes with
    ''' dictionary labels; text outside the quotes is kept. A 'group.field' token is looked up as
    ''' group and field, then through getDictionaryEntry with True, and falls back to the two names
    ''' joined without a separator. A comma list is translated item by item, trying the item alone,
    ''' then under the node's name, then under its parent's name, and keeping the raw item
    ''' otherwise. A single token is tried alone and then with True, and the second result is used
    ''' as is.
    ''' </summary>
    Private Function translateErr(ByVal p_ArrErr As String, ByVal node As XmlNode) As String
        Dim mens As String = ""
        Dim dicenglish As cDictionary
        Dim oParams As New cParams

        oParams = oParams.LoadParam
        dicenglish = New cDictionary(oParams.language)
        Dim arrErr As String = p_ArrErr
        Dim type As String = ""
        ' Example: for the message The element 'G.F' is invalid, the text up to and including the
        ' first apostrophe is copied. 'G.F' is then taken up to the next apostrophe and
        ' translated, and the remaining text is handled on the next pass.
        Dim ind As Integer = arrErr.IndexOf("'")
        While ind > -1
            mens = mens & arrErr.Substring(0, ind + 1)
            arrErr = arrErr.Substring(ind + 1)
            ind = arrErr.IndexOf("'")
            If ind > -1 Then
                type = arrErr.Substring(0, ind)
                arrErr = arrErr.Substring(ind + 1)
                ' 'expected This element has introduced another one... "'TradeItemIdentification, *<number>*, TradeItemIdentificationType, class, Gs1ClassType'." Process aborted.
                If type.Length > 0 Then
                    ' A dotted token is the group.field form that ValidationEventHandler produces.
                    ind = type.IndexOf(".")
                    If ind > -1 Then
                        Dim group As String = type.Substring(0, ind)
                        type = type.Substring(ind + 1)
                        Dim deftype As String = type
                        'Buscamos primero si tiene padre
                        type = dicenglish.getDictionaryEntry(group, type)
                        If type.Length = 0 Then
                            type = dicenglish.getDictionaryEntry(True, deftype)
                            If type.Length = 0 Then
                                type = group & deftype
                            End If
                        End If
                    Else
                        'Si tiene más de un elemento los recorremos
                        ind = type.IndexOf(",")
                        If ind > -1 Then
                            Dim resp As String = ""
                            Dim prev As String
                            prev = type.Substring(0, ind).Trim
                            type = type.Substring(ind + 1).Trim
                            While prev.Length > 0
                                Dim rep As String = dicenglish.getDictionaryEntry(prev)
                                If rep.Length > 0 Then
                                    resp = resp & rep
                                Else

                                    rep = dicenglish.getDictionaryEntry(node.Name, prev)
                                    If rep.Length > 0 Then
                                        resp = resp & rep
                                    Else
                                        rep = dicenglish.getDictionaryEntry(node.ParentNode.Name, prev)
                                        If rep.Length > 0 Then
                                            resp = resp & rep
                                        Else
                                            resp = resp & prev
                                        End If
                                    End If
                                End If
                                ind = type.IndexOf(",")
                                If ind > -1 Then
                                    prev = type.Substring(0, ind).Trim
                                    type = type.Substring(ind + 1).Trim
                                    resp = resp & ", "
                                Else
                                    prev = type
                                    type = ""
                                    If prev.Length > 0 Then
                                        resp = resp & ", "
                                    End If
                                End If
                            End While
                            type = resp
                        Else
                            Dim deftype As String = type
                            type = dicenglish.getDictionaryEntry(type)
                            If type.Length = 0 Then
                                type = dicenglish.getDictionaryEntry(True, deftype)
                            End If

                        End If

                    End If
                End If
                ' The closing apostrophe is written back after the translated token. An unmatched
                ' apostrophe leaves the rest of the message copied as it is.
                mens = mens & type & "'"

            End If

            ind = arrErr.IndexOf("'")
        End While
        ' The text after the last apostrophe is appended, and every translated message ends with
        ' CR LF.
        mens = mens & arrErr & vbCrLf
        Return mens
    End Function

    ''' <summary>
    ''' Handles schema loading and compilation: any warning or error becomes an exception prefixed
    ''' 'WARNING: ' or 'ERROR: ', so loadSchemafromFile stops at the first diagnostic.
    ''' </summary>
    Private Sub ValidationCallback(ByVal sender As Object, ByVal args As ValidationEventArgs)
        Dim message As String = ""

        If (args.Severity = XmlSeverityType.Warning) Then

            message = "WARNING: "
        ElseIf (args.Severity = XmlSeverityType.Error) Then

            message = "ERROR: "
        End If

        message += args.Message

        ' Throwing from the handler makes Add or Compile fail with this message, so it reaches the
        ' caller of the constructor.
        Throw New Exception(message)
    End Sub
End Class
