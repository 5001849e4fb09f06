' Stand-in for the Excel interop library: a workbook, its sheets and its names, read from and
' written to .xls files (BIFF8) through NPOI.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Public Class _Workbook
    Friend App As Application
    Friend SheetList As New List(Of _Worksheet)
    Friend ActiveSheet As _Worksheet
    Private m_path As String
    Private m_names As Names
    Private m_sheets As Sheets
    Private m_readOnly As Boolean

    Friend Sub New(ByVal app As Application, ByVal path As String)
        Me.App = app
        m_path = path
        m_names = New Names(Me)
        m_sheets = New Sheets(Me)
    End Sub

    Public ReadOnly Property Worksheets As Sheets
        Get
            Return m_sheets
        End Get
    End Property

    Public ReadOnly Property Names As Names
        Get
            Return m_names
        End Get
    End Property

    ''' <summary>
    ''' True cuando el fichero abierto no se puede escribir, por ejemplo si lo tiene abierto otro
    ''' programa de hojas de cálculo.
    ''' </summary>
    Public ReadOnly Property [ReadOnly] As Boolean
        Get
            Return m_readOnly
        End Get
    End Property

    Friend Function AddSheet(ByVal name As String, ByVal index As Integer) As _Worksheet
        Dim sh As New _Worksheet(Me, name)
        SheetList.Insert(index, sh)
        ActiveSheet = sh
        Return sh
    End Function

    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
        App.Workbooks.Remove(Me)
    End Sub

    Public Sub Save()
        SaveAs(m_path)
    End Sub

    Public Sub SaveAs(ByVal Filename As Object, Optional ByVal FileFormat As Object = Nothing, Optional ByVal Password As Object = Nothing,
                      Optional ByVal WriteResPassword As Object = Nothing, Optional ByVal ReadOnlyRecommended As Object = Nothing,
                      Optional ByVal CreateBackup As Object = Nothing, Optional ByVal AccessMode As Object = Nothing,
                      Optional ByVal ConflictResolution As Object = Nothing, Optional ByVal AddToMru As Object = Nothing)
        Dim wb As New HSSFWorkbook()
        For Each sh As _Worksheet In SheetList
            wb.CreateSheet(sh.Name)
        Next
        ' Los nombres van antes que las validaciones, que los citan en sus fórmulas.
        For Each entry As KeyValuePair(Of String, Range) In m_names.Items
            Dim rng As Range = entry.Value
            If SheetList.Contains(rng.Sheet) Then
                Dim nm As IName = wb.CreateName()
                nm.NameName = entry.Key
                nm.RefersToFormula = "'" & rng.Sheet.Name & "'!" & New CellRangeAddress(rng.R1 - 1, rng.R2 - 1, rng.C1 - 1, rng.C2 - 1).FormatAsString(Nothing, True)
            End If
        Next
        Dim styles As New Dictionary(Of String, ICellStyle)
        For i As Integer = 0 To SheetList.Count - 1
            SheetList(i).WriteTo(wb, CType(wb.GetSheetAt(i), HSSFSheet), styles)
            If SheetList(i).Visible IsNot Nothing AndAlso CInt(SheetList(i).Visible) = XlSheetVisibility.xlSheetHidden Then
                wb.SetSheetHidden(i, SheetState.Hidden)
            End If
        Next
        If ActiveSheet IsNot Nothing AndAlso SheetList.Contains(ActiveSheet) AndAlso wb.IsSheetHidden(SheetList.IndexOf(ActiveSheet)) = False Then
            wb.SetActiveSheet(SheetList.IndexOf(ActiveSheet))
            wb.SetSelectedTab(SheetList.IndexOf(ActiveSheet))
        End If
        Using fs As New Global.System.IO.FileStream(CStr(Filename), Global.System.IO.FileMode.Create, Global.System.IO.FileAccess.Write)
            wb.Write(fs)
        End Using
        m_path = CStr(Filename)
    End Sub

    Friend Sub Load()
        Dim wb As HSSFWorkbook
        Using fs As New Global.System.IO.FileStream(m_path, Global.System.IO.FileMode.Open, Global.System.IO.FileAccess.Read)
            wb = New HSSFWorkbook(fs)
        End Using
        Try
            Using probe As New Global.System.IO.FileStream(m_path, Global.System.IO.FileMode.Open, Global.System.IO.FileAccess.ReadWrite, Global.System.IO.FileShare.None)
            End Using
        Catch ex As Exception
            m_readOnly = True
        End Try
        For i As Integer = 0 To wb.NumberOfSheets - 1
            Dim sh As _Worksheet = AddSheet(wb.GetSheetName(i), i)
            If wb.IsSheetHidden(i) Then sh.Visible = XlSheetVisibility.xlSheetHidden
            sh.ReadFrom(CType(wb.GetSheetAt(i), HSSFSheet))
        Next
        If SheetList.Count > 0 Then ActiveSheet = SheetList(Math.Min(wb.ActiveSheetIndex, SheetList.Count - 1))
        For i As Integer = 0 To wb.NumberOfNames - 1
            Try
                Dim area As New AreaReference(wb.GetNameAt(i).RefersToFormula, NPOI.SS.SpreadsheetVersion.EXCEL97)
                Dim sh As _Worksheet = CType(m_sheets.Item(area.FirstCell.SheetName), _Worksheet)
                m_names.Add(wb.GetNameAt(i).NameName, sh.Range(sh.Cells(area.FirstCell.Row + 1, area.FirstCell.Col + 1), sh.Cells(area.LastCell.Row + 1, area.LastCell.Col + 1)))
            Catch ex As Exception
                ' Un nombre que no apunta a un rango de una hoja no se conserva.
            End Try
        Next
    End Sub
