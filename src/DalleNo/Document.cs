/*
 * Models one processed document from the service reply, with each property bound to its JSON key.
 * Properties missing from the reply keep their defaults: null, false or DateTime.MinValue. A
 * MinValue date therefore means no date was received. IdTask and IdInvoiceRecognizer have no JSON
 * name, so they are filled only from keys spelled the same way; otherwise code must set them. Line
 * items and order numbers keep every value as a string, and Links holds the URLs the reply gives
 * for the document.
 */
using System;
using System.Text.Json.Serialization;

/// <summary>
/// Documents read from digitized PDFs
/// </summary>
public class Document
{
    /// <summary>
    /// This property has no attribute, so System.Text.Json matches the key "IdTask" by exact name.
    /// </summary>
    public string IdTask { get; set; } = null;

    [JsonPropertyName("annotation_status")]
    public string AnnotationStatus { get; set; } = null;

    /// <summary>
    /// Images and other documents
    /// </summary>
    [JsonPropertyName("assets")]
    public Assets Assets { get; set; } = null;

    [JsonPropertyName("reviewed")]
    public bool Reviewed { get; set; } = false;

    [JsonPropertyName("context")]
    public string Context { get; set; } = null;

    /// <summary>
    /// DateTime.MinValue stays here when the reply has no review date.
    /// </summary>
    [JsonPropertyName("review_date")]
    public DateTime ReviewDate { get; set; } = DateTime.MinValue;
    [JsonPropertyName("links")]
    public Links Links { get; set; } = null;
    /// <summary>
    /// ParseToDigifactinXmlModel copies this value into the XML header.
    /// </summary>
    [JsonPropertyName("created")]
    public DateTime Created { get; set; } = DateTime.MinValue;
    [JsonPropertyName("rejected")]
    public bool Rejected { get; set; } = false;
    [JsonPropertyName("duplicated")]
    public bool Duplicated { get; set; } = false;
    [JsonPropertyName("id")]
    public string Id { get; set; } = null;
    [JsonPropertyName("annotations")]
    public Annotations Annotations { get; set; } = null;
    
    /// <summary>
    /// This is typed object, so any JSON value is read as a JsonElement.
    /// </summary>
    public Object IdInvoiceRecognizer { get; set; }
}

/// <summary>
/// A line item's fields are all read as strings. Missing keys stay null, which the XML mapping
/// turns into "1" or "0".
/// </summary>
public class DocumentFinancialDocumentLineItem
{
    [JsonPropertyName("item_amount")]
    public string ItemAmount { get; set; }

    [JsonPropertyName("item_description")]
    public string ItemDescription { get; set; }

    [JsonPropertyName("item_base_total_amount_base")]
    public string ItemBaseTotalAmountBase { get; set; }

    [JsonPropertyName("item_amount_total")]
    public string ItemAmountTotal { get; set; }

    [JsonPropertyName("item_order_number")]
    public string ItemOrderNumber { get; set; }

    [JsonPropertyName("item_unit")]
    public string ItemUnit { get; set; }

    [JsonPropertyName("item_quantity")]
    public string ItemQuantity { get; set; }

    [JsonPropertyName("item_rate")]
    public string ItemRate { get; set; }

    [JsonPropertyName("item_discount_amount")]
    public string ItemDiscountAmount { get; set; }

    [JsonPropertyName("item_tax")]
    public string ItemTax { get; set; }

    [JsonPropertyName("item_base_amount")]
    public string ItemBaseAmount { get; set; }

    [JsonPropertyName("item_code")]
    public string ItemCode { get; set; }
}

/// <summary>
/// Wraps a single order number string found under "value".
/// </summary>
public class DocumentFinancialDocumentOrderNumber
{
    [JsonPropertyName("value")]
    public string Value { get; set; }
}

/// <summary>
/// Links and URLs to the pdf file
/// </summary>
public class Links
{
    /// <summary>
    /// Each link is kept as a plain string, with no URI parsing.
    /// </summary>
    [JsonPropertyName("self")]
    public string Self { get; set; }

    [JsonPropertyName("collection")]
    public string Collection { get; set; }

    [JsonPropertyName("reviews")]
    public string Reviews { get; set; }

    [JsonPropertyName("annotations")]
    public string Annotations { get; set; }

    [JsonPropertyName("assets")]
    public string Assets { get; set; }

    [JsonPropertyName("document")]
    public string Document { get; set; }

    [JsonPropertyName("result")]
    public string Result { get; set; }
}
