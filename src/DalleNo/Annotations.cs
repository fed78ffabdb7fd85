using System.Text.Json.Serialization;

/// <summary>
/// Extracted data from PDF
/// </summary>
public class Annotations
{
    /// <summary>
    /// Links returned alongside the annotation data.
    /// </summary>
    [JsonPropertyName("links")]
    public Links Links { get; set; } = null;


    /// <summary>
    /// Data obtained from DocDigitizer
    /// </summary>
    [JsonPropertyName("data")]
    public Data Data { get; set; } = null;
}
