using System;
using System.IO;

namespace PrileZo
{
    public partial class SecureDoc
    {
        #region "Public Vars"

        private byte[] Key;
        private byte[] IV;
        private string SecureToken;

        #endregion

        #region "Public Funcs"

        public SecureDoc()
        {
            Key = new byte[32];
            IV = new byte[16];
            SecureToken = "GalreTec.ST.docs.example";
        }
        /// <summary>
        /// Securiza un PDF aplicandole un identificador que permite comprobar que no ha sido manipulado desde que se emitió
        /// </summary>
        /// <param name="PdfPath">Ruta al archivo PDF que se quiere securizar</param>
        /// <returns>Bytes del documento securizado</returns>
        public byte[] SecurePDF(string PdfPath, string pass = "")
        {
            return SecurePDF(File.ReadAllBytes(PdfPath), pass);
        }

        /// <summary>
        /// Securiza un PDF aplicandole un identificador que permite comprobar que no ha sido manipulado desde que se emitió
        /// </summary>
        /// <param name="Pdf">Bytes del archivo PDF que se quiere securizar</param>
        /// <returns>Bytes del documento securizado</returns>
        public byte[] SecurePDF(byte[] Pdf, string pass = "")
        {
            byte[] Buf;
            using (MemoryStream tempPdf = new MemoryStream(Pdf))
            using (MemoryStream mem = new MemoryStream())
            {
                iTextSharp.text.pdf.PdfReader reader;
                reader = new iTextSharp.text.pdf.PdfReader(tempPdf, System.Text.Encoding.ASCII.GetBytes(pass));

                iTextSharp.text.Document doc = new iTextSharp.text.Document(reader.GetPageSize(1));
                iTextSharp.text.pdf.PdfWriter writer = iTextSharp.text.pdf.PdfWriter.GetInstance(doc, mem);

                doc.Open();
                iTextSharp.text.pdf.PdfContentByte cb = writer.DirectContent;
                for (int I = 1, loopTo = reader.NumberOfPages; I <= loopTo; I++)
                {
                    iTextSharp.text.pdf.PdfImportedPage page = writer.GetImportedPage(reader, I);
                    doc.SetPageSize(new iTextSharp.text.Rectangle(page.Width, page.Height));
                    doc.NewPage();
                    cb.AddTemplate(page, 0, 0);
                }
                string PdfHash = GartaRia.CalcularValoresHash.HashByteArray_Str(Pdf, GartaRia.CalcularValoresHash.Algorithm.SHA256);
                string SecondStamp = DateTime.Now.ToString("fffffff");
                writer.Info.Put(new iTextSharp.text.pdf.PdfName("SecureToken"), new iTextSharp.text.pdf.PdfString(FenbeNia.M_Encriptar.Encriptar(SecondStamp + PdfHash + SecureToken, Key, IV)));
                doc.Close();

                Buf = mem.ToArray();
            }
            return Buf;
        }

        /// <summary>
        /// Comprueba si un documento PDF tiene aplicado el SecureToken
        /// </summary>
        /// <param name="Pdf">Ruta al PDF a comprobar</param>
        /// <returns>True si tiene el SecureToken</returns>
        public bool IsSetSecureToken(string Pdf, string pass = "")
        {
            return IsSetSecureToken(File.ReadAllBytes(Pdf), pass);
        }

        #endregion
    }
}
