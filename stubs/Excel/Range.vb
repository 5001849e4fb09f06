' Stand-in for the Excel interop library: a range is a rectangle of one sheet; reading a property
' gives the top-left cell's value, setting it changes every cell of the rectangle.

Friend Enum RangeKind
    Cells
    Columns
    Rows
End Enum

Public Class Range
    Friend Sheet As _Worksheet
    Friend R1, C1, R2, C2 As Integer
    Friend Kind As RangeKind

    Friend Sub New(ByVal sheet As _Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer, ByVal kind As RangeKind)
        Me.Sheet = sheet
        Me.R1 = r1
        Me.C1 = c1
        Me.R2 = r2
        Me.C2 = c2
        Me.Kind = kind
    End Sub

    ''' <summary>
    ''' Con fila y columna, la celda relativa a la esquina; con un solo índice, la columna n de
    ''' Columns, la fila n de Rows o la celda n de un rectángulo. Asignar cambia el valor.
    ''' </summary>
    Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
        Get
            Dim n As Integer = CInt(RowIndex)
            If ColumnIndex Is Nothing Then
                Select Case Kind
                    Case RangeKind.Columns
                        Return New Range(Sheet, 1, C1 + n - 1, _Worksheet.MaxRow, C1 + n - 1, RangeKind.Columns)
                    Case RangeKind.Rows
                        Return New Range(Sheet, R1 + n - 1, 1, R1 + n - 1, _Worksheet.MaxCol, RangeKind.Rows)
                End Select
                Dim width As Integer = C2 - C1 + 1
                Return CellAt(R1 + (n - 1) \ width, C1 + (n - 1) Mod width)
            End If
            Return CellAt(R1 + n - 1, C1 + CInt(ColumnIndex) - 1)
        End Get
        Set(ByVal value As Object)
            CType(Item(RowIndex, ColumnIndex), Range).Value = value
        End Set
    End Property

    Private Function CellAt(ByVal row As Integer, ByVal col As Integer) As Range
        Return New Range(Sheet, row, col, row, col, RangeKind.Cells)
    End Function

    Private ReadOnly Property Whole As Boolean
        Get
            Return (R1 = 1 AndAlso R2 = _Worksheet.MaxRow) OrElse (C1 = 1 AndAlso C2 = _Worksheet.MaxCol)
        End Get
    End Property

    Friend Function TopLeft() As Cell
        Return Sheet.GetCell(R1, C1, False)
    End Function

    ''' <summary>
    ''' Las celdas del rectángulo; en filas o columnas enteras, solo las que ya existen.
    ''' </summary>
    Friend Function Positions(ByVal create As Boolean) As List(Of Cell)
        Dim list As New List(Of Cell)
        If Whole Then
            For Each c As Cell In Sheet.CellMap.Values
                If c.Row >= R1 AndAlso c.Row <= R2 AndAlso c.Col >= C1 AndAlso c.Col <= C2 Then list.Add(c)
            Next
        Else
            For r As Integer = R1 To R2
                For col As Integer = C1 To C2
                    Dim c As Cell = Sheet.GetCell(r, col, create)
                    If c IsNot Nothing Then list.Add(c)
                Next
            Next
        End If
        Return list
    End Function

    ''' <summary>
    ''' Reading gives the top-left cell's value even for a multi-cell range, unlike Excel, which
    ''' returns a two-dimensional array there.
    ''' </summary>
    Public Property Value As Object
        Get
            Dim c As Cell = TopLeft()
            Return If(c Is Nothing, Nothing, c.Value)
        End Get
        Set(ByVal v As Object)
            For Each c As Cell In Positions(True)
                c.Value = v
                c.Formula = Nothing
            Next
        End Set
    End Property

    Public Property Formula As Object
        Get
            Dim c As Cell = TopLeft()
            Return If(c Is Nothing OrElse c.Formula Is Nothing, Value, c.Formula)
        End Get
        Set(ByVal v As Object)
            For Each c As Cell In Positions(True)
                c.Formula = CStr(v)
                c.Value = Nothing
            Next
        End Set
    End Property

    Public Property NumberFormat As Object
        Get
            Dim c As Cell = TopLeft()
            Return If(c Is Nothing, "", c.NumberFormat)
        End Get
        Set(ByVal v As Object)
            For Each c As Cell In Positions(True)
                c.NumberFormat = CStr(v)
            Next
        End Set
    End Property

    Public Property WrapText As Object
        Get
            Dim c As Cell = TopLeft()
            Return c IsNot Nothing AndAlso c.WrapText
        End Get
        Set(ByVal v As Object)
            For Each c As Cell In Positions(True)
                c.WrapText = CBool(v)
            Next
        End Set
    End Property

    Public Property ShrinkToFit As Object
        Get
            Dim c As Cell = TopLeft()
            Return c IsNot Nothing AndAlso c.ShrinkToFit
        End Get
        Set(ByVal v As Object)
            For Each c As Cell In Positions(True)
                c.ShrinkToFit = CBool(v)
            Next
        End Set
    End Property

    Public Property HorizontalAlignment As Object
        Get
            Dim c As Cell = TopLeft()
            Return If(c Is Nothing, 0, c.HAlign)
        End Get
        Set(ByVal v As Object)
            For Each c As Cell In Positions(True)
                c.HAlign = CInt(v)
            Next
        End Set
    End Property

    Public Property VerticalAlignment As Object
        Get
            Dim c As Cell = TopLeft()
            Return If(c Is Nothing, 0, c.VAlign)
        End Get
        Set(ByVal v As Object)
            For Each c As Cell In Positions(True)
                c.VAlign = CInt(v)
            Next
        End Set
    End Property

    ''' <summary>
    ''' False deshace las áreas combinadas que tocan el rango; True lo combina.
    ''' </summary>
    Public Property MergeCells As Object
        Get
            Return Sheet.Merges.Exists(Function(m) m(0) <= R1 AndAlso R1 <= m(2) AndAlso m(1) <= C1 AndAlso C1 <= m(3))
        End Get
        Set(ByVal v As Object)
            If CBool(v) Then
                Merge()
            Else
                Sheet.Merges.RemoveAll(Function(m) m(0) <= R2 AndAlso R1 <= m(2) AndAlso m(1) <= C2 AndAlso C1 <= m(3))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Como Excel, solo conserva el valor de la celda de la esquina.
    ''' </summary>
    Public Sub Merge(Optional ByVal Across As Object = Nothing)
        If R1 = R2 AndAlso C1 = C2 Then Return
        MergeCells = False
        For Each c As Cell In Positions(False)
            If c.Row <> R1 OrElse c.Col <> C1 Then c.Value = Nothing
        Next
        Sheet.Merges.Add(New Integer() {R1, C1, R2, C2})
    End Sub

    Public Property ColumnWidth As Object
        Get
            Dim w As Double = 8.43
            Sheet.ColumnWidths.TryGetValue(C1, w)
            Return w
        End Get
        Set(ByVal v As Object)
            For col As Integer = C1 To C2
                Sheet.ColumnWidths(col) = CDbl(v)
            Next
        End Set
    End Property

    Public Property Hidden As Object
        Get
            Return Sheet.HiddenRows.Contains(R1)
        End Get
        Set(ByVal v As Object)
            ' Always hides rows R1 to R2, so an EntireColumn range hides every row, where Excel
            ' hides the columns instead.
            For r As Integer = R1 To R2
                If CBool(v) Then Sheet.HiddenRows.Add(r) Else Sheet.HiddenRows.Remove(r)
            Next
        End Set
    End Property

    Public ReadOnly Property EntireRow As Range
        Get
            Return New Range(Sheet, R1, 1, R2, _Worksheet.MaxCol, RangeKind.Rows)
        End Get
    End Property

    Public ReadOnly Property EntireColumn As Range
        Get
            Return New Range(Sheet, 1, C1, _Worksheet.MaxRow, C2, RangeKind.Columns)
        End Get
    End Property

    Public ReadOnly Property Interior As Interior
        Get
            Return New Interior(Me)
        End Get
    End Property

    Public ReadOnly Property Borders(ByVal Index As Object) As Border
        Get
            Return New Border(Me, CInt(Index))
        End Get
    End Property

    Public ReadOnly Property Validation As Validation
        Get
            Return New Validation(Me)
        End Get
    End Property

    ''' <summary>
    ''' El ancho lo calcula el programa de hojas de cálculo al abrir el fichero.
    ''' </summary>
    Public Function AutoFit() As Object
        ' Changes nothing and leaves ColumnWidth as it was, unlike Excel, which resizes the
        ' columns to fit their contents at once.
        Return True
    End Function

    ''' <summary>
    ''' Columnas enteras: se borran y las siguientes pasan a la izquierda. Otro rango: se borran sus
    ''' celdas y suben las de debajo.
    ''' </summary>
    Public Function Delete(Optional ByVal Shift As Object = Nothing) As Object
        ' Shift is ignored: any range that is not whole columns shifts cells up, while Excel
        ' shifts them left when given xlShiftToLeft.
        If R1 = 1 AndAlso R2 = _Worksheet.MaxRow Then
            Sheet.ShiftColumns(C1, -(C2 - C1 + 1))
        Else
            Sheet.ShiftUp(R1, C1, R2, C2)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Inserta columnas vacías delante de estas, o las columnas cortadas con Cut cuando hay un
    ''' corte pendiente; las celdas cortadas se vacían en su origen.
    ''' </summary>
    Public Function Insert(Optional ByVal Shift As Object = Nothing, Optional ByVal CopyOrigin As Object = Nothing) As Object
        ' Shift and CopyOrigin are ignored and columns are always inserted, even for an EntireRow
        ' range, where Excel inserts rows.
        Dim app As Application = Sheet.Application
        Dim src As Range = app.Clipboard
        If src IsNot Nothing AndAlso app.ClipboardCut Then
            Dim count As Integer = src.C2 - src.C1 + 1
            Dim srcCol As Integer = src.C1
            Sheet.ShiftColumns(C1, count)
            If src.Sheet Is Sheet AndAlso srcCol >= C1 Then srcCol = srcCol + count
            Dim area As New Range(src.Sheet, src.R1, srcCol, src.R2, srcCol + count - 1, src.Kind)
            For Each c As Cell In area.Positions(False)
                src.Sheet.CellMap.Remove(_Worksheet.Key(c.Row, c.Col))
                Sheet.PutCell(c.CloneTo(c.Row, C1 + c.Col - srcCol))
            Next
            app.Clipboard = Nothing
        Else
            Sheet.ShiftColumns(C1, C2 - C1 + 1)
        End If
        Return True
    End Function

    Public Function Cut(Optional ByVal Destination As Object = Nothing) As Object
        ' Destination is ignored: the range is only remembered for a later Insert, while Excel
        ' moves it straight to a given destination.
        Sheet.Application.Clipboard = Me
        Sheet.Application.ClipboardCut = True
        Return True
    End Function

    Public Function Copy(Optional ByVal Destination As Object = Nothing) As Object
        ' Destination is ignored here too, while Excel copies directly into one when it is given.
        Sheet.Application.Clipboard = Me
        Sheet.Application.ClipboardCut = False
        Return True
    End Function

    ''' <summary>
    ''' Pega lo copiado con Copy a partir de la esquina de este rango.
    ''' </summary>
    Public Function PasteSpecial(Optional ByVal Paste As Object = Nothing, Optional ByVal Operation As Object = Nothing,
                                 Optional ByVal SkipBlanks As Object = Nothing, Optional ByVal Transpose As Object = Nothing) As Object
        ' Paste, Operation, SkipBlanks and Transpose are ignored and each copied cell is pasted
        ' whole and untransposed, where Excel honours these options.
        Dim src As Range = Sheet.Application.Clipboard
        If src IsNot Nothing Then
            For Each c As Cell In src.Positions(False)
                Sheet.PutCell(c.CloneTo(R1 + c.Row - src.R1, C1 + c.Col - src.C1))
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copia la celda de la esquina (valor, formato y validación) en todo el destino.
    ''' </summary>
    Public Function AutoFill(ByVal Destination As Range, Optional ByVal Type As Object = Nothing) As Object
        ' Type is ignored and the corner cell is copied unchanged, so a formula keeps its text,
        ' where Excel shifts relative references and may extend a series.
        Dim source As Cell = TopLeft()
        If source IsNot Nothing Then
            For r As Integer = Destination.R1 To Destination.R2
                For col As Integer = Destination.C1 To Destination.C2
                    Destination.Sheet.PutCell(source.CloneTo(r, col))
                Next
            Next
        End If
        Return True
    End Function

    Public Function [Select](Optional ByVal Replace As Object = Nothing) As Object
        Return Activate()
    End Function

    Public Function Activate() As Object
        Sheet.Activate()
        Sheet.ActiveRow = R1
        Sheet.ActiveCol = C1
        Return True
    End Function
