// Stand-in for SignLib (commercial, not to be had): the members 004 GalreTec calls. PDF signing, verification,
// encryption and merging are done with iTextSharp.LGPLv2.Core; the CMS signature with System.Security (SignedCms);
// time-stamp tokens (RFC 3161) are asked for with BouncyCastle.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;
using iTextSharp.text.pdf;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Tsp;

namespace SignLib
{
    public enum HashAlgorithm { SHA1, SHA256, SHA512 }

    public enum SignatureStandard { Cms, Cades }

    /// <summary>XML signer; 004 creates it and signs its XML with System.Security.Cryptography.Xml itself.</summary>
    public class XmlSignature
    {
        public XmlSignature(string serialKey) { }
    }
}

namespace SignLib.Certificates
{
    public static class DigitalCertificate
    {
        public static string SmartCardPin { get; set; }

        /// <summary>Loads a certificate with its private key from a PFX file.</summary>
        public static X509Certificate2 LoadCertificate(string path, string password) =>
            new X509Certificate2(path, password, X509KeyStorageFlags.Exportable);
    }
}

namespace SignLib.Pdf
{
    public enum PadesLtvLevel { None, PadesLTV }
    public enum PdfDocumentRestrictions { None }
    public enum PdfEncryptionAlgorithm { RC4_128bits, AES_128bits }
    public enum PdfEncryptionMethod { Standard }
    public enum SignatureImageType { SignatureImage }
    public enum SignaturePosition { BottomRight }
    public enum CertifyMethod { None, NoChanges, NoChanges_FillingAllowedAndSignaturesPermitted, NoChanges_FillingAllowedAndSignaturesPermitted_AutomaticalyInvalidated }

    public class PdfSignatureInfo
    {
        public bool SignatureIsValid { get; internal set; }
        public X509Certificate2 SignatureCertificate { get; internal set; }
    }

    public class PdfDocumentProperties
    {
        internal PdfReader Reader;
        public string Password { get; set; }
        public List<PdfSignatureInfo> DigitalSignatures { get; } = new List<PdfSignatureInfo>();
        public int NumberOfPages => Reader?.NumberOfPages ?? 0;

        /// <summary>Width and height of a page (1-based) in points.</summary>
        public Point DocumentPageSize(int page)
        {
            var size = Reader.GetPageSize(page);
            return new Point((int)size.Width, (int)size.Height);
        }
    }

    public class PdfEncryption
    {
        public PdfDocumentRestrictions DocumentRestrictions { get; set; }
        public PdfEncryptionAlgorithm EncryptionAlgorithm { get; set; }
        public PdfEncryptionMethod EncryptionMethod { get; set; }
        public string OwnerPassword { get; set; }
        public string UserPassword { get; set; }
    }

    public class TimeStampSettings
    {
        public Uri ServerUrl { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
    }

    public class PdfSignature
    {
        private byte[] _pdf;

        public PdfSignature(string serialKey) { }

        public PdfDocumentProperties DocumentProperties { get; } = new PdfDocumentProperties();
        public X509Certificate2 DigitalSignatureCertificate { get; set; }
        public bool AppendSignature { get; set; }
        public SignatureStandard SignatureStandard { get; set; }
        public PadesLtvLevel PadesLtvLevel { get; set; }
        public HashAlgorithm HashAlgorithm { get; set; } = HashAlgorithm.SHA256;
        public CertifyMethod CertifySignature { get; set; }
        public TimeStampSettings TimeStamping { get; } = new TimeStampSettings();
        public string SignatureText { get; set; }
        public byte[] SignatureImage { get; set; }
        public SignatureImageType SignatureImageType { get; set; }
        public int SignaturePage { get; set; } = 1;
        public SignaturePosition SignaturePosition { get; set; }
        public Rectangle SignatureAdvancedPosition { get; set; }
        public bool VisibleSignature { get; set; }
        public bool SignatureAppearsOnAllPages { get; set; }
        public string SigningReason { get; set; }
        public string SigningLocation { get; set; }
        public string FontFile { get; set; }
        public bool SaveAsPdfA { get; set; }
        public PdfEncryption Encryption { get; } = new PdfEncryption();

        public void LoadPdfDocument(string path) => LoadPdfDocument(File.ReadAllBytes(path));

        public void LoadPdfDocument(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            LoadPdfDocument(ms.ToArray());
        }

