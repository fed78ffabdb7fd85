' Reads and writes the CuentasExplotacion and Proveedores tables of a SQLite file whose path comes
' from DLLCOM.CUserFact.m_Configuracion.BBDDConfig. Each public routine opens its own connection,
' calls CrearTablas so both tables exist, does its work and closes the connection in Finally, so
' no connection is shared between calls. The Guardar routines write each object's pending change
' flags (Modificado, Annadido, Eliminado) to the table and reset each flag to 0 once its statement
' has run. The Obtener routines rebuild a collection from every row. The Exportar routines replace
' all rows with Id > 0 with the nodes of an XML configuration file, inside one transaction.
Imports System
Imports System.Data.SQLite
Module M_SQLite

    ''' <summary>
    ''' Returns True only when the configuration object exists and its Basededatos value is not 0.
    ''' For example, 1 or -1 gives True, while 0 or a missing configuration gives False.
    ''' </summary>
    Public Function DesdeBD() As Boolean
        If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
            Return DLLCOM.CUserFact.m_Configuracion.Basededatos <> 0
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Creates the two tables in a new database file. The columns follow the positional INSERTs
    ''' of ExportarProveedoresABd and ExportarCExpABd; Id is the row id that the other INSERTs leave
    ''' out.
    ''' </summary>
    Private Sub CrearTablas(dbConnection As SQLiteConnection)
        Using dbCommand As SQLiteCommand = dbConnection.CreateCommand()
            ' Both statements share one CommandText, separated by a semicolon, and
            ' System.Data.SQLite runs them in turn. IF NOT EXISTS leaves an existing table and its
            ' rows untouched, which is why every routine here can call this right after Open. Id
            ' INTEGER PRIMARY KEY makes Id the rowid alias.
            dbCommand.CommandText = "CREATE TABLE IF NOT EXISTS CuentasExplotacion (Id INTEGER PRIMARY KEY, TIPO INTEGER, NIF TEXT, NOMBRE TEXT, DIRECCION TEXT, CODPOSTAL TEXT, CIUDAD TEXT, PROVINCIA TEXT, PAIS TEXT, PERIODOTRIBUTARIO INTEGER);
                                    CREATE TABLE IF NOT EXISTS Proveedores (Id INTEGER PRIMARY KEY, NOMBRE TEXT, NIF TEXT, TIPOPERSONA INTEGER, TIPORESIDENCIA INTEGER, DIRECCION TEXT, CODPOSTAL TEXT, CIUDAD TEXT, PROVINCIA TEXT, PAIS TEXT, TIENEFACTREG INTEGER,
                                    FACTIVAGENERAL INTEGER, FACTIVAREDUCIDO INTEGER, FACTIVASUPERREDUCIDO INTEGER, FACTFORMATONUMERO TEXT, FACTFORMATOFECHA TEXT, FACTPAGTOTAL TEXT, FILTROOCR INTEGER, FACTBASEEXENTA INTEGER, FACTRETENCION INTEGER, FACTPORCENTAJERETENCION INTEGER)"
            dbCommand.ExecuteNonQuery()
        End Using
    End Sub
#Region "Facturas"

    ''' <summary>
    ''' Writes the pending changes of each account to CuentasExplotacion. No transaction is used, so
    ''' each statement is committed on its own as soon as it runs. Errors are logged rather than
    ''' raised, so the caller cannot tell from this call whether any account failed.
    ''' </summary>
    Public Sub GuardarCuentasExplotacionBBDD(cuentas As DLLCOM.ColCuentasExplotacion)
        Dim dbConnection As SQLiteConnection = Nothing
        Dim dbCommand As SQLiteCommand
        Dim sqlReader As SQLiteDataReader
        Dim sql As String = ""
        Dim rutadbConnection As String = ""
        Dim cexpbbdd As New DLLCOM.ColCuentasExplotacion
        Try
            If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
                rutadbConnection = DLLCOM.CUserFact.m_Configuracion.BBDDConfig
            End If
            ' The path is wrapped in double quotes inside the connection string, so a path with
            ' spaces or semicolons stays a single value. Binary GUID=False makes
            ' System.Data.SQLite store Guid values as text.
            dbConnection = New SQLiteConnection("data source=""" & rutadbConnection & """;Binary GUID=False;Version=3;")
            dbConnection.Open()
            ' Creating the tables first lets the UPDATE, INSERT and DELETE below run against a
            ' new, empty file.
            CrearTablas(dbConnection)
            Dim cont As Integer = 0
            For Each cuenta As DLLCOM.CCuentaExplotacion In cuentas
                ' Each account has its own Try. A failing account is logged and skipped,
                ' and the loop moves on to the next one.
                Try
                    ' The flags are checked in the order update, insert, delete, so an account
                    ' with several flags set runs each matching statement in that order. A flag is
                    ' reset only after its statement returns. If the statement throws, that flag
                    ' stays set and the account's remaining flags are skipped, so the next call
                    ' tries them again.
                    If cuenta.Modificado > 0 Then
                        dbCommand = dbConnection.CreateCommand()
                        ' Rows are matched on cuenta.idBBDD. If no row has that Id, the UPDATE
                        ' changes nothing, raises no error, and Modificado is still cleared.
                        dbCommand.CommandText = "UPDATE CuentasExplotacion SET TIPO = @tipo, NIF = @nif,NOMBRE=@nombre,DIRECCION=@direccion, CODPOSTAL=@codpostal,CIUDAD= @ciudad, PROVINCIA=@provincia, PAIS=@pais, PERIODOTRIBUTARIO=@periodotributario
                                                                                        WHERE id=@id"
                        With dbCommand.Parameters
                            .Add(New SQLiteParameter("@id", cuenta.idBBDD))
                            .Add(New SQLiteParameter("@tipo", cuenta.Tipo))
                            .Add(New SQLiteParameter("@nif", cuenta.NIF))
                            .Add(New SQLiteParameter("@nombre", cuenta.Nombre))
                            .Add(New SQLiteParameter("@direccion", cuenta.Direccion))
                            .Add(New SQLiteParameter("@codpostal", cuenta.codPostal))
                            .Add(New SQLiteParameter("@ciudad", cuenta.Ciudad))
                            .Add(New SQLiteParameter("@provincia", cuenta.Provincia))
                            .Add(New SQLiteParameter("@pais", cuenta.Pais))
                            .Add(New SQLiteParameter("@periodotributario", cuenta.PeriodoTributario))
                        End With
                        sqlReader = dbCommand.ExecuteReader()
                        cuenta.Modificado = 0
                        dbCommand.Dispose()
                    End If
                    If cuenta.Annadido > 0 Then
                        dbCommand = dbConnection.CreateCommand()
                        ' Id is not in the column list, so SQLite assigns the next rowid. Nothing
                        ' here writes that new value back into cuenta.idBBDD.
                        dbCommand.CommandText = "INSERT INTO CuentasExplotacion (TIPO, NIF,NOMBRE,DIRECCION,CODPOSTAL,CIUDAD,PROVINCIA,PAIS,PERIODOTRIBUTARIO) 
                                                                            VALUES (@tipo, @nif, @nombre, @direccion, @codpostal, @ciudad, @provincia, @pais, @periodotributario)"
                        With dbCommand.Parameters
                            .Add(New SQLiteParameter("@id", cuenta.idBBDD))
                            .Add(New SQLiteParameter("@tipo", cuenta.Tipo))
                            .Add(New SQLiteParameter("@nif", cuenta.NIF))
                            .Add(New SQLiteParameter("@nombre", cuenta.Nombre))
                            .Add(New SQLiteParameter("@direccion", cuenta.Direccion))
                            .Add(New SQLiteParameter("@codpostal", cuenta.codPostal))
                            .Add(New SQLiteParameter("@ciudad", cuenta.Ciudad))
                            .Add(New SQLiteParameter("@provincia", cuenta.Provincia))
                            .Add(New SQLiteParameter("@pais", cuenta.Pais))
                            .Add(New SQLiteParameter("@periodotributario", cuenta.PeriodoTributario))
                        End With
                        sqlReader = dbCommand.ExecuteReader()
                        cuenta.Annadido = 0
                        dbCommand.Dispose()
                    End If
                    If cuenta.Eliminado > 0 Then
                        dbCommand = dbConnection.CreateCommand()
                        ' The delete uses idBBDD as it stands, so an account inserted earlier in
                        ' this same pass still carries whatever idBBDD it had before the insert.
                        dbCommand.CommandText = "DELETE FROM CuentasExplotacion WHERE id=@id"
                        With dbCommand.Parameters
                            .Add(New SQLiteParameter("@id", cuenta.idBBDD))
                        End With
                        sqlReader = dbCommand.ExecuteReader()
                        cuenta.Eliminado = 0
                        dbCommand.Dispose()
                    End If

                    cont = cont + 1
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try
            Next


        Catch ex As Exception
            M_Global.Log(ex)
        Finally
            ' Runs both after a normal finish and after a logged failure of the outer block.
            dbConnection.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same flag protocol as the account save, but the order is update, delete, insert,
    ''' and one Try wraps the whole loop. The first supplier that throws ends the loop. Suppliers
    ''' before it are already written with their flags cleared, and the ones after it keep their
    ''' flags for the next call. The connection is opened, and the tables created, before the Try,
    ''' so an error there reaches the caller instead of being logged.
    ''' </summary>
    Public Sub GuardarProveedoresBBDD(proveedores As DLLCOM.ColProveedores)
        Dim dbConnection As SQLiteConnection
        Dim dbCommand As SQLiteCommand
        Dim sqlReader As SQLiteDataReader
        Dim sql As String = ""
        Dim rutadbConnection As String = ""
        Dim cexpbbdd As New DLLCOM.ColCuentasExplotacion
        If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
            rutadbConnection = DLLCOM.CUserFact.m_Configuracion.BBDDConfig
        End If
        ' Here the path is wrapped in single quotes, where the account save uses double quotes.
        dbConnection = New SQLiteConnection("data source='" & rutadbConnection & "';Binary GUID=False;Version=3;")
        dbConnection.Open()
        CrearTablas(dbConnection)
        Try

            For Each proveedor As DLLCOM.CProveedor In proveedores
                If proveedor.Modificado > 0 Then
                    dbCommand = dbConnection.CreateCommand()
                    dbCommand.CommandText = "UPDATE Proveedores SET NOMBRE=@nombre, NIF=@nif, TIPOPERSONA=@tipopersona, TIPORESIDENCIA=@tiporesidencia, DIRECCION=@direccion, CODPOSTAL=@codpostal, CIUDAD=@ciudad, PROVINCIA=@provincia, PAIS=@pais, TIENEFACTREG=@tienefactreg,
                                                                        FACTIVAGENERAL=@factivageneral, FACTIVAREDUCIDO=@factivareducido, FACTIVASUPERREDUCIDO=@factivasuperreducido, FACTFORMATONUMERO=@factformatonumero, FACTFORMATOFECHA=@factformatofecha, FACTPAGTOTAL=@factpagtotal, FILTROOCR=@filtroocr, FACTBASEEXENTA=@factbaseexenta,
                                                                        FACTRETENCION=@factretencion, FACTPORCENTAJERETENCION=@factporcentajeretencion WHERE Id=@id"
                    With dbCommand.Parameters
                        .Add(New SQLiteParameter("@id", proveedor.idBBDD))
                        ' The object's Tipo is stored in the TIPOPERSONA column. The XML export
                        ' fills the same column from the attribute named tipo.
                        .Add(New SQLiteParameter("@tipopersona", proveedor.Tipo))
                        .Add(New SQLiteParameter("@tiporesidencia", proveedor.TipoResidencia))
                        .Add(New SQLiteParameter("@nif", proveedor.NIF))
                        .Add(New SQLiteParameter("@nombre", proveedor.Nombre))
                        .Add(New SQLiteParameter("@direccion", proveedor.Direccion))
                        .Add(New SQLiteParameter("@codpostal", proveedor.codPostal))
                        .Add(New SQLiteParameter("@ciudad", proveedor.Ciudad))
                        .Add(New SQLiteParameter("@provincia", proveedor.Provincia))
                        .Add(New SQLiteParameter("@pais", proveedor.Pais))
                        .Add(New SQLiteParameter("@tienefactreg", proveedor.TieneFactReg))
                        .Add(New SQLiteParameter("@factivageneral", proveedor.FactIvaGeneral))
                        .Add(New SQLiteParameter("@factivareducido", proveedor.FactIvaReducido))
                        .Add(New SQLiteParameter("@factivasuperreducido", proveedor.FactIvaSuperReducido))
                        .Add(New SQLiteParameter("@factformatonumero", proveedor.FactFormatoNumero))
                        .Add(New SQLiteParameter("@factformatofecha", proveedor.FactFormatoFecha))
                        .Add(New SQLiteParameter("@factpagtotal", proveedor.FactPagTotal))
                        .Add(New SQLiteParameter("@filtroocr", proveedor.FiltroOCR))
                        .Add(New SQLiteParameter("@factbaseexenta", proveedor.FactBaseExenta))
                        .Add(New SQLiteParameter("@factretencion", proveedor.FactRetencion))
                        .Add(New SQLiteParameter("@factporcentajeretencion", proveedor.FactPorcentajeRetencion))
                    End With
                    sqlReader = dbCommand.ExecuteReader()
                    dbCommand.Dispose()
                    ' The flag is cleared after the command is disposed. An UPDATE that matches no
                    ' Id still counts as done.
                    proveedor.Modificado = 0
                End If

                If proveedor.Eliminado > 0 Then
                    dbCommand = dbConnection.CreateCommand()
                    dbCommand.CommandText = "DELETE FROM Proveedores WHERE id=@id"
                    With dbCommand.Parameters
                        .Add(New SQLiteParameter("@id", proveedor.idBBDD))
                    End With
                    sqlReader = dbCommand.ExecuteReader()
                    dbCommand.Dispose()
                    proveedor.Eliminado = 0
                End If
                ' Because the delete is checked before the insert, a supplier with both flags set
                ' is first deleted by its old idBBDD and then inserted as a new row.
                If proveedor.Annadido > 0 Then

                    dbCommand = dbConnection.CreateCommand()
                    ' Every column except Id is listed, so SQLite numbers the new row itself.
                    dbCommand.CommandText = "INSERT INTO Proveedores (Nombre, NIF, TIPOPERSONA, TIPORESIDENCIA, DIRECCION, CODPOSTAL, CIUDAD, PROVINCIA, PAIS, TIENEFACTREG,
                                                                            FACTIVAGENERAL, FACTIVAREDUCIDO, FACTIVASUPERREDUCIDO, FACTFORMATONUMERO, FACTFORMATOFECHA, FACTPAGTOTAL,
                                                                            FILTROOCR, FACTBASEEXENTA, FACTRETENCION, FACTPORCENTAJERETENCION) VALUES (@nombre, @nif, @tipopersona, @tiporesidencia, @direccion, @codpostal, @ciudad, @provincia, @pais, @tienefactreg,
                                                                        @factivageneral, @factivareducido, @factivasuperreducido, @factformatonumero, @factformatofecha, @factpagtotal, @filtroocr, @factbaseexenta,
                                                                        @factretencion, @factporcentajeretencion)"
                    With dbCommand.Parameters
                        .Add(New SQLiteParameter("@tipopersona", proveedor.Tipo))
                        .Add(New SQLiteParameter("@tiporesidencia", proveedor.TipoResidencia))
                        .Add(New SQLiteParameter("@nif", proveedor.NIF))
                        .Add(New SQLiteParameter("@nombre", proveedor.Nombre))
                        .Add(New SQLiteParameter("@direccion", proveedor.Direccion))
                        .Add(New SQLiteParameter("@codpostal", proveedor.codPostal))
                        .Add(New SQLiteParameter("@ciudad", proveedor.Ciudad))
                        .Add(New SQLiteParameter("@provincia", proveedor.Provincia))
                        .Add(New SQLiteParameter("@pais", proveedor.Pais))
                        .Add(New SQLiteParameter("@tienefactreg", proveedor.TieneFactReg))
                        .Add(New SQLiteParameter("@factivageneral", proveedor.FactIvaGeneral))
                        .Add(New SQLiteParameter("@factivareducido", proveedor.FactIvaReducido))
                        .Add(New SQLiteParameter("@factivasuperreducido", proveedor.FactIvaSuperReducido))
                        .Add(New SQLiteParameter("@factformatonumero", proveedor.FactFormatoNumero))
                        .Add(New SQLiteParameter("@factformatofecha", proveedor.FactFormatoFecha))
                        .Add(New SQLiteParameter("@factpagtotal", proveedor.FactPagTotal))
                        .Add(New SQLiteParameter("@filtroocr", proveedor.FiltroOCR))
                        .Add(New SQLiteParameter("@factbaseexenta", proveedor.FactBaseExenta))
                        .Add(New SQLiteParameter("@factretencion", proveedor.FactRetencion))
                        .Add(New SQLiteParameter("@factporcentajeretencion", proveedor.FactPorcentajeRetencion))
                    End With
                    sqlReader = dbCommand.ExecuteReader()
                    dbCommand.Dispose()
                    proveedor.Annadido = 0
                End If
            Next
        Catch ex As Exception
            ' Errors are logged here, as in the account save above.
            M_Global.Log(ex)
        Finally
            dbConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new collection with one CProveedor per row, each built from the reader while it
    ''' sits on that row. An empty table gives an empty collection, and any error gives Nothing, so
    ''' callers must check for Nothing before using the result.
    ''' </summary>
    Public Function ObtenerProveedoresBBDD() As DLLCOM.ColProveedores
        Dim dbConnection As SQLiteConnection = Nothing
        Dim dbCommand As SQLiteCommand
        Dim sqlReader As SQLiteDataReader = Nothing
        Dim sql As String = ""
        Dim rutadbConnection As String = ""
        Dim proveedores As New DLLCOM.ColProveedores
        Try
            If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
                rutadbConnection = DLLCOM.CUserFact.m_Configuracion.BBDDConfig
            End If
            dbConnection = New SQLiteConnection("data source='" & rutadbConnection & "';Binary GUID=False;Version=3;")
            dbConnection.Open()
            CrearTablas(dbConnection)
            dbCommand = dbConnection.CreateCommand()
            dbCommand.CommandText = "SELECT * FROM Proveedores"
            sqlReader = dbCommand.ExecuteReader()
            While (sqlReader.Read)
                Dim proveedor As New DLLCOM.CProveedor(sqlReader)
                proveedores.Add(proveedor)
            End While
            Return proveedores
        Catch ex As Exception
            Return Nothing
        Finally
            ' The reader is closed before the connection, on both the normal return and the error
            ' return.
            If sqlReader IsNot Nothing Then sqlReader.Close()
            If dbConnection IsNot Nothing Then dbConnection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds Proveedores from the supplier XML file. Returns True only after a successful
    ''' commit. Returns False when the configuration is missing, when CargarXML fails, or when any
    ''' later step throws.
    ''' </summary>
    Public Function ExportarProveedoresABd() As Boolean
        Dim dbConnection As SQLiteConnection = Nothing
        Dim dbTransaction As SQLiteTransaction = Nothing
        Dim dbCommand As SQLiteCommand
        Dim sqlReader As SQLiteDataReader
        Dim sql As String = ""
        Dim rutadbConnection As String = ""
        Dim cexpXML As String = ""
        Try
            ' Añadimos los proveedores que están en el XML
            If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
                ' The XML file comes from XMLConfigProveedores, while the database path is read
                ' separately from BBDDConfig below.
                cexpXML = DLLCOM.CUserFact.m_Configuracion.XMLConfigProveedores
            Else
                Return False
            End If

            Dim doc As Xml.XmlDocument = New Xml.XmlDocument
            ' When CargarXML reports failure, the function returns before any connection is
            ' opened, so the table is not touched.
            If Not CargarXML(doc, cexpXML, "archivo de configuración de proveedores") Then
                Return False
            End If
            If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
                rutadbConnection = DLLCOM.CUserFact.m_Configuracion.BBDDConfig
            End If
            dbConnection = New SQLiteConnection("data source='" & rutadbConnection & "';Binary GUID=False;Version=3;")
            dbConnection.Open()
            CrearTablas(dbConnection)
            ' The transaction starts after CrearTablas, so creating the tables is not part of any
            ' rollback. A SQLite transaction covers every statement on its connection, so the
            ' commands created below run inside it.
            dbTransaction = dbConnection.BeginTransaction()
            dbCommand = dbConnection.CreateCommand()
            ' Every row with Id > 0 is deleted before any XML node is read. The delete and the
            ' inserts share one transaction, so if a later step fails the function returns False
            ' and the table keeps its earlier rows. Rows with Id <= 0 are kept.
            dbCommand.CommandText = "DELETE FROM Proveedores WHERE Id > 0"
            sqlReader = dbCommand.ExecuteReader()
            sqlReader.Close()
            If Not doc Is Nothing Then
                ' If the document has no child nodes, only the delete runs and it is committed,
                ' which leaves the table with no rows of Id > 0.
                If (doc.HasChildNodes) Then
                    Dim xnl As Xml.XmlNodeList
                    ' The root element must be named PROVEEDORES. If it is not, Item returns
                    ' Nothing and the loop throws after the delete, which is then rolled back.
                    xnl = doc.Item("PROVEEDORES").ChildNodes
                    Dim cont As Integer = 0
                    ' Every child of the root must be an element with the attributes tipo through
                    ' factivasuperreducido. If one is missing, Attributes returns Nothing, reading
                    ' InnerText throws, and the whole export returns False.
                    For Each xn As Xml.XmlNode In xnl
                        dbCommand = dbConnection.CreateCommand()
                        dbCommand.CommandText = "INSERT INTO Proveedores VALUES (@id, @nombre, @nif, @tipopersona, @tiporesidencia, @direccion, @codpostal, @ciudad, @provincia, @pais, @tienefactreg,
                                                                        @factivageneral, @factivareducido, @factivasuperreducido, @factformatonumero, @factformatofecha, @factpagtotal, @filtroocr, @factbaseexenta,
                                                                        @factretencion, @factporcentajeretencion)"
                        With dbCommand.Parameters
                            ' Ids follow node position: the first child gets Id 1 and the third
                            ' gets Id 3. The delete has already removed every Id > 0, so these
                            ' values cannot clash with the kept rows, whose Ids are 0 or less.
                            .Add(New SQLiteParameter("@id", cont + 1))
                            ' Attribute values are passed as strings, and SQLite's column affinity
                            ' stores numeric text in the INTEGER columns as integers.
                            .Add(New SQLiteParameter("@tipopersona", xn.Attributes("tipo").InnerText))
                            .Add(New SQLiteParameter("@tiporesidencia", xn.Attributes("tiporesidencia").InnerText))
                            .Add(New SQLiteParameter("@nif", xn.Attributes("nif").InnerText))
                            .Add(New SQLiteParameter("@nombre", xn.Attributes("nombre").InnerText))
                            .Add(New SQLiteParameter("@direccion", xn.Attributes("direccion").InnerText))
                            .Add(New SQLiteParameter("@codpostal", xn.Attributes("codpostal").InnerText))
                            .Add(New SQLiteParameter("@ciudad", xn.Attributes("ciudad").InnerText))
                            .Add(New SQLiteParameter("@provincia", xn.Attributes("provincia").InnerText))
                            .Add(New SQLiteParameter("@pais", xn.Attributes("pais").InnerText))
                            .Add(New SQLiteParameter("@tienefactreg", xn.Attributes("tienefactreg").InnerText))
                            .Add(New SQLiteParameter("@factivageneral", xn.Attributes("factivageneral").InnerText))
                            .Add(New SQLiteParameter("@factivareducido", xn.Attributes("factivareducido").InnerText))
                            .Add(New SQLiteParameter("@factivasuperreducido", xn.Attributes("factivasuperreducido").InnerText))
                            ' Only factformatonumero is tested. When it is present, the six
                            ' attributes after it must also be present or the export fails. When
                            ' it is absent, all seven columns are stored as NULL, so nodes without
                            ' these attributes still load.
                            If xn.Attributes("factformatonumero") IsNot Nothing Then
                                .Add(New SQLiteParameter("@factformatonumero", xn.Attributes("factformatonumero").InnerText))
                                .Add(New SQLiteParameter("@factformatofecha", xn.Attributes("factformatofecha").InnerText))
                                .Add(New SQLiteParameter("@factpagtotal", xn.Attributes("factpagtotal").InnerText))
                                .Add(New SQLiteParameter("@filtroocr", xn.Attributes("filtroocr").InnerText))
                                .Add(New SQLiteParameter("@factbaseexenta", xn.Attributes("factbaseexenta").InnerText))
                                .Add(New SQLiteParameter("@factretencion", xn.Attributes("factretencion").InnerText))
                                .Add(New SQLiteParameter("@factporcentajeretencion", xn.Attributes("factporcentajeretencion").InnerText))
                            Else
                                .Add(New SQLiteParameter("@factformatonumero", DBNull.Value))
                                .Add(New SQLiteParameter("@factformatofecha", DBNull.Value))
                                .Add(New SQLiteParameter("@factpagtotal", DBNull.Value))
                                .Add(New SQLiteParameter("@filtroocr", DBNull.Value))
                                .Add(New SQLiteParameter("@factbaseexenta", DBNull.Value))
                                .Add(New SQLiteParameter("@factretencion", DBNull.Value))
                                .Add(New SQLiteParameter("@factporcentajeretencion", DBNull.Value))
                            End If
                        End With
                        ' The reader is closed straight away, because the command returns no rows
                        ' and an open reader would hold the connection.
                        sqlReader = dbCommand.ExecuteReader()
                        sqlReader.Close()
                        cont = cont + 1
                    Next

                End If

            End If
            ' Reached only after every node has been inserted. A failure goes to Catch without
            ' committing, and disposing the uncommitted transaction in Finally discards the delete
            ' and the inserts.
            dbTransaction.Commit()
        Catch ex As Exception
            Return False
        Finally
            If dbTransaction IsNot Nothing Then dbTransaction.Dispose()
            If dbConnection IsNot Nothing Then dbConnection.Close()
        End Try
        ' Only reached when no exception occurred and the commit succeeded.
        Return True
    End Function
    ''' <summary>
    ''' Rebuilds CuentasExplotacion from the account XML file, following the same steps as the
    ''' supplier export: load the XML, delete the rows with Id &gt; 0, insert one row per node, then
    ''' commit. Returns True only after the commit.
    ''' </summary>
    Public Function ExportarCExpABd() As Boolean
        Dim dbConnection As SQLiteConnection = Nothing
        Dim dbTransaction As SQLiteTransaction = Nothing
        Dim dbCommand As SQLiteCommand
        Dim sqlReader As SQLiteDataReader
        Dim sql As String = ""
        Dim rutadbConnection As String = ""
        Dim cexpXML As String = ""
        Try
            If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
                ' The file is taken from XMLConfigCuentasExplotacion. The status text passed to
                ' CargarXML below is the same one the supplier export uses.
                cexpXML = DLLCOM.CUserFact.m_Configuracion.XMLConfigCuentasExplotacion
            Else
                Return False
            End If

            ' Añadimos las cuentas de explotación que están en el XML

            Dim doc As Xml.XmlDocument = New Xml.XmlDocument
            ' On a load failure, the function returns False before the database is opened.
            If Not CargarXML(doc, cexpXML, "archivo de configuración de proveedores") Then
                Return False
            End If
            If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
                rutadbConnection = DLLCOM.CUserFact.m_Configuracion.BBDDConfig
            End If
            dbConnection = New SQLiteConnection("data source='" & rutadbConnection & "';Binary GUID=False;Version=3;")
            dbConnection.Open()
            CrearTablas(dbConnection)
            ' As in the supplier export, table creation happens before the transaction and every
            ' later command on this connection joins it.
            dbTransaction = dbConnection.BeginTransaction()
            dbCommand = dbConnection.CreateCommand()
            ' This delete also runs before the XML nodes are read, in the same transaction as the
            ' inserts, so an error during the inserts returns False and keeps the earlier rows.
            dbCommand.CommandText = "DELETE FROM CuentasExplotacion WHERE Id > 0"
            sqlReader = dbCommand.ExecuteReader()
            sqlReader.Close()
            If Not doc Is Nothing Then
                ' A document with no child nodes commits only the delete, which leaves no account
                ' rows with Id > 0.
                If (doc.HasChildNodes) Then
                    Dim xnl As Xml.XmlNodeList
                    ' The root element must be named CUENTASEXPLOTACION. If it is missing, the
                    ' exception comes after the delete, which is then rolled back.
                    xnl = doc.Item("CUENTASEXPLOTACION").ChildNodes
                    Dim cont As Integer = 0

                    For Each xn As Xml.XmlNode In xnl
                        dbCommand = dbConnection.CreateCommand()
                        ' The VALUES list is positional and follows the table's column order: Id,
                        ' TIPO, NIF, NOMBRE, DIRECCION, CODPOSTAL, CIUDAD, PROVINCIA, PAIS,
                        ' PERIODOTRIBUTARIO.
                        dbCommand.CommandText = "INSERT INTO CuentasExplotacion VALUES (@id, @tipo, @nif, @nombre, @direccion, @codpostal, @ciudad, @provincia, @pais, @periodotributario)"
                        With dbCommand.Parameters
                            ' Accounts are numbered by position, 1 to n, in the same way as the
                            ' suppliers.
                            .Add(New SQLiteParameter("@id", cont + 1))
                            ' Unlike the supplier export, there is no optional group here: every
                            ' node must carry all nine attributes, or the export returns False and
                            ' nothing is committed.
                            .Add(New SQLiteParameter("@tipo", xn.Attributes("tipo").InnerText))
                            .Add(New SQLiteParameter("@nif", xn.Attributes("nif").InnerText))
                            .Add(New SQLiteParameter("@nombre", xn.Attributes("nombre").InnerText))
                            .Add(New SQLiteParameter("@direccion", xn.Attributes("direccion").InnerText))
                            .Add(New SQLiteParameter("@codpostal", xn.Attributes("codpostal").InnerText))
                            .Add(New SQLiteParameter("@ciudad", xn.Attributes("ciudad").InnerText))
                            .Add(New SQLiteParameter("@provincia", xn.Attributes("provincia").InnerText))
                            .Add(New SQLiteParameter("@pais", xn.Attributes("pais").InnerText))
                            .Add(New SQLiteParameter("@periodotributario", xn.Attributes("periodotributario").InnerText))
                        End With
                        sqlReader = dbCommand.ExecuteReader()
                        sqlReader.Close()
                        cont = cont + 1
                    Next
                End If

            End If
            dbTransaction.Commit()
        Catch ex As Exception
            Return False
        Finally
            If dbTransaction IsNot Nothing Then dbTransaction.Dispose()
            If dbConnection IsNot Nothing Then dbConnection.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns a new collection with one CCuentaExplotacion per row, each built from the reader on
    ''' that row. An empty table gives an empty collection, and any error gives Nothing, so callers
    ''' must check for Nothing.
    ''' </summary>
    Public Function ObtenerCuentasExplotacionBBDD() As DLLCOM.ColCuentasExplotacion
        Dim dbConnection As SQLiteConnection = Nothing
        Dim dbCommand As SQLiteCommand
        Dim sqlReader As SQLiteDataReader = Nothing
        Dim sql As String = ""
        Dim rutadbConnection As String = ""
        Dim cexpbbdd As New DLLCOM.ColCuentasExplotacion
        Try
            If DLLCOM.CUserFact.m_Configuracion IsNot Nothing Then
                rutadbConnection = DLLCOM.CUserFact.m_Configuracion.BBDDConfig
            End If
            dbConnection = New SQLiteConnection("data source='" & rutadbConnection & "';Binary GUID=False;Version=3;")
            dbConnection.Open()
            CrearTablas(dbConnection)
            dbCommand = dbConnection.CreateCommand()
            dbCommand.CommandText = "SELECT * FROM CuentasExplotacion"
            sqlReader = dbCommand.ExecuteReader()
            While (sqlReader.Read)
                Dim cexp As New DLLCOM.CCuentaExplotacion(sqlReader)
                cexpbbdd.Add(cexp)
            End While
            Return cexpbbdd
        Catch ex As Exception
            Return Nothing
        Finally
            ' The reader is closed before the connection, on both the normal return and the error
            ' return.
            If sqlReader IsNot Nothing Then sqlReader.Close()
            If dbConnection IsNot Nothing Then dbConnection.Close()
        End Try

    End Function

#End Region


End Module
