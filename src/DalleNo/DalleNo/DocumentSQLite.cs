/*
 * Holds one row of the local Documents table as LocalDatabase reads it; Descargado carries the
 * Downloaded column and DocumentId the DocDigitizerDocumentId column.
 */
using System;

namespace DalleNo
{
    public class DocumentSQLite
    {
        public string Id { get; set; }
        public string TaskId { get; set; }
        public string DocumentId { get; set; }
        public string PdfPath { get; set; }
        public DateTime DateCreated { get; set; }
        public bool Descargado { get; set; }
        public string Data { get; set; }
        public string User { get; set; }
    }
}
