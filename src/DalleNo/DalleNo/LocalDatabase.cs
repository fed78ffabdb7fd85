/*
 * Keeps a record of documents in a local SQLite file, one row per saved document, with its PDF
 * path, task id, document id, extracted data, creating machine and user, and a downloaded flag.
 * Every public method opens its own short-lived connection to the file named by the static
 * _dbPath, which ConfigDatabase sets and which any method fills with the default path the first
 * time it finds it empty. The insert and the three reads call TryCreateTable first, so the
 * Documents table exists after any of them; the three Set methods only update existing rows and do
 * not create it. Rows are looked up and updated by the document id string, and a null id is turned
 * into an empty string, which matches every row saved without a document id.
 */
using Microsoft.Data.Sqlite;
using SQLitePCL;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;

namespace DalleNo
{
    public class LocalDatabase
    {
        /// <summary>
        /// Static, so every LocalDatabase instance shares one path; calling ConfigDatabase on any
        /// instance redirects all of them.
        /// </summary>
        private static string _dbPath { get; set; }
        /// <summary>
        /// Registers the e_sqlite3 provider and picks the file path: the default is
        /// CommonApplicationData\Lorvivex\bbddDigifactin.db, and a non-empty dbpath replaces it,
        /// while "" or an omitted argument keeps the default.
        /// </summary>
        public void ConfigDatabase(string dbpath = "")
        {
            //Inicializamos los datos necesarios para poder trabajar con la base datos local:
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());
            _dbPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).Replace(@"\\", @"\"), @"Lorvivex\bbddDigifactin.db");
            if (!string.IsNullOrEmpty(dbpath))
            {
                _dbPath = dbpath;
            }
        }

        public DocumentSQLite FindDocument(string docDigitizerIdDocument)
        {
            // Registering here puts the provider in place even when _dbPath is already set and the
            // ConfigDatabase call below, which also registers it, is skipped.
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());

            DocumentSQLite invoiceSqlite = new DocumentSQLite();

            if (string.IsNullOrEmpty(_dbPath))
            {
                ConfigDatabase();
            }
            var connectionStringBuilder = new SqliteConnectionStringBuilder();
            // Collapses doubled backslashes, so C:\\data\\x.db becomes C:\data\x.db; this also
            // applies to a path passed to ConfigDatabase.
            connectionStringBuilder.DataSource = _dbPath.Replace(@"\\", @"\");
            using (var connection = new SqliteConnection(connectionStringBuilder.ConnectionString))
            {
                connection.Open();

                //try create (if not exists) the table of Lorvivex factin:
                TryCreateTable(connection);

                var getCommand = connection.CreateCommand();
                // The column order here fixes the ordinals 0 to 6 read below.
                getCommand.CommandText = @"SELECT Id, PdfPath, Downloaded, DocDigitizerDocumentId, DocDigitizerTaskId, Data, User FROM Documents WHERE DocDigitizerDocumentId=$documentId";
                // A null id is sent as "", the same value SaveDocumentDocDigitizer stores for a
                // missing id.
                getCommand.Parameters.AddWithValue("$documentId", docDigitizerIdDocument ?? "");
                using (var reader = getCommand.ExecuteReader())
                {
                    // When no row matches, the loop never runs and an empty DocumentSQLite is
                    // returned, never null; when several rows share the id, each pass overwrites
                    // the fields, so the last row read wins.
                    while (reader.Read())
                    {
                        invoiceSqlite.Id = reader.GetString(0);
                        invoiceSqlite.PdfPath = reader.GetString(1);
                        // Downloaded is an INTEGER column, so 0 reads as false and 1, as written
                        // by SetDownloadedDocument, as true.
                        invoiceSqlite.Descargado = reader.GetBoolean(2);
                        invoiceSqlite.DocumentId = reader.GetString(3);
                        invoiceSqlite.TaskId = reader.GetString(4);
                        // The insert never writes Data, so it stays NULL until SetDocumentData
                        // runs; any failure reading it leaves Data as an empty string instead of
                        // ending the read.
                        try
                        {
                            invoiceSqlite.Data = reader.GetString(5);
                        }
                        catch (Exception ex)
                        {
                            invoiceSqlite.Data = "";
                        }
                        invoiceSqlite.User = reader.GetString(6);
                    }
                }
            }

            return invoiceSqlite;
        }

        /// <summary>
        /// Busco los documentos que no tenemos su document id:
        /// </summary>
        /// <returns></returns>
        public List<DocumentSQLite> FindDocumentsWithoutDocumentId()
        {
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());

            // Each returned item has only TaskId filled; the list is empty when every row already
            // has a document id.
            List<DocumentSQLite> listDocumentsSql = new List<DocumentSQLite>();

