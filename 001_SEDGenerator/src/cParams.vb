' Holds the user's settings and stores them with XmlSerializer as XML in config.xml under the user
' application-data folder. XmlSerializer writes and reads only public read/write properties, so
' each setting is persisted through its property rather than its private field. LoadParam returns
' a newly deserialized instance instead of filling the current one, so its result has to replace
' the object it was called on. SaveXml writes the current instance over the existing file.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows.Forms

Public Class cParams
    Private m_urlWebService As String
    Private m_modifiedFiles As String
    Private m_language As String

    Private m_rowsExcel As Integer
    Private m_GDSNProfile As String

    Private m_optionFields As ArrayList
    Private m_dontShowAlert As Boolean
    Private m_proxy As Boolean
    Private m_proxyIP As String
    Private m_proxyPort As Integer
    Private m_proxyDomain As String
    Private m_proxyUser As String
    Private m_proxyPass As String
    Private m_eci_mode As Boolean

    Public Property language() As String
        Get
            Return m_language
        End Get
        Set(ByVal Value As String)
            m_language = Value
        End Set
    End Property

    Public Property GDSNProfile() As String
        Get
            Return m_GDSNProfile
        End Get
        Set(ByVal Value As String)
            m_GDSNProfile = Value
        End Set
    End Property

    Public Property URLWebService() As String
        Get
            Return m_urlWebService
        End Get
        Set(ByVal Value As String)
            m_urlWebService = Value
        End Set
    End Property
    Public Property modifiedFiles() As String
        Get
            Return m_modifiedFiles
        End Get
        Set(ByVal Value As String)
            m_modifiedFiles = Value
        End Set
    End Property
    Public Property RowsExcel() As Integer
        Get
            ' Reads below 100 are raised to 100: a stored 40 reads as 100, while 250 stays 250.
            ' The setter keeps the raw value, but serialization goes through this getter, so a
            ' saved file always holds at least 100.
            If m_rowsExcel < 100 Then
                Return 100
            End If
            Return Me.m_rowsExcel
        End Get
        Set(ByVal Value As Integer)
            Me.m_rowsExcel = Value
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until assigned, or until it is loaded from a file that contains it.
    ''' </summary>
    Public Property OptionFields() As ArrayList
        Get
            Return Me.m_optionFields
        End Get
        Set(ByVal Value As ArrayList)
            Me.m_optionFields = Value
        End Set
    End Property
    Public Property proxy() As Boolean
        Get
            Return m_proxy
        End Get
        Set(ByVal Value As Boolean)
            m_proxy = Value
        End Set
    End Property
    Public Property proxyIP() As String
        Get
            Return m_proxyIP
        End Get
        Set(ByVal Value As String)
            m_proxyIP = Value
        End Set
    End Property
    Public Property proxyPort() As Integer
        Get
            Return m_proxyPort
        End Get
        Set(ByVal Value As Integer)
            m_proxyPort = Value
        End Set
    End Property
    Public Property proxyDomain() As String
        Get
            Return m_proxyDomain
        End Get
        Set(ByVal Value As String)
            m_proxyDomain = Value
        End Set
    End Property
    Public Property proxyUser() As String
        Get
            Return m_proxyUser
        End Get
        Set(ByVal Value As String)
            m_proxyUser = Value
        End Set
    End Property
    Public Property proxyPass() As String
        Get
            Return m_proxyPass
        End Get
        Set(ByVal Value As String)
            m_proxyPass = Value
        End Set
    End Property
    Public Property DontShowAlert() As Boolean
        Get
            Return m_dontShowAlert
        End Get
        Set(ByVal Value As Boolean)
            m_dontShowAlert = Value
        End Set
    End Property
    Public Property eci_mode() As Boolean
        Get
            Return m_eci_mode
        End Get
        Set(ByVal Value As Boolean)
            m_eci_mode = Value
        End Set
    End Property

    Private Sub CrearXml()

        ' Built for the runtime type of this instance, while LoadParam always reads back as
        ' cParams.
        Dim writer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(Me.GetType())
        Try
            ' FileMode.Truncate requires config.xml to exist already and empties it before
            ' writing; an error from either the open or Serialize propagates to the caller.
            Using fileS As FileStream = New FileStream(Application.UserAppDataPath & "/" & cConst.CONST_FILE_CONFIG, FileMode.Truncate)
                writer.Serialize(fileS, Me)
            End Using
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
    Public Function LoadParam() As cParams

        Dim reader As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(cParams))
        Try
            ' Opens read-only; a missing or malformed file raises an exception that reaches the
            ' caller.
            Using fileS As FileStream = New FileStream(Application.UserAppDataPath & "/" & cConst.CONST_FILE_CONFIG, FileMode.Open, FileAccess.Read)
                Dim oParams As cParams = CType(reader.Deserialize(fileS), cParams)
                Return oParams
            End Using
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The only public way to persist the settings; it delegates to CrearXml.
    ''' </summary>
    Public Sub SaveXml()
        CrearXml()
    End Sub
End Class
