/*
 * Geometry and position types shared by the page, paragraph, table and invoice models: a point, a
 * region made of a page number and a list of points, and a text span.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

public class BoundingPolygon
{
    public bool IsEmpty { get; set; }
    public double X { get; set; }
    public double Y { get; set; }
}

public class BoundingRegion
{
    public int PageNumber { get; set; }
    public List<BoundingPolygon> BoundingPolygon { get; set; }
}

public class Span
{
    /// <summary>
    /// Index and Length mark a stretch of text by offset and character count.
    /// </summary>
    public int Index { get; set; }
    public int Length { get; set; }
}
