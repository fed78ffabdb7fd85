using System.Text.Json.Serialization;

/// <summary>
/// Document returns from the DocDigitizer API method
/// </summary>
public class DocDigitizerDocument
{
    /// <summary>
    /// Document 
    /// </summary>
    [JsonPropertyName("document")]
    public Document Document {get;set;} = null;
}
