// Stand-in for the time-stamp authority (TSA) that the signing code calls (WebSelladoTiempo / url_selladoTiempo):
// answers RFC 3161 requests (POST application/timestamp-query) on http://127.0.0.1:<port>/ with tokens signed by
// BouncyCastle with a key and time-stamping certificate made at start (self-signed, or under test certification
// authorities whose certificates the tokens carry).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.Tsp;
using Org.BouncyCastle.Utilities.Collections;
using Org.BouncyCastle.X509;

namespace TimeStampAuthority
{
    /// <summary>
    /// The key, the time-stamping certificate and any authorities above it are made anew at each
    /// start. Tokens from different runs therefore carry different signers, and token serial
    /// numbers start again from 1. With emisores, all the authorities share one key, each named as
    /// issuer of the next. Any HTTP method or content type is read as a request. A body that cannot
    /// be read as one gives HTTP 400 with an empty body, where RFC 3161 expects a reply carrying a
    /// rejection status.
    /// </summary>
    public class Servidor
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly TimeStampResponseGenerator _generator;
        private long _serial;

        /// <summary>Certificate the tokens are signed with.</summary>
        public X509Certificate Certificado { get; }

        public string Url { get; }

        /// <param name="emisores">Certification authorities (4096-bit keys) above the time-stamping certificate, which is
        /// self-signed without them; the tokens carry their certificates too, as a public authority's tokens carry its chain.</param>
        public Servidor(int port, int emisores = 0)
        {
            Url = "http://127.0.0.1:" + port + "/";
            var keys = new RsaKeyPairGenerator();
            keys.Init(new KeyGenerationParameters(new SecureRandom(), 2048));
            AsymmetricCipherKeyPair pair = keys.GenerateKeyPair();
            var name = new X509Name("CN=Autoridad de sellado de tiempo de pruebas");
            var cadena = new List<X509Certificate>();
            X509Name emisor = name;
            AsymmetricKeyParameter claveEmisor = pair.Private;
            if (emisores > 0)
            {
                keys.Init(new KeyGenerationParameters(new SecureRandom(), 4096));
                AsymmetricCipherKeyPair ca = keys.GenerateKeyPair();
                for (int i = 1; i <= emisores; i++)
                {
                    var sujeto = new X509Name("CN=Autoridad de certificacion de pruebas " + i);
                    var gen = new X509V3CertificateGenerator();
                    gen.SetSerialNumber(BigInteger.ValueOf(i + 1));
                    gen.SetIssuerDN(i == 1 ? sujeto : emisor);
                    gen.SetSubjectDN(sujeto);
                    gen.SetNotBefore(DateTime.UtcNow.AddDays(-1));
                    gen.SetNotAfter(DateTime.UtcNow.AddYears(5));
                    gen.SetPublicKey(ca.Public);
                    gen.AddExtension(X509Extensions.BasicConstraints, true, new BasicConstraints(true));
                    cadena.Add(gen.Generate(new Asn1SignatureFactory("SHA256WithRSA", ca.Private)));
                    emisor = sujeto;
                }
                claveEmisor = ca.Private;
            }
            var cert = new X509V3CertificateGenerator();
            cert.SetSerialNumber(BigInteger.One);
            cert.SetIssuerDN(emisor);
            cert.SetSubjectDN(name);
            cert.SetNotBefore(DateTime.UtcNow.AddDays(-1));
            cert.SetNotAfter(DateTime.UtcNow.AddYears(5));
            cert.SetPublicKey(pair.Public);
            cert.AddExtension(X509Extensions.ExtendedKeyUsage, true, new ExtendedKeyUsage(KeyPurposeID.id_kp_timeStamping));
            Certificado = cert.Generate(new Asn1SignatureFactory("SHA256WithRSA", claveEmisor));
            cadena.Insert(0, Certificado);
            var token = new TimeStampTokenGenerator(pair.Private, Certificado, TspAlgorithms.Sha256, "1.2.3.4.1");
            token.SetCertificates(CollectionUtilities.CreateStore(cadena));
            _generator = new TimeStampResponseGenerator(token, TspAlgorithms.Allowed);
            _listener.Prefixes.Add(Url);
        }

        public void Iniciar()
        {
            _listener.Start();
            new Thread(Atender) { IsBackground = true }.Start();
        }

        public void Detener() => _listener.Close();

        private void Atender()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); }
                catch (HttpListenerException) { return; }
                catch (ObjectDisposedException) { return; }
                try
                {
                    var body = new MemoryStream();
                    context.Request.InputStream.CopyTo(body);
                    var request = new TimeStampRequest(body.ToArray());
                    TimeStampResponse response = _generator.Generate(request, BigInteger.ValueOf(Interlocked.Increment(ref _serial)), DateTime.UtcNow);
                    byte[] answer = response.GetEncoded();
                    context.Response.ContentType = "application/timestamp-reply";
                    context.Response.OutputStream.Write(answer, 0, answer.Length);
                }
                catch (Exception)
                {
                    context.Response.StatusCode = 400;
                }
                context.Response.Close();
            }
        }

        /// <summary>Runs the authority on the port given (default 8790) until the process is stopped.</summary>
        public static void Main(string[] args)
        {
            var servidor = new Servidor(args.Length > 0 ? int.Parse(args[0]) : 8790);
            servidor.Iniciar();
            Console.WriteLine("TSA en " + servidor.Url);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
