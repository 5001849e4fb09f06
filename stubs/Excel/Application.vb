' Stand-in for the Microsoft Excel interop library (Excel is a host program that can't be had
' here). It holds workbooks in memory, with the types and members that SEDGenerator calls, and
' reads and writes real .xls files through NPOI.

''' <summary>
''' La aplicación: sus libros, la ventana activa y el portapapeles de Cut y Copy.
''' </summary>
Public Class Application
    Private m_workbooks As Workbooks
    Private m_window As Window
    Friend Clipboard As Range
    Friend ClipboardCut As Boolean

    Public Sub New()
        m_workbooks = New Workbooks(Me)
        m_window = New Window(Me)
    End Sub

    Public Property DisplayAlerts As Object
    Public Property IgnoreRemoteRequests As Boolean
    Public Property CutCopyMode As Object

    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return m_workbooks
        End Get
    End Property

    Public ReadOnly Property ActiveWorkbook As _Workbook
        Get
            Return m_workbooks.Active
        End Get
    End Property

    ''' <summary>
    ''' Las hojas del libro activo.
    ''' </summary>
    Public ReadOnly Property Worksheets As Sheets
        Get
            Return m_workbooks.Active.Worksheets
        End Get
    End Property

    Public ReadOnly Property ActiveWindow As Window
        Get
            Return m_window
        End Get
    End Property

    ''' <summary>
    ''' La carpeta de esta biblioteca, donde se compila también el Excel.exe de sustitución.
    ''' </summary>
    Public ReadOnly Property Path As String
        Get
            Return Global.System.IO.Path.GetDirectoryName(GetType(Application).Assembly.Location)
        End Get
    End Property

    Public Sub Quit()
        m_workbooks.Close()
    End Sub
End Class

Public Class ApplicationClass
    Inherits Application
End Class

''' <summary>
''' FreezePanes inmoviliza las filas y columnas anteriores a la celda activa de la hoja activa.
''' </summary>
Public Class Window
    Private m_app As Application

    Friend Sub New(ByVal app As Application)
        m_app = app
    End Sub

    Public Property FreezePanes As Boolean
        Get
            Return m_app.ActiveWorkbook.ActiveSheet.FreezeRow > 0
        End Get
        Set(ByVal value As Boolean)
            Dim sh As _Worksheet = m_app.ActiveWorkbook.ActiveSheet
            If value Then
                sh.FreezeRow = sh.ActiveRow
                sh.FreezeCol = sh.ActiveCol
            Else
                sh.FreezeRow = 0
                sh.FreezeCol = 0
            End If
        End Set
    End Property
End Class

Public Class Workbooks
    Private m_app As Application
    Private m_list As New List(Of _Workbook)
    Friend Active As _Workbook

    Friend Sub New(ByVal app As Application)
        m_app = app
    End Sub

    ''' <summary>
    ''' Un libro nuevo con una hoja, Hoja1.
    ''' </summary>
    Public Function Add() As _Workbook
        Dim book As New _Workbook(m_app, Nothing)
        book.AddSheet("Hoja1", 0)
        m_list.Add(book)
        Active = book
        Return book
    End Function

    Public Function Open(ByVal Filename As String) As _Workbook
        Dim book As New _Workbook(m_app, Filename)
        book.Load()
        m_list.Add(book)
        Active = book
        Return book
    End Function

    Friend Sub Remove(ByVal book As _Workbook)
        m_list.Remove(book)
        If Active Is book Then
            Active = If(m_list.Count > 0, m_list(m_list.Count - 1), Nothing)
        End If
    End Sub

    Public Sub Close()
        m_list.Clear()
        Active = Nothing
    End Sub
End Class

Public Enum XlDVType
    xlValidateInputOnly = 0
    xlValidateWholeNumber = 1
    xlValidateDecimal = 2
    xlValidateList = 3
End Enum

Public Enum XlDVAlertStyle
    xlValidAlertStop = 1
    xlValidAlertWarning = 2
    xlValidAlertInformation = 3
End Enum

Public Enum XlFileFormat
    xlWorkbookNormal = -4143
End Enum

Public Enum XlSaveAsAccessMode
    xlNoChange = 1
    xlShared = 2
    xlExclusive = 3
End Enum

Public Enum XlDeleteShiftDirection
    xlShiftUp = -4162
    xlShiftToLeft = -4159
End Enum

Public Enum XlInsertShiftDirection
    xlShiftDown = -4121
    xlShiftToRight = -4161
End Enum

Public Enum XlAutoFillType
    xlFillDefault = 0
End Enum

Public Enum XlCutCopyMode
    xlCopy = 1
    xlCut = 2
End Enum

Public Enum XlPasteType
    xlPasteAll = -4104
End Enum

Public Enum XlPasteSpecialOperation
    xlPasteSpecialOperationNone = -4142
End Enum

Public Enum XlSheetVisibility
    xlSheetVisible = -1
    xlSheetHidden = 0
End Enum

Public Enum Constants
    xlCenter = -4108
    xlLeft = -4131
    xlTop = -4160
End Enum
