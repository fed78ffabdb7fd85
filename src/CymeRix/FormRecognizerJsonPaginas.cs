/*
 * Plain data classes for the pages of a recognized document. Each page holds its size, rotation,
 * unit and number, plus lists of recognized lines and words. Each line or word carries bounding
 * points, a confidence, its text and where that text sits. No methods are declared, so nothing
 * here fills or checks these values.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Text.Json.Serialization;

public class FormRecognizerJsonPaginas
{
    public List<Pagina> Paginas { get; set; }
    public class Pagina
    {
        public double Angle { get; set; }
        public double Height { get; set; }
        public List<Line> Lines { get; set; }
        public int PageNumber { get; set; }
        /// <summary>
        /// Typed as object, so any JSON shape is accepted here and it must be cast or inspected
        /// before use.
        /// </summary>
        public object SelectionMarks { get; set; }
        public List<Span> Spans { get; set; }
        public string Unit { get; set; }
        public double Width { get; set; }
        public List<Word> Words { get; set; }

        public class Line
        {
        
            public List<BoundingPolygon> BoundingPolygon { get; set; }
          
            public double Confidence { get; set; }
           
            public string Content { get; set; }
           
            /// <summary>
            /// A line points to a single span, while a word keeps a list of spans.
            /// </summary>
            public Span Span { get; set; }
        }

        
        public class Word
        {
        
            public List<BoundingPolygon> BoundingPolygon { get; set; }
            
            public double Confidence { get; set; }
           
            public string Content { get; set; }
            
            public List<Span> Spans { get; set; }
        }
    }
}