End Class

Public Class Sheets
    Implements IEnumerable

    Private m_book As _Workbook

    Friend Sub New(ByVal book As _Workbook)
        m_book = book
    End Sub

    ''' <summary>
    ''' Por posición (desde 1) o por nombre. Un nombre que no existe lanza una excepción, como en
    ''' Excel.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As Object
        Get
            If TypeOf Index Is String Then
                For Each sh As _Worksheet In m_book.SheetList
                    If String.Compare(sh.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) = 0 Then Return sh
                Next
                Throw New ArgumentException("No existe la hoja " & CStr(Index))
            End If
            Return m_book.SheetList(CInt(Index) - 1)
        End Get
    End Property

    ''' <summary>
    ''' Añade una hoja delante de Before, detrás de After o, sin ninguna, delante de la activa; la
    ''' nueva queda activa.
    ''' </summary>
    Public Function Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing,
                        Optional ByVal Count As Object = Nothing, Optional ByVal Type As Object = Nothing) As Object
        Dim index As Integer
        If Before IsNot Nothing Then
            index = m_book.SheetList.IndexOf(CType(Before, _Worksheet))
        ElseIf After IsNot Nothing Then
            index = m_book.SheetList.IndexOf(CType(After, _Worksheet)) + 1
        Else
            index = Math.Max(0, m_book.SheetList.IndexOf(m_book.ActiveSheet))
        End If
        Dim num As Integer = 1
        Dim name As String = "Hoja1"
        While m_book.SheetList.Exists(Function(s) String.Compare(s.Name, name, StringComparison.OrdinalIgnoreCase) = 0)
            num = num + 1
            name = "Hoja" & num
        End While
        Return m_book.AddSheet(name, index)
    End Function

    ''' <summary>
    ''' Recorre una copia de la lista, así que se pueden borrar hojas dentro del bucle.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_book.SheetList.ToArray().GetEnumerator()
    End Function
End Class

''' <summary>
''' Rangos con nombre del libro; Add con un nombre que ya existe lo sustituye.
''' </summary>
Public Class Names
    Private m_book As _Workbook
    Friend Items As New Dictionary(Of String, Range)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ByVal book As _Workbook)
        m_book = book
    End Sub

    Public Function Add(ByVal Name As Object, ByVal RefersTo As Object) As Object
        Items(CStr(Name)) = CType(RefersTo, Range)
        Return RefersTo
    End Function
End Class
