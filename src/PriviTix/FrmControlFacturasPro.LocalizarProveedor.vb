' Works out the invoice's supplier from the OCR results and loads it into the form.
' EncontrarProveedor builds fresh invoice data from the OCR result and makes sure an operating
' account is chosen, then calls LocalizarProveedor. That method walks the collected values by
' position. It compares NIFs, partial NIFs and names with the session supplier list, or with the
' application list when no session list exists. It then asks LocalizarEnDicXML to look phones,
' names, bank accounts, emails, webs and phrases up in XML dictionaries. A match sets the shared
' Proveedor field and reloads it, or only refreshes templates if it is already loaded. When a
' dictionary hit points to several NIFs, they pile up in the form-level NifsCandidatos array, and
' the most repeated one is chosen at the end. HAbrirFrmAutoProveedores lets the user choose by
' hand, and HabilitarControlesFinAutoProveedor restores the controls afterwards.
Option Strict Off
Option Explicit On

Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Web.Services
Imports System.Xml
Imports PriviTix.DatosAInterpretar
Imports RalraNix

Imports PriviTix.DLL.DAO
Imports System.Text.Encodings
Imports System.Text.Json
Imports DigiFactIn_DLLCOM.Clases_Servicios
Imports DigiFactIn_DLLCOM.DAO
Imports System.Runtime.InteropServices.ComTypes
Imports ObneRel
Imports DigiFactIn_DLLCOM.M_Enumeraciones
Imports TiffImage

Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form


#Region "declaraciones"
#Region "proov"
    ''Tipo documento anterior a la apertura del documento
#End Region

#End Region
#Region "Auto proveedores OCR"

