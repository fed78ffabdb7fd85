' Runs the LorroRa CertificarDoc signing and encryption calls against a real certificate installed
' for the current user. CertificadoDePrueba is an xUnit class fixture: it is built once before the
' LorroRaTests tests, installs the PFX through Mono's certmgr tool and exposes the certificate's
' serial number, and its Dispose removes the certificate again. Each test finds the certificate
' only by that serial. CertificarDoc methods report outcomes as integer codes, with 0 on success,
' and return booleans and byte arrays through ByRef arguments.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports LorroRa
Imports Xunit

''' <summary>
''' Installs the test certificate (TestData/LorroRa, password "prueba") for the current user as Mono
''' keeps it: certificate and key in the personal store (certmgr), trusted in both trust stores.
''' </summary>
Public Class CertificadoDePrueba
    Implements IDisposable

    ''' <summary>
    ''' Serial number of the installed certificate, which is the only link the tests have to it.
    ''' </summary>
    Public ReadOnly Serie As String
    Private ReadOnly _cert As X509Certificate2
    ''' <summary>
    ''' Folder of Mono's new-style trust store under the user's application data; the fixture drops
    ''' a file here and deletes it in Dispose.
    ''' </summary>
    Private ReadOnly _confianza As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "new-certs", "Trust")
    ''' <summary>
    ''' Test data copied next to the test assembly, holding the PFX and the trust file.
    ''' </summary>
    Private ReadOnly _datos As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestData", "LorroRa")

    Public Sub New()
        ' Mono opens New X509Store() (other parts' code does) as "MY"; under MONO_IOMAP=all its twin
        ' "My" would then be found or not at random: what stands in "MY" goes to "My".
        Dim certs As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "certs")
        Dim twin As String = Path.Combine(certs, "MY")
        ' Lists the names of the existing store folders, or none if the certs folder is absent.
        ' The Contains check below is case-sensitive, so only an upper-case MY triggers the move.
        Dim stores As String() = If(Directory.Exists(certs), Directory.GetDirectories(certs).Select(AddressOf Path.GetFileName).ToArray(), {})
        If stores.Contains("MY") Then
            ' Moved aside first: under MONO_IOMAP=all "My" would name "MY" itself while that stands.
            Directory.Move(twin, twin & "_")
            ' The files are copied into a new My folder and the moved folder is deleted, so
            ' afterwards only My exists.
            Directory.CreateDirectory(Path.Combine(certs, "My"))
            For Each f In Directory.GetFiles(twin & "_")
                File.Copy(f, Path.Combine(certs, "My", Path.GetFileName(f)), True)
            Next
            Directory.Delete(twin & "_", True)
        End If
        Dim pfx As String = Path.Combine(_datos, "prueba.pfx")
        ' The certificate is loaded once here so its serial can be read and so Dispose can remove
        ' this same certificate.
        _cert = New X509Certificate2(pfx, "prueba")
        Serie = _cert.SerialNumber
        ' Three certmgr calls put the certificate into My, its private key into My, and the
        ' certificate into Trust.
        Certmgr("-add -c -p prueba My """ & pfx & """")
        Certmgr("-importKey -p prueba My """ & pfx & """")
        Certmgr("-add -c -p prueba Trust """ & pfx & """")
        ' The trust folder may not exist on a fresh profile, so it is created before the copy; the
        ' True argument overwrites a copy left by an earlier run.
        Directory.CreateDirectory(_confianza)
        File.Copy(Path.Combine(_datos, "826c82ba.0"), Path.Combine(_confianza, "826c82ba.0"), True)
    End Sub

    Private Shared Sub Certmgr(argumentos As String)
        ' Output is redirected and read to the end before WaitForExit, so a full pipe cannot leave
        ' certmgr blocked while the test waits for it to exit.
        Using p = Process.Start(New ProcessStartInfo("certmgr", argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the certificate from the personal and root stores opened through X509Store, then
        ' deletes the trust file.
        For Each nombre In {StoreName.My, StoreName.Root}
            Dim almacen As New X509Store(nombre, StoreLocation.CurrentUser)
            almacen.Open(OpenFlags.ReadWrite)
            almacen.Remove(_cert)
            almacen.Close()
        Next
        File.Delete(Path.Combine(_confianza, "826c82ba.0"))
    End Sub
End Class

''' <summary>
''' xUnit creates one CertificadoDePrueba for all the tests in this class and passes it to each
''' instance's constructor.
''' </summary>
Public Class LorroRaTests
    Implements IClassFixture(Of CertificadoDePrueba)

    Private ReadOnly _serie As String
    ''' <summary>
    ''' The payload every test signs or encrypts, as UTF-8 bytes.
    ''' </summary>
    Private ReadOnly _datos As Byte() = Text.Encoding.UTF8.GetBytes("Factura 2026/0042")

    Public Sub New(certificado As CertificadoDePrueba)
        _serie = certificado.Serie
    End Sub

    <Fact>
    Public Sub SignedData_VerifiesAndGivesBackItsContent()
        Dim doc As New CertificarDoc
        Dim firmado() As Byte = Nothing
        ' A return of 0 means success, and the signed bytes come back in firmado.
        Assert.Equal(0, doc.FirmarDatos(_serie, _datos, firmado))

        Dim correcta As Boolean
        ' VerificarFirma returns 0 as long as the check ran; whether the signature holds is
        ' reported in correcta.
        Assert.Equal(0, doc.VerificarFirma(firmado, correcta))
        Assert.True(correcta)
        Dim salida As New MemoryStream
        ' The stream overload writes out the original content, which must match the signed payload
        ' byte for byte.
        Assert.Equal(0, doc.ExtraerDatosFirmados(New MemoryStream(firmado), CType(salida, Stream)))
        Assert.Equal(_datos, salida.ToArray())

        ' Flipping the lowest bit of the last byte breaks the signature: verification still
        ' returns 0 but correcta turns False, and extracting from the altered bytes returns code
        ' 3.
        firmado(firmado.Length - 1) = firmado(firmado.Length - 1) Xor CByte(1)
        Assert.Equal(0, doc.VerificarFirma(firmado, correcta))
        Assert.False(correcta)
        Assert.Equal(3, doc.ExtraerDatosFirmados(firmado, salida.ToArray()))
    End Sub

    <Fact>
    Public Sub EncryptedData_IsDecryptedWithTheCertificateKey()
        Dim doc As New CertificarDoc
        Dim cifrado() As Byte = Nothing
        Assert.Equal(0, doc.EncriptarDatos(_serie, _datos, cifrado))
        Assert.NotEqual(_datos, cifrado)
        Dim claro() As Byte = Nothing
        Assert.Equal(0, doc.DesEncriptarDatos(cifrado, claro))
        Assert.Equal(_datos, claro)
    End Sub

    <Fact>
    Public Sub UnknownCertificate_IsReportedNotFound()
        Dim doc As New CertificarDoc
        Dim salida() As Byte = Nothing
        ' A serial that matches no installed certificate gives 2, for signing and for encrypting
        ' alike.
        Assert.Equal(2, doc.FirmarDatos("00", _datos, salida))
        ' UltimoError holds the message for the last code, which is the same text CasoError gives
        ' for 2.
        Assert.Equal(doc.CasoError(2), doc.UltimoError())
        Assert.Equal(2, doc.EncriptarDatos("00", _datos, salida))
    End Sub
End Class