End Class

Public Class Interior
    Private m_range As Range

    Friend Sub New(ByVal range As Range)
        m_range = range
    End Sub

    Public Property ColorIndex As Object
        Get
            Dim c As Cell = m_range.TopLeft()
            Return If(c Is Nothing, 0, c.ColorIndex)
        End Get
        Set(ByVal v As Object)
            For Each c As Cell In m_range.Positions(True)
                c.ColorIndex = CInt(v)
            Next
        End Set
    End Property
End Class

''' <summary>
''' Un borde del rango: 7 izquierdo, 8 superior, 9 inferior, 10 derecho, 11 interiores verticales
''' y 12 interiores horizontales. Se dibujan en línea fina; el grosor no se guarda.
''' </summary>
Public Class Border
    Private m_range As Range
    Private m_index As Integer
    Private m_lineStyle As Object

    Friend Sub New(ByVal range As Range, ByVal index As Integer)
        m_range = range
        m_index = index
    End Sub

    Public Property Weight As Object

    Public Property LineStyle As Object
        Get
            Return m_lineStyle
        End Get
        Set(ByVal v As Object)
            m_lineStyle = v
            Dim drawn As Boolean = v IsNot Nothing AndAlso CInt(v) > 0
            Dim r As Range = m_range
            For Each c As Cell In r.Positions(True)
                Select Case m_index
                    Case 7 : If c.Col = r.C1 Then c.BorderLeft = drawn
                    Case 8 : If c.Row = r.R1 Then c.BorderTop = drawn
                    Case 9 : If c.Row = r.R2 Then c.BorderBottom = drawn
                    Case 10 : If c.Col = r.C2 Then c.BorderRight = drawn
                    Case 11
                        If c.Col > r.C1 Then c.BorderLeft = drawn
                        If c.Col < r.C2 Then c.BorderRight = drawn
                    Case 12
                        If c.Row > r.R1 Then c.BorderTop = drawn
                        If c.Row < r.R2 Then c.BorderBottom = drawn
                End Select
            Next
        End Set
    End Property
