/*
 * Maps the extracted fields of a financial document, each property bound to a JSON key such as
 * "document:financial-document:amount_total". Nearly all values stay as strings, so amounts and
 * the due date keep the text exactly as sent and nothing here checks number formats. Keys missing
 * from the reply leave their properties null. ParseToDigifactinXmlModel reads only part of these
 * fields.
 */
using System;
using System.Collections.Generic;
using System.Text.Json.Serialization;

/// <summary>
/// Data obtained from the document.
/// </summary>
public class Data
{
    /// <summary>
    /// Paid, due, total, tax and rounding amounts are kept as text, as sent.
    /// </summary>
    [JsonPropertyName("document:financial-document:amount_paid")]
    public string DocumentFinancialDocumentAmountPaid { get; set; }

    [JsonPropertyName("document:financial-document:document_type")]
    public string DocumentFinancialDocumentDocumentType { get; set; }

    [JsonPropertyName("document:financial-document:amount_total")]
    public string DocumentFinancialDocumentAmountTotal { get; set; }

    /// <summary>
    /// Only the issue date is typed. System.Text.Json fills it from an ISO 8601 string or from
    /// null, and a value it cannot parse makes the whole deserialization throw.
    /// </summary>
    [JsonPropertyName("document:financial-document:issue_date")]
    public DateTime? DocumentFinancialDocumentIssueDate { get; set; }

    [JsonPropertyName("document:financial-document:amount_rounding")]
    public string DocumentFinancialDocumentAmountRounding { get; set; }

    [JsonPropertyName("document:financial-document:recipient_tax_number")]
    public string DocumentFinancialDocumentRecipientTaxNumber { get; set; }

    /// <summary>
    /// Order numbers come as a list of objects, each holding its text under "value".
    /// </summary>
    [JsonPropertyName("document:financial-document:order_number")]
    public List<DocumentFinancialDocumentOrderNumber> DocumentFinancialDocumentOrderNumber { get; set; }

    [JsonPropertyName("document:financial-document:currency")]
    public string DocumentFinancialDocumentCurrency { get; set; }

    [JsonPropertyName("document:financial-document:project_number")]
    public string DocumentFinancialDocumentProjectNumber { get; set; }

    /// <summary>
    /// Unlike the issue date, the due date is kept as plain text.
    /// </summary>
    [JsonPropertyName("document:financial-document:due_date")]
    public string DocumentFinancialDocumentDueDate { get; set; }

    /// <summary>
    /// Each element holds the per-line fields, also as strings.
    /// </summary>
    [JsonPropertyName("document:financial-document:line_items")]
    public List<DocumentFinancialDocumentLineItem> DocumentFinancialDocumentLineItems { get; set; }

    [JsonPropertyName("document:financial-document:amount_due")]
    public string DocumentFinancialDocumentAmountDue { get; set; }

    /// <summary>
    /// The invoice-number field of the XML model is taken from this value.
    /// </summary>
    [JsonPropertyName("document:financial-document:document_identifier")]
    public string DocumentFinancialDocumentDocumentIdentifier { get; set; }

    [JsonPropertyName("document:financial-document:amount_tax_total")]
    public string DocumentFinancialDocumentAmountTaxTotal { get; set; }

    [JsonPropertyName("document:financial-document:supplier_tax_number")]
    public string DocumentFinancialDocumentSupplierTaxNumber { get; set; }

    [JsonPropertyName("document:financial-document:amount_base_total")]
    public string DocumentFinancialDocumentAmountBaseTotal { get; set; }

    [JsonPropertyName("document:financial-document:supplier_name")]
    public string DocumentFinancialDocumentSupplierName { get; set; }

    [JsonPropertyName("document:financial-document:discount_amount")]
    public string DocumentFinancialDocumentDiscountAmount { get; set; }

    /// <summary>
    /// The document class key has no financial-document prefix.
    /// </summary>
    [JsonPropertyName("document:class")]
    public string DocumentClass { get; set; }

    [JsonPropertyName("document:financial-document:recipient_name")]
    public string DocumentFinancialDocumentRecipientName { get; set; }
}
