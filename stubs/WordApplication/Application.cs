// Stand-in for Microsoft Word's automation object (ProgId Word.Application), an outside host
// program: only the members the suite calls (044 pastes image pages into a document; 012 looks
// for Word's path). Documents keep their paragraphs in memory: text typed, images pasted from
// the clipboard, each with the paragraph format in force. Nothing is shown or saved.
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Word
{
    public enum WdLineSpacing { wdLineSpaceSingle = 0, wdLineSpace1pt5 = 1, wdLineSpaceDouble = 2, wdLineSpaceAtLeast = 3, wdLineSpaceExactly = 4, wdLineSpaceMultiple = 5 }

    public enum WdParagraphAlignment { wdAlignParagraphLeft = 0, wdAlignParagraphCenter = 1, wdAlignParagraphRight = 2, wdAlignParagraphJustify = 3 }

    [ComVisible(true), ProgId("Word.Application")]
    public class Application
    {
        public Documents Documents { get; } = new Documents();
        public Selection Selection => new Selection(Documents);
        public bool Visible { get; set; }
    }

    public class Documents
    {
        internal readonly List<Document> Items = new List<Document>();
        public int Count => Items.Count;
        public Document Add()
        {
            var doc = new Document();
            Items.Add(doc);
            return doc;
        }
    }

    public class Document
    {
        public List<object> Paragraphs { get; } = new List<object>();
        public ParagraphFormat ParagraphFormat { get; } = new ParagraphFormat();
    }

    public class ParagraphFormat
    {
        public WdLineSpacing LineSpacingRule { get; set; }
        public WdParagraphAlignment Alignment { get; set; }
    }

    /// <summary>The insertion point, at the end of the last document.</summary>
    public class Selection
    {
        private readonly Document _doc;

        internal Selection(Documents documents)
        {
            _doc = documents.Count == 0 ? documents.Add() : documents.Items[documents.Count - 1];
        }

        public ParagraphFormat ParagraphFormat => _doc.ParagraphFormat;

        public void TypeParagraph() => _doc.Paragraphs.Add(string.Empty);

        public void TypeText(string text) => _doc.Paragraphs.Add(text);

        /// <summary>Inserts the clipboard's image, else its text.</summary>
        public void Paste()
        {
            if (Clipboard.ContainsImage()) _doc.Paragraphs.Add(new Bitmap(Clipboard.GetImage()));
            else _doc.Paragraphs.Add(Clipboard.GetText());
        }
    }
}
