' Opens OleDb connections to Access databases and queries the notary database for notaries with
' recent documents. OpenMdbConnection tries every provider and user combination in turn. It
' accepts a connection only after it opens and a count query succeeds on each required table.
' GetListaDniNotariosActivos reads all notaries into memory. It then counts each notary's
' documents on or after a reference date in two tables. Paths come from ClsConfigUtl, and every
' failure path is logged through SimpleLog.
Imports System.Data.OleDb


Public Class MdbConnection

    ''' <summary>
    ''' Declared without a type, so ArchivoNotarioMdb and ArchivoMdw are resolved late, at run time.
    ''' </summary>
    Protected _confUtl

    Public Sub New()
        _confUtl = New ClsConfigUtl
    End Sub

    Public Function OpenNotarioMdbConnection() As OleDbConnection
        ' Escrituras is the probe table that a connection must be able to read before it is
        ' returned.
        Dim listTablas As New List(Of String) From {"Escrituras"}
        Return OpenMdbConnection(_confUtl.ArchivoNotarioMdb, listTablas)
    End Function

    Protected Function OpenMdbConnection(mdbPath As String, listaTablas As List(Of String)) As OleDbConnection
        'Microsoft.Jet.OLEDB.4.0
        'Microsoft.ACE.OLEDB.12.0

        Dim listaProviders As New List(Of String) From {"Microsoft.Jet.OLEDB.4.0", "Microsoft.ACE.OLEDB.12.0"}
        Dim listaUsuariosPassword As New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("Admin", ""), New KeyValuePair(Of String, String)("AdminLorvivex", "PASSWORD_PLACEHOLDER")}

        ' Jet is tried first and then ACE, each with both user entries, giving up to four
        ' attempts; the first that passes wins.
        For Each provider In listaProviders
            For Each usPass In listaUsuariosPassword
                Dim dbConnection As OleDbConnection = Nothing
                Try
                    ' Every attempt uses the same workgroup file, ArchivoMdw, as the Jet system
                    ' database.
                    Dim connectionString As String = "Provider=" & provider & ";Data Source=" & mdbPath & ";User Id=" & usPass.Key &
                            ";Password=" & usPass.Value & ";Jet OLEDB:System Database=" & _confUtl.ArchivoMdw & ";" & "Persist Security Info=False"
                    dbConnection = New OleDbConnection With {
                        .ConnectionString = connectionString
                    }
                    dbConnection.Open()
                    ' A missing table or denied read makes this query throw, which rejects the
                    ' whole combination.
                    For Each tbName In listaTablas
                        Dim queryString As String = "SELECT Count(*) From " & tbName & ";"
                        Using dbCommand = New OleDbCommand(queryString, dbConnection)
                            Using dataReader = dbCommand.ExecuteReader()
                                If dataReader.HasRows Then
                                    dataReader.Read()
                                End If
                            End Using
                        End Using
                    Next
                    ' The open connection passes to the caller, who must dispose it.
                    Return dbConnection
                Catch ex As Exception
                    ' The failed connection is disposed before the next combination is tried.
                    If dbConnection IsNot Nothing Then dbConnection.Dispose()
                    '' probamos la siguiente combinacion
                End Try
            Next
        Next
        ' Nothing means every combination failed, so callers must test for it.
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns an empty list, after logging why, when the path is unset, the file is missing or no
    ''' connection opens.
    ''' </summary>
    Public Function GetListaDniNotariosActivos(fechaReferencia As Date) As List(Of String)
        Dim listaNotariosActivos As New List(Of String)
        Dim notarioMdbPath As Object

        notarioMdbPath = _confUtl.ArchivoNotarioMdb
        If String.IsNullOrEmpty(notarioMdbPath) Then
            SimpleLog.Log("La ruta de notario.mdb no está configurado. Saliendo")
            Return listaNotariosActivos
        End If

        If IO.File.Exists(notarioMdbPath) = False Then
            SimpleLog.Log("El archivo no existe o no está disponible " & notarioMdbPath & ". Saliendo")
            Return listaNotariosActivos
        End If

        Using mdbconn As OleDbConnection = OpenNotarioMdbConnection()
            If mdbconn Is Nothing Then
                SimpleLog.Log("No se pudo abrir una conexión a la base de datos o no se dispone de permisos de lectura")
                Return listaNotariosActivos
            End If

            Dim listaNotarios As New List(Of KeyValuePair(Of String, String))
            ' Notaries are buffered first so this reader is closed before the count commands run
            ' on the same connection.
            Using comand1 As New OleDbCommand("Select * from Notarios Where Id_Notario <> '00'", mdbconn)
                Using dataReader = comand1.ExecuteReader()
                    If dataReader.HasRows Then
                        While dataReader.Read()
                            Dim idNot = dataReader.GetString(dataReader.GetOrdinal("Id_Notario")).Trim
                            Dim dni = dataReader.GetString(dataReader.GetOrdinal("DNI")).Trim
                            listaNotarios.Add(New KeyValuePair(Of String, String)(idNot, dni))
                        End While
                    End If
                End Using
            End Using

            For Each kvpNot In listaNotarios
                SimpleLog.Log(kvpNot.Key & " " & kvpNot.Value)
            Next


            ' Builds an Access date literal with the month before the day, wrapped in # signs, and
            ' inlines it into the SQL.
            Dim fecha = "#" & Format(fechaReferencia, "MM/dd/yyyy") & "#"
            Dim listTablaFechas As New List(Of KeyValuePair(Of String, String)) From {
                New KeyValuePair(Of String, String)("Escrituras", "Fecha"),
                New KeyValuePair(Of String, String)("Polizas", "Fecha_Indubitacion")
            }

            For Each kvpNotario In listaNotarios
                For Each kvpTabla In listTablaFechas
                    ' The ? is positional, so the parameter name added below is ignored by OleDb,
                    ' and only its order matters.
                    Dim queryString = "SELECT Count(*) as NumDoc From " & kvpTabla.Key & " Where Id_Notario = ? And " & kvpTabla.Value & " >= " & fecha & " ;"

                    Using comand1 As New OleDbCommand(queryString, mdbconn)
                        comand1.Parameters.AddWithValue("@Id_Notario", kvpNotario.Key)
                        Using dataReader = comand1.ExecuteReader()
                            If dataReader.HasRows Then
                                dataReader.Read()
                                Dim nDoc = CInt(dataReader.GetValue(dataReader.GetOrdinal("NumDoc")))
                                If nDoc > 0 Then
                                    listaNotariosActivos.Add(kvpNotario.Value)
                                    ' Leaving the table loop adds each notary at most once and
                                    ' skips Polizas once Escrituras counts above zero. For
                                    ' example, 0 escrituras and 3 polizas adds the notary after
                                    ' the second query.
                                    Exit For
                                End If
                            End If
                        End Using
                    End Using
                Next
            Next

        End Using


        ' DNIs follow the read order of Notarios, and a DNI shared by two notary ids appears
        ' twice.
        Return listaNotariosActivos
    End Function

End Class
