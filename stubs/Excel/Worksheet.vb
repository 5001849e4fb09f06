' Stand-in for the Excel interop library: a worksheet holds its cells by row and column, with
' hidden rows, column widths, merged areas and the frozen panes.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Public Class _Worksheet
    ''' <summary>
    ''' Cells, Columns and Rows below span only these 65536 rows and 256 columns, the size of an
    ''' .xls sheet, whereas Excel sizes a sheet by the workbook's file format, up to 1048576 rows
    ''' and 16384 columns.
    ''' </summary>
    Friend Const MaxRow As Integer = 65536
    Friend Const MaxCol As Integer = 256

    Friend Book As _Workbook
    Friend CellMap As New Dictionary(Of Long, Cell)
    Friend HiddenRows As New HashSet(Of Integer)
    Friend ColumnWidths As New Dictionary(Of Integer, Double)
    Friend Merges As New List(Of Integer())
    Friend ActiveRow As Integer = 1
    Friend ActiveCol As Integer = 1
    Friend FreezeRow As Integer
    Friend FreezeCol As Integer

    Friend Sub New(ByVal book As _Workbook, ByVal name As String)
        Me.Book = book
        Me.Name = name
    End Sub

    ''' <summary>
    ''' Any text is accepted as a sheet name here, even one already used by another sheet, longer
    ''' than 31 characters or holding characters such as / or ?, all of which Excel rejects with an
    ''' error.
    ''' </summary>
    Public Property Name As String

    Public Property Visible As Object = XlSheetVisibility.xlSheetVisible

    Public ReadOnly Property Application As Application
        Get
            Return Book.App
        End Get
    End Property

    Public ReadOnly Property Cells As Global.Microsoft.Office.Interop.Excel.Range
        Get
            Return New Global.Microsoft.Office.Interop.Excel.Range(Me, 1, 1, MaxRow, MaxCol, RangeKind.Cells)
        End Get
    End Property

    Public ReadOnly Property Columns As Global.Microsoft.Office.Interop.Excel.Range
        Get
            Return New Global.Microsoft.Office.Interop.Excel.Range(Me, 1, 1, MaxRow, MaxCol, RangeKind.Columns)
        End Get
    End Property

    Public ReadOnly Property Rows As Global.Microsoft.Office.Interop.Excel.Range
        Get
            Return New Global.Microsoft.Office.Interop.Excel.Range(Me, 1, 1, MaxRow, MaxCol, RangeKind.Rows)
        End Get
    End Property

    ''' <summary>
    ''' El rectángulo que va de una celda a otra.
    ''' </summary>
    Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Global.Microsoft.Office.Interop.Excel.Range
        ' Both arguments must be Range objects; an address string such as "A1:B2", which Excel
        ' accepts, fails this cast here.
        Dim a As Global.Microsoft.Office.Interop.Excel.Range = CType(Cell1, Global.Microsoft.Office.Interop.Excel.Range)
        Dim b As Global.Microsoft.Office.Interop.Excel.Range = If(Cell2 Is Nothing, a, CType(Cell2, Global.Microsoft.Office.Interop.Excel.Range))
        Return New Global.Microsoft.Office.Interop.Excel.Range(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2), RangeKind.Cells)
    End Function

    Public Sub Activate()
        Book.ActiveSheet = Me
    End Sub

    ''' <summary>
    ''' The sheet is removed without the confirmation Excel shows when DisplayAlerts is on, and
    ''' without Excel's check that one visible sheet remains, so the last sheet can be deleted and
    ''' the book left with none.
    ''' </summary>
    Public Sub Delete()
        Book.SheetList.Remove(Me)
        If Book.ActiveSheet Is Me Then Book.ActiveSheet = If(Book.SheetList.Count > 0, Book.SheetList(0), Nothing)
    End Sub

    Friend Shared Function Key(ByVal row As Integer, ByVal col As Integer) As Long
        Return CLng(row) * 1000 + col
    End Function

    Friend Function GetCell(ByVal row As Integer, ByVal col As Integer, ByVal create As Boolean) As Cell
        Dim c As Cell = Nothing
        If Not CellMap.TryGetValue(Key(row, col), c) AndAlso create Then
            c = New Cell With {.Row = row, .Col = col}
            CellMap(Key(row, col)) = c
        End If
        Return c
    End Function

    Friend Sub PutCell(ByVal c As Cell)
        CellMap(Key(c.Row, c.Col)) = c
    End Sub

    ''' <summary>
    ''' Inserta count columnas vacías en col (count &gt; 0) o borra las count columnas que empiezan
    ''' en col (count &lt; 0); las columnas posteriores se desplazan.
    ''' </summary>
    Friend Sub ShiftColumns(ByVal col As Integer, ByVal count As Integer)
        Dim moved As New List(Of Cell)
        For Each c As Cell In CellMap.Values
            If c.Col >= col Then
                If count < 0 AndAlso c.Col < col - count Then Continue For
                c.Col = c.Col + count
            End If
            moved.Add(c)
        Next
        CellMap.Clear()
        For Each c As Cell In moved
            PutCell(c)
        Next
        Dim widths As New Dictionary(Of Integer, Double)
        For Each w As KeyValuePair(Of Integer, Double) In ColumnWidths
            If w.Key < col Then
                widths(w.Key) = w.Value
            ElseIf count > 0 OrElse w.Key >= col - count Then
                widths(w.Key + count) = w.Value
            End If
        Next
        ColumnWidths = widths
        ' Un área combinada que cruza la columna, o que estaba en las columnas borradas, se pierde.
        Merges.RemoveAll(Function(m) m(3) >= col AndAlso (m(1) < col OrElse (count < 0 AndAlso m(1) < col - count)))
        For Each m As Integer() In Merges
            If m(1) >= col Then
                m(1) = m(1) + count
                m(3) = m(3) + count
            End If
        Next
    End Sub

    ''' <summary>
    ''' Borra las celdas del rectángulo y sube las que están debajo, en esas columnas.
    ''' </summary>
    Friend Sub ShiftUp(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
        Dim moved As New List(Of Cell)
        For Each c As Cell In CellMap.Values
            If c.Col >= c1 AndAlso c.Col <= c2 AndAlso c.Row >= r1 Then
                If c.Row <= r2 Then Continue For
                c.Row = c.Row - (r2 - r1 + 1)
            End If
            moved.Add(c)
        Next
        CellMap.Clear()
        For Each c As Cell In moved
            PutCell(c)
        Next
    End Sub

    Friend Sub WriteTo(ByVal wb As HSSFWorkbook, ByVal ns As HSSFSheet, ByVal styles As Dictionary(Of String, ICellStyle))
        Dim validations As New Dictionary(Of ValidationData, CellRangeAddressList)
        For Each c As Cell In CellMap.Values
            Dim nrow As IRow = If(ns.GetRow(c.Row - 1), ns.CreateRow(c.Row - 1))
            Dim ncell As ICell = nrow.CreateCell(c.Col - 1)
            If Not String.IsNullOrEmpty(c.Formula) Then
                Try
                    ncell.SetCellFormula(c.Formula.TrimStart("="c))
                Catch ex As Exception
                    ' Una fórmula que NPOI no entiende queda como celda vacía.
                End Try
            ElseIf TypeOf c.Value Is String Then
                ncell.SetCellValue(CStr(c.Value))
            ElseIf TypeOf c.Value Is Boolean Then
                ncell.SetCellValue(CBool(c.Value))
            ElseIf TypeOf c.Value Is Date Then
                ncell.SetCellValue(CDate(c.Value))
            ElseIf c.Value IsNot Nothing Then
                ncell.SetCellValue(CDbl(c.Value))
            End If
            Dim styleKey As String = c.StyleKey()
            If styleKey.Length > 0 Then
                Dim style As ICellStyle = Nothing
                If Not styles.TryGetValue(styleKey, style) Then
                    style = wb.CreateCellStyle()
                    c.ApplyStyle(wb, style)
                    styles(styleKey) = style
                End If
                ncell.CellStyle = style
            End If
            If c.Valid IsNot Nothing Then
                If Not validations.ContainsKey(c.Valid) Then validations(c.Valid) = New CellRangeAddressList()
                validations(c.Valid).AddCellRangeAddress(c.Row - 1, c.Col - 1, c.Row - 1, c.Col - 1)
            End If
        Next
        For Each r As Integer In HiddenRows
            Dim nrow As IRow = If(ns.GetRow(r - 1), ns.CreateRow(r - 1))
            nrow.ZeroHeight = True
        Next
        For Each w As KeyValuePair(Of Integer, Double) In ColumnWidths
            ns.SetColumnWidth(w.Key - 1, CInt(Math.Min(255, w.Value) * 256))
        Next
        For Each m As Integer() In Merges
            ns.AddMergedRegion(New CellRangeAddress(m(0) - 1, m(2) - 1, m(1) - 1, m(3) - 1))
        Next
        Dim helper As IDataValidationHelper = ns.GetDataValidationHelper()
        For Each v As KeyValuePair(Of ValidationData, CellRangeAddressList) In validations
            If v.Key.Type = XlDVType.xlValidateList Then
                Dim dv As IDataValidation = helper.CreateValidation(helper.CreateFormulaListConstraint(v.Key.Formula1.TrimStart("="c)), v.Value)
                dv.EmptyCellAllowed = v.Key.IgnoreBlank
                dv.SuppressDropDownArrow = Not v.Key.InCellDropdown
                dv.ShowErrorBox = v.Key.ShowError
                dv.ShowPromptBox = v.Key.ShowInput
                dv.CreateErrorBox(v.Key.ErrorTitle, v.Key.ErrorMessage)
                dv.CreatePromptBox(v.Key.InputTitle, v.Key.InputMessage)
                ns.AddValidationData(dv)
            End If
        Next
        If FreezeRow > 0 Then ns.CreateFreezePane(FreezeCol - 1, FreezeRow - 1)
    End Sub

    Friend Sub ReadFrom(ByVal ns As HSSFSheet)
        Dim rows As IEnumerator = ns.GetRowEnumerator()
        While rows.MoveNext()
            Dim nrow As IRow = CType(rows.Current, IRow)
            If nrow.ZeroHeight Then HiddenRows.Add(nrow.RowNum + 1)
            For Each ncell As ICell In nrow.Cells
                Dim c As Cell = GetCell(ncell.RowIndex + 1, ncell.ColumnIndex + 1, True)
                Dim type As CellType = ncell.CellType
                If type = CellType.Formula Then
                    c.Formula = "=" & ncell.CellFormula
                    type = ncell.CachedFormulaResultType
                End If
                Select Case type
                    Case CellType.String
                        c.Value = ncell.StringCellValue
                    Case CellType.Numeric
                        c.Value = ncell.NumericCellValue
                    Case CellType.Boolean
                        c.Value = ncell.BooleanCellValue
                End Select
                c.ReadStyle(ncell.CellStyle)
            Next
        End While
        For Each dv As IDataValidation In ns.GetDataValidations()
            If dv.ValidationConstraint.GetValidationType() = ValidationType.LIST Then
                Dim data As New ValidationData With {.Type = XlDVType.xlValidateList, .Formula1 = "=" & dv.ValidationConstraint.Formula1,
                    .IgnoreBlank = dv.EmptyCellAllowed, .InCellDropdown = Not dv.SuppressDropDownArrow, .ShowError = dv.ShowErrorBox,
                    .ShowInput = dv.ShowPromptBox, .ErrorTitle = dv.ErrorBoxTitle, .ErrorMessage = dv.ErrorBoxText,
                    .InputTitle = dv.PromptBoxTitle, .InputMessage = dv.PromptBoxText}
                For Each area As CellRangeAddress In dv.Regions.CellRangeAddresses
                    For r As Integer = area.FirstRow To area.LastRow
                        For col As Integer = area.FirstColumn To area.LastColumn
                            GetCell(r + 1, col + 1, True).Valid = data
                        Next
                    Next
                Next
            End If
        Next
        For col As Integer = 0 To MaxCol - 1
            If ns.GetColumnWidth(col) <> ns.DefaultColumnWidth * 256 Then ColumnWidths(col + 1) = ns.GetColumnWidth(col) / 256
        Next
        For i As Integer = 0 To ns.NumMergedRegions - 1
            Dim m As CellRangeAddress = ns.GetMergedRegion(i)
            Merges.Add(New Integer() {m.FirstRow + 1, m.FirstColumn + 1, m.LastRow + 1, m.LastColumn + 1})
        Next
        If ns.PaneInformation IsNot Nothing AndAlso ns.PaneInformation.IsFreezePane() Then
            FreezeRow = ns.PaneInformation.HorizontalSplitPosition + 1
            FreezeCol = ns.PaneInformation.VerticalSplitPosition + 1
        End If
    End Sub
End Class

''' <summary>
''' Una celda: su valor o fórmula, su formato y la validación que tenga.
''' </summary>
Friend Class Cell
    Friend Row, Col As Integer
    Friend Value As Object
    Friend Formula As String
    Friend NumberFormat As String = ""
    Friend WrapText, ShrinkToFit As Boolean
    Friend HAlign, VAlign, ColorIndex As Integer
    Friend BorderLeft, BorderTop, BorderRight, BorderBottom As Boolean
    Friend Valid As ValidationData

    Friend Function CloneTo(ByVal row As Integer, ByVal col As Integer) As Cell
        Dim c As Cell = CType(MemberwiseClone(), Cell)
        c.Row = row
        c.Col = col
        Return c
    End Function

    Friend Function StyleKey() As String
        If NumberFormat.Length = 0 AndAlso Not WrapText AndAlso Not ShrinkToFit AndAlso HAlign = 0 AndAlso VAlign = 0 AndAlso ColorIndex <= 0 _
            AndAlso Not (BorderLeft Or BorderTop Or BorderRight Or BorderBottom) Then Return ""
        Return String.Join("|", NumberFormat, WrapText, ShrinkToFit, HAlign, VAlign, ColorIndex, BorderLeft, BorderTop, BorderRight, BorderBottom)
    End Function

    Friend Sub ApplyStyle(ByVal wb As HSSFWorkbook, ByVal style As ICellStyle)
        If NumberFormat.Length > 0 AndAlso NumberFormat <> "General" Then style.DataFormat = wb.CreateDataFormat().GetFormat(NumberFormat)
        style.WrapText = WrapText
        style.ShrinkToFit = ShrinkToFit
        Select Case HAlign
            Case Constants.xlLeft : style.Alignment = HorizontalAlignment.Left
            Case Constants.xlCenter : style.Alignment = HorizontalAlignment.Center
        End Select
        If VAlign = Constants.xlTop Then style.VerticalAlignment = VerticalAlignment.Top
        If VAlign = Constants.xlCenter Then style.VerticalAlignment = VerticalAlignment.Center
        If ColorIndex > 0 Then
            ' Los índices de color de Excel empiezan en el 8 de la paleta del fichero.
            style.FillForegroundColor = CShort(ColorIndex + 7)
            style.FillPattern = FillPattern.SolidForeground
        End If
        If BorderLeft Then style.BorderLeft = BorderStyle.Thin
        If BorderTop Then style.BorderTop = BorderStyle.Thin
        If BorderRight Then style.BorderRight = BorderStyle.Thin
        If BorderBottom Then style.BorderBottom = BorderStyle.Thin
    End Sub

    Friend Sub ReadStyle(ByVal style As ICellStyle)
        NumberFormat = style.GetDataFormatString()
        If NumberFormat = "General" Then NumberFormat = ""
        WrapText = style.WrapText
        ShrinkToFit = style.ShrinkToFit
        If style.Alignment = HorizontalAlignment.Left Then HAlign = Constants.xlLeft
        If style.Alignment = HorizontalAlignment.Center Then HAlign = Constants.xlCenter
        If style.VerticalAlignment = VerticalAlignment.Top Then VAlign = Constants.xlTop
        If style.FillPattern = FillPattern.SolidForeground Then ColorIndex = style.FillForegroundColor - 7
        BorderLeft = style.BorderLeft <> BorderStyle.None
        BorderTop = style.BorderTop <> BorderStyle.None
        BorderRight = style.BorderRight <> BorderStyle.None
        BorderBottom = style.BorderBottom <> BorderStyle.None
    End Sub
End Class
