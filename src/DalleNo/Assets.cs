/*
 * Plain holders for the asset list of a processed document. The property names carry no JSON
 * attributes, so they must match the reply's keys exactly, such as "structure" or "images". Each
 * entry gives a content link, a size in bytes and a content type.
 */
using System.Collections.Generic;

public class Assets
{
    public Links links {get;set;}
    public List<Structure> structure { get; set; }
    public List<DText> text { get; set; }
    public List<Original> originals { get; set; }
    public List<DImage> images { get; set; }
}

public class DImage
{
    public string content_href { get; set; }
    public int size_bytes { get; set; }
    public string content_type { get; set; }
}

/// <summary>
/// Only this descriptor also carries a name.
/// </summary>
public class Original
{
    public string content_href { get; set; }
    public string name { get; set; }
    public int size_bytes { get; set; }
    public string content_type { get; set; }
}

public class Structure
{
    public string content_href { get; set; }
    public int size_bytes { get; set; }
    public string content_type { get; set; }
}

public class DText
{
    public string content_href { get; set; }
    public int size_bytes { get; set; }
    public string content_type { get; set; }
}
