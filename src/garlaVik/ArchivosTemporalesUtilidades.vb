' Builds per-page temporary TIFF paths under a temp root and deletes the files that follow the
' same naming pattern. Both public methods resolve the root lazily through ObtenerRutaRaiz and
' return early when it stays empty.
Imports System.Windows

Friend Class ArchivosTemporalesUtilidades

    ''' <summary>
    ''' Empty until the first public call resolves it. Each call resolves it again for as long as it
    ''' remains empty.
    ''' </summary>
    Private _RutaRaizTemporales As String

    ''' <summary>
    ''' Uses the system temp folder. Only when that path is returned but does not exist does it fall
    ''' back to Lorvivex\Temp under the roaming application data folder, creating it if absent.
    ''' </summary>
    Private Sub ObtenerRutaRaiz()
        Try
            _RutaRaizTemporales = System.IO.Path.GetTempPath()

            If (Not String.IsNullOrEmpty(_RutaRaizTemporales)) AndAlso (Not System.IO.Directory.Exists(_RutaRaizTemporales)) Then
                _RutaRaizTemporales = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

                If (Not String.IsNullOrEmpty(_RutaRaizTemporales)) Then
                    _RutaRaizTemporales = System.IO.Path.Combine(_RutaRaizTemporales, "Lorvivex\Temp")

                    If (Not (System.IO.Directory.Exists(_RutaRaizTemporales))) Then System.IO.Directory.CreateDirectory(_RutaRaizTemporales)
                End If
            End If

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so callers only see the outcome
            ' through the field's value.
            MessageBox.Show("No se  ha podido crear la carpeta de temporales:" & _RutaRaizTemporales)

        End Try
    End Sub

    Public Function ObtenerRutaArchivoPagina(ByVal strRutaTiff As String, ByVal NumPag As Integer) As String
        If String.IsNullOrEmpty(_RutaRaizTemporales) Then
            ObtenerRutaRaiz()

        End If

        ' Without a root there is no folder to build into, so callers get an empty string rather
        ' than a relative path.
        If String.IsNullOrEmpty(_RutaRaizTemporales) Then
            Return String.Empty
        End If

        Dim strNombreSinExtension = System.IO.Path.GetFileNameWithoutExtension(strRutaTiff)
        ' The folder and extension of the source are dropped: for C:\scan\doc.tif and page 3 this
        ' gives <root>\doc_pag3.tif. No file is created here.
        strNombreSinExtension = System.IO.Path.Combine(_RutaRaizTemporales, strNombreSinExtension & "_pag" & NumPag.ToString.Trim & ".tif")

        Return strNombreSinExtension
    End Function


    Public Function BorrarTodoslosTemporales() As Boolean
        Dim bRetorno As Boolean = True
        If String.IsNullOrEmpty(_RutaRaizTemporales) Then
            ObtenerRutaRaiz()
        End If

        If String.IsNullOrEmpty(_RutaRaizTemporales) Then
            Return False
        End If

        Dim arrArchivosTemporalesFisPool As String() = System.IO.Directory.GetFiles(_RutaRaizTemporales, "*_pag*.FISPOOL")

        ' Each delete is attempted on its own, so one file that can't be deleted sets the result
        ' to False without stopping the rest.
        For Each strTmp As String In arrArchivosTemporalesFisPool
            Try
                System.IO.File.Delete(strTmp)
            Catch ex As Exception
                bRetorno = False
            End Try
        Next

        ' Matches the names ObtenerRutaArchivoPagina builds. On Windows, a pattern with a
        ' three-letter extension also matches longer extensions such as .tiff.
        Dim arrArchivosTemporalesAGuardar As String() = System.IO.Directory.GetFiles(_RutaRaizTemporales, "*_pag*.tif")

        For Each strTmp As String In arrArchivosTemporalesAGuardar
            Try
                System.IO.File.Delete(strTmp)
            Catch ex As Exception
                bRetorno = False
            End Try
        Next

        Return bRetorno
    End Function


End Class
