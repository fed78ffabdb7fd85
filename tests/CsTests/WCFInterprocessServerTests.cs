/*
 * Hosts TestServer over net.tcp on a random local port, using the binding settings read from the
 * program's config file, and opens a client channel to it. The tests check that stored pages are
 * counted and cleared, and that both signing calls answer -1. Each test aborts its host in
 * finally.
 */
using System;
using System.Configuration;
using System.IO;
using System.ServiceModel;
using System.ServiceModel.Configuration;
using OpcionesFirma;
using WCF_Interprocess_Common;
using WCF_Interprocess_Server;
using Xunit;

public class WCFInterprocessServerTests
{
    // The sign service as DigiSignDocs hosts it here (net.tcp on this machine, the binding of DigiSignDocs.exe.config),
    // with a client channel as 037/057 open.
    private static ITestServer Canal(out ServiceHost host)
    {
        // Next's upper bound is exclusive, so the port falls between 20000 and 29999.
        string direccion = "net.tcp://127.0.0.1:" + new Random().Next(20000, 30000) + "/lorvivex/digisigndocs";
        var config = ConfigurationManager.OpenMappedExeConfiguration(new ExeConfigurationFileMap { ExeConfigFilename = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DigiSignDocs.exe.config") }, ConfigurationUserLevel.None);
        var binding = new NetTcpBinding();
        // Copies the "sinSeguridad" binding settings from the mapped config onto the server
        // binding. The client is built separately with SecurityMode.None.
        ServiceModelSectionGroup.GetSectionGroup(config).Bindings.NetTcpBinding.Bindings["sinSeguridad"].ApplyConfiguration(binding);
        host = new ServiceHost(typeof(TestServer));
        host.AddServiceEndpoint(typeof(ITestServer), binding, direccion);
        host.Open();
        return ChannelFactory<ITestServer>.CreateChannel(new NetTcpBinding(SecurityMode.None), new EndpointAddress(direccion));
    }

    [Fact]
    public void StoredPages_CountAndClearWithinTheSession()
    {
        var canal = Canal(out var host);
        try
        {
            // Each call returns the list count after adding: 1, then 2.
            Assert.Equal(1, canal.GuardarImagenEnLista(new byte[] { 1, 2, 3 }, 1));
            Assert.Equal(2, canal.GuardarImagenEnLista(new byte[92 * 1024], 2)); // a scanned page
            Assert.Equal(2, canal.getListaCount());
            canal.LimpiarLista();
            Assert.Equal(0, canal.getListaCount());
        }
        finally
        {
            // Abort closes the host at once, without waiting for the client's open session.
            host.Abort();
        }
    }

    [Fact]
    public void Signing_AnswersTheRefusedLicence()
    {
        var canal = Canal(out var host);
        try
        {
            var opciones = new PropiedadesFirma { sha = "256", pagFirmaVisible = 1 };
            // SignPdf's licence check refuses here: the stored pages are not merged and the document is not signed (-1).
            Assert.Equal(-1, canal.FirmarDocumento(new byte[] { 37 }, "/tmp/no.pdf", "0BADC0FFEE", opciones));
            Assert.Equal(-1, canal.FirmarPdfRuta("/tmp/no.pdf", "/tmp/no2.pdf", "0BADC0FFEE", opciones));
        }
        finally
        {
            host.Abort();
        }
    }
}
