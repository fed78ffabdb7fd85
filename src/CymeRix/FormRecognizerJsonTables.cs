/*
 * Data-only model for recognized tables. Each table gives its row and column counts, page regions
 * and spans, and holds its cells in one flat list. A cell places itself in the grid by its row and
 * column index and span. It also carries its text, a kind, regions and spans.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

public class FormRecognizerJsonTables
{
    public List<Table> Tables { get; set; }
    public List<BoundingRegion> BoundingRegions { get; set; }
    public BoundingPolygon BoundingPolygon { get; set; }
    public BoundingRegion BoundingRegion { get; set; }

    public class Cell
    {

        public List<BoundingRegion> BoundingRegions { get; set; }
        public int ColumnIndex { get; set; }
        public int ColumnSpan { get; set; }
        public string Content { get; set; }
        /// <summary>
        /// Kind is an untyped object, so callers must inspect it before use.
        /// </summary>
        public object Kind { get; set; }
        public int RowIndex { get; set; }
        public int RowSpan { get; set; }
        public List<Span> Spans { get; set; }
    }

    public class Table
    {
        public int ColumnCount { get; set; }
        public int RowCount { get; set; }
        public List<BoundingRegion> BoundingRegions { get; set; }
        /// <summary>
        /// The cells are not nested by row, so building a grid means grouping them by RowIndex and
        /// ColumnIndex.
        /// </summary>
        public List<Cell> Cells { get; set; }
        public List<Span> Spans { get; set; }
    }
}
