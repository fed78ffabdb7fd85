// Stand-in for GemBox.Pdf (commercial, not to be had): the members 004 GalreTec's PadesSignature calls. A signature
// field marked with Sign is signed (ETSI.CAdES.detached, with the time-stamp authority's token) when the document is
// saved to a stream; the signing itself is the SignLib stand-in's, over iTextSharp.LGPLv2.Core and BouncyCastle.
// Validation info is kept with the document in memory; Save() leaves the stream the document was loaded from as it was.
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using GemBox.Pdf.Forms;
using GemBox.Pdf.Security;

namespace GemBox.Pdf
{
    public static class ComponentInfo
    {
        public static void SetLicense(string key) { }
    }

    public enum SaveOptions { Pdf }

    public class PdfSize
    {
        public double Width { get; internal set; }
        public double Height { get; internal set; }
    }

    public class PdfPage
    {
        internal int Number;
        public PdfSize Size { get; internal set; }
    }

    public class PdfPages : List<PdfPage>
    {
        public PdfPage Item(int index) => this[index];
    }

    public class PdfDocument
    {
        private byte[] _pdf;

        public PdfPages Pages { get; } = new PdfPages();
        public PdfForm Form { get; } = new PdfForm();
        public PdfSecurityStore SecurityStore { get; } = new PdfSecurityStore();

        public static PdfDocument Load(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            var document = new PdfDocument { _pdf = ms.ToArray() };
            var reader = new iTextSharp.text.pdf.PdfReader(document._pdf);
            for (int i = 1; i <= reader.NumberOfPages; i++)
            {
                var size = reader.GetPageSize(i);
                document.Pages.Add(new PdfPage { Number = i, Size = new PdfSize { Width = size.Width, Height = size.Height } });
            }
            return document;
        }

        /// <summary>Writes the document, signing each field marked with Sign.</summary>
        public void Save(Stream stream, SaveOptions options)
        {
            foreach (var field in Form.Fields)
                if (field.Signer != null)
                {
                    _pdf = field.Apply(_pdf);
                    field.Signer = null;
                }
            stream.Write(_pdf, 0, _pdf.Length);
        }

        public void Save() { }

        public void Close() { }
    }

    public class PdfForm
    {
        public PdfFields Fields { get; } = new PdfFields();
    }

    public class PdfFields : List<PdfSignatureField>
    {
        public PdfSignatureField AddSignature()
        {
            var field = new PdfSignatureField { Hidden = true };
            Add(field);
            return field;
        }

        public PdfSignatureField AddSignature(PdfPage page, double x, double y, double width, double height)
        {
            var field = new PdfSignatureField { Page = page.Number, X = x, Y = y, Width = width, Height = height };
            Add(field);
            return field;
        }
    }
}

namespace GemBox.Pdf.Forms
{
    public enum PdfSignatureFormat { PKCS7, CAdES }
    public enum PdfSignatureLevel { None, PAdES_B_B, PAdES_B_T, PAdES_B_LT, PAdES_B_LTA }

    public class PdfSignatureAppearance
    {
        public bool IncludeLabels { get; set; } = true;
        public double Orientation { get; set; }
    }

    public class PdfSignatureField
    {
        internal int Page = 1;
        internal double X, Y, Width, Height;
        internal PdfSigner Signer;

        public PdfSignatureAppearance Appearance { get; } = new PdfSignatureAppearance();
        public bool Hidden { get; set; }

        /// <summary>Marks the field to be signed with the signer when the document is saved.</summary>
        public void Sign(PdfSigner signer) => Signer = signer;

        internal byte[] Apply(byte[] pdf)
        {
            var signature = new SignLib.Pdf.PdfSignature(null)
            {
                DigitalSignatureCertificate = Signer.DigitalId.Certificate,
                SignatureStandard = Signer.SignatureFormat == PdfSignatureFormat.CAdES ? SignLib.SignatureStandard.Cades : SignLib.SignatureStandard.Cms,
                AppendSignature = true,
                VisibleSignature = !Hidden,
                SignaturePage = Page,
                SignatureAdvancedPosition = new System.Drawing.Rectangle((int)X, (int)Y, (int)Width, (int)Height)
            };
            if (Signer.Timestamper != null)
            {
                signature.TimeStamping.ServerUrl = Signer.Timestamper.Address;
                signature.TimeStamping.UserName = Signer.Timestamper.Username;
                signature.TimeStamping.Password = Signer.Timestamper.Password;
            }
            signature.LoadPdfDocument(pdf);
            return signature.ApplyDigitalSignature(null);
        }
    }

    public class PdfSigner
    {
        public PdfSigner(PdfDigitalId digitalId) => DigitalId = digitalId;

        public PdfDigitalId DigitalId { get; }
        public PdfSignatureFormat SignatureFormat { get; set; }
        public PdfSignatureLevel SignatureLevel { get; set; }
        public PdfTimestamper Timestamper { get; set; }
    }

    public class PdfSignatureValidationInfo
    {
        internal X509Certificate2 Certificate;
    }
}

namespace GemBox.Pdf.Security
{
    public class PdfDigitalId
    {
        public PdfDigitalId(X509Certificate2 certificate) => Certificate = certificate;

        public X509Certificate2 Certificate { get; }
    }

    public class PdfTimestamper
    {
        public PdfTimestamper(string address) => Address = new Uri(address);

        public Uri Address { get; }
        public string Username { get; set; }
        public string Password { get; set; }
    }

    public class PdfSecurityStore
    {
        private readonly List<PdfSignatureValidationInfo> _validationInfo = new List<PdfSignatureValidationInfo>();

        public PdfSignatureValidationInfo GetValidationInfo(X509Certificate2 certificate) => new PdfSignatureValidationInfo { Certificate = certificate };

        public void AddValidationInfo(PdfSignatureValidationInfo info) => _validationInfo.Add(info);
    }
}
