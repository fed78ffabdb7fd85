using System.Collections.Generic;
using System.Text.Json.Serialization;

/// <summary>
/// Document returns from the DocDigitizer API method
/// </summary>
public class DocDigitizerListDocuments
{
    /// <summary>
    /// Message return from the file upload
    /// </summary>
    [JsonPropertyName("detail")]
    public string Detail {get;set;} = null;


    /// <summary>
    /// Status code as reported in the response body.
    /// </summary>
    [JsonPropertyName("status")]
    public int Status { get; set; }

    /// <summary>
    /// Stays null when the response has no "documents" key.
    /// </summary>
    [JsonPropertyName("documents")]
    public List<Document> Documents { get; set; } = null;
}