            if (string.IsNullOrEmpty(_dbPath))
            {
                ConfigDatabase();
            }
            var connectionStringBuilder = new SqliteConnectionStringBuilder();
            connectionStringBuilder.DataSource = _dbPath.Replace(@"\\", @"\");
            using (var connection = new SqliteConnection(connectionStringBuilder.ConnectionString))
            {
                connection.Open();

                ///try create (if not exists) the table of Lorvivex factin:
                TryCreateTable(connection);

                var getCommand = connection.CreateCommand();
                // Rows inserted through SaveDocumentDocDigitizer get an empty string, not NULL,
                // for a missing id, so this query matches both.
                getCommand.CommandText = @"SELECT DocDigitizerTaskId FROM Documents WHERE DocDigitizerDocumentId is null OR DocDigitizerDocumentId = ''";
                using (var reader = getCommand.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        DocumentSQLite invoiceSqlite = new DocumentSQLite();
                        invoiceSqlite.TaskId = reader.GetString(0);
                        listDocumentsSql.Add(invoiceSqlite);
                    }
                }
            }

            return listDocumentsSql;
        }


        /// <summary>
        /// Sets Downloaded to 1 on every row with this document id; an unknown id changes nothing,
        /// and a null id marks all rows saved without one.
        /// </summary>
        public void SetDownloadedDocument(string docDigitizerIdDocument)
        {
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());

            if (string.IsNullOrEmpty(_dbPath))
            {
                ConfigDatabase();
            }
            var connectionStringBuilder = new SqliteConnectionStringBuilder();
            connectionStringBuilder.DataSource = _dbPath.Replace(@"\\", @"\");
            using (var connection = new SqliteConnection(connectionStringBuilder.ConnectionString))
            {
                connection.Open();
                // Committed only after the update runs; if ExecuteNonQuery throws, disposing the
                // uncommitted transaction rolls it back.
                using (SqliteTransaction transaction = connection.BeginTransaction())
                {
                    SqliteCommand command = connection.CreateCommand();
                    command.CommandText = @"UPDATE documents SET 'Downloaded' = 1 WHERE DocDigitizerDocumentId=$documentId";
                    command.Parameters.AddWithValue("$documentId", docDigitizerIdDocument ?? "");
                    command.ExecuteNonQuery();
                    transaction.Commit();
                }
            }
        }


        /// <summary>
        /// Returns one row whose Downloaded flag is still 0, not an already downloaded one; with no
        /// ORDER BY, which pending row comes back is not fixed by the query, and Id stays null when
        /// none is pending.
        /// </summary>
        public DocumentSQLite GetLastDocumentDownloaded()
        {
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());

            DocumentSQLite invoiceSqlite = new DocumentSQLite();

            if (string.IsNullOrEmpty(_dbPath))
            {
                ConfigDatabase();
            }
            var connectionStringBuilder = new SqliteConnectionStringBuilder();
            connectionStringBuilder.DataSource = _dbPath.Replace(@"\\", @"\");
            using (var connection = new SqliteConnection(connectionStringBuilder.ConnectionString))
            {
                connection.Open();

                //try create (if not exists) the table of Lorvivex factin:
                TryCreateTable(connection);

                var getCommand = connection.CreateCommand();
                // Downloaded has INTEGER affinity, so SQLite converts the text '0' to the integer
                // 0 before comparing, and rows created with the default 0 match.
                getCommand.CommandText = @"SELECT Id, PdfPath, Downloaded, DocDigitizerDocumentId, DocDigitizerTaskId, Data, User, DateCreated FROM Documents WHERE Downloaded='0' LIMIT 1";
                using (var reader = getCommand.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        invoiceSqlite.Id = reader.GetString(0);
                        invoiceSqlite.PdfPath = reader.GetString(1);
                        invoiceSqlite.Descargado = reader.GetBoolean(2);
                        invoiceSqlite.DocumentId = reader.GetString(3);
                        invoiceSqlite.TaskId = reader.GetString(4);
                        try
                        {
                            invoiceSqlite.Data = reader.GetString(5);
                        }
                        catch (Exception ex)
                        {
                            invoiceSqlite.Data = "";
                        }
                        invoiceSqlite.User = reader.GetString(6);
                        // DateCreated is stored by the insert as local time in the form
                        // yyyy-MM-ddTHH:mm:ss.fff; if it is NULL or fails to parse, the field
                        // keeps DateTime.MinValue.
                        try
                        {
                            string dateCreatedSqlite = reader.GetString(7);
                            invoiceSqlite.DateCreated = DateTime.Parse(dateCreatedSqlite);
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }
            }
            return invoiceSqlite;
        }

        /// <summary>
        /// Stores data as text in the BLOB Data column of every row with this document id; null
        /// data is written as "", which FindDocument then reads back as empty.
        /// </summary>
        public void SetDocumentData(string docDigitizerIdDocument, string data)
        {
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());

            if (string.IsNullOrEmpty(_dbPath))
            {
                ConfigDatabase();
            }
            var connectionStringBuilder = new SqliteConnectionStringBuilder();
            connectionStringBuilder.DataSource = _dbPath.Replace(@"\\", @"\");
            using (var connection = new SqliteConnection(connectionStringBuilder.ConnectionString))
            {
                connection.Open();
                using (SqliteTransaction transaction = connection.BeginTransaction())
                {
                    SqliteCommand command = connection.CreateCommand();
                    command.CommandText = @"UPDATE documents SET 'Data' = $data WHERE DocDigitizerDocumentId=$documentId";
                    command.Parameters.AddWithValue("$data", data ?? "");
                    command.Parameters.AddWithValue("$documentId", docDigitizerIdDocument ?? "");
                    command.ExecuteNonQuery();
                    transaction.Commit();
                }
            }
        }


        /// <summary>
        /// Overwrites the PdfPath set at insert for every row with this document id; a null path is
        /// written as "", which keeps the NOT NULL rule on PdfPath.
        /// </summary>
        public void SetDocumentOriginalPath(string docDigitizerIdDocument, string pathInvoice)
        {
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());

            if (string.IsNullOrEmpty(_dbPath))
            {
                ConfigDatabase();
            }
            var connectionStringBuilder = new SqliteConnectionStringBuilder();
            connectionStringBuilder.DataSource = _dbPath.Replace(@"\\", @"\");
            using (var connection = new SqliteConnection(connectionStringBuilder.ConnectionString))
            {
                connection.Open();
                using (SqliteTransaction transaction = connection.BeginTransaction())
                {
                    SqliteCommand command = connection.CreateCommand();
                    command.CommandText = @"UPDATE documents SET 'PdfPath' = $pdfPath WHERE DocDigitizerDocumentId=$documentId";
                    command.Parameters.AddWithValue("$pdfPath", pathInvoice ?? "");
                    command.Parameters.AddWithValue("$documentId", docDigitizerIdDocument ?? "");
                    command.ExecuteNonQuery();
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Inserts a new row and never checks for an existing one, so saving the same document id
        /// twice leaves two rows; Id comes from AUTOINCREMENT, Downloaded from its default 0, and
        /// Data stays NULL.
        /// </summary>
        public void SaveDocumentDocDigitizer(string invoicePath, string taskId, string docDigitizerIdDocument)
        {
            // This method registers no provider itself; it gets one only through ConfigDatabase
            // when _dbPath is still empty.
            if (string.IsNullOrEmpty(_dbPath))
            {
                ConfigDatabase();
            }
            var connectionStringBuilder = new SqliteConnectionStringBuilder();
            connectionStringBuilder.DataSource = _dbPath.Replace(@"\\", @"\");
            using (var connection = new SqliteConnection(connectionStringBuilder.ConnectionString))
            {
                connection.Open();

                //try create (if not exists) the table of Lorvivex factin:
                TryCreateTable(connection);

                using (SqliteTransaction transaction = connection.BeginTransaction())
                {
                    SqliteCommand command = connection.CreateCommand();
                    command.CommandText = @"INSERT INTO documents ('PdfPath', 'DocDigitizerTaskId', 'DocDigitizerDocumentId', 'User', 'DateCreated') VALUES($pdfPath, $taskId, $documentId, $user, $dateCreated)";
                    // Nulls become "", so PdfPath and the id columns are never NULL from this
                    // insert and FindDocumentsWithoutDocumentId finds them through its = '' test.
                    command.Parameters.AddWithValue("$pdfPath", invoicePath ?? "");
                    command.Parameters.AddWithValue("$taskId", taskId ?? "");
                    command.Parameters.AddWithValue("$documentId", docDigitizerIdDocument ?? "");
                    // Records the creator as machine name, " - ", user name, which fills the NOT
                    // NULL User column.
                    command.Parameters.AddWithValue("$user", Environment.MachineName + " - " + Environment.UserName);
                    // Fixed-width, sortable local time string that GetLastDocumentDownloaded
                    // parses back with DateTime.Parse.
                    command.Parameters.AddWithValue("$dateCreated", DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff"));
                    command.ExecuteNonQuery();
                    transaction.Commit();
                }
            }
        }



        /// <summary>
        /// Runs a plain CREATE TABLE with no IF NOT EXISTS, so once the table exists the statement
        /// fails and the empty catch ignores that error along with any other.
        /// </summary>
        private static void TryCreateTable(SqliteConnection connection)
        {
            try
            {
                // Downloaded defaults to 0, which is the value GetLastDocumentDownloaded selects
                // on; Data and DateCreated allow NULL, while PdfPath and User do not.
                string createTable = @"CREATE TABLE 'Documents' (
	'Id'	INTEGER,
	'PdfPath'	TEXT NOT NULL,
	'DateCreated'	TEXT,
	'DocDigitizerDocumentId'	TEXT,
	'DocDigitizerTaskId'	TEXT,
	'Downloaded'	INTEGER NOT NULL DEFAULT 0,
	'Data'	BLOB,
	'User'	TEXT NOT NULL,
	PRIMARY KEY('Id' AUTOINCREMENT)
)";

                // On failure the transaction is disposed without Commit and rolled back before the
                // catch below takes the exception.
                using (SqliteTransaction transaction = connection.BeginTransaction())
                {
                    DbCommand command = connection.CreateCommand();
                    command.CommandText = createTable;
                    command.ExecuteNonQuery();
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {

            }
        }
    }
}