End Class

Friend Class ValidationData
    Friend Type As Integer
    Friend Formula1 As String = ""
    Friend IgnoreBlank, InCellDropdown, ShowInput, ShowError As Boolean
    Friend InputTitle, ErrorTitle, InputMessage, ErrorMessage As String
End Class

''' <summary>
''' La validación de datos de un rango. Leer sus propiedades en una celda sin validación lanza
''' una excepción, como en Excel.
''' </summary>
Public Class Validation
    Private m_range As Range

    Friend Sub New(ByVal range As Range)
        m_range = range
    End Sub

    Private Function Data() As ValidationData
        Dim c As Cell = m_range.TopLeft()
        If c Is Nothing OrElse c.Valid Is Nothing Then Throw New InvalidOperationException("La celda no tiene validación de datos")
        Return c.Valid
    End Function

    Public Sub Delete()
        For Each c As Cell In m_range.Positions(False)
            c.Valid = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Falla si alguna celda del rango ya tiene validación.
    ''' </summary>
    Public Sub Add(ByVal Type As Object, Optional ByVal AlertStyle As Object = Nothing, Optional ByVal [Operator] As Object = Nothing,
                   Optional ByVal Formula1 As Object = Nothing, Optional ByVal Formula2 As Object = Nothing)
        Dim cells As List(Of Cell) = m_range.Positions(True)
        If cells.Exists(Function(c) c.Valid IsNot Nothing) Then Throw New InvalidOperationException("El rango ya tiene validación de datos")
        Dim d As New ValidationData With {.Type = CInt(Type), .Formula1 = CStr(Formula1), .IgnoreBlank = True, .InCellDropdown = True,
            .ShowInput = True, .ShowError = True, .InputTitle = "", .ErrorTitle = "", .InputMessage = "", .ErrorMessage = ""}
        For Each c As Cell In cells
            c.Valid = d
        Next
    End Sub

    Public ReadOnly Property Type As Integer
        Get
            Return Data().Type
        End Get
    End Property

    Public Property IgnoreBlank As Boolean
        Get
            Return Data().IgnoreBlank
        End Get
        Set(ByVal v As Boolean)
            Data().IgnoreBlank = v
        End Set
    End Property

    Public Property InCellDropdown As Boolean
        Get
            Return Data().InCellDropdown
        End Get
        Set(ByVal v As Boolean)
            Data().InCellDropdown = v
        End Set
    End Property

    Public Property ShowInput As Boolean
        Get
            Return Data().ShowInput
        End Get
        Set(ByVal v As Boolean)
            Data().ShowInput = v
        End Set
    End Property

    Public Property ShowError As Boolean
        Get
            Return Data().ShowError
        End Get
        Set(ByVal v As Boolean)
            Data().ShowError = v
        End Set
    End Property

    Public Property InputTitle As String
        Get
            Return Data().InputTitle
        End Get
        Set(ByVal v As String)
            Data().InputTitle = v
        End Set
    End Property

    Public Property ErrorTitle As String
        Get
            Return Data().ErrorTitle
        End Get
        Set(ByVal v As String)
            Data().ErrorTitle = v
        End Set
    End Property

    Public Property InputMessage As String
        Get
            Return Data().InputMessage
        End Get
        Set(ByVal v As String)
            Data().InputMessage = v
        End Set
    End Property

    Public Property ErrorMessage As String
        Get
            Return Data().ErrorMessage
        End Get
        Set(ByVal v As String)
            Data().ErrorMessage = v
        End Set
    End Property
End Class
