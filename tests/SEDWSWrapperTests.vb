Imports System.IO

Public Class SEDWSWrapperTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the constructor gives every test fresh folders
    ''' and a running local server on this port, and Dispose stops the server.
    ''' </summary>
    Private Const URL As String = "http://localhost:49291/SED/SED.asmx"
    Private m_servidor As SEDService.Servidor
    Private m_datos As String = Path.Combine(Path.GetTempPath(), "sed-datos")
    Private m_programa As String = Path.Combine(Path.GetTempPath(), "sed-programa")
    Private m_local As String = Path.Combine(Path.GetTempPath(), "sed-local")

    ''' <summary>
    ''' m_datos plays the server's data files, m_programa its program files, and m_local the
    ''' client's copy.
    ''' </summary>
    Public Sub New()
        For Each dir As String In {m_datos, m_programa, m_local}
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
            Directory.CreateDirectory(dir)
        Next
        File.WriteAllText(Path.Combine(m_datos, "Validation.xml"), "<Validations />")
        File.WriteAllText(Path.Combine(m_programa, "SEDGenerator.exe"), "programa nuevo")
        File.WriteAllText(Path.Combine(m_programa, "LEEME.txt"), "notas")
        ' The server's LEEME.txt is two days old and the local copy one day old, so the local copy
        ' is newer and must not be offered.
        File.SetLastWriteTime(Path.Combine(m_programa, "LEEME.txt"), DateTime.Now.AddDays(-2))
        File.WriteAllText(Path.Combine(m_local, "LEEME.txt"), "notas")
        File.SetLastWriteTime(Path.Combine(m_local, "LEEME.txt"), DateTime.Now.AddDays(-1))
        ' SED_GDSN.xsd is new on the server but one day old locally, so it is the only data file
        ' expected in the filtered list.
        File.WriteAllText(Path.Combine(m_datos, "SED_GDSN.xsd"), "nuevo")
        File.WriteAllText(Path.Combine(m_local, "SED_GDSN.xsd"), "viejo")
        File.SetLastWriteTime(Path.Combine(m_local, "SED_GDSN.xsd"), DateTime.Now.AddDays(-1))
        File.WriteAllText(Path.Combine(m_local, "Validation.xml"), "<Validations />")
        ' The local Validation.xml is dated tomorrow, so it counts as newer than the server's copy
        ' and is left out.
        File.SetLastWriteTime(Path.Combine(m_local, "Validation.xml"), DateTime.Now.AddDays(1))
        m_servidor = New SEDService.Servidor(m_datos, m_programa, "http://localhost:49291/SED/")
        m_servidor.Iniciar()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_servidor.Detener()
    End Sub

    <Fact>
    Public Sub SoloSeBajanLosFicherosMasNuevosQueLosLocales()
        Dim ws As New SEDGenerator.SEDWSWrapper(URL)
        Dim nuevos() As SEDGenerator.SEDWebservice.Archivo = ws.obtenerListadoFiltrado(m_local)
        Assert.Equal(New String() {"SED_GDSN.xsd"}, nuevos.Select(Function(a) a.Nombre).ToArray())
        ' Tamanyo is the byte size as text: "nuevo" is 5 bytes.
        Assert.Equal("5", nuevos(0).Tamanyo)
        Assert.True(ws.bajarArchivo(m_local, "SED_GDSN.xsd"))
        Assert.Equal("nuevo", File.ReadAllText(Path.Combine(m_local, "SED_GDSN.xsd")))
        ' Once the file has been downloaded, the local copy no longer counts as older, so the
        ' filtered list is expected to be empty.
        Assert.Empty(ws.obtenerListadoFiltrado(m_local))
    End Sub

    <Fact>
    Public Sub UnNombreQueNoEstaEnElServidorOSaleDeLaCarpetaNoSeBaja()
        Dim ws As New SEDGenerator.SEDWSWrapper(URL)
        ' A name the server does not list returns False.
        Assert.False(ws.bajarArchivo(m_local, "NoExiste.xml"))
        ' A name that climbs out of the target folder returns False, and nothing may be written to
        ' the temp folder above it.
        Assert.False(ws.bajarArchivo(m_local, "../Validation.xml"))
        Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), "Validation.xml")))
    End Sub

    <Fact>
    Public Sub ElActualizadorSoloBajaLosFicherosDeProgramaMasNuevosYDentroDeSuCarpeta()
        ' The updater uses the program listing: SEDGenerator.exe exists only on the server, and
        ' LEEME.txt is newer locally, so only the exe is expected.
        Dim ws As New SEDUpdater.SEDWSWrapper(URL)
        Dim nuevos() As SEDUpdater.SEDWebservice.Archivo = ws.obtenerListadoFiltradoPrograma(m_local)
        Assert.Equal(New String() {"SEDGenerator.exe"}, nuevos.Select(Function(a) a.Nombre).ToArray())
        Assert.True(ws.bajarArchivoPrograma(m_local, "SEDGenerator.exe"))
        Assert.Equal("programa nuevo", File.ReadAllText(Path.Combine(m_local, "SEDGenerator.exe")))
        Assert.Empty(ws.obtenerListadoFiltradoPrograma(m_local))
        Assert.False(ws.bajarArchivoPrograma(m_local, "../SEDGenerator.exe"))
        Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), "SEDGenerator.exe")))
    End Sub
End Class
