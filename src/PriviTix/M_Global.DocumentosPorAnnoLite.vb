' Builds and merges per-year document counts in a control XML based on the EsqControlLite resource
' template. The two overloads of numeroDocumentosRegistDigitUltAnnoLite scan a database folder
' whose second-level subfolders begin with a four-digit year. They choose which years to count and
' record per-year totals of processed files, plus unprocessed files waiting in the configured
' NoProcesadas folder. maxDocsRegistDigitPorAnnoLite then combines two such documents year by
' year, keeps the larger counts and sets the BLOQUEADO value from the inputs, the license document
' limit and a time-limit check. Each function detaches the template's ANNO element and reuses it
' as the pattern for new year nodes.
Imports System.Xml
Imports System.IO
Imports MeltaVel.clSeparadorDoc
Imports ObmezaTWAIN
Imports System.ServiceModel
Imports System.Math
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

Partial Module M_Global

#Region "Gestion Archivos"

    ''' <summary>
    ''' devuelve un XMLDocument con el número de archivos procesados por digitalización en el ultimo año (CON DOCREG. ESTÁTICO) y el ultimo año que registro el archivo de control (CON DOCREG)
    ''' </summary>
    Friend Function numeroDocumentosRegistDigitUltAnnoLite(rutaBD As String, ultAnnoRegArchControl As Integer) As XmlDocument
        Log("numero Documentos Registrados y Digitalizados el ultimo año")

        ' The current and previous calendar years drive the choice of which year folders get
        ' counted below.
        Dim annoActual As Integer = Today.Year
        Dim annoAnterior As Integer = Today.Year - 1

        Dim annoActualExiste As Boolean = False
        Dim annoAnteriorExiste As Boolean = False
        Dim annoUltAnnoRegArchControlExiste As Boolean = False


        Dim doc As New XmlDocument
        doc.LoadXml(My.Resources.EsqControlLite)

        ' The template holds one sample ANNO node. It is cloned as a pattern and then removed, so
        ' the result starts with no years. Every year added later is a copy of that pattern with
        ' its num and count attributes overwritten.
        Dim nodoAnno As XmlNode = doc("CONTROLLITE")("ANNO").Clone
        doc.DocumentElement.RemoveChild(doc.DocumentElement("ANNO"))

        '.. Ver los años existentes en la carpeta
        Dim fso = CreateObject("Scripting.FileSystemObject")

        ' Error trapping is switched on only around GetFolder, so a missing or unreadable rutaBD
        ' makes the function return Nothing instead of a document. On Error GoTo 0 restores normal
        ' exception behaviour for the scans that follow.
        On Error Resume Next

        Dim oFolder = fso.GetFolder(rutaBD)
        If Err.Number Then Return Nothing

        On Error GoTo 0


        ' The first pass only records which years exist. Top-level folders other than the three
        ' index folders hold subfolders named with a leading four-digit year, and names whose
        ' first four characters don't parse as an integer are ignored. The pass stops early once
        ' all flags are set: the inner Exit For leaves the subfolder loop and the identical check
        ' below leaves the outer one.
        For Each f In oFolder.SubFolders
            If f.Name <> C_DIR_INDX And f.Name <> C_DIR_INDX_NOTAS And f.Name <> C_DIR_INDX_ELECTRONICA Then
                For Each sf In f.SubFolders
                    Dim numero As String = sf.Name.Substring(0, 4)
                    Dim annoentero As Integer
                    If Integer.TryParse(numero, annoentero) Then
                        If annoentero = ultAnnoRegArchControl Then
                            annoUltAnnoRegArchControlExiste = True
                        End If

                        If annoentero = annoActual Then
                            annoActualExiste = True
                        ElseIf annoentero = annoAnterior Then
                            annoAnteriorExiste = True
                        End If

                        If annoActualExiste AndAlso annoAnteriorExiste AndAlso annoUltAnnoRegArchControlExiste Then Exit For
                    End If
                Next
            End If
            If annoActualExiste AndAlso annoAnteriorExiste AndAlso annoUltAnnoRegArchControlExiste Then Exit For
        Next

        Dim annoAConsultar As New List(Of Integer)
        ' Years are picked by priority. In January or February both the current and previous year
        ' are used when both have folders; otherwise the current year, else the previous, else the
        ' caller's year. With folders for Y and Y-1, the list is {Y, Y-1} before March and {Y}
        ' from March on. If none of the three exists, the list stays empty and the second pass
        ' adds no ANNO node.
        If annoActualExiste AndAlso Now.Month < 3 AndAlso annoAnteriorExiste Then
            annoAConsultar.Add(annoActual)
            annoAConsultar.Add(annoAnterior)
        ElseIf annoActualExiste Then
            annoAConsultar.Add(annoActual)
        ElseIf annoAnteriorExiste Then
            annoAConsultar.Add(annoAnterior)
        ElseIf annoUltAnnoRegArchControlExiste Then
            annoAConsultar.Add(ultAnnoRegArchControl)
        End If

        ' The second pass counts files in each subfolder whose year is in the chosen list. Several
        ' subfolders may share a year, so their counts land on the same ANNO node.
        For Each f In oFolder.SubFolders
            If f.Name <> C_DIR_INDX And f.Name <> C_DIR_INDX_NOTAS And f.Name <> C_DIR_INDX_ELECTRONICA Then
                For Each sf In f.SubFolders
                    Dim numero As String = sf.Name.Substring(0, 4)
                    Dim annoentero As Integer
                    If Integer.TryParse(numero, annoentero) Then
                        If annoAConsultar.Contains(annoentero) Then
                            Dim numeroTifs As Integer = 0
                            ' The count is read back from numeroTifs after the call; the call's
                            ' return value is not used.
                            numeroArchivosTifPdfEnCarpeta(sf.Path, numeroTifs, True)

                            '.. Si tiene algún archivo procesado
                            If numeroTifs > 0 Then


                                ' ... Buscamos si está el año y en caso negativo lo creamos
                                Dim nodoBuscar As XmlNode = Nothing
                                ' The lookup uses the four-character prefix string, which is the
                                ' same text stored in num, so matching depends on that exact form.
                                nodoBuscar = doc.DocumentElement.SelectSingleNode("//ANNO[@num='" & numero & "']")
                                If nodoBuscar IsNot Nothing Then
                                    ' Value is a string, and late binding converts it to a number
                                    ' for the addition, so a stored "5" plus 3 files becomes "8".
                                    nodoBuscar.Attributes("docregistrados").Value += numeroTifs
                                Else
                                    Dim nodoAnnoNew As XmlNode = nodoAnno.Clone
                                    nodoAnnoNew.Attributes("num").Value = numero
                                    ' A new year node starts with both counts equal to the first
                                    ' matching folder's file count.
                                    nodoAnnoNew.Attributes("docdigitalizados").Value = numeroTifs
                                    nodoAnnoNew.Attributes("docregistrados").Value = numeroTifs
                                    doc.DocumentElement.AppendChild(nodoAnnoNew)

                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next


        Dim nodoBuscarActual As XmlNode = Nothing
        Dim annoActualString As String = annoActual.ToString
        ' The current year is then topped up with files still in the NoProcesadas folder from the
        ' user configuration. These count only as digitized.
        nodoBuscarActual = doc.DocumentElement.SelectSingleNode("//ANNO[@num='" & annoActualString & "']")
        Dim numeroTifsActual As Long
        Dim found As Boolean = numeroArchivosTifEnCarpeta(DLLCOM. _
                                                               CUserFact.m_Configuracion.NoProcesadas, _
                                                               numeroTifsActual, True)

        ' If the count call reports false, nothing is added. If the current year has no node yet,
        ' one is created with docregistrados 0, so the current year can appear even when
        ' annoAConsultar did not include it.
        If nodoBuscarActual IsNot Nothing AndAlso found Then
            nodoBuscarActual.Attributes("docdigitalizados").Value += numeroTifsActual
        ElseIf nodoBuscarActual Is Nothing AndAlso found Then
            Dim nodoAnnoNew As XmlNode = nodoAnno.Clone
            nodoAnnoNew.Attributes("num").Value = annoActualString
            nodoAnnoNew.Attributes("docdigitalizados").Value = numeroTifsActual
            nodoAnnoNew.Attributes("docregistrados").Value = 0
            doc.DocumentElement.AppendChild(nodoAnnoNew)
        End If


        Return doc
    End Function

    ''' <summary>
    ''' devuelve un XMLDocument con el número de archivos procesados por digitalización en el ultimo año (CON DOCREG. ESTÁTICO) y el ultimo año que registro el archivo de control (CON DOCREG)
    ''' </summary>
    Friend Function numeroDocumentosRegistDigitUltAnnoLite(rutaBD As String, ultAnnoRegArchControl As Integer, annoAContar As Integer) As XmlDocument
        ' Same scan as the two-argument overload, plus annoAContar: that year is counted in
        ' addition to the priority-selected years whenever a subfolder for it exists.
        Log("numero Documentos Registrados y Digitalizados el ultimo año")

        Dim annoActual As Integer = Today.Year
        Dim annoAnterior As Integer = Today.Year - 1

        Dim annoActualExiste As Boolean = False
        Dim annoAnteriorExiste As Boolean = False
        Dim annoUltAnnoRegArchControlExiste As Boolean = False
        Dim annoAContarExiste As Boolean = False


        Dim doc As New XmlDocument
        doc.LoadXml(My.Resources.EsqControlLite)

        Dim nodoAnno As XmlNode = doc("CONTROLLITE")("ANNO").Clone
        doc.DocumentElement.RemoveChild(doc.DocumentElement("ANNO"))

        '.. Ver los años existentes en la carpeta
        Dim fso = CreateObject("Scripting.FileSystemObject")

        On Error Resume Next

        Dim oFolder = fso.GetFolder(rutaBD)
        If Err.Number Then Return Nothing

        On Error GoTo 0


        For Each f In oFolder.SubFolders
            If f.Name <> C_DIR_INDX And f.Name <> C_DIR_INDX_NOTAS And f.Name <> C_DIR_INDX_ELECTRONICA Then
                For Each sf In f.SubFolders
                    Dim numero As String = sf.Name.Substring(0, 4)
                    Dim annoentero As Integer
                    If Integer.TryParse(numero, annoentero) Then
                        If annoentero = annoAContar Then
                            annoAContarExiste = True
                        End If
                        If annoentero = ultAnnoRegArchControl Then
                            annoUltAnnoRegArchControlExiste = True
                        End If

                        If annoentero = annoActual Then
                            annoActualExiste = True
                        ElseIf annoentero = annoAnterior Then
                            annoAnteriorExiste = True
                        End If

                        ' The early exit now also waits for annoAContar to be found.
                        If annoActualExiste AndAlso annoAnteriorExiste AndAlso annoUltAnnoRegArchControlExiste AndAlso annoAContarExiste Then Exit For
                    End If
                Next
            End If
            If annoActualExiste AndAlso annoAnteriorExiste AndAlso annoUltAnnoRegArchControlExiste AndAlso annoAContarExiste Then Exit For
        Next

        Dim annoAConsultar As New List(Of Integer)
        If annoActualExiste AndAlso Now.Month < 3 AndAlso annoAnteriorExiste Then
            annoAConsultar.Add(annoActual)
            annoAConsultar.Add(annoAnterior)
        ElseIf annoActualExiste Then
            annoAConsultar.Add(annoActual)
        ElseIf annoAnteriorExiste Then
            annoAConsultar.Add(annoAnterior)
        ElseIf annoUltAnnoRegArchControlExiste Then
            annoAConsultar.Add(ultAnnoRegArchControl)
        End If
        ' This is added after the priority choice. For example, with annoAContar = Y-3 and a
        ' folder for it, in April the list becomes {Y, Y-3}. The Contains check avoids a repeated
        ' entry when annoAContar equals a year already chosen.
        If annoAContarExiste AndAlso Not annoAConsultar.Contains(annoAContar) Then
            annoAConsultar.Add(annoAContar)
        End If

        For Each f In oFolder.SubFolders
            If f.Name <> C_DIR_INDX And f.Name <> C_DIR_INDX_NOTAS And f.Name <> C_DIR_INDX_ELECTRONICA Then
                For Each sf In f.SubFolders
                    Dim numero As String = sf.Name.Substring(0, 4)
                    Dim annoentero As Integer
                    If Integer.TryParse(numero, annoentero) Then
                        If annoAConsultar.Contains(annoentero) Then
                            Dim numeroTifs As Integer = 0
                            numeroArchivosTifPdfEnCarpeta(sf.Path, numeroTifs, True)

                            '.. Si tiene algún archivo procesado
                            If numeroTifs > 0 Then


                                ' ... Buscamos si está el año y en caso negativo lo creamos
                                Dim nodoBuscar As XmlNode = Nothing
                                nodoBuscar = doc.DocumentElement.SelectSingleNode("//ANNO[@num='" & numero & "']")
                                If nodoBuscar IsNot Nothing Then
                                    nodoBuscar.Attributes("docregistrados").Value += numeroTifs
                                Else
                                    Dim nodoAnnoNew As XmlNode = nodoAnno.Clone
                                    nodoAnnoNew.Attributes("num").Value = numero
                                    nodoAnnoNew.Attributes("docdigitalizados").Value = numeroTifs
                                    nodoAnnoNew.Attributes("docregistrados").Value = numeroTifs
                                    doc.DocumentElement.AppendChild(nodoAnnoNew)

                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next


        Dim nodoBuscarActual As XmlNode = Nothing
        Dim annoActualString As String = annoActual.ToString
        nodoBuscarActual = doc.DocumentElement.SelectSingleNode("//ANNO[@num='" & annoActualString & "']")
        Dim numeroTifsActual As Long
        Dim found As Boolean = numeroArchivosTifEnCarpeta(DLLCOM. _
                                                               CUserFact.m_Configuracion.NoProcesadas, _
                                                               numeroTifsActual, True)

        If nodoBuscarActual IsNot Nothing AndAlso found Then
            nodoBuscarActual.Attributes("docdigitalizados").Value += numeroTifsActual
        ElseIf nodoBuscarActual Is Nothing AndAlso found Then
            Dim nodoAnnoNew As XmlNode = nodoAnno.Clone
            nodoAnnoNew.Attributes("num").Value = annoActualString
            nodoAnnoNew.Attributes("docdigitalizados").Value = numeroTifsActual
            nodoAnnoNew.Attributes("docregistrados").Value = 0
            doc.DocumentElement.AppendChild(nodoAnnoNew)
        End If


        Return doc
    End Function

    ''' <summary>
    ''' Merges two control documents into a fresh one built from the template.
    ''' bloquearPorNumRegistros is only ever set to True here, never cleared, so a True passed in
    ''' stays True. bloquearPorInconsistencia is read but not changed by this code.
    ''' </summary>
    Friend Function maxDocsRegistDigitPorAnnoLite(xml1 As XmlDocument, xml2 As XmlDocument, ByRef bloquearPorNumRegistros As Boolean, _
                                                  ByRef bloquearPorInconsistencia As Boolean, _
                                                  bloquearConUmbralDigitalizadosAnnoActual As Boolean, _
                                                   bloquearConUmbralRegistros As Boolean, _
                                                  rutaBD As String) As XmlDocument
        Log("Max Documentos Registrados y Digitalizados por año")
        Dim docFinal As New XmlDocument
        Try
            With docFinal
                .LoadXml(My.Resources.EsqControlLite)
            End With

            Dim n1bloq As XmlNode = xml1.DocumentElement.SelectSingleNode("BLOQUEADO")
            Dim n2bloq As XmlNode = xml2.DocumentElement.SelectSingleNode("BLOQUEADO")
            Dim nFinalbloq As XmlNode = docFinal.DocumentElement.SelectSingleNode("BLOQUEADO")

            Dim bloqueado As Integer = 0
            ' In the combined lock value, -1 in either input wins, then 1 in either input,
            ' otherwise 0. Attribute strings are compared to numbers through late binding, so "-1"
            ' matches -1.
            If n1bloq.Attributes("valor").Value = -1 OrElse n2bloq.Attributes("valor").Value = -1 Then
                bloqueado = -1
            ElseIf n1bloq.Attributes("valor").Value = 1 OrElse n2bloq.Attributes("valor").Value = 1 Then
                bloqueado = 1
            End If
            nFinalbloq.Attributes("valor").Value = bloqueado


            Dim nodoAnno As XmlNode = docFinal("CONTROLLITE")("ANNO").Clone
            docFinal.DocumentElement.RemoveChild(docFinal.DocumentElement("ANNO"))

            Dim nAnnos1 As XmlNodeList = xml1.DocumentElement.SelectNodes("ANNO")
            Dim _numero As String, _digital As Integer, _regist As Integer
            Dim _nodoies As XmlNode, nVal1 As Integer, nVal2 As Integer
            Dim nAnnoFinal As XmlNode

            ' Every year of xml1 goes into the result. When xml2 has the same year, each count is
            ' the larger of the two, so xml1 at 10 digitized/7 registered and xml2 at 8/9 give
            ' 10/9. Otherwise xml1's node is imported unchanged.
            For Each a1 As XmlNode In nAnnos1
                _numero = a1.Attributes("num").Value

                _digital = a1.Attributes("docdigitalizados").Value
                _regist = a1.Attributes("docregistrados").Value

                _nodoies = Nothing
                _nodoies = xml2.DocumentElement.SelectSingleNode("//ANNO[@num='" & _numero & "']")

                If _nodoies IsNot Nothing Then
                    ' nVal2 holds xml2's digitized count and nVal1 its registered count.
                    nVal2 = _nodoies.Attributes("docdigitalizados").Value
                    nVal1 = _nodoies.Attributes("docregistrados").Value

                    nAnnoFinal = nodoAnno.Clone
                    nAnnoFinal.Attributes("num").Value = _numero
                    nAnnoFinal.Attributes("docdigitalizados").Value = Math.Max(_digital, nVal2)
                    nAnnoFinal.Attributes("docregistrados").Value = Math.Max(_regist, nVal1)
                    docFinal.DocumentElement.AppendChild(nAnnoFinal)

                    ' Any merged year reaching EstadoLicencia.MaxDocumentos in either count,
                    ' equality included, raises the registration-count lock flag.
                    If nAnnoFinal.Attributes("docdigitalizados").Value >= EstadoLicencia.MaxDocumentos OrElse
                            nAnnoFinal.Attributes("docregistrados").Value >= EstadoLicencia.MaxDocumentos Then
                        bloquearPorNumRegistros = True
                    End If
                Else
                    ' ImportNode is needed because a node owned by another XmlDocument cannot be
                    ' appended directly.
                    _nodoies = docFinal.ImportNode(a1, True)

                    docFinal.DocumentElement.AppendChild(_nodoies)
                    If _nodoies.Attributes("docdigitalizados").Value >= EstadoLicencia.MaxDocumentos OrElse
                            _nodoies.Attributes("docregistrados").Value >= EstadoLicencia.MaxDocumentos Then
                        bloquearPorNumRegistros = True
                    End If
                End If
            Next

            ' The second loop adds only years present in xml2 but absent from the result, so years
            ' merged above are not added twice. Each imported year is checked against the same
            ' document limit.
            nAnnos1 = xml2.DocumentElement.SelectNodes("ANNO")
            For Each a1 As XmlNode In nAnnos1
                _numero = a1.Attributes("num").Value

                Dim _nodo As XmlNode = Nothing
                _nodo = docFinal.DocumentElement.SelectSingleNode("//ANNO[@num='" & _numero & "']")

                If _nodo Is Nothing Then
                    Dim _nodoClone = docFinal.ImportNode(a1, True)
                    docFinal.DocumentElement.AppendChild(_nodoClone)
                    If _nodoClone.Attributes("docdigitalizados").Value >= EstadoLicencia.MaxDocumentos OrElse
                            _nodoClone.Attributes("docregistrados").Value >= EstadoLicencia.MaxDocumentos Then
                        bloquearPorNumRegistros = True
                    End If
                End If
            Next

            ' Identity fields are rewritten for the local context, whatever the inputs held. The
            ' database path becomes the ID returned by ObtenerIDFicheroOCarpeta, and the user id
            ' comes from idUsuarioActual.
            Dim nodoBase = docFinal.DocumentElement.SelectSingleNode("BASEDATOS")
            nodoBase.Attributes("ruta").Value = ObtenerIDFicheroOCarpeta(rutaBD)
            Dim nodoUsuario = docFinal.DocumentElement.SelectSingleNode("USUARIO")
            nodoUsuario.Attributes("id").Value = idUsuarioActual()

            ' Inconsistency forces the final lock value to -1 over everything else. Otherwise the
            ' count flag sets 1 only when the merged value is still 0. If that does not apply,
            ' comprobarLimiteTiempo decides whether to set 1, and when it returns false the merged
            ' value from the inputs stays.
            If bloquearPorInconsistencia Then
                nFinalbloq.Attributes("valor").Value = "-1"
            Else
                If bloquearPorNumRegistros AndAlso nFinalbloq.Attributes("valor").Value = 0 Then
                    nFinalbloq.Attributes("valor").Value = "1"
                Else
                    If comprobarLimiteTiempo() Then
                        nFinalbloq.Attributes("valor").Value = "1"
                    End If
                End If
            End If


            Return docFinal
        Catch ex As Exception
            Log(ex)
            Return docFinal
        End Try
    End Function

#End Region


End Module
