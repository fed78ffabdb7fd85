/*
 * Holds one analysis result for an invoice-like document. It keeps the raw response text, a status
 * and timestamps, and reuses the paragraph, table and page types from the other models. It adds
 * vendor, customer and address fields, dates, amounts, line items and key/value pairs. Two methods
 * write the whole object to a file. SerializeToJson writes the System.Text.Json output as is,
 * while SerializeToXml converts that same JSON to XML first. Both capture the current state of
 * every property, so fill the model before calling either.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Text.Json;
using System.Text.Json.Serialization;
using System.Web.Script.Services;
using System.Xml.Linq;

public class ObmezaFormRecognizerModel
{
    public string Response { get; set; }
    public List<FormRecognizerJsonParrafos.Paraghraf> FormRecognizerJsonParrafos { get; set; }
    public List<FormRecognizerJsonTables.Table> FormRecognizerJsonTables { get; set; }
    public List<FormRecognizerJsonPaginas.Pagina> FormRecognizerJsonPaginas { get; set; }
    public string Status { get; set; }
    public DateTime CreatedDateTime { get; set; }
    public DateTime LastUpdatedDateTime { get; set; }

    public string VendorName { get; set; }
    public string VendorTaxId { get; set; }
    public string VendorId { get; set; }
    public string VendorAddress { get; set; }
    public string VendorAddressRecipient { get; set; }
    public string CustomerId { get; set; }
    public string CustomerName { get; set; }
    public string CustomerTaxId { get; set; }
    public string CustomerAddress { get; set; }
    public string CustomerAddressRecipient { get; set; }
    public string BillingAddress { get; set; }
    public string BillingAddressRecipient { get; set; }
    public string ShippingAddress { get; set; }
    public string ShippingAddressRecipient { get; set; }
    public string ServiceAddress { get; set; }
    public string ServiceAddressRecipient { get; set; }
    public string RemittanceAddress { get; set; }
    public string RemittanceAddressRecipient { get; set; }
    public string InvoiceId { get; set; }
    /// <summary>
    /// DateTime is not nullable, so an unset date stays DateTime.MinValue and is serialized as that
    /// value rather than left out.
    /// </summary>
    public DateTime InvoiceDate { get; set; }
    public string PurchaseOrder { get; set; }
    public DateTime DueDate { get; set; }
    public string PaymentTerm { get; set; }
    public DateTime ServiceStartDate { get; set; }
    public DateTime ServiceEndDate { get; set; }
    /// <summary>
    /// Unset amounts stay 0, which cannot be told apart from a real zero amount.
    /// </summary>
    public double SubTotal { get; set; }

    public double TotalTax { get; set; }


    public double InvoiceTotal { get; set; }


    public double PreviousUnpaidBalance { get; set; }

    public List<LineItem> Lines { get; set; }

    public class LineItem
    {
        public string Descripcion { get; set; }
        public double Cantidad { get; set; }
        public string Unidades { get; set; }

        public double ImporteUnitario  { get; set; }
        public double ImporteIva { get; set; }
        public double Total { get; set; }
        public string Codigo { get; set; }
        public DateTime Fecha { get; set; }


    }
    /// <summary>
    /// Serializes with System.Text.Json first, then has Newtonsoft convert that JSON to XML under a
    /// single root element named "ObmezaFormRecognizer".
    /// </summary>
    [ScriptMethod(ResponseFormat = ResponseFormat.Xml)]
    public void SerializeToXml(string filepath)
    {
        string json = System.Text.Json.JsonSerializer.Serialize<ObmezaFormRecognizerModel>(this);

        // Each property name becomes an element name under the root. A list becomes repeated
        // elements named after its property.
        XNode doc = JsonConvert.DeserializeXNode(json, "ObmezaFormRecognizer");

        // WriteAllText creates the file or overwrites an existing one.
        System.IO.File.WriteAllText(filepath, doc.ToString());
    }
    public void SerializeToJson(string filepath)
    {
        // No serializer options are passed, so the output is compact single-line JSON.
        string json = System.Text.Json.JsonSerializer.Serialize<ObmezaFormRecognizerModel>(this);

        System.IO.File.WriteAllText(filepath, json);

    }

    /// <summary>
    /// Starts as an empty list, so a new instance serializes [] here. The other lists stay null
    /// until assigned.
    /// </summary>
    public List<KeyValuesPair> KeyValuePairs { get; set; } = new List<KeyValuesPair>();
    public class KeyValuesPair
    {
        public string Key { get; set; }
        public string Value { get; set; }
    }
}
