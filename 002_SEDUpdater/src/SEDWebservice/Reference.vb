Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SEDWebservice
    
    ''' <summary>
    ''' Cliente SOAP del servicio web del SED, con las operaciones de ficheros de programa que usa
    ''' el actualizador.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SEDSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class SED
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The endpoint comes from the application settings entry read here; to call another
        ''' server, change that setting or set Url after construction.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.SEDUpdater_SEDWebservice_SED
        End Sub
        
        ''' <summary>
        ''' The SOAP action and the request and response namespaces must match the service
        ''' description. Literal use with Wrapped style makes the method name the wrapper element of
        ''' the message body.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ListadoFicherosPrograma", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListadoFicherosPrograma() As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> Archivo()
            ' No parameters are sent. Invoke returns the return value first, so results(0) is the
            ' deserialized list of entries.
            Dim results() As Object = Me.Invoke("ListadoFicherosPrograma", New Object(-1) {})
            Return CType(results(0),Archivo())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/descargaArchivoPrograma", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function descargaArchivoPrograma(ByVal archivo As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The file name is the only argument. The serializer decodes the base64 body into a
            ' byte array that holds the whole file in memory.
            Dim results() As Object = Me.Invoke("descargaArchivoPrograma", New Object() {archivo})
            Return CType(results(0),Byte())
        End Function
    End Class
    
    ''' <summary>
    ''' Una entrada del listado de ficheros: nombre, fecha y tamaño como texto.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Archivo
        
        ''' <summary>
        ''' Nombre, Fecha and Tamanyo keep exactly the text the service sends; nothing here parses
        ''' them into dates or numbers.
        ''' </summary>
        Private nombreField As String
        
        Private fechaField As String
        
        Private tamanyoField As String
        
        Public Property Nombre() As String
            Get
                Return Me.nombreField
            End Get
            Set
                Me.nombreField = value
            End Set
        End Property
        
        Public Property Fecha() As String
            Get
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
            End Set
        End Property
        
        Public Property Tamanyo() As String
            Get
                Return Me.tamanyoField
            End Get
            Set
                Me.tamanyoField = value
            End Set
        End Property
    End Class
End Namespace
