/*
 * Runs the sign service as a console process. Main hosts TestServer on an unsecured named-pipe
 * endpoint, then blocks until Quit sets the shared event. Pages sent with GuardarImagenEnLista
 * pile up in the instance's list in arrival order until FirmarDocumento, called with a null pdf,
 * merges them; they stay there until LimpiarLista. Both signing methods answer 0 on success and -1
 * on failure or exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Threading;

using GalreTec;
using OpcionesFirma;

using WCF_Interprocess_Common;

using FreeImageAPI;

namespace WCF_Interprocess_Server
{
    internal sealed class ServerModule
    {
        /// <summary>
        /// The event is static so that Quit, running in a service instance, can reach it; AutoReset
        /// means one Set releases Main's single WaitOne.
        /// </summary>
        public static EventWaitHandle salidaServidor = new EventWaitHandle(false, EventResetMode.AutoReset);


        [STAThread]
        public static void Main()
        {
            if (Environment.Is64BitProcess == true)
            {
                Console.WriteLine("PROCESO DE 64 BITS");
            }
            else
            {
                Console.WriteLine("PROCESO DE 32 BITS");
            }

            var pipeAdr = "net.pipe://localhost/lorvivex/digisigndocs"; //localhost en cada equipo
            // Buffered transfer requires MaxBufferSize to equal MaxReceivedMessageSize, so both
            // take this value; each whole PDF or page then sits in memory while it is received.
            var maxCons = Int32.MaxValue;

            var svrCore = new ServiceHost(typeof(TestServer));

            var bind = new NetNamedPipeBinding(NetNamedPipeSecurityMode.None)
            {
                MaxBufferSize = maxCons,
                MaxReceivedMessageSize = maxCons,
                TransferMode = TransferMode.Buffered
            };
            svrCore.AddServiceEndpoint(typeof(ITestServer), bind, pipeAdr);

            // WaitOne keeps Main, and with it the open host, alive; once Quit signals, Main
            // returns and the process ends without closing the host explicitly.
            svrCore.Open();
            salidaServidor.WaitOne();
        }
    }

    public class TestServer : ITestServer
    {

        List<byte[]> list;
        FIMULTIBITMAP FMultiPagina;
        List<FIBITMAP> paginasActuales;

        public TestServer()
        {
            list = new List<byte[]>();
            paginasActuales = new List<FIBITMAP>();
        }

        /// <summary>
        /// Signs the file at pdf_path into outputpath; only a 64-bit process signs, and a 32-bit
        /// one gets -100 without trying.
        /// </summary>
        public int FirmarPdfRuta(string pdf_path, string outputpath, string cert, PropiedadesFirma opcionesFV)
        {
            try
            {
                if (Environment.Is64BitProcess == true)
                {
                    SignPdf firmador = new SignPdf();

                    // The options go in by position, so their order must match SignPDF's
                    // parameters; the literal false, "", 0.0 and 0 fill parameters
                    // PropiedadesFirma does not carry.
                    bool Resultado_Fi = firmador.SignPDF(pdf_path, opcionesFV.pdf_pass, true, cert, opcionesFV.sha, outputpath, "", opcionesFV.textoPersonalizado, opcionesFV.txt_textoPersonalizado, opcionesFV.convertirPDFA, false, opcionesFV.encriptar, opcionesFV.encriptarAdministador, opcionesFV.encriptarUsuario, opcionesFV.firmavisible, opcionesFV.agnadirmetadatos, false, opcionesFV.pagFirmaVisible, opcionesFV.selladoTiempo, opcionesFV.url_selladoTiempo, opcionesFV.user_selladoTiempo, opcionesFV.password_selladoTiempo, opcionesFV.IncluirInfoVisibleTodasPags, opcionesFV.posicionFirmaVisible, opcionesFV.coordVFV, opcionesFV.coordHFV, opcionesFV.anchoFV, opcionesFV.altoFV, false, 0.0, opcionesFV.rutaImagenFV, opcionesFV.crearTIF, false, false, 0);

                    Console.WriteLine(Resultado_Fi);
                    Console.WriteLine(list.Count);
                    Console.WriteLine(firmador.lastError);

                    return (Resultado_Fi) ? 0 : -1;
                }
                else
                {
                    return -100;
                }

            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return -1;
        }


        /// <summary>
        /// Signs the given bytes or, when pdf is null, the stored pages merged; the pages stay in
        /// the list, so a later null call signs them again unless LimpiarLista runs between.
        /// </summary>
        public int FirmarDocumento(byte[] pdf, string outputPath, string cert, PropiedadesFirma opcionesFV)
        {
            try
            {
                SignPdf firmador = new SignPdf();

                // Unlike FirmarPdfRuta, the certificate string is upper-cased first; a null cert
                // throws here and ends as -1.
                string cert_f = cert.ToUpper();

                if (pdf == null) pdf = firmador.CombinarPdfs(list, -1, -1);

                Console.Write("Se van a firmar " + list.Count + " paginas.");

                bool Resultado_Fi = firmador.SignPDF(pdf, opcionesFV.pdf_pass, true, cert_f, opcionesFV.sha, outputPath, "", opcionesFV.textoPersonalizado, opcionesFV.txt_textoPersonalizado, opcionesFV.convertirPDFA, false, opcionesFV.encriptar, opcionesFV.encriptarAdministador, opcionesFV.encriptarUsuario, opcionesFV.firmavisible, opcionesFV.agnadirmetadatos, false, opcionesFV.pagFirmaVisible, opcionesFV.selladoTiempo, opcionesFV.url_selladoTiempo, opcionesFV.user_selladoTiempo, opcionesFV.password_selladoTiempo, opcionesFV.IncluirInfoVisibleTodasPags, opcionesFV.posicionFirmaVisible, opcionesFV.coordVFV, opcionesFV.coordHFV, opcionesFV.anchoFV, opcionesFV.altoFV, false, 0.0, opcionesFV.rutaImagenFV, opcionesFV.crearTIF, false, false, 0);


                Console.Write(Resultado_Fi);
                Console.Write(firmador.lastError);

                return (Resultado_Fi) ? 0 : -1;
            }
            catch (Exception ex)
            {
                Console.Write(ex.Message);
            }

            return -1;
        }


        /// <summary>
        /// num is not read: a page's place is its arrival order, and the result is the new count,
        /// so the third call returns 3. A null pag is still added, then pag.Length throws, giving
        /// -1 with the null left in the list.
        /// </summary>
        public int GuardarImagenEnLista(byte[] pag, int num)
        {

            try
            {
                list.Add(pag);

                Console.Write(list.Count + ". Recibidos " + pag.Length + "\r\n");

                return (list.Count);
            }
            catch (Exception E)
            {
                Console.Write("Error:  " + E.Message + "\r\n");
                return -1;
            }


        }

        public bool GuardarTiff(System.IO.Stream pagStream)
        {
            try
            {
                FIBITMAP bitmap = FreeImage.LoadFromStream(pagStream);
                paginasActuales.Add(bitmap);
                return true;
            }
            catch (Exception ex)
            {
                Console.Write("Error:  " + ex.Message + "\r\n");
            }
            return false;
        }

        /// <summary>
        /// Sets the event Main waits on, so the whole server stops, not only this client's session.
        /// </summary>
        public void Quit()
        {
            ServerModule.salidaServidor.Set();
        }

        public void LimpiarLista()
        {
            // A fresh list drops every stored page at once; GC.Collect then forces a full
            // collection so those arrays are reclaimed immediately.
            list = new List<byte[]>();
            GC.Collect();
        }
        public int getListaCount()
        {
            return list.Count;
        }

    }

}