        /// <summary>Opens the PDF (with DocumentProperties.Password if set) and checks each signature it holds.</summary>
        public void LoadPdfDocument(byte[] pdf)
        {
            _pdf = pdf;
            var reader = OpenReader();
            DocumentProperties.Reader = reader;
            DocumentProperties.DigitalSignatures.Clear();
            foreach (string name in reader.AcroFields.GetSignatureNames())
            {
                var info = new PdfSignatureInfo();
                try
                {
                    PdfPkcs7 pkcs7 = reader.AcroFields.VerifySignature(name);
                    info.SignatureCertificate = new X509Certificate2(pkcs7.SigningCertificate.GetEncoded());
                    info.SignatureIsValid = reader.AcroFields.SignatureCoversWholeDocument(name) && pkcs7.Verify();
                }
                catch (Exception)
                {
                    info.SignatureIsValid = false;
                }
                DocumentProperties.DigitalSignatures.Add(info);
            }
        }

        private PdfReader OpenReader() =>
            string.IsNullOrEmpty(DocumentProperties.Password) ? new PdfReader(_pdf) : new PdfReader(_pdf, System.Text.Encoding.ASCII.GetBytes(DocumentProperties.Password));

        /// <summary>
        /// Signs the loaded PDF with DigitalSignatureCertificate (adbe.pkcs7.detached, or ETSI.CAdES.detached for CAdES),
        /// with a time-stamp token when TimeStamping.ServerUrl is set, a visible signature when asked, and encryption
        /// when owner and user passwords are given (encryption rewrites the file, so it is not appended).
        /// </summary>
        public byte[] ApplyDigitalSignature(object unused)
        {
            if (DigitalSignatureCertificate == null || !DigitalSignatureCertificate.HasPrivateKey)
                throw new InvalidOperationException("No certificate with a private key to sign with.");
            var reader = OpenReader();
            bool encrypt = !string.IsNullOrEmpty(Encryption.OwnerPassword) && !string.IsNullOrEmpty(Encryption.UserPassword);
            var output = new MemoryStream();
            var stamper = PdfStamper.CreateSignature(reader, output, '\0', null, AppendSignature && !encrypt);
            if (encrypt)
                stamper.SetEncryption(System.Text.Encoding.ASCII.GetBytes(Encryption.UserPassword), System.Text.Encoding.ASCII.GetBytes(Encryption.OwnerPassword),
                    PdfWriter.AllowPrinting, Encryption.EncryptionAlgorithm == PdfEncryptionAlgorithm.AES_128bits ? PdfWriter.ENCRYPTION_AES_128 : PdfWriter.STANDARD_ENCRYPTION_128);
            var chain = new[] { new Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(DigitalSignatureCertificate.RawData) };
            var sap = stamper.SignatureAppearance;
            sap.SetCrypto(null, chain, null, PdfSignatureAppearance.SelfSigned);
            sap.Reason = SigningReason;
            sap.Location = SigningLocation;
            if (CertifySignature != CertifyMethod.None)
                sap.CertificationLevel = (int)CertifySignature;
            if (VisibleSignature)
            {
                var page = Math.Min(Math.Max(SignaturePage, 1), reader.NumberOfPages);
                var size = reader.GetPageSize(page);
                var r = SignatureAdvancedPosition;
                var rect = r.Width > 0 && r.Height > 0
                    ? new iTextSharp.text.Rectangle(r.Left, r.Top, r.Left + r.Width, r.Top + r.Height)
                    : new iTextSharp.text.Rectangle(size.Width - 200, 36, size.Width - 36, 96);
                sap.SetVisibleSignature(rect, page, null);
                if (!string.IsNullOrEmpty(SignatureText)) sap.Layer2Text = SignatureText;
                if (SignatureImage != null) sap.SignatureGraphic = iTextSharp.text.Image.GetInstance(SignatureImage);
            }
            var dic = new iTextSharp.text.pdf.PdfSignature(PdfName.AdobePpklite,
                SignatureStandard == SignatureStandard.Cades ? new PdfName("ETSI.CAdES.detached") : PdfName.AdbePkcs7Detached)
            {
                Date = new PdfDate(sap.SignDate),
                Name = DigitalSignatureCertificate.GetNameInfo(X509NameType.SimpleName, false),
                Reason = sap.Reason,
                Location = sap.Location
            };
            sap.CryptoDictionary = dic;
            const int reserved = 16384;
            var exclusions = new System.util.NullValueDictionary<PdfName, int> { [PdfName.Contents] = reserved * 2 + 2 };
            sap.PreClose(exclusions);
            var ranges = new MemoryStream();
            var range = sap.RangeStream;
            var buffer = new byte[8192];
            for (int n; (n = range.Read(buffer, 0, buffer.Length)) > 0;)
                ranges.Write(buffer, 0, n);
            byte[] cms = SignCms(ranges.ToArray());
            if (cms.Length > reserved)
                throw new InvalidOperationException("The signature does not fit in the space reserved for it.");
            var contents = new byte[reserved];
            Array.Copy(cms, contents, cms.Length);
            var update = new PdfDictionary();
            update.Put(PdfName.Contents, new PdfString(contents).SetHexWriting(true));
            sap.Close(update);
            return output.ToArray();
        }

