/*
 * Data-only container for document paragraphs: each paragraph has its text, a role, the page
 * regions it covers and its character spans.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Text.Json.Serialization;

public class FormRecognizerJsonParrafos
{
    
    public List<Paraghraf> Paraghrafs { get; set; }

    public BoundingPolygon BoundingPolygon { get; set; }
    public BoundingRegion BoundingRegion { get; set; }

    public class Paraghraf
    {
        /// <summary>
        /// Role is an untyped object, so any value fits and it must be checked before use.
        /// </summary>
        public Object Role { get; set; }

        public string Content { get; set; }

        
        public List<BoundingRegion> BoundingRegions { get; set; }

        
        public List<Span> Spans { get; set; }
    }
}