#End Region

    ''' <summary>
    ''' Busca si un nif tiene un proveedor asociado
    ''' </summary>
    ''' <param name="datosFactura">Objeto que devuelve el dato de CIF del proveedor buscado</param>
    ''' <returns>Verdadero si se encuentra el proveedor, falso en caso contrario</returns>
    Private Function LocalizarProveedor(datosFactura As BelraFen.clsDatosFacturas) As Boolean
        ' The outer handler logs the error and also shows a message box. Errors raised in the
        ' inner block are only logged there, after which the method falls through to Return False.
        Try
            ' This flag stays set for the whole search. The inner Finally puts it back to False on
            ' every exit, including each early Return True below.
            bContinuaAutoOCR = True
            Try

                ' nprov is the 1-based position read from every collection on each pass. calcMax
                ' is the longest collection among those listed in datosRazonAnalizar.
                Dim nprov As Integer
                Dim calcMax As Integer
                Dim datosRazonAnalizar() As String
                Dim oDocLocNifs As New Xml.XmlDocument
                Dim oDocLocEmail As New Xml.XmlDocument
                Dim oDocLocNombres As New Xml.XmlDocument
                Dim oDocLocTelefonos As New Xml.XmlDocument
                Dim oDocLocFrases As New Xml.XmlDocument
                Dim oDocLocWEB As New Xml.XmlDocument
                nprov = 0
                calcMax = 0
                ' Only properties whose names appear here count towards calcMax. Each must expose
                ' Count, which is read late-bound because Option Strict is Off.
                datosRazonAnalizar = New String() {"colCCC", "colCIF", "colEmail", "colFrasesDescriptivas", "colNombresProveed", "colTelefonos", "colTelefonosCIF", "colWEB"}
                ' Each dictionary goes into its own XmlDocument. If any of them fails to load, the
                ' search stops with False before any supplier state is touched. Note that
                ' oDocLocNifs receives the CCC dictionary and is searched with the CCC column
                ' further down.
                If Not M_Utilidades.CargarDicTelefonos(oDocLocTelefonos) Then Return False
                If Not M_Utilidades.CargarDicNombres(oDocLocNombres) Then Return False
                If Not M_Utilidades.CargarDicCCCS(oDocLocNifs) Then Return False
                If Not M_Utilidades.CargarDicFrases(oDocLocFrases) Then Return False
                If Not M_Utilidades.CargarDicWebs(oDocLocWEB) Then Return False
                If Not M_Utilidades.CargarDicEmails(oDocLocEmail) Then Return False


                ' Cleared here because LocalizarEnDicXML appends to it and counts repeats across
                ' every lookup made during this search. Without this, candidates left over from a
                ' previous document would take part in the tie-break.
                NifsCandidatos = Nothing
                'Cuenta cuántas propiedades de cada elemento han resultado.
                For Each elem In datosFactura.GetType.GetProperties
                    For Each dato As String In datosRazonAnalizar
                        If elem.Name = dato Then
                            If elem.GetValue(datosFactura, Nothing).Count > calcMax Then calcMax = elem.GetValue(datosFactura, Nothing).Count
                        Else
                        End If
                    Next
                Next
                'Si se usa formrecognition realiza el mapeo del proveedor y carga la razón social y ciudad
                If DLLCOM.CUserFact.opcUsarFormRecognition AndAlso Not IsNothing(DLLCOM.CUserFact.ResultadoFormRecognition) Then

                    If DLLCOM.CUserFact.opcUsarFormRecognition AndAlso Not IsNothing(DLLCOM.CUserFact.ResultadoFormRecognition) Then
                        ' The recognition result and the operating account are passed in. Each
                        ' non-Nothing field of ResProveedor is appended to
                        ' M_Global.obDatosFactura, and the city goes into the names collection, so
                        ' it is later compared as if it were a name.
                        Dim oGestionProv As New GestionProveedoresFormRecognition(DLLCOM.CUserFact.ResultadoFormRecognition, CuentaExplotacion)
                        oGestionProv.GetDatosProveedor()
                        If Not IsNothing(oGestionProv.ResProveedor.Nombre) Then M_Global.obDatosFactura.colNombresProveed.Add(oGestionProv.ResProveedor.Nombre)
                        If Not IsNothing(oGestionProv.ResProveedor.NIF) Then M_Global.obDatosFactura.colCIF.Add(oGestionProv.ResProveedor.NIF)
                        If Not IsNothing(oGestionProv.ResProveedor.Ciudad) Then M_Global.obDatosFactura.colNombresProveed.Add(oGestionProv.ResProveedor.Ciudad)
                    End If
                    ' The payment term is added as a descriptive phrase so it can be matched
                    ' against the FRASE dictionary. calcMax was computed before this addition, so
                    ' the value is only visited if its position is within calcMax.
                    If Not IsNothing(DLLCOM.CUserFact.ResultadoFormRecognition) Then datosFactura.colFrasesDescriptivas.Add(DLLCOM.CUserFact.ResultadoFormRecognition.PaymentTerm)
                End If
                ' Sources are interleaved by position. On each pass the nth CIF, nth partial NIF
                ' and nth name are tried, then the nth phone, CCC, email, web and phrase in the
                ' dictionaries. The first success returns, so position 1 of every source is tried
                ' before position 2 of any. When calcMax is 0 the loop does nothing, and the
                ' candidate step below finds NifsCandidatos still Nothing.
                For nprov = 1 To calcMax

                    ' The Count >= nprov guard, with nprov starting at 1, keeps Item within range
                    ' for collections shorter than calcMax.
                    If datosFactura.colCIF.Count >= nprov Then
                        'si la cuenta no es nula y el NIF es distinto de la cta de explotación, seguimos, si no, saltamos
                        If Not CuentaExplotacion Is Nothing Then
                            ' The comparison is trimmed and case-insensitive. A NIF equal to the
                            ' operating account's own NIF is skipped, so the account itself is
                            ' never picked as the supplier.
                            If Not datosFactura.colCIF.Item(nprov).ToLower.Trim = CuentaExplotacion.NIF.ToLower.Trim Then
                                ' The session list wins. The application list m_Proveedores is
                                ' searched only when there is no session list, not when the
                                ' session list simply has no match.
                                If Not DLLCOM.CUserFact.ProveedoresSesion Is Nothing Then
                                    For Each entidadProv As DLLCOM.CProveedor In DLLCOM.CUserFact.ProveedoresSesion
                                        ' Blacklisted suppliers are skipped even when their NIF
                                        ' matches exactly.
                                        If Not EstaEnListaNegra(entidadProv) Then
                                            If entidadProv.NIF.ToLower.Trim = datosFactura.colCIF.Item(nprov).ToLower.Trim Then
                                                ' If the match is a different instance, or no
                                                ' supplier is set, it is assigned and fully
                                                ' reloaded. If it is already the current instance,
                                                ' only the template list is refreshed, and only when
                                                ' a template exists that is not marked SinOCR.
                                                If Proveedor Is Nothing OrElse Not Proveedor Is entidadProv Then
                                                    Proveedor = entidadProv
                                                    If Not Proveedor Is Nothing Then
                                                        _cargarProveedores_()
                                                    End If
                                                Else

                                                    If Not Proveedor Is Nothing Then
                                                        If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                                            _rellenarListaPlantillas_()
                                                        End If
                                                    End If
                                                End If
                                                ' Returns on the first matching supplier, so later
                                                ' entries in the list are never compared.
                                                If Not Proveedor Is Nothing Then
                                                    Return True
                                                End If
                                            End If
                                        End If
                                    Next
                                    'No tenemos en cuyents los proveedores de la sesión usamos los autocarado por la aplicación
                                ElseIf Not DLLCOM.CUserFact.m_Proveedores Is Nothing Then

                                    For Each entidadProv As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores
                                        If Not EstaEnListaNegra(entidadProv) Then
                                            If entidadProv.NIF.ToLower.Trim = datosFactura.colCIF.Item(nprov).ToLower.Trim Then
                                                If Proveedor Is Nothing OrElse Not Proveedor Is entidadProv Then
                                                    Proveedor = entidadProv
                                                    If Not Proveedor Is Nothing Then
                                                        _cargarProveedores_()
                                                    End If
                                                Else

                                                    If Not Proveedor Is Nothing Then
                                                        If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                                            _rellenarListaPlantillas_()
                                                        End If
                                                    End If
                                                End If
                                                If Not Proveedor Is Nothing Then
                                                    Return True
                                                End If
                                            End If
                                        End If
                                    Next
                                End If

                            End If
                        End If

                    End If
                    ' Unlike the CIF branch, this dereferences CuentaExplotacion without a Nothing
                    ' check. It relies on EncontrarProveedor returning early when there is no
                    ' operating account.
                    If datosFactura.colTelefonosCIF.Count >= nprov Then
                        'si la cuenta no es nula y el NIF es distinto de la cta de explotación, seguimos, si no, saltamos
                        If Not datosFactura.colTelefonosCIF.Item(nprov).ToLower.Trim = CuentaExplotacion.NIF.ToLower.Trim Then


                            If Not DLLCOM.CUserFact.ProveedoresSesion Is Nothing Then
                                'no lo identificamo por ell nif sino por parte de él
                                For Each entidadProv As DLLCOM.CProveedor In DLLCOM.CUserFact.ProveedoresSesion
                                    If Not EstaEnListaNegra(entidadProv) Then
                                        ' Partial match: the supplier NIF loses its first
                                        ' character before the comparison. Example: NIF
                                        ' "B12345678" becomes "12345678" and matches a
                                        ' colTelefonosCIF value of " 12345678 ".
                                        If entidadProv.NIF.ToLower.Trim.Substring(1) = datosFactura.colTelefonosCIF.Item(nprov).ToLower.Trim Then
                                            If Proveedor Is Nothing OrElse Not Proveedor Is entidadProv Then
                                                Proveedor = entidadProv
                                                If Not Proveedor Is Nothing Then
                                                    _cargarProveedores_()
                                                End If
                                            Else

                                                If Not Proveedor Is Nothing Then
                                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                                        _rellenarListaPlantillas_()
                                                    End If
                                                End If
                                            End If
                                            If Not Proveedor Is Nothing Then
                                                Return True
                                            End If
                                        End If
                                    End If
                                Next
                            ElseIf Not DLLCOM.CUserFact.m_Proveedores Is Nothing Then
                                'no lo identificamo por el nif sino por parte de él

                                For Each entidadProv As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores
                                    If Not EstaEnListaNegra(entidadProv) Then
                                        ' Same partial-NIF rule as the session branch, applied to
                                        ' the application list.
                                        If entidadProv.NIF.ToLower.Trim.Substring(1) = datosFactura.colTelefonosCIF.Item(nprov).ToLower.Trim Then
                                            If Proveedor Is Nothing OrElse Not Proveedor Is entidadProv Then
                                                Proveedor = entidadProv
                                                If Not Proveedor Is Nothing Then
                                                    _cargarProveedores_()
                                                End If
                                            Else

                                                If Not Proveedor Is Nothing Then
                                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                                        _rellenarListaPlantillas_()
                                                    End If
                                                End If
                                            End If
                                            If Not Proveedor Is Nothing Then
                                                Return True
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                        End If
                    End If

                    ' Names are lower-cased and trimmed, and their commas are removed. Example:
                    ' "Acme, S.L." becomes "acme s.l.", so it equals "ACME S.L.". A name equal to
                    ' the operating account's name skips both the list search and the name
                    ' dictionary.
                    If datosFactura.colNombresProveed.Count >= nprov Then
                        'si la cuenta no es nula y el NIF es distinto de la cta de explotación, seguimos, si no, saltamos
                        If Not datosFactura.colNombresProveed.Item(nprov).ToLower.Trim.Replace(",", "") = CuentaExplotacion.Nombre.ToLower.Trim.Replace(",", "") Then
                            If Not DLLCOM.CUserFact.ProveedoresSesion Is Nothing Then
                                For Each entidadProv As DLLCOM.CProveedor In DLLCOM.CUserFact.ProveedoresSesion
                                    If Not EstaEnListaNegra(entidadProv) Then
                                        ' Exact equality after the same normalisation, with no
                                        ' partial or fuzzy matching.
                                        If entidadProv.Nombre.ToLower.Trim.Replace(",", "") = datosFactura.colNombresProveed.Item(nprov).ToLower.Trim.Replace(",", "") Then
                                            If Proveedor Is Nothing OrElse Not Proveedor Is entidadProv Then
                                                Proveedor = entidadProv
                                                If Not Proveedor Is Nothing Then
                                                    _cargarProveedores_()
                                                End If
                                            Else

                                                If Not Proveedor Is Nothing Then
                                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                                        _rellenarListaPlantillas_()
                                                    End If
                                                End If
                                            End If
                                            If Not Proveedor Is Nothing Then
                                                Return True
                                            End If
                                        End If
                                    End If
                                Next
                            ElseIf Not DLLCOM.CUserFact.m_Proveedores Is Nothing Then
                                For Each entidadProv As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores
                                    If Not EstaEnListaNegra(entidadProv) Then
                                        If entidadProv.Nombre.ToLower.Trim.Replace(",", "") = datosFactura.colNombresProveed.Item(nprov).ToLower.Trim.Replace(",", "") Then
                                            If Proveedor Is Nothing OrElse Not Proveedor Is entidadProv Then
                                                Proveedor = entidadProv
                                                If Not Proveedor Is Nothing Then
                                                    _cargarProveedores_()
                                                End If
                                            Else

                                                If Not Proveedor Is Nothing Then
                                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                                        _rellenarListaPlantillas_()
                                                    End If
                                                End If
                                            End If
                                            If Not Proveedor Is Nothing Then
                                                Return True
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            'si la cuyenta no es nula y el nombre no es la del nombre de la cta explotación, seguimos , si no saltamos



                            If LocalizarEnDicXML(oDocLocNombres, "NOMBRE", datosFactura.colNombresProveed.Item(nprov)) Then
                                'para identificar a quién hemos reconocido
                                DatoProvEncontrado.diccionario = EAcepcionAutoProv.Nombre
                                'sólo puede utilizarse para identificarlo, no podemos hacer un _cargarProveedor
                                DatoProvEncontrado.valor = datosFactura.colNombresProveed.Item(nprov)
                                ' The name dictionary is consulted only after neither supplier
                                ' list matched this name. A True result means LocalizarEnDicXML
                                ' has already set and loaded Proveedor. Here DatoProvEncontrado
                                ' only records which dictionary value led to it.
                                Return True
                            End If
                        End If

                    End If
                    ' AndAlso prevents Item from being read past the end of a shorter collection.
                    ' The operating account is not checked here because LocalizarEnDicXML rejects
                    ' its NIF itself.
                    If datosFactura.colTelefonos.Count >= nprov AndAlso LocalizarEnDicXML(oDocLocTelefonos, "TELEFONO", datosFactura.colTelefonos.Item(nprov)) Then
                        'para identificar a quién hemos reconocido
                        DatoProvEncontrado.diccionario = EAcepcionAutoProv.Telefono
                        'sólo puede utilizarse para identificarlo, no podemos hacer un _cargarProveedor
                        DatoProvEncontrado.valor = datosFactura.colTelefonos.Item(nprov)
                        Return True
                    End If
                    ' Bank account numbers are searched in the CCC dictionary held in oDocLocNifs.
                    If datosFactura.colCCC.Count >= nprov AndAlso LocalizarEnDicXML(oDocLocNifs, "CCC", datosFactura.colCCC.Item(nprov)) Then
                        'para identificar a quién hemos reconocido
                        DatoProvEncontrado.diccionario = EAcepcionAutoProv.CCC
                        'sólo puede utilizarse para identificarlo, no podemos hacer un _cargarProveedor
                        DatoProvEncontrado.valor = datosFactura.colCCC.Item(nprov)
                        Return True
                    End If
                    ' A False result may still have added NIFs to NifsCandidatos when the email
                    ' matched entries belonging to several suppliers.
                    If datosFactura.colEmail.Count >= nprov AndAlso LocalizarEnDicXML(oDocLocEmail, "EMAIL", datosFactura.colEmail.Item(nprov)) Then
                        'para identificar a quién hemos reconocido
                        DatoProvEncontrado.diccionario = EAcepcionAutoProv.Email
                        'sólo puede utilizarse para identificarlo, no podemos hacer un _cargarProveedor
                        DatoProvEncontrado.valor = datosFactura.colEmail.Item(nprov)
                        Return True
                    End If
                    If datosFactura.colWEB.Count >= nprov AndAlso LocalizarEnDicXML(oDocLocWEB, "WEB", datosFactura.colWEB.Item(nprov)) Then
                        'para identificar a quién hemos reconocido
                        DatoProvEncontrado.diccionario = EAcepcionAutoProv.Web
                        'sólo puede utilizarse para identificarlo, no podemos hacer un _cargarProveedor
                        DatoProvEncontrado.valor = datosFactura.colWEB.Item(nprov)
                        Return True
                    End If
                    ' Phrases include any payment term added from form recognition above, if it
                    ' falls within calcMax.
                    If datosFactura.colFrasesDescriptivas.Count >= nprov AndAlso LocalizarEnDicXML(oDocLocFrases, "FRASE", datosFactura.colFrasesDescriptivas.Item(nprov)) Then
                        'para identificar a quién hemos reconocido

                        DatoProvEncontrado.diccionario = EAcepcionAutoProv.Frase
                        'sólo puede utilizarse para identificarlo, no podemos hacer un _cargarProveedor
                        DatoProvEncontrado.valor = datosFactura.colFrasesDescriptivas.Item(nprov)
                        Return True
                    End If
                Next

                'En este punto lo puede tener en cuenta por razón social
                'Si no lo ha encontrado voy a evaluar si el que tiene más repeticiones es un NIF con representación es suficiente para detectar que es un proveedor que no existe en la BBDD
                If Not NifsCandidatos Is Nothing AndAlso NifsCandidatos.Length > 0 Then
                    ' nRepes is UInt16. Each rep starts at 1, so the first candidate always beats
                    ' the initial 0 and nPosNifCandidatoMax never stays -1.
                    Dim nRepes As UInt16
                    Dim nNifs As Integer
                    Dim nif As SNifCandidato
                    Dim nPosNifCandidatoMax As Integer
                    Dim bRepite As Boolean

                    bRepite = False

                    'búsqueda de candidato máximo
                    nRepes = 0
                    nNifs = 0
                    nPosNifCandidatoMax = -1
                    ' A strictly higher count clears the tie flag and an equal count sets it.
                    ' Example: reps 2,3,3 gives a tie, so nothing is chosen. Reps 2,2,3 picks the
                    ' third, because 3 clears the earlier tie. Reps 3,1 picks the first.
                    For Each nif In NifsCandidatos

                        If nif.rep > nRepes Then
                            bRepite = False
                            nRepes = nif.rep
                            nPosNifCandidatoMax = nNifs
                        ElseIf nif.rep = nRepes Then
                            bRepite = True
                        End If
                        nNifs += 1
                    Next
                    If Not bRepite Then
                        'buscar proveedor', cargarlo y salir del sui

                        'Si los proveedores se encuentran cargados en sesión los recargo de sesión
                        If Not DLLCOM.CUserFact.ProveedoresSesion Is Nothing Then
                            ' ProveedoresSesion is indexed by the NIF string of the winning
                            ' candidate. The same reload-or-refresh rule as the direct matches
                            ' applies.
                            If Proveedor Is Nothing OrElse Not Proveedor Is DLLCOM.CUserFact.ProveedoresSesion.Item(NifsCandidatos(nPosNifCandidatoMax).nif) Then
                                Proveedor = DLLCOM.CUserFact.ProveedoresSesion.Item(NifsCandidatos(nPosNifCandidatoMax).nif)
                                If Not Proveedor Is Nothing Then
                                    _cargarProveedores_()
                                End If
                            Else

                                If Not Proveedor Is Nothing Then
                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                        _rellenarListaPlantillas_()
                                    End If
                                End If
                            End If
                        Else
                            ' Without a session list, m_Proveedores is indexed by the same NIF
                            ' key.
                            If Proveedor Is Nothing OrElse Not Proveedor Is DLLCOM.CUserFact.m_Proveedores.Item(NifsCandidatos(nPosNifCandidatoMax).nif) Then
                                Proveedor = DLLCOM.CUserFact.m_Proveedores.Item(NifsCandidatos(nPosNifCandidatoMax).nif)
                                If Not Proveedor Is Nothing Then
                                    _cargarProveedores_()
                                End If
                            Else

                                If Not Proveedor Is Nothing Then
                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                        _rellenarListaPlantillas_()
                                    End If
                                End If
                            End If
                        End If
                        ' True only when the lookup produced a supplier. Otherwise the method
                        ' continues to Return False.
                        If Not Proveedor Is Nothing Then
                            Return True
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Errors here are only logged, with no message box. Finally then clears
                ' bContinuaAutoOCR and the method returns False.
                Log(ex)
            Finally
                bContinuaAutoOCR = False
            End Try
        Catch ex As Exception
            Log(ex)
            ' The user sees the exception text in an information box, and the method returns
            ' False.
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        ' Reached when nothing matched, when a dictionary failed to load, or after a logged error.
        Return False
    End Function
    ''' <summary>
    ''' Indica si el proveedor está en la lista negra y, por lo tanto, no puede ser auto asociado a la factura
    ''' </summary>
    Function EstaEnListaNegra(Proveedor As DLLCOM.CProveedor) As Boolean
        ' The comparison is by reference, so a different CProveedor instance with the same NIF is
        ' not treated as blacklisted here. LocalizarEnDicXML, by contrast, compares NIF strings.
        ' The parameter shadows the form's Proveedor field.
        If Not ListaNegraProveedores Is Nothing AndAlso ListaNegraProveedores.Length > 0 Then
            For Each entidadProv In ListaNegraProveedores
                If entidadProv Is Proveedor Then
                    Return True
                End If
            Next

        End If
        Return False


    End Function
    ''' <summary>
    ''' Localiza si un documento XML contiene la información de un valor del diccionario
    ''' </summary>
    ''' <param name="XMLD">Documento XML que contiene los datos para localizar</param>
    ''' <param name="nombreCol">Nombre de la columna en la que buscar</param>
    ''' <param name="razonBusqueda">String con la búqueda realizar</param>
    ''' <returns>Verdadero si se localiza y carga el proveedor, falso en caso contrario.</returns>
    Function LocalizarEnDicXML(ByVal XMLD As Xml.XmlDocument, ByVal nombreCol As String, ByVal razonBusqueda As String) As Object
        ' Declared As Object but only ever returns True or False. Callers test the result directly
        ' in If, which Option Strict Off allows.
        Try
            ' XPath 1.0 has no lower-case function, so translate maps each capital, including Ñ
            ' and accented vowels, to the lowercase letter at the same position. The two strings
            ' must stay aligned character for character. Attribute characters outside this list
            ' keep their case and then cannot match the .NET-lowered search value.
            Dim diccionario As String = "ABCDEFGHIJKLMNÑOPQRSTUVWXYZÁÉÍÓÚ"
            Dim minusculas As String = "abcdefghijklmnñopqrstuvwxyzáéíóú"
            Dim elRes As Xml.XmlNodeList
            ' The element name is the upper-cased column and the attribute is the lower-cased
            ' column. Example: "EMAIL" selects EMAIL children of the root whose email attribute,
            ' lower-cased, equals the trimmed, lower-cased search text. Every matching node is
            ' expected to carry a nif attribute.
            elRes = XMLD.DocumentElement.SelectNodes(nombreCol.ToUpper & "[translate(@" & nombreCol.ToLower & ", """ & diccionario & """,""" & minusculas & """)=" & LiteralXPath(razonBusqueda.ToLower.Trim) & "]")
            ' No match returns False without touching Proveedor or NifsCandidatos.
            If elRes.Count > 0 Then
                'Nueva funcionalidad hasta encontrar el carácter que corresponde
                If elRes.Count = 1 Then
                    'es distinto a nuestra cuenta y no está en la lista de lista negra?
                    Dim bNoEsLista As Boolean = Not elRes.Item(0).Attributes("nif").Value = CuentaExplotacion.NIF
                    ' The operating account is rejected first, and only otherwise is the blacklist
                    ' scanned by NIF.
                    If bNoEsLista Then
                        If Not ListaNegraProveedores Is Nothing AndAlso ListaNegraProveedores.Length > 0 Then
                            For Each entidadProv In ListaNegraProveedores
                                If elRes.Item(0).Attributes("nif").Value = entidadProv.NIF Then
                                    bNoEsLista = False
                                    Exit For
                                End If
                            Next

                        End If
                    End If
                    If bNoEsLista Then
                        If Not DLLCOM.CUserFact.ProveedoresSesion Is Nothing Then
                            ' The single dictionary hit is resolved through the session list,
                            ' keyed by the node's nif attribute. A different instance is reloaded,
                            ' and the same instance only refreshes its templates.
                            If Proveedor Is Nothing OrElse Not Proveedor Is DLLCOM.CUserFact.ProveedoresSesion.Item(elRes.Item(0).Attributes("nif").Value) Then
                                Proveedor = DLLCOM.CUserFact.ProveedoresSesion.Item(elRes.Item(0).Attributes("nif").Value)
                                If Not Proveedor Is Nothing Then
                                    _cargarProveedores_()
                                End If
                            Else

                                If Not Proveedor Is Nothing Then
                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                        _rellenarListaPlantillas_()
                                    End If
                                End If
                            End If
                        Else
                            ' Without a session list, m_Proveedores is indexed by the same nif
                            ' value.
                            If Proveedor Is Nothing OrElse Not Proveedor Is DLLCOM.CUserFact.m_Proveedores.Item(elRes.Item(0).Attributes("nif").Value) Then
                                Proveedor = DLLCOM.CUserFact.m_Proveedores.Item(elRes.Item(0).Attributes("nif").Value)
                                If Not Proveedor Is Nothing Then
                                    _cargarProveedores_()
                                End If
                            Else

                                If Not Proveedor Is Nothing Then
                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                        _rellenarListaPlantillas_()
                                    End If
                                End If
                            End If
                        End If
                        ' True only when the NIF resolved to a supplier. A rejected or unresolved
                        ' single hit returns False and adds nothing to NifsCandidatos.
                        If Not Proveedor Is Nothing Then
                            Return True
                        End If
                    End If

                Else
                    ' Several hits are tallied into the form-level NifsCandidatos instead of being
                    ' resolved here. Example: nodes with NIFs A, A, B give A with rep 2 and B with
                    ' rep 1, added on top of whatever earlier lookups left.
                    Dim nCand As Integer
                    nCand = 0
                    For Each elementoPosible As Xml.XmlNode In elRes
                        Dim bNoEsLista As Boolean = Not elementoPosible.Attributes("nif").Value = CuentaExplotacion.NIF
                        'Si el NIF es cmo la cuenta de explotación lo descartamos
                        'Si el NIF es lista negra no lo seleccionamos
                        'si en la última selección hay más de un elemento de la misma NIF, no entramos (grabamos en NifsCandidatos e incrementamos el número de repeticiones de ese NIF). El que más veces se repita lo seleccionamos desde el array
                        If bNoEsLista Then
                            ' A candidate is dropped if its NIF belongs to the operating account
                            ' or to any blacklisted supplier.
                            If Not ListaNegraProveedores Is Nothing AndAlso ListaNegraProveedores.Length > 0 Then
                                For Each entidadProv In ListaNegraProveedores
                                    If elementoPosible.Attributes("nif").Value = entidadProv.NIF Then
                                        bNoEsLista = False
                                        Exit For
                                    End If
                                Next

                            End If
                        End If
                        If bNoEsLista Then
                            'buscar en el array
                            Dim encontrado As Boolean
                            encontrado = False
                            If Not NifsCandidatos Is Nothing AndAlso NifsCandidatos.Length > 0 Then
                                ' nCand is set to the current length so that a new candidate can
                                ' be appended at that index.
                                nCand = NifsCandidatos.Length
                                For nPos As Integer = 0 To NifsCandidatos.Length - 1
                                    If elementoPosible.Attributes("nif").Value = NifsCandidatos(nPos).nif Then
                                        encontrado = True
                                        ' The scan does not stop at the first hit, so any
                                        ' duplicate entries would all be incremented. Entries are
                                        ' only ever appended when absent, though.
                                        NifsCandidatos(nPos).rep += 1
                                    End If
                                Next

                            End If

                            'si no se ha encontrado en el array añadir
                            If Not encontrado Then
                                ' ReDim Preserve(nCand) grows the array to nCand + 1 elements and
                                ' keeps the existing entries. The new candidate goes into the last
                                ' slot.
                                ReDim Preserve NifsCandidatos(nCand)
                                NifsCandidatos(nCand).nif = elementoPosible.Attributes("nif").Value
                                NifsCandidatos(nCand).rep = 1
                            End If

                        End If
                    Next
                    ' nCand counts all distinct candidates collected so far, not only those from
                    ' this call. Example: nodes A, A and an empty array give 1, so A is loaded. If
                    ' an earlier lookup already left B, the count is 2 and the choice waits for
                    ' the tie-break in LocalizarProveedor.
                    If Not NifsCandidatos Is Nothing Then nCand = NifsCandidatos.Length
                    'si sólo se ha encontrado uno, cargar proveedor
                    If nCand = 1 Then

                        If Not DLLCOM.CUserFact.ProveedoresSesion Is Nothing Then
                            ' The sole candidate is resolved through the session list first, with
                            ' the same reload-or-refresh rule.
                            If Proveedor Is Nothing OrElse Not Proveedor Is DLLCOM.CUserFact.ProveedoresSesion.Item(NifsCandidatos(0).nif) Then
                                Proveedor = DLLCOM.CUserFact.ProveedoresSesion.Item(NifsCandidatos(0).nif)
                                If Not Proveedor Is Nothing Then
                                    _cargarProveedores_()
                                End If
                            Else

                                If Not Proveedor Is Nothing Then
                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                        _rellenarListaPlantillas_()
                                    End If
                                End If
                            End If
                        Else
                            ' Without a session list, m_Proveedores is indexed by the candidate's
                            ' NIF.
                            If Proveedor Is Nothing OrElse Not Proveedor Is DLLCOM.CUserFact.m_Proveedores.Item(NifsCandidatos(0).nif) Then
                                Proveedor = DLLCOM.CUserFact.m_Proveedores.Item(NifsCandidatos(0).nif)
                                If Not Proveedor Is Nothing Then
                                    _cargarProveedores_()
                                End If
                            Else

                                If Not Proveedor Is Nothing Then
                                    If Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR Then
                                        _rellenarListaPlantillas_()
                                    End If
                                End If
                            End If
                        End If
                        If Not Proveedor Is Nothing Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures such as a missing DocumentElement or nif attribute are logged and treated
            ' as no match.
            Log(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Devuelve el valor como literal de cadena XPath
    ''' </summary>
    Private Shared Function LiteralXPath(ByVal valor As String) As String
        ' XPath 1.0 string literals cannot escape quotes, so the value is wrapped in whichever
        ' quote it does not contain.
        If Not valor.Contains("""") Then Return """" & valor & """"
        If Not valor.Contains("'") Then Return "'" & valor & "'"
        ' When the value contains both kinds of quote, it is split on double quotes and rebuilt
        ' with concat. Example: a"b'c becomes concat("a", '"', "b'c").
        Return "concat(""" & valor.Replace("""", """, '""', """) & """)"
    End Function
    Private Function EncontrarProveedor() As Boolean
        Try
            ' A fresh object is created on each call so that collections from a previously
            ' processed document do not carry over. It is filled from the full OCR result of the
            ' image control.
            obDatosFactura = New BelraFen.clsDatosFacturas

            obDatosFactura.ProcesarResultadoDatosOCR(cntrlEdImg.ResultadoOCRCompleto, "")
            ' The method tries to choose an operating account automatically. The supplier search
            ' needs one, both as a filter and for the direct NIF dereferences.
            If CuentaExplotacion Is Nothing Then
                _seleccionarCuentaExplotacion_()
            End If
            'sin cta explotación no vale la pena realizar nada, además la cta de explotación puede ser un filtro para identificar al proveedor
            If CuentaExplotacion Is Nothing Then
                ' With no operating account, no supplier search is made. OCR runs with the
                ' detection flag set, the controls are re-enabled, and the method returns True
                ' even though no supplier was identified.
                bRealizandoDetectProveedores = True
                btnOCR_Click(btnOCR, New EventArgs)
                HabilitarControlesFinAutoProveedor()
                Return True
            End If
            ' When bNoMasProveedores is set, detection is skipped entirely. Templates are
            ' refreshed if a document type is known, and True is returned without re-enabling the
            ' controls. bContinuaAutoOCR is left True.
            If DLLCOM.CUserFact.bNoMasProveedores Then
                bContinuaAutoOCR = True
                If Not TipoDoc Is Nothing Then
                    _rellenarListaPlantillas_()
                End If
                bRealizandoDetectProveedores = True

                Return True
            End If

            ' Zone creation on the image is blocked while the search runs.
            ' HabilitarControlesFinAutoProveedor lifts this block again.
            cntrlEdImg.EditImageWpf.DeshabilitarCrearZonas = True
            Dim bLocalizado As Boolean
            bLocalizado = LocalizarProveedor(obDatosFactura)
            ' Only the value is cleared after a failed search, so a stale dictionary match is not
            ' reported. DatoProvEncontrado.diccionario keeps its previous value.
            If Not bLocalizado Then DatoProvEncontrado.valor = Nothing
            Return bLocalizado
        Catch ex As Exception
            ' After an error, the function falls off its end and returns the Boolean default,
            ' False.
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Function
    Private Sub HAbrirFrmAutoProveedores()
        Try
            ' With no supplier, the dialog is opened without one and any selection is loaded.
            ' Without a selection, the combo is reassigned through reasignarProveedorCombo.
            If Proveedor Is Nothing Then

                Dim FrmAutoProveedores As New FrmConfigAutoProveedores(obDatosFactura, CuentaExplotacion)
                FrmAutoProveedores.ShowDialog()
                ' The selected item is assigned to Proveedor late-bound, under Option Strict Off.
                If Not FrmAutoProveedores.cmbProveedores.SelectedItem Is Nothing Then
                    Proveedor = FrmAutoProveedores.cmbProveedores.SelectedItem
                    _cargarProveedores_()
                    bContinuaAutoOCR = True
                    If Not TipoDoc Is Nothing Then
                        _rellenarListaPlantillas_()
                    End If
                ElseIf Proveedor Is Nothing Then
                    reasignarProveedorCombo()
                End If
                ' Forms shown with ShowDialog are not disposed when closed, so each branch
                ' disposes its dialog itself.
                FrmAutoProveedores.Dispose()
            Else

                ' The current supplier is passed to the dialog, and a reload happens only when the
                ' selected item is a different instance, compared by reference.
                Dim FrmAutoProveedores As New FrmConfigAutoProveedores(obDatosFactura, Proveedor, CuentaExplotacion)
                FrmAutoProveedores.ShowDialog()
                If CType(FrmAutoProveedores.cmbProveedores.SelectedItem, DLLCOM.CProveedor) IsNot Proveedor Then
                    Proveedor = FrmAutoProveedores.cmbProveedores.SelectedItem
                    _cargarProveedores_()
                    bContinuaAutoOCR = True
                    If Not TipoDoc Is Nothing Then
                        _rellenarListaPlantillas_()
                    End If
                End If
                FrmAutoProveedores.Dispose()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Runs whether or not the dialog succeeded, so the image editor and the right panel
            ' are never left disabled.
            HabilitarControlesFinAutoProveedor()
        End Try

    End Sub
    ''' <summary>
    ''' Realiza todas las operaciones pertinentes para dejar el proveedor como el usuario setttings requiere que esté.
    ''' </summary>
    Private Sub HabilitarControlesFinAutoProveedor()
        ' This undoes the zone-creation block set before the search, re-enables the right panel
        ' and image options, and clears both auto-OCR flags.
        cntrlEdImg.EditImageWpf.DeshabilitarCrearZonas = False
        HabilitacionPanelDerecha(True)
        bIniciadoAutoProvOCR = False
        HabilitarOpcionesImagen()
        bContinuaAutoOCR = False
    End Sub


End Class