        private byte[] SignCms(byte[] content)
        {
            var signer = new CmsSigner(DigitalSignatureCertificate)
            {
                IncludeOption = X509IncludeOption.EndCertOnly,
                DigestAlgorithm = new Oid(HashAlgorithm == HashAlgorithm.SHA1 ? "1.3.14.3.2.26" : HashAlgorithm == HashAlgorithm.SHA512 ? "2.16.840.1.101.3.4.2.3" : "2.16.840.1.101.3.4.2.1")
            };
            var signed = new SignedCms(new ContentInfo(content), true);
            signed.ComputeSignature(signer, true);
            byte[] encoded = signed.Encode();
            return TimeStamping.ServerUrl == null ? encoded : AddTimeStamp(encoded);
        }

        /// <summary>Adds the authority's token over the signature value as the signer's unsigned time-stamp attribute.</summary>
        private byte[] AddTimeStamp(byte[] cms)
        {
            var signedData = new CmsSignedData(cms);
            var signers = new List<SignerInformation>();
            foreach (SignerInformation signer in signedData.GetSignerInfos().GetSigners())
            {
                byte[] token = RequestToken(SHA256.Create().ComputeHash(signer.GetSignature()));
                var attribute = new Org.BouncyCastle.Asn1.Cms.Attribute(Org.BouncyCastle.Asn1.Pkcs.PkcsObjectIdentifiers.IdAASignatureTimeStampToken,
                    new DerSet(Asn1Object.FromByteArray(token)));
                signers.Add(SignerInformation.ReplaceUnsignedAttributes(signer, new Org.BouncyCastle.Asn1.Cms.AttributeTable(new Asn1EncodableVector(attribute))));
            }
            return CmsSignedData.ReplaceSigners(signedData, new SignerInformationStore(signers)).GetEncoded();
        }

        private byte[] RequestToken(byte[] hash)
        {
            var generator = new TimeStampRequestGenerator();
            generator.SetCertReq(true);
            var request = generator.Generate(TspAlgorithms.Sha256, hash, BigInteger.ValueOf(DateTime.UtcNow.Ticks));
            var http = (HttpWebRequest)WebRequest.Create(TimeStamping.ServerUrl);
            http.Method = "POST";
            http.ContentType = "application/timestamp-query";
            if (!string.IsNullOrEmpty(TimeStamping.UserName))
                http.Credentials = new NetworkCredential(TimeStamping.UserName, TimeStamping.Password);
            byte[] body = request.GetEncoded();
            using (var stream = http.GetRequestStream()) stream.Write(body, 0, body.Length);
            using (var response = http.GetResponse())
            {
                var tsp = new TimeStampResponse(response.GetResponseStream());
                tsp.Validate(request);
                return tsp.TimeStampToken.GetEncoded();
            }
        }
    }

    public static class PdfMerge
    {
        /// <summary>Joins the PDFs, page by page, in the order given.</summary>
        public static byte[] MergePdfFiles(List<byte[]> files)
        {
            var output = new MemoryStream();
            var document = new iTextSharp.text.Document();
            var copy = new PdfCopy(document, output);
            document.Open();
            foreach (var file in files)
            {
                var reader = new PdfReader(file);
                for (int i = 1; i <= reader.NumberOfPages; i++)
                    copy.AddPage(copy.GetImportedPage(reader, i));
            }
            document.Close();
            return output.ToArray();
        }
    }
}
