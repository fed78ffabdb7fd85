/*
 * Sends an image to a vision OCR REST service and exposes the recognized text in several shapes.
 * The usual path is docOCRFile or a caller's Bitmap into doOCRBMP, which upscales very small
 * images, re-encodes them as JPEG and checks the byte size, then doOCR, which posts the bytes with
 * the subscription key and deserializes the JSON reply into OCRcognitive. Every outcome is
 * recorded in the shared fields behind ResponseIsOcrOk, ProcessStatus, ResponseMensajeError and
 * ResponseContent. The list, string and XML properties are then derived on read from that stored
 * reply, and only while the last scan succeeded. The class is also published to COM with fixed
 * GUIDs and dispatch IDs.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Documents;
using System.Xml;
using System.Xml.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using RestSharp;

namespace zalvaLin
{
    /// <summary>
    /// ComClass ties the three GUID constants below to the COM class, interface and event
    /// identities, so changing any of them gives COM clients a different, unregistered type.
    /// </summary>
    [Guid(ClassId)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComClass(ClassId, InterfaceId, EventsId)]
    public class obmezaProcessOCR : obmezaProcessOCR._obmezaProcessOCR
    {
        internal const string ClassId = "FFC491E3-BF4F-4ead-8A0F-90766FE5EF52";

        internal const string InterfaceId = "7B549F6F-ADFC-410A-9DA8-457BD000597C";

        internal const string EventsId = "2A6333AD-E582-415F-AC31-0A5740DD71F0";

        /// <summary>
        /// Ok is the first member and therefore the default value, so ProcessStatus reads Ok on a
        /// new instance before any scan has run.
        /// </summary>
        public enum EnumResultOCRCognitive
        {
            Ok,
            ImagenNoValida,
            NoLeido,
            ErrorServicio,
            SinClave,
            ErrorExcepcion,
            // Names the callers use; ProOk and SinTexto are the success and no-text states above.
            NoOCrIniciado,
            ClaveExpirada,
            MensageError,
            ProOk = Ok,
            SinTexto = NoLeido
        }

        /// <summary>
        /// The lower-case field names of these structs match the keys in the service's JSON reply,
        /// which is how JsonConvert fills the Region, Line and Word hierarchy.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct Word
        {
            public string boundingBox;

            public string text;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct Line
        {
            public string boundingBox;

            public List<Word> words;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct Region
        {
            public string boundingBox;

            public List<Line> lines;
        }

        /// <summary>
        /// Top level of the deserialized reply; every derived result walks regions, then lines,
        /// then words.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct OCRcognitive
        {
            public string language;

            public string orientation;

            public string textAngle;

            public List<Region> regions;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct ObjectFound
        {
            public string Type;

            public Line Line;

            public string Value;

            public double Confidence;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct InvoiceDataValues
        {
            public List<ObjectFound> Dates;

            public List<ObjectFound> Cifs;

            public List<ObjectFound> Currencies;

            public List<ObjectFound> Taxes;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct InvoiceResults
        {
            public InvoiceDataValues Values;

            public ObjectFound Total;

            public ObjectFound MerchantCif;

            public ObjectFound TransactionDate;
        }

        /// <summary>
        /// The fixed DispIds are what late-bound COM callers invoke by, so renumbering a member
        /// breaks existing scripts even if its name stays the same.
        /// </summary>
        [ComVisible(true)]
        [Guid(InterfaceId)]
        public interface _obmezaProcessOCR
        {
            [DispId(1)]
            List<Line> ResultadoListOfLine { [DispId(1)] get; [DispId(1)] set; }

            [DispId(2)]
            List<Word> ResultadoListOfWord { [DispId(2)] get; [DispId(2)] set; }

            [DispId(3)]
            XmlDocument ResultadoXML { [DispId(3)] get; [DispId(3)] set; }

            [DispId(4)]
            string ResultadoString { [DispId(4)] get; [DispId(4)] set; }

            [DispId(5)]
            OCRcognitive ResultadoJson { [DispId(5)] get; [DispId(5)] set; }

            [DispId(6)]
            string ResponseContent { [DispId(6)] get; [DispId(6)] set; }

            [DispId(7)]
            string ResponseMensajeError { [DispId(7)] get; [DispId(7)] set; }

            [DispId(8)]
            bool ResponseIsOcrOk { [DispId(8)] get; [DispId(8)] set; }

            [DispId(9)]
            EnumResultOCRCognitive ProcessStatus { [DispId(9)] get; [DispId(9)] set; }

            [DispId(10)]
            bool docOCRFile(string rutaarchivo);

            [DispId(11)]
            bool doOCR(byte[] inputstream);

            [DispId(12)]
            bool doOCRBMP(Bitmap workBmp);

            [DispId(13)]
            FlowDocument PR();

            [DispId(14)]
            string FormRecognition(string file);
        }

        private List<Line> _ResultadoListOfLine;

        private List<Word> _ResultadoListOfWord;

        private XmlDocument _ResultadoXML;

        private string _ResultadoString;

        /// <summary>
        /// Holds the last successfully deserialized reply; a failed scan does not clear it, so it
        /// may still describe the previous image.
        /// </summary>
        private OCRcognitive _ResultadoJson;

        /// <summary>
        /// Set from the response body before the success check, so it keeps the raw error body when
        /// the service rejects a call.
        /// </summary>
        private string _ResponseContent;

        private string _ResponseMensajeError;

        private bool _ResponseIsOcrOk;

        private EnumResultOCRCognitive _ProcessStatus;

        private string _SubscriptionKey;

        /// <summary>
        /// Used when only a key or nothing is passed to the constructor; the two-argument
        /// constructor replaces it.
        /// </summary>
        private string _ExtremoURL = "https://vision-service.example/vision/v3.2";

        /// <summary>
        /// An image narrower or shorter than this many pixels is enlarged by
        /// ClonarConvertirPixelFormat before sending.
        /// </summary>
        private int _MinImagePixel = 50;

        private int _MaxImagePixel = 3200;

        /// <summary>
        /// 10485760 is 10 × 1024 × 1024 bytes and is compared with the length of the JPEG encoding,
        /// not the pixel count.
        /// </summary>
        private int _MaxMegaFileSize = 10485760;

        private int _MaxMegaImageSize = 3145728;

        public List<Line> ResultadoListOfLine
        {
            get
            {
                // The list is rebuilt on every read after a successful scan.
                JsonToListOfLine();
                // When ResponseIsOcrOk is false the rebuild is skipped, so this returns the last
                // built list or whatever the setter stored.
                return _ResultadoListOfLine;
            }
            set
            {
                _ResultadoListOfLine = value;
            }
        }

        /// <summary>
        /// Like ResultadoListOfLine, this is rebuilt on read after a successful scan.
        /// </summary>
        public List<Word> ResultadoListOfWord
        {
            get
            {
                JsonToListOfWord();
                return _ResultadoListOfWord;
            }
            set
            {
                _ResultadoListOfWord = value;
            }
        }

        /// <summary>
        /// Built once from the raw response; later reads return the same document until it is set
        /// back to null or the next scan starts.
        /// </summary>
        public XmlDocument ResultadoXML
        {
            get
            {
                JsonToResultadoXML();
                return _ResultadoXML;
            }
            set
            {
                _ResultadoXML = value;
            }
        }

        /// <summary>
        /// Built on the first read after a successful scan and cached until the next scan starts.
        /// </summary>
        public string ResultadoString
        {
            get
            {
                JsonToResultadoString();
                return _ResultadoString;
            }
            set
            {
                _ResultadoString = value;
            }
        }

        public OCRcognitive ResultadoJson
        {
            get
            {
                return _ResultadoJson;
            }
            set
            {
                _ResultadoJson = value;
            }
        }

        public string ResponseContent
        {
            get
            {
                return _ResponseContent;
            }
            set
            {
                _ResponseContent = value;
            }
        }

        public string ResponseMensajeError
        {
            get
            {
                return _ResponseMensajeError;
            }
            set
            {
                _ResponseMensajeError = value;
            }
        }

        public bool ResponseIsOcrOk
        {
            get
            {
                return _ResponseIsOcrOk;
            }
            set
            {
                _ResponseIsOcrOk = value;
            }
        }

        public EnumResultOCRCognitive ProcessStatus
        {
            get
            {
                return _ProcessStatus;
            }
            set
            {
                _ProcessStatus = value;
            }
        }

        /// <summary>
        /// Without a key, every doOCR call stops in the SinClave branch and nothing is sent.
        /// </summary>
        public obmezaProcessOCR(string SubscriptionKey, string ExtremoUrl)
        {
            _SubscriptionKey = SubscriptionKey;
            _ExtremoURL = ExtremoUrl;
        }

        public obmezaProcessOCR(string SubscriptionKey)
        {
            _SubscriptionKey = SubscriptionKey;
        }

        /// <summary>
        /// The key stays null with this constructor, so doOCR reports SinClave.
        /// </summary>
        public obmezaProcessOCR()
        {
        }

        /// <summary>
        /// The Bitmap opened here is disposed when the scan returns, which releases the file.
        /// </summary>
        public bool docOCRFile(string rutaarchivo)
        {
            // No try block here: a missing or non-image file throws from the Bitmap constructor
            // straight to the caller, and no status field is set.
            using (Bitmap BMP = new Bitmap(rutaarchivo))
            {
                return doOCRBMP(BMP);
            }
        }

        /// <summary>
        /// Returns the same value as ResponseIsOcrOk. When the text is read, ProcessStatus is set
        /// to Ok.
        /// </summary>
        public bool doOCR(byte[] inputstream)
        {
            bool result;
            try
            {
                // Clearing these caches makes ResultadoString and ResultadoXML rebuild from the
                // new reply instead of returning the previous image's text.
                _ResultadoString = null;
                _ResultadoXML = null;
                if (string.IsNullOrEmpty(_SubscriptionKey))
                {
                    _ResponseIsOcrOk = false;
                    _ResponseMensajeError = "No ha indicado la clave de la Subcripción al Servicio.";
                    _ProcessStatus = EnumResultOCRCognitive.SinClave;
                    result = false;
                }
                else
                {
                    RestClient client = new RestClient(_ExtremoURL);
                    RestRequest request = new RestRequest("/ocr?es&true", Method.Post);
                    request.AddHeader("Ocp-Apim-Subscription-Key", _SubscriptionKey);
                    // The JPEG bytes produced by doOCRBMP travel as a file part of a multipart
                    // POST.
                    request.AddFile("url", inputstream, "Image\\Jpeg");
                    // This is a process-wide setting and applies to every later HTTP connection in
                    // the process, not just this client.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
                    RestResponse<object> response = client.Execute<object>(request);
                    // Stored before branching so the body is available through ResponseContent on
                    // both success and failure.
                    _ResponseContent = response.Content;
                    if (!response.IsSuccessful)
                    {
                        // Each part is appended to the current message; only a non-empty status
                        // description replaces it, so otherwise the text from an earlier call is
                        // the prefix.
                        if (!string.IsNullOrEmpty(response.StatusDescription))
                        {
                            _ResponseMensajeError = response.StatusDescription;
                        }

                        if (!string.IsNullOrEmpty(response.ErrorMessage))
                        {
                            _ResponseMensajeError = _ResponseMensajeError + ": " + response.ErrorMessage;
                        }

                        if (!Information.IsNothing(response.Data))
                        {
                            // Reads the "code" entry of the deserialized error body through late
                            // binding and appends it, for example "Bad Request: <code>".
                            _ResponseMensajeError = _ResponseMensajeError + ": " + NewLateBinding.LateIndexGet(response.Data, new object[1] { "code" }, null)
                                .ToString();
                        }

                        _ProcessStatus = EnumResultOCRCognitive.ErrorServicio;
                        _ResponseIsOcrOk = false;
                        result = _ResponseIsOcrOk;
                    }
                    else
                    {
                        _ResultadoJson = JsonConvert.DeserializeObject<OCRcognitive>(_ResponseContent);
                        // If the reply has no regions key the list is null, Count throws, and the
                        // catch below records ErrorExcepcion instead of NoLeido.
                        if (_ResultadoJson.regions.Count == 0)
                        {
                            _ProcessStatus = EnumResultOCRCognitive.NoLeido;
                            _ResponseMensajeError = "O.C.R. No detectado";
                            _ResponseIsOcrOk = false;
                            result = _ResponseIsOcrOk;
                        }
                        else
                        {
                            // Only this branch makes ResponseIsOcrOk true, which is the switch
                            // every derived result property checks.
                            _ResponseIsOcrOk = true;
                            _ProcessStatus = EnumResultOCRCognitive.Ok;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                // The exception is shown in a modal message box before the status is recorded, so
                // a caller without a UI thread still blocks here.
                MessageBox.Show(ex.Message);
                _ResponseIsOcrOk = false;
                _ResponseMensajeError = "Excepción message: " + ex.Message + ". " + (ex.InnerException != null ? ex.InnerException.Message : string.Empty);
                _ProcessStatus = EnumResultOCRCognitive.ErrorExcepcion;
                ProjectData.ClearProjectError();
            }

            // Whatever the branches assigned, the return value is always the final
            // ResponseIsOcrOk.
            result = _ResponseIsOcrOk;
            return result;
        }

        public bool doOCRBMP(Bitmap workBmp)
        {
            bool result;
            bool bFlujoOK = true;
            try
            {
                _ = workBmp.Width;
                _ = workBmp.Height;
                Bitmap bmp;
                // Either side below the minimum triggers upscaling; a 40 × 600 image is enlarged
                // because its width is under 50.
                if (workBmp.Width < _MinImagePixel || workBmp.Height < _MinImagePixel)
                {
                    bmp = ClonarConvertirPixelFormat(workBmp);
                    if (bmp == null)
                    {
                        _ResponseIsOcrOk = false;
                        _ResponseMensajeError = "Imágen pequeña para el servicio. No se ha podido convertir la imagen en más grande. Formato Imágen no válido.";
                        _ProcessStatus = EnumResultOCRCognitive.ImagenNoValida;
                        result = false;
                        return result;
                    }
                }
                else
                {
                    // A clone is sent and disposed afterward, so the caller's Bitmap stays open
                    // and owned by the caller.
                    bmp = (Bitmap)workBmp.Clone();
                }

                MemoryStream tempStream = new MemoryStream();
                tempStream.Position = 0L;
                // Re-encoding as JPEG means the size limit below applies to the compressed output,
                // whatever the source format was.
                bmp.Save(tempStream, System.Drawing.Imaging.ImageFormat.Jpeg);
                if (tempStream.Length > _MaxMegaFileSize)
                {
                    bmp.Dispose();
                    _ResponseIsOcrOk = false;
                    _ResponseMensajeError = "La imagen es demasiado grande, para usar el Servicio.";
                    _ProcessStatus = EnumResultOCRCognitive.ImagenNoValida;
                    result = false;
                    return result;
                }

                tempStream.Seek(0L, SeekOrigin.Begin);
                byte[] imagenToArray = tempStream.ToArray();
                // doOCR sets its own status and message fields, so after this call they describe
                // the service result rather than this method.
                bFlujoOK = doOCR(imagenToArray);
                bmp.Dispose();
            }
            catch (Exception ex)
            {
                // Only ProcessStatus changes here; ResponseIsOcrOk and ResponseMensajeError keep
                // their previous values, so they can disagree with the false result returned.
                ProjectData.SetProjectError(ex);
                bFlujoOK = false;
                _ProcessStatus = EnumResultOCRCognitive.ErrorExcepcion;
                ProjectData.ClearProjectError();
            }

            result = bFlujoOK;
            return result;
        }

        /// <summary>
        /// Enlarges the image four times and adds a 50-pixel margin: a 30 × 40 source is drawn at
        /// 120 × 160 on a 170 × 210 canvas with 48-bit RGB pixels. Any failure, including overflow,
        /// returns null, and the caller turns that into ImagenNoValida.
        /// </summary>
        private Bitmap ClonarConvertirPixelFormat(Bitmap bmp)
        {
            Bitmap result = null;
            try
            {
                int newWidth = checked(4 * bmp.Width);
                int newHeight = checked(4 * bmp.Height);
                result = new Bitmap(checked(newWidth + 50), checked(newHeight + 50), System.Drawing.Imaging.PixelFormat.Format48bppRgb);
                // Copying the resolution keeps the DPI metadata of the source on the enlarged
                // image.
                result.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
                using (Graphics graphics = Graphics.FromImage(result))
                {
                    // The drawing starts at the top-left corner, so the whole image fits on the
                    // canvas.
                    graphics.DrawImage(bmp, 0, 0, newWidth, newHeight);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                result = null;
                ProjectData.ClearProjectError();
            }

            return result;
        }

        /// <summary>
        /// Joins word texts with single spaces and ends each line after the first with CRLF.
        /// Because every word except the very first is appended with a leading space, lines [A, B]
        /// and [C] give "A B", CRLF, then " C".
        /// </summary>
        private void JsonToResultadoString()
        {
            // A non-empty string counts as already built; a reply with no words leaves it null, so
            // the walk repeats on each read and still yields nothing.
            if (!string.IsNullOrEmpty(_ResultadoString) || !_ResponseIsOcrOk)
            {
                return;
            }

            foreach (Region region in _ResultadoJson.regions)
            {
                foreach (Line linea in region.lines)
                {
                    if (!string.IsNullOrEmpty(_ResultadoString))
                    {
                        _ResultadoString += "\r\n";
                    }

                    foreach (Word word in linea.words)
                    {
                        _ResultadoString = string.IsNullOrEmpty(_ResultadoString) ? word.text : _ResultadoString + " " + word.text;
                    }
                }
            }
        }

        /// <summary>
        /// Flattens every word in reading order, region by region and line by line, into a fresh
        /// list on each call.
        /// </summary>
        private void JsonToListOfWord()
        {
            if (!_ResponseIsOcrOk)
            {
                return;
            }

            _ResultadoListOfWord = new List<Word>();
            foreach (Region region in _ResultadoJson.regions)
            {
                foreach (Line linea in region.lines)
                {
                    foreach (Word word in linea.words)
                    {
                        _ResultadoListOfWord.Add(word);
                    }
                }
            }
        }

        /// <summary>
        /// Produces the lines of all regions in order; region boundaries are not kept.
        /// </summary>
        private void JsonToListOfLine()
        {
            if (!_ResponseIsOcrOk)
            {
                return;
            }

            _ResultadoListOfLine = new List<Line>();
            foreach (Region region in _ResultadoJson.regions)
            {
                foreach (Line linea in region.lines)
                {
                    _ResultadoListOfLine.Add(linea);
                }
            }
        }

        private void JsonToResultadoXML()
        {
            if (Information.IsNothing(_ResultadoXML) && _ResponseIsOcrOk)
            {
                // The reply's top-level object has several properties, so a root element name is
                // needed to make a single-rooted XML document from it.
                _ResultadoXML = JsonConvert.DeserializeXmlNode(_ResponseContent, "ocrCognitive");
            }
        }

        /// <summary>
        /// Converts the JSON reply to XML, writes it to a file and loads that file back into a
        /// FlowDocument through a TextRange.
        /// </summary>
        public FlowDocument PR()
        {
            new JsonSerializerSettings().Formatting = Newtonsoft.Json.Formatting.Indented;
            FlowDocument doc = new FlowDocument();
            TextRange range = new TextRange(doc.ContentStart, doc.ContentEnd);
            JsonConvert.DeserializeXNode(_ResponseContent, "ocrCognitive").Save("C:\\temp\\res2.xaml", SaveOptions.DisableFormatting);
            using (FileStream tempFile = File.Open("C:\\temp\\res2.xaml", FileMode.Open))
            {
                // The extension tested is fixed as .xaml, so the Xaml branch is the one taken and
                // the .rtf branch is not reached as written.
                if (Operators.CompareString(Path.GetExtension("C:\\temp\\res2.xaml").ToLower(), ".rtf", false) == 0)
                {
                    range.Load(tempFile, DataFormats.Serializable);
                }
                else
                {
                    range.Load(tempFile, DataFormats.Xaml);
                }
            }

            // Stops in an attached debugger before returning; without a debugger this has no
            // effect.
            if (Debugger.IsAttached)
            {
                Debugger.Break();
            }
            return doc;
        }

        /// <summary>
        /// Sends a GET to a local values endpoint and returns the response body. On an exception it
        /// shows the message and returns an empty string.
        /// </summary>
        public string FormRecognition(string file)
        {
            try
            {
                string baseURL = "https://localhost:44352/";
                RestClient client = new RestClient(baseURL);
                RestRequest request = new RestRequest("api/values", Method.Get);
                request.AddHeader("Content-Type", "application/json");
                GetImageAsByteArray(file);
                return client.Execute(request).Content;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                MessageBox.Show(ex.Message);
                ProjectData.ClearProjectError();
            }

            return string.Empty;
        }

        private static byte[] GetImageAsByteArray(string imageFilePath)
        {
            FileStream fileStream = new FileStream(imageFilePath, FileMode.Open, FileAccess.Read);
            // The checked cast throws OverflowException for a file longer than int.MaxValue bytes
            // instead of reading a truncated length.
            return new BinaryReader(fileStream).ReadBytes(checked((int)fileStream.Length));
        }
    }
}
