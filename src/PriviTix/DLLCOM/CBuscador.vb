' Searches invoice documents in two ways: by walking folders under the Procesadas directory
' (account, period, supplier NIF, document type) for .tif files, and by loading per-period XML
' index files whose FACTURA nodes are picked with an XPath built from the caller's filters. Public
' Buscar overloads route by document type and pass through the busquedaEnPeriodos helpers to the
' methods that wrap each hit in a CResultado, add it to the shared ColResultados and hand it to
' the callback. DetenBusqueda is reset on entry and tested after each folder, file or node, so
' detenerBusqueda can stop a run. bBuscadoEnFacturasCert stops the folder and index searches from
' calling each other without end.
Imports System.Xml
Imports System.IO
Imports DalteRix
Imports System.Collections.Generic
Imports GartaRia

Namespace DLLCOM
''' <summary>
''' Exposes the class to COM under the three GUID constants below: one for the class, one for its
''' default interface and one for its events interface. The public methods and properties form the
''' COM interface. Registered clients find the class by these values, so changing any of them gives
''' the class a new COM identity.
''' </summary>
<ComClass(CBuscador.ClassId, CBuscador.InterfaceId, CBuscador.EventsId)> _
Public Class CBuscador
#Region "GUID de COM"
    Friend Const ClassId As String = "1d792204-e91c-488d-9b8d-9a01aac1d6c8"
    Friend Const InterfaceId As String = "d85f73d4-5e43-4f6d-9944-2f63e1c08bfc"
    Friend Const EventsId As String = "901d8d34-2fdb-4670-898d-0ac22dc0932a"
#End Region
#Region " Atributos "
    ''' <summary>
    ''' Callback type, invoked once for each CResultado right after it has been added to the
    ''' collection, so a caller can show hits while the search is still running. Every call site
    ''' tests it for Nothing first, so passing Nothing simply turns the callback off.
    ''' </summary>
    Public Delegate Sub _AnnadirAControl(ByVal Resultado As CResultado)

    ''' <summary>
    ''' Guard set by the index-search Buscar overloads only around their nested call to the
    ''' folder-search Buscar, and cleared right after that call. While it is True, the folder search
    ''' does not call back into the index search. Without it, an empty TipoDocumento would make the
    ''' two overloads call each other without end.
    ''' </summary>
    Private bBuscadoEnFacturasCert As Boolean
    ''' <summary>
    ''' Cancellation flag shared by every search routine. Each public entry point sets it to False
    ''' and detenerBusqueda sets it to True. The loops test it after each folder, file or XML node,
    ''' so a run stops at the next check point and results already added stay in the collection.
    ''' </summary>
    Private DetenBusqueda As Boolean
    ''' <summary>
    ''' Sentinel centre name. When a caller passes this text as CentroAdministrativo (compared
    ''' without regard to case), the XPath builders match it literally and also accept documents
    ''' whose centre is 'no asignado', blank or missing.
    ''' </summary>
    Private Const SinCentroAdministrativo As String = "Sin Centro Administrativo"
    ''' <summary>
    ''' Fixed messages whose positions are the numeric codes used by CasoExcepcion: 0 is success, 1
    ''' is stored when the account check fails and 2 when the licence check fails. Code 500 is
    ''' reserved for free text kept in m_UltimaExcepcion. Callers receive these positions as codes,
    ''' so reordering the entries changes what each code means.
    ''' </summary>
    Private Excepciones() As String = New String() {"Éxito", "Acción cancelada por el usuario", "No se tiene licencia correcta"}
    ''' <summary>
    ''' Last error text. It holds either an entry of Excepciones or the Message of an exception
    ''' caught while reading a file or node. A later error overwrites an earlier one, and reading
    ''' UltimaExcepcion clears it.
    ''' </summary>
    Private m_UltimaExcepcion As String
#End Region
#Region " Propiedades "
    ''' <summary>
    ''' Lets callers pass exactly the sentinel text that the XPath builders compare
    ''' CentroAdministrativo against.
    ''' </summary>
    Public ReadOnly Property FiltroDocsSinCentroAdministrativo() As String
        Get
            Return SinCentroAdministrativo
        End Get
    End Property
    ''' <summary>
    ''' Read-once accessor. The Return value is taken first and the Finally block then clears the
    ''' field, so the caller still gets the text. A second read returns an empty string until a new
    ''' error is stored.
    ''' </summary>
    Public ReadOnly Property UltimaExcepcion() As String
        Get
            Try
                Return m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property
#End Region
#Region " Métodos "
    ''' <summary>
    ''' Turns a code back into text. Code 500 returns the free text stored by the string overload,
    ''' read straight from the field so it is not cleared. Any other code indexes Excepciones, so
    ''' only 0 to 2 are valid and anything else throws IndexOutOfRangeException. Example: 2 returns
    ''' the licence message.
    ''' </summary>
    Public Function CasoExcepcion(ByVal Codigo As Integer) As String

        If Codigo = 500 Then
            Return m_UltimaExcepcion
        Else
            Return Excepciones(Codigo)
        End If

    End Function
    ''' <summary>
    ''' Turns a message into a numeric code for callers that prefer integers. Nothing or empty gives
    ''' 0. A text equal to an entry of Excepciones gives its index; Array.IndexOf needs exact case
    ''' and accents. Any other text is stored in m_UltimaExcepcion and gives 500. Example:
    ''' CasoExcepcion("Disk full") returns 500, and CasoExcepcion(500) then returns "Disk full".
    ''' </summary>
    Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer

        Dim indice As Integer
        If String.IsNullOrEmpty(strExcepcion) Then Return 0

        indice = Array.IndexOf(Excepciones, strExcepcion)

        If indice > -1 Then
            Return indice
        Else
            m_UltimaExcepcion = strExcepcion
            Return 500
        End If

    End Function
    ''' <summary>
    ''' Each new instance resets the culture of the current thread as well as doing the base
    ''' construction. The parsing and formatting in every search below depend on that culture.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Under es-ES, Double.TryParse, CDbl and the number-to-text conversions use a comma as the
        ' decimal separator, and Date.Parse reads dates day first. The translate(..., ',', '.')
        ' calls and the yyyyMMdd date handling in the XPath builders are written for this.
        ' Example: 1234.5 is written into an XPath as 1234,5.
        My.Application.ChangeCulture("es-ES")
    End Sub
    Public Sub Buscar(ByVal NifCuentaExplotacion As String,
                      ByVal NumeroDocumento As String,
                      ByVal NifProveedor As String,
                      ByVal TipoDocumento As String,
                      ByVal PeriodoTributario As String,
                      ByVal FuncionQueAnnadeALaLista As _AnnadirAControl)
        DetenBusqueda = False
        ' Nothing is passed for the ByRef collection. Any collection created further down
        ' therefore stays inside this call chain, and hits reach this caller only through the
        ' callback.
        Buscar(NifCuentaExplotacion, NumeroDocumento, NifProveedor, TipoDocumento, PeriodoTributario, Nothing, FuncionQueAnnadeALaLista)
    End Sub
    ''' <summary>
    ''' Collection-only entry. The ByRef ColResultados may arrive as Nothing; the first hit then
    ''' creates it, and the new instance flows back to the caller through the ByRef parameter of
    ''' every level. No callback is made.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String,
                      ByVal NumeroDocumento As String,
                      ByVal NifProveedor As String,
                      ByVal TipoDocumento As String,
                      ByVal PeriodoTributario As String,
                      ByRef ColResultados As ColResultados)
        DetenBusqueda = False
        Buscar(NifCuentaExplotacion, NumeroDocumento, NifProveedor, TipoDocumento, PeriodoTributario, ColResultados, Nothing)
    End Sub
    ''' <summary>
    ''' Main folder-search entry. Certified invoices, certified expense notes and electronic
    ''' invoices go to the index search with every value filter off. Any other TipoDocumento,
    ''' including empty, walks Procesadas\account\period\supplier\type for .tif files, and an empty
    ''' type adds the index search afterwards. Any exception is logged and ends the search without
    ''' storing a message.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String,
                      ByVal NumeroDocumento As String,
                      ByVal NifProveedor As String,
                      ByVal TipoDocumento As String,
                      ByVal PeriodoTributario As String,
                      ByRef ColResultados As ColResultados,
                      ByVal FuncionQueAnnadeALaLista As _AnnadirAControl)
        Try
            DetenBusqueda = False

            ' These three types go straight to the XML index search instead of the folder walk. Or
            ' evaluates all three comparisons, but here the result is the same as with OrElse.
            If TipoDocumento = "Factura Certificada" _
               Or TipoDocumento = "Nota de Gasto Certificada" _
               Or TipoDocumento = "Factura Electrónica" Then
                'Soluciona problema con los períodos prolongados; ésto es:
                '    CARPETA            PERIODO TRIBUTARIO    PERIODO A PROBAR
                '    =======            ==================    ================
                '    201300             2013,2013
                '    201301             2013,2013
                '    201302             2013,2013
                '    201303             2013,2013
                '    201304             2013,2013
                '    201305             2013,2013
                '    BUSCAR-> 201306    2013,2013              201206 201306
                '    201307             2013,2013
                '    201308             2013,2013
                '    201309             2013,2013
                '    201310             2013,2013
                '    201311             2013,2013
                '    201312             2013,2013
                If Not IsNothing(PeriodoTributario) Then
                    ' A comma marks a start,end pair of fiscal years rather than a folder name.
                    ' The account list is loaded on demand into the shared
                    ' CUserFact.m_CuentasExplotacion. When both halves parse as integers,
                    ' PeriodoACarpeta turns the pair into the period value used from then on; if
                    ' either half fails, the comma text is kept unchanged.
                    If PeriodoTributario.Contains(",") Then
                        If CUserFact.m_CuentasExplotacion Is Nothing _
                           Then CUserFact.m_CuentasExplotacion = ObtenerCuentasExplotacion()
                        Dim cuentaExplotacion As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(NifCuentaExplotacion)
                        Dim periodoInicioTributario, periodoFinalTributario As Integer
                        ' The text is split once for each half. For a value such as 2013, the
                        ' second half is empty, TryParse fails and PeriodoTributario stays as it
                        ' was. For 2013,2013, the values 2013 and 2013 are passed to
                        ' PeriodoACarpeta.
                        If _
                            Integer.TryParse(PeriodoTributario.Split(CChar(","))(0), periodoInicioTributario) AndAlso _
                            Integer.TryParse(PeriodoTributario.Split(CChar(","))(1), periodoFinalTributario) _
                            Then
                            PeriodoTributario = PeriodoACarpeta(cuentaExplotacion, periodoInicioTributario,
                                                                periodoFinalTributario)
                        End If
                    End If
                End If

                ' Index search with TipoIva, NRegistroIVA and every range flag off, plus a
                ' trailing empty string. Only account, number, supplier, type and period restrict
                ' the result. PeriodoTributario may already hold the value returned by
                ' PeriodoACarpeta.
                Buscar(NifCuentaExplotacion,
                       NumeroDocumento,
                       NifProveedor,
                       TipoDocumento,
                       PeriodoTributario,
                       Nothing,
                       False,
                       Nothing,
                       Nothing,
                       False,
                       Nothing,
                       Nothing,
                       False,
                       Nothing,
                       Nothing,
                       False,
                       Nothing,
                       Nothing,
                       Nothing,
                       ColResultados,
                       FuncionQueAnnadeALaLista, "")
            Else
                ' When ChequearSiTieneCuentaExplotacion returns False, the search stops before any
                ' folder is touched. Excepciones(1) is left for the caller to read through
                ' UltimaExcepcion or CasoExcepcion.
                If Not ChequearSiTieneCuentaExplotacion() Then
                    m_UltimaExcepcion = Excepciones(1) '"Acción cancelada por el usuario"
                    Exit Sub
                End If

                'Establecemos el directorio de trabajo
                Dim sdirProcesadas As String = CUserFact.m_Configuracion.Procesadas
                ' With an account NIF, only that account's folder is used. Without one, each
                ' subfolder of Procesadas is treated as an account folder in the loop further
                ' down.
                If Not String.IsNullOrEmpty(NifCuentaExplotacion) Then
                    sdirProcesadas = Path.Combine(sdirProcesadas, NifCuentaExplotacion)

                    'Soluciona problema con los períodos prolongados; ésto es:
                    '    CARPETA            PERIODO TRIBUTARIO    PERIODO A PROBAR
                    '    =======            ==================    ================
                    '    201300             2013,2013
                    '    201301             2013,2013
                    '    201302             2013,2013
                    '    201303             2013,2013
                    '    201304             2013,2013
                    '    201305             2013,2013
                    '    BUSCAR-> 201306    2013,2013              201206 201306
                    '    201307             2013,2013
                    '    201308             2013,2013
                    '    201309             2013,2013
                    '    201310             2013,2013
                    '    201311             2013,2013
                    '    201312             2013,2013
                    '=========================================================================
                    If PeriodoTributario.Contains(",") Then
                        ' PeriodoTributario has already been tested with Contains on the line
                        ' above, so it must not be Nothing whenever an account NIF is given. A
                        ' Nothing value raises an exception that the outer Catch logs, and no
                        ' folder is searched. The account list is loaded on first use and kept in
                        ' CUserFact for later calls.
                        If CUserFact.m_CuentasExplotacion Is Nothing _
                           Then CUserFact.m_CuentasExplotacion = ObtenerCuentasExplotacion()
                        Dim cuentaExplotacion As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(NifCuentaExplotacion)
                        Dim periodoInicioTributario, periodoFinalTributario As Integer
                        If _
                            Integer.TryParse(PeriodoTributario.Split(CChar(","))(0), periodoInicioTributario) AndAlso _
                            Integer.TryParse(PeriodoTributario.Split(CChar(","))(1), periodoFinalTributario) _
                            Then
                            PeriodoTributario = PeriodoACarpeta(cuentaExplotacion, periodoInicioTributario,
                                                                periodoFinalTributario)
                        End If
                    End If

                    ' A missing account folder gives no folder hits, but when the type is empty
                    ' the index pass below still runs.
                    If Directory.Exists(sdirProcesadas) Then
                        'Buscamos por periodo->proveedor->documento
                        busquedaEnPeriodos(sdirProcesadas, NumeroDocumento, NifProveedor, TipoDocumento, PeriodoTributario,
                                           ColResultados, FuncionQueAnnadeALaLista)
                    End If
                Else
                    ' Without an account NIF, the period is used as given, a comma pair included.
                    ' busquedaEnPeriodos treats a comma value as "no single period" and walks
                    ' every period folder. The stop flag is tested after each account folder.
                    For Each sdirCuentaEx As String In Directory.GetDirectories(sdirProcesadas)
                        busquedaEnPeriodos(sdirCuentaEx, NumeroDocumento, NifProveedor, TipoDocumento, PeriodoTributario,
                                           ColResultados, FuncionQueAnnadeALaLista)
                        If DetenBusqueda Then Exit For
                    Next

                End If

                ' An empty type means every type, so the XML indexes are searched as well.
                ' bBuscadoEnFacturasCert is True only when this call came from an index-search
                ' overload that has already searched them; skipping in that case ends the chain of
                ' mutual calls.
                If String.IsNullOrEmpty(TipoDocumento) AndAlso Not bBuscadoEnFacturasCert Then
                    Buscar(NifCuentaExplotacion,
                           NumeroDocumento,
                           NifProveedor,
                           TipoDocumento,
                           PeriodoTributario,
                           Nothing,
                           False,
                           Nothing,
                           Nothing,
                           False,
                           Nothing,
                           Nothing,
                           False,
                           Nothing,
                           Nothing,
                           False,
                           Nothing,
                           Nothing,
                           Nothing,
                           ColResultados,
                           FuncionQueAnnadeALaLista, "")
                End If

            End If
        Catch ex As Exception
            ' Errors anywhere in the walk land here and are only logged. m_UltimaExcepcion is not
            ' set, so UltimaExcepcion can be empty after a failed search.
            Log(ex)
        End Try

    End Sub

#Region " Métodos especiales "
    ''' <summary>
    ''' Period level of the folder walk. A single period without a comma names one folder under the
    ''' account, which is searched only if it exists. An empty, Nothing or comma-pair period scans
    ''' every subfolder, stopping early when DetenBusqueda is set. Example: dirInicio C:\Proc\B123
    ''' with period 201306 searches only C:\Proc\B123\201306.
    ''' </summary>
    Private Sub busquedaEnPeriodos(ByVal dirInicio As String,
                                   ByVal NumeroDocumento As String,
                                   ByVal NifProveedor As String,
                                   ByVal TipoDocumento As String,
                                   ByVal periodoTributario As String,
                                   ByRef ColResultados As ColResultados,
                                   ByVal funcionQueAnnadeALista As _AnnadirAControl)
        Try
            If Not String.IsNullOrEmpty(periodoTributario) AndAlso Not periodoTributario.Contains(",") Then

                Dim sdirPeriodo As String = Path.Combine(dirInicio, periodoTributario)
                If Directory.Exists(sdirPeriodo) Then
                    busquedaEnProveedores(sdirPeriodo, NumeroDocumento, NifProveedor, TipoDocumento, ColResultados,
                                          funcionQueAnnadeALista)
                End If
            Else
                For Each sdirPeriodo As String In Directory.GetDirectories(dirInicio)
                    busquedaEnProveedores(sdirPeriodo, NumeroDocumento, NifProveedor, TipoDocumento, ColResultados,
                                          funcionQueAnnadeALista)
                    If DetenBusqueda Then Exit For
                Next
            End If

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same period walk for a list of suppliers. The list is only handed down to the supplier
    ''' level.
    ''' </summary>
    Private Sub busquedaEnPeriodos(ByVal dirInicio As String,
                                   ByVal NumeroDocumento As String,
                                   ByVal proveedores As ColProveedores,
                                   ByVal TipoDocumento As String,
                                   ByVal periodoTributario As String,
                                   ByRef ColResultados As ColResultados,
                                   ByVal funcionQueAnnadeALista As _AnnadirAControl)
        Try
            If Not String.IsNullOrEmpty(periodoTributario) AndAlso Not periodoTributario.Contains(",") Then

                Dim sdirPeriodo As String = Path.Combine(dirInicio, periodoTributario)
                If Directory.Exists(sdirPeriodo) Then
                    busquedaEnProveedores(sdirPeriodo,
                                          NumeroDocumento,
                                          proveedores,
                                          TipoDocumento,
                                          ColResultados,
                                          funcionQueAnnadeALista)
                End If
            Else
                For Each sdirPeriodo As String In Directory.GetDirectories(dirInicio)
                    busquedaEnProveedores(sdirPeriodo,
                                          NumeroDocumento,
                                          proveedores,
                                          TipoDocumento,
                                          ColResultados,
                                          funcionQueAnnadeALista)
                    If DetenBusqueda Then Exit For
                Next

            End If

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Supplier level. A NIF selects the single folder named after it, which is skipped silently
    ''' when missing; an empty NIF scans every supplier folder. An exception here, such as an
    ''' unreadable directory, is logged and ends only this period's supplier scan, because the
    ''' caller's loop moves on to the next period.
    ''' </summary>
    Private Sub busquedaEnProveedores(ByVal dirInicio As String, _
                                      ByVal NumeroDocumento As String, _
                                      ByVal NifProveedor As String, _
                                      ByVal TipoDocumento As String, _
                                      ByRef ColResultados As ColResultados, _
                                      ByVal funcionQueAnnadeALista As _AnnadirAControl)
        Try

            If Not String.IsNullOrEmpty(NifProveedor) Then
                Dim sdirProveedor As String = Path.Combine(dirInicio, NifProveedor)
                If Directory.Exists(sdirProveedor) Then
                    busquedaEnTipoDocs(sdirProveedor, NumeroDocumento, TipoDocumento, ColResultados, funcionQueAnnadeALista)
                End If
            Else
                For Each sdirProveedor As String In Directory.GetDirectories(dirInicio)
                    busquedaEnTipoDocs(sdirProveedor, NumeroDocumento, TipoDocumento, ColResultados, funcionQueAnnadeALista)
                    If DetenBusqueda Then Exit For
                Next

            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Supplier level for a list. Each listed NIF folder is tried in list order and missing ones
    ''' are skipped. A Nothing or empty list falls back to every supplier folder, the same as an
    ''' empty single NIF.
    ''' </summary>
    Private Sub busquedaEnProveedores(ByVal dirInicio As String, _
                                      ByVal NumeroDocumento As String, _
                                      ByVal Proveedores As ColProveedores, _
                                      ByVal TipoDocumento As String, _
                                      ByRef ColResultados As ColResultados, _
                                      ByVal funcionQueAnnadeALista As _AnnadirAControl)
        Try

            If Not Proveedores Is Nothing AndAlso Proveedores.Count > 0 Then
                For Each proveedor As CProveedor In Proveedores
                    Dim sdirProveedor As String = Path.Combine(dirInicio, proveedor.NIF)
                    If Directory.Exists(sdirProveedor) Then
                        busquedaEnTipoDocs(sdirProveedor, NumeroDocumento, TipoDocumento, ColResultados, funcionQueAnnadeALista)
                    End If
                Next
            Else
                For Each sdirProveedor As String In Directory.GetDirectories(dirInicio)
                    busquedaEnTipoDocs(sdirProveedor, NumeroDocumento, TipoDocumento, ColResultados, funcionQueAnnadeALista)
                    If DetenBusqueda Then Exit For
                Next
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Type level. A non-empty TipoDocumento names one subfolder of the supplier folder; an empty
    ''' one scans every type folder. Example: C:\Proc\B123\201306\A456 with type Nota searches
    ''' C:\Proc\B123\201306\A456\Nota.
    ''' </summary>
    Private Sub busquedaEnTipoDocs(ByVal sdirProveedor As String, _
                                   ByVal NumeroDocumento As String, _
                                   ByVal TipoDocumento As String, _
                                   ByRef ColResultados As ColResultados, _
                                   ByVal funcionQueAnnadeALista As _AnnadirAControl)
        Try
            If Not String.IsNullOrEmpty(TipoDocumento) Then
                Dim sDirDondeBuscar As String = Path.Combine(sdirProveedor, TipoDocumento)
                If Directory.Exists(sDirDondeBuscar) Then
                    busquedaAdicionArchivos(sDirDondeBuscar, NumeroDocumento, ColResultados, funcionQueAnnadeALista)
                End If
            Else
                For Each sDirDondeBuscar As String In Directory.GetDirectories(sdirProveedor)
                    busquedaAdicionArchivos(sDirDondeBuscar, NumeroDocumento, ColResultados, funcionQueAnnadeALista)
                    If DetenBusqueda Then Exit For
                Next
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Leaf of the folder walk. It lists the .tif files of one type folder and turns each into a
    ''' CResultado built from the file path. With a number, the pattern is the number passed through
    ''' GartaRia.M_Arrays.adaptStrANombreFichero followed by *.tif, so files whose names start with
    ''' that text match. With no number, every .tif file is taken.
    ''' </summary>
    Private Sub busquedaAdicionArchivos(ByVal sDirDondeBuscar As String, _
                                         ByVal NumeroDocumento As String, _
                                         ByRef ColResultados As ColResultados, _
                                         ByVal funcionQueAnnadeALista As _AnnadirAControl)
        Dim sFiltro As String = ".tif"
        If Not IsNothing(NumeroDocumento) AndAlso Not String.IsNullOrEmpty(NumeroDocumento) Then
            sFiltro = GartaRia.M_Arrays.adaptStrANombreFichero(NumeroDocumento, False) & "*" & sFiltro
        Else
            sFiltro = "*" & sFiltro
        End If
        ' Directory.GetFiles builds the whole list before the loop starts, so files added during
        ' the loop are not seen.
        For Each sArchivo As String In Directory.GetFiles(sDirDondeBuscar, sFiltro)
            ' Each file has its own Try. A file that CResultado cannot handle stores its message
            ' in m_UltimaExcepcion, is logged and skipped, and the loop continues with the next
            ' file.
            Try
                Dim datosResultado As New CResultado(sArchivo)

                ' The collection is created on the first hit only. Because it is ByRef at every
                ' level, the caller's variable receives the new instance; if it was Nothing on
                ' entry and there are no hits, it stays Nothing.
                If ColResultados Is Nothing Then ColResultados = New ColResultados
                ColResultados.Add(datosResultado)
                If Not funcionQueAnnadeALista Is Nothing Then funcionQueAnnadeALista(datosResultado)

                ' The stop test comes after the hit has been added and reported, so a stop takes
                ' effect once the current file has been delivered.
                If DetenBusqueda Then Exit Sub
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Log(ex)
            End Try

        Next

    End Sub
#End Region
#End Region
#Region "Métodos para la búsqueda en el indice"
    ''' <summary>
    ''' Index search for one supplier NIF. It checks the licence and the account, and picks the
    ''' account when there is at most one. It reads the XML indexes when the type is empty, one of
    ''' the three certified or electronic types, or Copia Auténtica (ENI). For a plain lookup
    ''' without value filters it also runs the folder search. Each early exit leaves its reason in
    ''' m_UltimaExcepcion or CUserFact.MensajesError.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String,
                      ByVal NumeroDocumento As String,
                      ByVal NifProveedor As String,
                      ByVal TipoDocumento As String,
                      ByVal PeriodoTributario As String,
                      ByVal TipoIva As String,
                      ByVal BaseImponible As Boolean,
                      ByVal BaseImponibleDesde As String,
                      ByVal BaseImponibleHasta As String,
                      ByVal ImporteIva As Boolean,
                      ByVal ImporteIvaDesde As String,
                      ByVal ImporteIvaHasta As String,
                      ByVal Fecha As Boolean,
                      ByVal FechaDesde As String,
                      ByVal FechaHasta As String,
                      ByVal Total As Boolean,
                      ByVal TotalDesde As String,
                      ByVal TotalHasta As String,
                      ByVal NRegistroIVA As String,
                      ByRef ColResultados As ColResultados,
                      ByVal FuncionQueAnnadeALaLista As _AnnadirAControl,
                      Optional ByVal UsuarioWeb As String = "")
        Try
            DetenBusqueda = False

            ' The licence check runs before anything else. Without a valid licence, no folder or
            ' file is read and Excepciones(2) is left for the caller.
            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(2) '"No se tiene licencia correcta"
                Exit Sub
            End If

            If Not ChequearSiTieneCuentaExplotacion() Then
                m_UltimaExcepcion = Excepciones(1) '"Acción cancelada por el usuario"
                Exit Sub
            End If
            ' With no account NIF and more than one account, the search does not guess: it leaves
            ' a message in CUserFact.MensajesError (not in m_UltimaExcepcion) and returns. And
            ' evaluates both sides, so ObtenerCuentasExplotacion is called even when a NIF is
            ' given.
            If String.IsNullOrEmpty(NifCuentaExplotacion) _
               And ObtenerCuentasExplotacion.Count > 1 Then
                CUserFact.MensajesError = "Defina antes la cuenta de explotación."
                Exit Sub
            Else
                ' With a single account, its NIF is filled in, so the one-account path below is
                ' taken.
                If String.IsNullOrEmpty(NifCuentaExplotacion) Then
                    NifCuentaExplotacion = ObtenerCuentasExplotacion.ArrayCuentasExplotacion(0).NIF
                End If
            End If

            ' Outcome of this test: an empty type, Factura Certificada, Nota de Gasto Certificada,
            ' Factura Electrónica and Copia Auténtica (ENI) reach the index search. Any other
            ' non-empty type skips it and is left to the folder search below.
            If Not (Not String.IsNullOrEmpty(TipoDocumento) AndAlso _
                    TipoDocumento <> "Factura Certificada" AndAlso _
                    TipoDocumento <> "Nota de Gasto Certificada" AndAlso _
                    TipoDocumento <> "Factura Electrónica") _
               OrElse TipoDocumento = "Copia Auténtica (ENI)" Then
                'Buscamos en facturas certificadas o notas de gasto

                'Establecemos el directorio de trabajo
                Dim sdirProcesadas As String = CUserFact.m_Configuracion.Procesadas
                If Not String.IsNullOrEmpty(NifCuentaExplotacion) Then
                    sdirProcesadas = Path.Combine(sdirProcesadas, NifCuentaExplotacion)
                    ' The period helper called here also takes the type and UsuarioWeb. With
                    ' CentroAdministrativo as Nothing, it expands an empty type into every
                    ' configured type and follows the GestionPeriodosCerrados setting.
                    If Directory.Exists(sdirProcesadas) Then
                        'Buscamos por periodo->proveedor->documento
                        busquedaEnPeriodos(sdirProcesadas, NumeroDocumento, NifProveedor, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, Nothing, TipoDocumento, UsuarioWeb)
                    End If
                Else
                    ' Without a NIF, every subfolder of Procesadas is searched as an account, and
                    ' the loop stops between accounts when DetenBusqueda is set.
                    For Each sdirCuentaEx As String In Directory.GetDirectories(sdirProcesadas)
                        ' This call goes to the period helper that has no type parameter, so
                        ' neither the type nor UsuarioWeb is passed on for these accounts.
                        busquedaEnPeriodos(sdirCuentaEx, NumeroDocumento, NifProveedor, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, Nothing)
                        If DetenBusqueda Then Exit For
                    Next

                End If
            End If


            ' The folder search is added only for a plain lookup: no TipoIva, no NRegistroIVA, no
            ' range flags, and a type that is not one of the three index-only types. Copia
            ' Auténtica (ENI) passes this test, so a plain ENI lookup reaches both the indexes and
            ' the folders.
            If (String.IsNullOrEmpty(TipoIva) AndAlso String.IsNullOrEmpty(NRegistroIVA) AndAlso _
                        Not BaseImponible AndAlso Not ImporteIva AndAlso Not Fecha) AndAlso _
                        Not Total AndAlso (String.IsNullOrEmpty(TipoDocumento) OrElse _
                        TipoDocumento <> "Factura Certificada" And TipoDocumento <> "Nota de Gasto Certificada" And TipoDocumento <> "Factura Electrónica") _
            Then
                ' The flag is raised before the nested call and lowered after it, so the folder
                ' search skips its own call back here. That Buscar catches its own exceptions, so
                ' the reset line is reached.
                bBuscadoEnFacturasCert = True
                Buscar(NifCuentaExplotacion, NumeroDocumento, NifProveedor, TipoDocumento, PeriodoTributario, ColResultados, FuncionQueAnnadeALaLista)
                bBuscadoEnFacturasCert = False
            End If

        Catch ex As Exception
            Log(ex)
        End Try

    End Sub
#Region "Métodos especiales para la búsqueda en el indice"
    ''' <summary>
    ''' Period level for the older index search. It takes one named period folder, or every period
    ''' folder of the account when the period is empty, and hands each to the leaf for a single
    ''' supplier NIF. A comma pair is used here as a literal folder name, so it only matches a
    ''' folder named exactly that way.
    ''' </summary>
    Private Sub busquedaEnPeriodos(ByVal sdirCuentaEx As String, _
                                   ByVal NumeroDocumento As String, _
                                   ByVal proveedor As String, _
                                   ByVal periodoTributario As String, _
                                   ByVal TipoIva As String, _
                                   ByVal BaseImponible As Boolean, _
                                   ByVal BaseImponibleDesde As String, _
                                   ByVal BaseImponibleHasta As String, _
                                   ByVal ImporteIva As Boolean, _
                                   ByVal ImporteIvaDesde As String, _
                                   ByVal ImporteIvaHasta As String, _
                                   ByVal Fecha As Boolean, _
                                   ByVal FechaDesde As String, _
                                   ByVal FechaHasta As String, _
                                   ByVal Total As Boolean, _
                                   ByVal TotalDesde As String, _
                                   ByVal TotalHasta As String, _
                                   ByVal NRegistroIVA As String, _
                                   ByRef ColResultados As ColResultados, _
                                   ByVal funcionQueAnnadeALaLista As _AnnadirAControl, Optional ByVal CentroAdministrativo As String = Nothing)
        Try
            If Not String.IsNullOrEmpty(periodoTributario) Then
                Dim sdirPeriodo As String = Path.Combine(sdirCuentaEx, periodoTributario)
                If Directory.Exists(sdirPeriodo) Then
                    busquedaAdicionArchivos(sdirPeriodo, NumeroDocumento, proveedor, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, funcionQueAnnadeALaLista, CentroAdministrativo)
                End If
            Else
                For Each sdirPeriodo As String In Directory.GetDirectories(sdirCuentaEx)
                    busquedaAdicionArchivos(sdirPeriodo, NumeroDocumento, proveedor, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, funcionQueAnnadeALaLista, CentroAdministrativo)
                    If DetenBusqueda Then Exit For
                Next

            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same period walk for a supplier list, handing each folder to the leaf that takes a supplier
    ''' list.
    ''' </summary>
    Private Sub busquedaEnPeriodos(ByVal sdirCuentaEx As String, _
                                   ByVal NumeroDocumento As String, _
                                   ByVal proveedores As ColProveedores, _
                                   ByVal periodoTributario As String, _
                                   ByVal TipoIva As String, _
                                   ByVal BaseImponible As Boolean, _
                                   ByVal BaseImponibleDesde As String, _
                                   ByVal BaseImponibleHasta As String, _
                                   ByVal ImporteIva As Boolean, _
                                   ByVal ImporteIvaDesde As String, _
                                   ByVal ImporteIvaHasta As String, _
                                   ByVal Fecha As Boolean, _
                                   ByVal FechaDesde As String, _
                                   ByVal FechaHasta As String, _
                                   ByVal Total As Boolean, _
                                   ByVal TotalDesde As String, _
                                   ByVal TotalHasta As String, _
                                   ByVal NRegistroIVA As String, _
                                   ByRef ColResultados As ColResultados, _
                                   ByVal funcionQueAnnadeALaLista As _AnnadirAControl, Optional ByVal CentroAdministrativo As String = Nothing)
        Try
            If Not String.IsNullOrEmpty(periodoTributario) Then
                Dim sdirPeriodo As String = Path.Combine(sdirCuentaEx, periodoTributario)
                If Directory.Exists(sdirPeriodo) Then
                    busquedaAdicionArchivos(sdirPeriodo, NumeroDocumento, proveedores, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, funcionQueAnnadeALaLista, CentroAdministrativo)
                End If
            Else
                For Each sdirPeriodo As String In Directory.GetDirectories(sdirCuentaEx)
                    busquedaAdicionArchivos(sdirPeriodo, NumeroDocumento, proveedores, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, funcionQueAnnadeALaLista, CentroAdministrativo)
                    If DetenBusqueda Then Exit For
                Next
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    Private Sub busquedaAdicionArchivos(ByVal sDirDondeBuscar As String, _
                                  ByVal NumeroDocumento As String, _
                                  ByVal proveedor As String, _
                                  ByVal TipoIva As String, _
                                  ByVal BaseImponible As Boolean, _
                                  ByVal BaseImponibleDesde As String, _
                                  ByVal BaseImponibleHasta As String, _
                                  ByVal ImporteIva As Boolean, _
                                  ByVal ImporteIvaDesde As String, _
                                  ByVal ImporteIvaHasta As String, _
                                  ByVal Fecha As Boolean, _
                                  ByVal FechaDesde As String, _
                                  ByVal FechaHasta As String, _
                                  ByVal Total As Boolean, _
                                  ByVal TotalDesde As String, _
                                  ByVal TotalHasta As String, _
                                  ByVal NRegistroIVA As String, _
                                  ByRef ColResultados As ColResultados, _
                                  ByVal funcionQueAnnadeALaLista As _AnnadirAControl, Optional ByVal CentroAdministrativo As String = Nothing)

        Dim xml As XmlDocument
        Dim sArchivo As String
        Try
            'Sólo buscamos en aquellas carpetas que contengan un fichero
            If IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "indFacturas.xml")) Then
                sArchivo = IO.Path.Combine(sDirDondeBuscar, "indFacturas.xml")
            End If

            ' sArchivo is still Nothing when the index file is missing, so the method returns
            ' quietly with no results and no error.
            If Not String.IsNullOrEmpty(sArchivo) Then
                xml = New XmlDocument
                xml.Load(sArchivo)
            Else
                Exit Sub
            End If

            ' primero records whether the opening bracket of the predicate has been written. The
            ' first active filter opens it, each later one adds ' and ', and a single closing
            ' bracket is added at the end. Example: supplier B123 plus number 77 gives
            ' //FACTURAS/FACTURA[@nifproveedor=... and @numfact=...], each value being the XPath
            ' literal made by CUserFact.LiteralXPath.
            Dim xpath As String = "//FACTURAS/FACTURA"
            Dim primero As Boolean = False

            'proveedor
            If Not String.IsNullOrEmpty(proveedor) Then
                primero = True
                ' The supplier clause is the first possible filter, so it opens the bracket
                ' without testing primero.
                xpath += "[@nifproveedor=" & CUserFact.LiteralXPath(proveedor)
            End If

            'TipoIva
            If Not String.IsNullOrEmpty(TipoIva) Then
                ' Every later filter repeats the same step: open the bracket if nothing has opened
                ' it yet, otherwise add ' and ', then append its own clause.
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If
                xpath += "REGISTROIVA/@tipoiva=" & CUserFact.LiteralXPath(TipoIva)
            End If

            'Numero de documento
            If Not String.IsNullOrEmpty(NumeroDocumento) AndAlso NumeroDocumento.Trim <> "*" Then
                ' The enclosing test skips a lone asterisk, even with spaces around it, so it
                ' means any number and adds no clause.
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If

                ' Asterisks are wildcards. After the split, ReDim Preserve cuts the array to the
                ' upper bound that EliminarCadenasVacias returns. A single remaining piece with a
                ' leading asterisk and no trailing one becomes a suffix test. Every other pattern
                ' becomes a prefix test on the first piece plus a contains test for each later
                ' piece.
                If NumeroDocumento.Contains("*") Then
                    Dim o() As String = NumeroDocumento.Split("*"c)
                    ReDim Preserve o(EliminarCadenasVacias(o))
                    If o.Length = 1 AndAlso NumeroDocumento.StartsWith("*") AndAlso Not NumeroDocumento.EndsWith("*") Then
                        ' Suffix test: the substring starts at length(@numfact) - length(suffix) +
                        ' 1. Example: @numfact F00123 (6 characters) with *123 (3 characters)
                        ' starts at 4 and gives 123, which equals the suffix, so the node matches.
                        xpath += "substring(@numfact,string-length(@numfact)-string-length(" & CUserFact.LiteralXPath(o(0)) & ")+1,string-length(@numfact))  = " & CUserFact.LiteralXPath(o(0))
                    Else
                        ' The raw split is taken again, so empty pieces come back. 12* gives
                        ' starts-with 12 plus contains of an empty string, which is always true,
                        ' so it acts as a prefix. *12* gives starts-with of an empty string
                        ' (always true) plus contains 12. Later pieces are tested independently,
                        ' so A*7*3 also matches A37.
                        o = NumeroDocumento.Split("*"c)
                        For i As Integer = 0 To o.Length - 1
                            If i = 0 Then
                                xpath += "starts-with(@numfact," & CUserFact.LiteralXPath(o(i)) & ")"
                            Else
                                xpath += "contains(@numfact," & CUserFact.LiteralXPath(o(i)) & ")"
                            End If

                            If i < o.Length - 1 Then xpath += " and "
                        Next
                    End If
                Else
                    ' Without asterisks, @numfact must equal the number exactly, case included.
                    xpath += "@numfact=" & CUserFact.LiteralXPath(NumeroDocumento)
                End If
            End If

            'BaseImponible
            If BaseImponible Then
                ' Range filters apply only when the BaseImponible flag is True. baead starts at
                ' Double.MaxValue as a no-lower-bound marker. Double.TryParse overwrites it with
                ' the parsed value, or with 0 when parsing fails. A non-numeric lower bound
                ' therefore adds no clause but still makes the upper bound be compared with 0.
                Dim baead As Double = Double.MaxValue

                'BaseImponibleDesde 
                If Not String.IsNullOrEmpty(BaseImponibleDesde) Then
                    ' Under es-ES a point in the input counts as a thousands separator, so 21.5
                    ' parses as 215, while 21,5 parses as 21.5.
                    If Double.TryParse(BaseImponibleDesde, baead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        ' The parsed number is written back with the es-ES comma, for example
                        ' 1234.5 as '1234,5'. translate turns commas into points on both the
                        ' attribute and the literal, so XPath compares 1234.5 with 1234.5 as
                        ' numbers.
                        xpath += "translate(REGISTROIVA/@baseimponible,',','.')  >= translate('" & baead & "',',','.')"
                    End If
                End If

                'BaseImponibleHasta
                If Not String.IsNullOrEmpty(BaseImponibleHasta) Then
                    Dim baesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(BaseImponibleHasta, baesa) Then
                        ' The upper bound is added only when it is not below a parsed lower bound.
                        ' Example: 100 to 50 keeps only >= 100. Blank to 50 keeps <= 50, because
                        ' baead is still Double.MaxValue. abc to 50 also keeps <= 50, since the
                        ' failed parse left baead at 0 and 50 >= 0.
                        If baead < Double.MaxValue Then Comprobar = (baesa >= baead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(REGISTROIVA/@baseimponible,',','.')  <= translate('" & baesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'ImporteIva
            If ImporteIva Then
                ' The VAT amount uses the same scheme on REGISTROIVA/@importeiva. iead starts at
                ' Double.MaxValue, and an upper bound below a parsed lower bound is dropped.
                Dim iead As Double = Double.MaxValue

                'ImporteIvaDesde 
                If Not String.IsNullOrEmpty(ImporteIvaDesde) Then
                    If Double.TryParse(ImporteIvaDesde, iead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        ' Example: an input of 21,5 parses to 21.5, is written back as '21,5' and
                        ' is translated to 21.5 on both sides of the comparison.
                        xpath += "translate(REGISTROIVA/@importeiva,',','.')  >= translate('" & iead & "',',','.')"
                    End If
                End If
                'ImporteIvaHasta
                If Not String.IsNullOrEmpty(ImporteIvaHasta) Then
                    Dim iesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(ImporteIvaHasta, iesa) Then
                        If iead < Double.MaxValue Then Comprobar = (iesa >= iead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(REGISTROIVA/@importeiva,',','.')  <= translate('" & iesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'Fecha------------
            If Fecha Then
                'fechadesde 
                If Not String.IsNullOrEmpty(FechaDesde) Then
                    'comprueba que la fecha haya sido definida en el formato Date
                    Dim Comprobar As Boolean = True
                    ' An eight-character value is only validated, by reshaping it to yyyy-MM-dd
                    ' for Date.TryParse, and is then used unchanged: 20130305 passes, while
                    ' 20131305 fails and clears the bound. Any other length must contain '-' or
                    ' '/' and parse under es-ES (day first), so 05/03/2013 becomes 20130305.
                    ' Anything else clears the bound and adds no clause.
                    If FechaDesde.Length = 8 Then
                        Dim fechadsd As Date
                        If Date.TryParse(FechaDesde.Substring(0, 4) & "-" & FechaDesde.Substring(4, 2) & "-" & FechaDesde.Substring(6, 2), fechadsd) Then
                        Else
                            FechaDesde = ""
                            Comprobar = False
                        End If
                    Else
                        Dim fechadsd As Date
                        If (FechaDesde.Contains("-") OrElse FechaDesde.Contains("/")) AndAlso Date.TryParse(FechaDesde, fechadsd) Then
                            ' Date.Parse uses the same culture as the TryParse just before it, so
                            ' the reformatted value is the date that passed validation.
                            FechaDesde = Format(Date.Parse(FechaDesde), "yyyyMMdd")
                        Else
                            FechaDesde = ""
                            Comprobar = False
                        End If
                    End If
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        ' The bound is appended without quotes, so XPath compares numbers: an
                        ' @fecha of 2013-03-05 loses its dashes and becomes 20130305 before the
                        ' comparison. Clearing FechaDesde on failure lets the upper-bound step
                        ' below see that no lower bound exists.
                        xpath += "translate(@fecha,'-','')  >= " & FechaDesde
                    End If
                End If
                'fechahasta
                If Not String.IsNullOrEmpty(FechaHasta) Then
                    'comprueba que la fecha haya sido definida en el formato Date
                    Dim Comprobar As Boolean = True
                    ' The upper date goes through the same validation and reshaping as the lower
                    ' one.
                    If FechaHasta.Length = 8 Then
                        Dim fechahst As Date
                        If Date.TryParse(FechaHasta.Substring(0, 4) & "-" & FechaHasta.Substring(4, 2) & "-" & FechaHasta.Substring(6, 2), fechahst) Then
                        Else
                            FechaHasta = ""
                            Comprobar = False
                        End If
                    Else
                        Dim fechahst As Date
                        If (FechaHasta.Contains("-") OrElse FechaHasta.Contains("/")) AndAlso Date.TryParse(FechaHasta, fechahst) Then
                            FechaHasta = Format(Date.Parse(FechaHasta), "yyyyMMdd")
                        Else
                            FechaHasta = ""
                            Comprobar = False
                        End If
                    End If
                    ' The upper date is applied only when it is not earlier than the lower one,
                    ' comparing the yyyyMMdd text. With both dates set to 20130305, both bounds
                    ' are applied. If the lower date was rejected, it is blank here and
                    ' the upper date is used alone.
                    If Comprobar AndAlso Not String.IsNullOrEmpty(FechaDesde) Then Comprobar = (FechaHasta >= FechaDesde)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If

                        ' Same numeric comparison as the lower bound, and both bounds are
                        ' inclusive. Example: from 20130305 to 20130305 keeps an invoice whose
                        ' @fecha is 2013-03-05.
                        xpath += "translate(@fecha,'-','')  <= " & FechaHasta
                    End If
                End If
            End If

            'Total
            If Total Then
                ' Totals use the same scheme on the invoice's own @total attribute instead of a
                ' REGISTROIVA child. tead starts at Double.MaxValue.
                Dim tead As Double = Double.MaxValue

                'TotalDesde 
                If Not String.IsNullOrEmpty(TotalDesde) Then
                    If Double.TryParse(TotalDesde, tead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(@total,',','.')  >= translate('" & tead & "',',','.')"
                    End If
                End If
                'TotalHasta
                If Not String.IsNullOrEmpty(TotalHasta) Then
                    Dim tesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(TotalHasta, tesa) Then
                        ' Example: 500 to 100 keeps only >= 500. 100 to 500 gives both clauses, so
                        ' totals of exactly 100 and 500 are included.
                        If tead < Double.MaxValue Then Comprobar = (tesa >= tead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(@total,',','.')  <= translate('" & tesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'centro administrativo
            If Not String.IsNullOrEmpty(CentroAdministrativo) Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If
                ' The centre test is wrapped in parentheses because it may gain alternatives
                ' joined by 'or'; without them, X and A or B would accept every node matching B
                ' whatever X says. translate upper-cases a to z plus á, é, í, ó and ú; ñ and ü are
                ' not in the map. normalize-space trims, and removing spaces makes 'centro  norte'
                ' equal 'CENTRONORTE'.
                xpath = xpath & "(translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') = " & _
                "translate(normalize-space(translate(" & CUserFact.LiteralXPath(CentroAdministrativo) & ",'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','')"

                'Si el centroAdministrativo es FiltroDocsSinCentroAdministrativo, buscamos los documentos sin 
                '   centro administrativo, es decir, no definidos y vacíos.
                If String.Equals(CentroAdministrativo.ToUpper, FiltroDocsSinCentroAdministrativo.ToUpper) Then
                    ' ToUpper on both sides makes the sentinel match in any case. The sentinel
                    ' then also accepts 'no asignado' in any spacing or case, a blank or
                    ' whitespace-only attribute, and a node without the attribute.
                    xpath = xpath & " or " & _
                        "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & _
                        "translate(normalize-space(translate('no asignado','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') or " & _
                        "translate(normalize-space(@centroadministrativo), ' ','') = '' or not(@centroadministrativo)"
                Else

                    'Si el descriptor del centroadministrativo está entre las sinonimias debe buscarlo por el nombre real

                    Dim indiceCarpetaPeriodo As Integer = CUserFact.m_Configuracion.Procesadas.Length

                    ' The search folder is expected to begin with the Procesadas path. The
                    ' character right after that prefix is skipped when it is a backslash, so the
                    ' remainder starts with the account folder. A folder path no longer than the
                    ' prefix throws IndexOutOfRangeException, which the outer Catch logs, and this
                    ' file is skipped.
                    If sDirDondeBuscar(indiceCarpetaPeriodo) = "\" Then indiceCarpetaPeriodo += 1

                    Dim sRutaCompletaDirTrabajo As String = sDirDondeBuscar.Substring(indiceCarpetaPeriodo)

                    ' Example: Procesadas C:\Proc and folder C:\Proc\B123\201306 give the
                    ' remainder B123\201306 and the segments B123 and 201306. The first segment is
                    ' taken as the account NIF.
                    Dim ColCarpetas() As String = sRutaCompletaDirTrabajo.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries)


                    If ColCarpetas.Length > 0 Then
                        Dim carpetaCtaEx As String = ColCarpetas(0) 'Cuenta de explotación

                        Dim CuentaExplotacion As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(carpetaCtaEx)

                        ' Synonyms are added only when the account is found in
                        ' CUserFact.m_CuentasExplotacion, has centres, and obtenCentro returns a
                        ' centre with a non-empty Sinonimos array. Otherwise only the direct name
                        ' comparison above applies.
                        If Not CuentaExplotacion Is Nothing Then
                            If CuentaExplotacion.Centros.Length > 0 Then


                                Dim centroAdm As CCuentaExplotacion.CCentro = CuentaExplotacion.obtenCentro(CentroAdministrativo)

                                If Not centroAdm Is Nothing AndAlso Not centroAdm.Sinonimos Is Nothing AndAlso centroAdm.Sinonimos.Length > 0 Then

                                    ' The ' or ' before the loop joins the first synonym to the
                                    ' main test, and inside the loop ' or ' follows every synonym
                                    ' except the last. Synonyms S1 and S2 therefore give main or
                                    ' S1 or S2 inside the parentheses.
                                    xpath = xpath & " or "

                                    Dim imax As Integer = centroAdm.Sinonimos.GetUpperBound(0)

                                    For i As Integer = 0 To imax

                                        Dim nombreCentro As Object
                                        nombreCentro = centroAdm.Sinonimos(i)

                                        ' Each synonym is folded the same way as the attribute, so
                                        ' a synonym that differs only in case or spacing still
                                        ' matches.
                                        xpath = xpath & "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & "translate(normalize-space(translate('" & nombreCentro & "','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','')"

                                        If i < centroAdm.Sinonimos.GetUpperBound(0) Then
                                            xpath = xpath & " or "
                                        End If

                                    Next

                                End If

                            End If
                        End If

                    End If

                End If

                ' Closes the parenthesis opened with the centre test, after any sentinel or
                ' synonym alternatives.
                xpath = xpath & ")"

            End If

            'Registro IVA
            Try
                ' The VAT register number follows the document-number wildcard idea, but without
                ' the suffix case: the raw split is used. *05 gives starts-with of an empty string
                ' (always true) and contains 05, so it matches any register containing 05. Its own
                ' Try lets a failure here be logged while the rest of the search goes on.
                If Not String.IsNullOrEmpty(NRegistroIVA) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If

                    If NRegistroIVA.Contains("*") Then
                        Dim o() As String = NRegistroIVA.Split("*"c)

                        For i As Integer = 0 To o.Length - 1

                            If i = 0 Then
                                xpath += "starts-with(@numregiva,'" & o(i) & "')"
                            Else
                                xpath += "contains(@numregiva,'" & o(i) & "')"
                            End If

                            If i < o.Length - 1 Then xpath += " and "
                        Next
                    Else
                        xpath += "@numregiva='" & NRegistroIVA & "'"
                    End If
                End If
            Catch ex As Exception
                Log(ex)
            End Try

            ' The bracket is closed only if some filter opened it. With no filters, the path stays
            ' //FACTURAS/FACTURA and every invoice in the file is returned.
            If primero Then xpath += "]"

            Try
                ' The per-node Try keeps one bad node from stopping the rest. The surrounding Try
                ' catches a failure of SelectNodes itself, such as an XPath that does not parse,
                ' and records its message.
                For Each nodo As XmlNode In xml.DocumentElement.SelectNodes(xpath)
                    Try
                        ' Each node is paired with the file's CABECERA element when the result is
                        ' built.
                        Dim resultado As New CResultado(nodo, xml.DocumentElement.Item("CABECERA"))

                        ' When CResultado reports bHaModificado, the in-memory document is written
                        ' back to the same index file at once. A run over several changed nodes
                        ' therefore saves the file once per changed node.
                        If resultado.bHaModificado Then xml.Save(sArchivo)
                        If ColResultados Is Nothing Then ColResultados = New ColResultados
                        ColResultados.Add(resultado)
                        If Not funcionQueAnnadeALaLista Is Nothing Then funcionQueAnnadeALaLista(resultado)
                        ' Stop requests are tested after the current result has reached the
                        ' collection and the callback.
                        If DetenBusqueda Then Exit For
                    Catch ex As Exception
                        m_UltimaExcepcion = ex.Message
                        Log(ex)
                    End Try
                Next
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Log(ex)
            End Try

        Catch ex As Exception
            ' Errors before the node loop, such as a malformed file failing Load, are only logged;
            ' m_UltimaExcepcion is not touched.
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds only the predicate part, starting with "[", to be appended to "//FACTURAS/FACTURA".
    ''' With no filters it returns Nothing, and appending Nothing leaves the path unchanged. The
    ''' filter rules match the inline builder in busquedaAdicionArchivos.
    ''' </summary>
    Private Function ConfigureXpath(ByVal proveedor As String,
                                    ByVal tipodocumento As String,
                                    ByVal tipoIva As String,
                                    ByVal numeroDocumento As String,
                                    ByVal baseImponible As Boolean,
                                    ByVal baseImponibleDesde As String,
                                    ByVal baseImponibleHasta As String,
                                    ByVal fecha As Boolean,
                                    ByVal fechaDesde As String,
                                    ByVal fechaHasta As String,
                                    ByVal importeIva As Boolean,
                                    ByVal importeIvaDesde As String,
                                    ByVal importeIvaHasta As String,
                                    ByVal total As Boolean,
                                    ByVal totalDesde As String,
                                    ByVal totalHasta As String,
                                    ByVal centroAdministrativo As String,
                                    ByVal NRegistroIVA As String,
                                    ByVal sDirDondeBuscar As String) As String

        Dim xpath As String
        Dim primero As Boolean = False

        'proveedor
        If Not String.IsNullOrEmpty(proveedor) Then
            primero = True
            ' Same supplier-first rule as the inline builders: the supplier clause opens the
            ' bracket directly.
            xpath += "[@nifproveedor=" & CUserFact.LiteralXPath(proveedor)
        End If
        'tipodocumento
        If CUserFact.m_Configuracion.GestionPeriodosCerrados = 1 Then

            ' The document-type clause is added only when GestionPeriodosCerrados equals 1, with
            ' the type placed between single quotes as given.
            If Not primero Then
                primero = True
                xpath += "["
            Else
                xpath += " and "
            End If
            xpath += "@tipodocumento='" & tipodocumento & "'"
        End If

        'TipoIva
        If Not String.IsNullOrEmpty(tipoIva) Then
            If Not primero Then
                primero = True
                xpath += "["
            Else
                xpath += " and "
            End If
            xpath += "REGISTROIVA/@tipoiva='" & tipoIva & "'"
        End If

        'Numero de documento
        If Not String.IsNullOrEmpty(numeroDocumento) AndAlso numeroDocumento.Trim <> "*" Then
            If Not primero Then
                primero = True
                xpath += "["
            Else
                xpath += " and "
            End If

            ' The wildcard rules for the number are those of the inline builders: a suffix test
            ' for a single piece that starts with an asterisk, otherwise starts-with for the first
            ' piece and contains for the others.
            If numeroDocumento.Contains("*") Then
                Dim o() As String = numeroDocumento.Split("*"c)
                ReDim Preserve o(EliminarCadenasVacias(o))
                If o.Length = 1 AndAlso numeroDocumento.StartsWith("*") AndAlso Not numeroDocumento.EndsWith("*") Then
                    xpath += "substring(@numfact,string-length(@numfact)-string-length(" & CUserFact.LiteralXPath(o(0)) & ")+1,string-length(@numfact))  = " & CUserFact.LiteralXPath(o(0))
                Else
                    o = numeroDocumento.Split("*"c)
                    For i As Integer = 0 To o.Length - 1
                        If i = 0 Then
                            xpath += "starts-with(@numfact," & CUserFact.LiteralXPath(o(i)) & ")"
                        Else
                            xpath += "contains(@numfact," & CUserFact.LiteralXPath(o(i)) & ")"
                        End If

                        If i < o.Length - 1 Then xpath += " and "
                    Next
                End If
            Else
                xpath += "@numfact=" & CUserFact.LiteralXPath(numeroDocumento)
            End If
        End If


        'BaseImponible
        If baseImponible Then
            Dim baead As Double = Double.MaxValue

            'BaseImponibleDesde 
            If Not String.IsNullOrEmpty(baseImponibleDesde) Then
                ' Same range scheme as the inline builders: a failed parse leaves the lower bound
                ' at 0, and an upper bound below a parsed lower bound is dropped.
                If Double.TryParse(baseImponibleDesde, baead) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If
                    xpath += "translate(REGISTROIVA/@baseimponible,',','.')  >= translate('" & baead & "',',','.')"
                End If
            End If

            'BaseImponibleHasta
            If Not String.IsNullOrEmpty(baseImponibleHasta) Then
                Dim baesa As Double
                Dim Comprobar As Boolean = True
                If Double.TryParse(baseImponibleHasta, baesa) Then
                    If baead < Double.MaxValue Then Comprobar = (baesa >= baead)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(REGISTROIVA/@baseimponible,',','.')  <= translate('" & baesa & "',',','.')"
                    End If
                End If
            End If
        End If

        'ImporteIva
        If importeIva Then
            Dim iead As Double = Double.MaxValue

            'ImporteIvaDesde 
            If Not String.IsNullOrEmpty(importeIvaDesde) Then
                If Double.TryParse(importeIvaDesde, iead) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If
                    xpath += "translate(REGISTROIVA/@importeiva,',','.')  >= translate('" & iead & "',',','.')"
                End If
            End If
            'ImporteIvaHasta
            If Not String.IsNullOrEmpty(importeIvaHasta) Then
                Dim iesa As Double
                Dim Comprobar As Boolean = True
                If Double.TryParse(importeIvaHasta, iesa) Then
                    If iead < Double.MaxValue Then Comprobar = (iesa >= iead)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(REGISTROIVA/@importeiva,',','.')  <= translate('" & iesa & "',',','.')"
                    End If
                End If
            End If
        End If

        'Fecha------------
        If fecha Then
            'fechadesde 
            If Not String.IsNullOrEmpty(fechaDesde) Then
                'comprueba que la fecha haya sido definida en el formato Date
                Dim Comprobar As Boolean = True
                ' Dates are accepted either as eight characters forming a valid yyyyMMdd, or as
                ' text with '-' or '/' parsed under the current culture; any other value is
                ' cleared and adds no clause.
                If fechaDesde.Length = 8 Then
                    Dim fechadsd As Date
                    If Date.TryParse(fechaDesde.Substring(0, 4) & "-" & fechaDesde.Substring(4, 2) & "-" & fechaDesde.Substring(6, 2), fechadsd) Then
                    Else
                        fechaDesde = ""
                        Comprobar = False
                    End If
                Else
                    Dim fechadsd As Date
                    If (fechaDesde.Contains("-") OrElse fechaDesde.Contains("/")) AndAlso Date.TryParse(fechaDesde, fechadsd) Then
                        fechaDesde = Format(Date.Parse(fechaDesde), "yyyyMMdd")
                    Else
                        fechaDesde = ""
                        Comprobar = False
                    End If
                End If
                If Comprobar Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If
                    xpath += "translate(@fecha,'-','')  >= " & fechaDesde
                End If
            End If
            'fechahasta
            If Not String.IsNullOrEmpty(fechaHasta) Then
                'comprueba que la fecha haya sido definida en el formato Date
                Dim Comprobar As Boolean = True
                If fechaHasta.Length = 8 Then
                    Dim fechahst As Date
                    If Date.TryParse(fechaHasta.Substring(0, 4) & "-" & fechaHasta.Substring(4, 2) & "-" & fechaHasta.Substring(6, 2), fechahst) Then
                    Else
                        fechaHasta = ""
                        Comprobar = False
                    End If
                Else
                    Dim fechahst As Date
                    If (fechaHasta.Contains("-") OrElse fechaHasta.Contains("/")) AndAlso Date.TryParse(fechaHasta, fechahst) Then
                        fechaHasta = Format(Date.Parse(fechaHasta), "yyyyMMdd")
                    Else
                        fechaHasta = ""
                        Comprobar = False
                    End If
                End If
                If Comprobar AndAlso Not String.IsNullOrEmpty(fechaDesde) Then Comprobar = (fechaHasta >= fechaDesde)
                If Comprobar Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If

                    xpath += "translate(@fecha,'-','')  <= " & fechaHasta
                End If
            End If
        End If

        'Total
        If total Then
            Dim tead As Double = Double.MaxValue

            'TotalDesde 
            If Not String.IsNullOrEmpty(totalDesde) Then
                If Double.TryParse(totalDesde, tead) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If
                    xpath += "translate(@total,',','.')  >= translate('" & tead & "',',','.')"
                End If
            End If
            'TotalHasta
            If Not String.IsNullOrEmpty(totalHasta) Then
                Dim tesa As Double
                Dim Comprobar As Boolean = True
                If Double.TryParse(totalHasta, tesa) Then
                    If tead < Double.MaxValue Then Comprobar = (tesa >= tead)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(@total,',','.')  <= translate('" & tesa & "',',','.')"
                    End If
                End If
            End If
        End If

        'centro administrativo
        If Not String.IsNullOrEmpty(centroAdministrativo) Then
            If Not primero Then
                primero = True
                xpath += "["
            Else
                xpath += " and "
            End If
            xpath = xpath & "(translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') = " & _
                "translate(normalize-space(translate(" & CUserFact.LiteralXPath(centroAdministrativo) & ",'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','')"

            'Si el centroAdministrativo es FiltroDocsSinCentroAdministrativo, buscamos los documentos sin 
            '   centro administrativo, es decir, no definidos y vacíos.
            If String.Equals(centroAdministrativo.ToUpper, FiltroDocsSinCentroAdministrativo.ToUpper) Then
                xpath = xpath & " or " & _
                    "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & _
                    "translate(normalize-space(translate('no asignado','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') or " & _
                    "translate(normalize-space(@centroadministrativo), ' ','') = '' or not(@centroadministrativo)"
            Else

                'Si el descriptor del centroadministrativo está entre las sinonimias debe buscarlo por el nombre real

                Dim indiceCarpetaPeriodo As Integer = CUserFact.m_Configuracion.Procesadas.Length

                ' Same prefix rule as in the inline builders. This function has a Try only around
                ' the VAT register part, so an IndexOutOfRangeException here reaches the caller's
                ' outer Catch, and that period folder yields no results.
                If sDirDondeBuscar(indiceCarpetaPeriodo) = "\" Then indiceCarpetaPeriodo += 1

                Dim sRutaCompletaDirTrabajo As String = sDirDondeBuscar.Substring(indiceCarpetaPeriodo)

                Dim ColCarpetas() As String = sRutaCompletaDirTrabajo.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries)


                If ColCarpetas.Length > 0 Then
                    Dim carpetaCtaEx As String = ColCarpetas(0) 'Cuenta de explotación

                    Dim CuentaExplotacion As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(carpetaCtaEx)

                    If Not CuentaExplotacion Is Nothing Then
                        If CuentaExplotacion.Centros.Length > 0 Then


                            Dim centroAdm As CCuentaExplotacion.CCentro = CuentaExplotacion.obtenCentro(centroAdministrativo)

                            If Not centroAdm Is Nothing AndAlso Not centroAdm.Sinonimos Is Nothing AndAlso centroAdm.Sinonimos.Length > 0 Then

                                xpath = xpath & " or "

                                Dim imax As Integer = centroAdm.Sinonimos.GetUpperBound(0)

                                For i As Integer = 0 To imax

                                    Dim nombreCentro As Object
                                    nombreCentro = centroAdm.Sinonimos(i)

                                    xpath = xpath & "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & "translate(normalize-space(translate('" & nombreCentro & "','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','')"

                                    If i < centroAdm.Sinonimos.GetUpperBound(0) Then
                                        xpath = xpath & " or "
                                    End If

                                Next

                            End If

                        End If
                    End If

                End If

            End If

            xpath = xpath & ")"

        End If

        'Registro IVA
        Try
            If Not String.IsNullOrEmpty(NRegistroIVA) Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If

                If NRegistroIVA.Contains("*") Then
                    Dim o() As String = NRegistroIVA.Split("*"c)

                    For i As Integer = 0 To o.Length - 1

                        If i = 0 Then
                            xpath += "starts-with(@numregiva,'" & o(i) & "')"
                        Else
                            xpath += "contains(@numregiva,'" & o(i) & "')"
                        End If

                        If i < o.Length - 1 Then xpath += " and "
                    Next
                Else
                    xpath += "@numregiva='" & NRegistroIVA & "'"
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try

        If primero Then
            xpath += "]"
        End If

        Return xpath
    End Function

    Private Function ConfigureXpathGestionPeriodos(ByVal proveedor As String,
                                                   ByVal tipodocumento As String,
                                                   ByVal tipoIva As String,
                                                   ByVal numeroDocumento As String,
                                                   ByVal baseImponible As Boolean,
                                                   ByVal baseImponibleDesde As String,
                                                   ByVal baseImponibleHasta As String,
                                                   ByVal fecha As Boolean,
                                                   ByVal fechaDesde As String,
                                                   ByVal fechaHasta As String,
                                                   ByVal importeIva As Boolean,
                                                   ByVal importeIvaDesde As String,
                                                   ByVal importeIvaHasta As String,
                                                   ByVal total As Boolean,
                                                   ByVal totalDesde As String,
                                                   ByVal totalHasta As String,
                                                   ByVal centroAdministrativo As String,
                                                   ByVal NRegistroIVA As String,
                                                   ByVal sDirDondeBuscar As String) As String

        Dim xpath As String
        Dim primero As Boolean = False

        'proveedor
        If Not String.IsNullOrEmpty(proveedor) Then
            primero = True
            ' The supplier is matched on the nif attribute of a PROVEEDOR child rather than on an
            ' attribute of FACTURA itself.
            xpath += "[PROVEEDOR/@nif=" & CUserFact.LiteralXPath(proveedor)
        End If

        'TipoIva
        If Not String.IsNullOrEmpty(tipoIva) Then
            If Not primero Then
                primero = True
                xpath += "["
            Else
                xpath += " and "
            End If
            ' The VAT type is the tipo attribute of a REGISTROIVA under REGISTROSIVA. XPath
            ' compares it as text, so a filter of 21 does not match a value of 21,00.
            xpath += "REGISTROSIVA/REGISTROIVA/@tipo='" & tipoIva & "'"
        End If

        'Numero de documento
        If Not String.IsNullOrEmpty(numeroDocumento) AndAlso numeroDocumento.Trim <> "*" Then
            If Not primero Then
                primero = True
                xpath += "["
            Else
                xpath += " and "
            End If

            If numeroDocumento.Contains("*") Then
                Dim o() As String = numeroDocumento.Split("*"c)
                ReDim Preserve o(EliminarCadenasVacias(o))
                If o.Length = 1 AndAlso numeroDocumento.StartsWith("*") AndAlso Not numeroDocumento.EndsWith("*") Then
                    ' Same wildcard rules as the other builders, applied to @numerofactura.
                    xpath += "substring(@numerofactura,string-length(@numerofactura)-string-length(" & CUserFact.LiteralXPath(o(0)) & ")+1,string-length(@numerofactura))  = " & CUserFact.LiteralXPath(o(0))
                Else
                    o = numeroDocumento.Split("*"c)
                    For i As Integer = 0 To o.Length - 1
                        If i = 0 Then
                            xpath += "starts-with(@numerofactura," & CUserFact.LiteralXPath(o(i)) & ")"
                        Else
                            xpath += "contains(@numerofactura," & CUserFact.LiteralXPath(o(i)) & ")"
                        End If

                        If i < o.Length - 1 Then xpath += " and "
                    Next
                End If
            Else
                xpath += "@numerofactura=" & CUserFact.LiteralXPath(numeroDocumento)
            End If
        End If


        'BaseImponible
        If baseImponible Then
            Dim baead As Double = Double.MaxValue

            'BaseImponibleDesde 
            If Not String.IsNullOrEmpty(baseImponibleDesde) Then
                If Double.TryParse(baseImponibleDesde, baead) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If
                    xpath += "translate(REGISTROSIVA/REGISTROIVA/@baseimponible,',','.')  >= translate('" & baead & "',',','.')"
                End If
            End If

            'BaseImponibleHasta
            If Not String.IsNullOrEmpty(baseImponibleHasta) Then
                Dim baesa As Double
                Dim Comprobar As Boolean = True
                If Double.TryParse(baseImponibleHasta, baesa) Then
                    If baead < Double.MaxValue Then Comprobar = (baesa >= baead)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(REGISTROSIVA/REGISTROIVA/@baseimponible,',','.')  <= translate('" & baesa & "',',','.')"
                    End If
                End If
            End If
        End If

        'ImporteIva
        If importeIva Then
            Dim iead As Double = Double.MaxValue

            'ImporteIvaDesde 
            If Not String.IsNullOrEmpty(importeIvaDesde) Then
                If Double.TryParse(importeIvaDesde, iead) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If
                    ' The VAT amount here is the iva attribute of REGISTROSIVA/REGISTROIVA, with
                    ' the same comma-to-point handling.
                    xpath += "translate(REGISTROSIVA/REGISTROIVA/@iva,',','.')  >= translate('" & iead & "',',','.')"
                End If
            End If
            'ImporteIvaHasta
            If Not String.IsNullOrEmpty(importeIvaHasta) Then
                Dim iesa As Double
                Dim Comprobar As Boolean = True
                If Double.TryParse(importeIvaHasta, iesa) Then
                    If iead < Double.MaxValue Then Comprobar = (iesa >= iead)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(REGISTROSIVA/REGISTROIVA/@iva,',','.')  <= translate('" & iesa & "',',','.')"
                    End If
                End If
            End If
        End If

        'Fecha------------
        If fecha Then
            'fechadesde 
            If Not String.IsNullOrEmpty(fechaDesde) Then
                'comprueba que la fecha haya sido definida en el formato Date
                Dim Comprobar As Boolean = True
                If fechaDesde.Length = 8 Then
                    Dim fechadsd As Date
                    If Date.TryParse(fechaDesde.Substring(0, 4) & "-" & fechaDesde.Substring(4, 2) & "-" & fechaDesde.Substring(6, 2), fechadsd) Then
                    Else
                        fechaDesde = ""
                        Comprobar = False
                    End If
                Else
                    Dim fechadsd As Date
                    If (fechaDesde.Contains("-") OrElse fechaDesde.Contains("/")) AndAlso Date.TryParse(fechaDesde, fechadsd) Then
                        fechaDesde = Format(Date.Parse(fechaDesde), "yyyyMMdd")
                    Else
                        fechaDesde = ""
                        Comprobar = False
                    End If
                End If
                If Comprobar Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If
                    ' Same unquoted numeric date comparison as ConfigureXpath, so an @fecha of
                    ' 2013-03-05 is compared as 20130305.
                    xpath += "translate(@fecha,'-','')  >= " & fechaDesde
                End If
            End If
            'fechahasta
            If Not String.IsNullOrEmpty(fechaHasta) Then
                'comprueba que la fecha haya sido definida en el formato Date
                Dim Comprobar As Boolean = True
                If fechaHasta.Length = 8 Then
                    Dim fechahst As Date
                    If Date.TryParse(fechaHasta.Substring(0, 4) & "-" & fechaHasta.Substring(4, 2) & "-" & fechaHasta.Substring(6, 2), fechahst) Then
                    Else
                        fechaHasta = ""
                        Comprobar = False
                    End If
                Else
                    Dim fechahst As Date
                    If (fechaHasta.Contains("-") OrElse fechaHasta.Contains("/")) AndAlso Date.TryParse(fechaHasta, fechahst) Then
                        fechaHasta = Format(Date.Parse(fechaHasta), "yyyyMMdd")
                    Else
                        fechaHasta = ""
                        Comprobar = False
                    End If
                End If
                If Comprobar AndAlso Not String.IsNullOrEmpty(fechaDesde) Then Comprobar = (fechaHasta >= fechaDesde)
                If Comprobar Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If

                    xpath += "translate(@fecha,'-','')  <= " & fechaHasta
                End If
            End If
        End If

        'Total
        If total Then
            Dim tead As Double = Double.MaxValue

            'TotalDesde 
            If Not String.IsNullOrEmpty(totalDesde) Then
                If Double.TryParse(totalDesde, tead) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If
                    xpath += "translate(@total,',','.')  >= translate('" & tead & "',',','.')"
                End If
            End If
            'TotalHasta
            If Not String.IsNullOrEmpty(totalHasta) Then
                Dim tesa As Double
                Dim Comprobar As Boolean = True
                If Double.TryParse(totalHasta, tesa) Then
                    If tead < Double.MaxValue Then Comprobar = (tesa >= tead)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(@total,',','.')  <= translate('" & tesa & "',',','.')"
                    End If
                End If
            End If
        End If

        'centro administrativo
        If Not String.IsNullOrEmpty(centroAdministrativo) Then
            If Not primero Then
                primero = True
                xpath += "["
            Else
                xpath += " and "
            End If
            ' The centre test, the sentinel and the synonym handling are the same as in
            ' ConfigureXpath, applied to @centroadministrativo of each FACTURA.
            xpath &= "(translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') = " &
                     "translate(normalize-space(translate(" & CUserFact.LiteralXPath(centroAdministrativo) & ",'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','')"

            'Si el centroAdministrativo es FiltroDocsSinCentroAdministrativo, buscamos los documentos sin 
            '   centro administrativo, es decir, no definidos y vacíos.
            If String.Equals(centroAdministrativo.ToUpper, FiltroDocsSinCentroAdministrativo.ToUpper) Then
                xpath &= " or " &
                         "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " &
                         "translate(normalize-space(translate('no asignado','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') or " &
                         "translate(normalize-space(@centroadministrativo), ' ','') = '' or not(@centroadministrativo)"
            Else

                'Si el descriptor del centroadministrativo está entre las sinonimias debe buscarlo por el nombre real

                Dim indiceCarpetaPeriodo As Integer = CUserFact.m_Configuracion.Procesadas.Length

                If sDirDondeBuscar(indiceCarpetaPeriodo) = "\" Then indiceCarpetaPeriodo += 1

                Dim sRutaCompletaDirTrabajo As String = sDirDondeBuscar.Substring(indiceCarpetaPeriodo)

                Dim ColCarpetas() As String = sRutaCompletaDirTrabajo.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries)


                If ColCarpetas.Length > 0 Then
                    Dim carpetaCtaEx As String = ColCarpetas(0) 'Cuenta de explotación

                    Dim CuentaExplotacion As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(carpetaCtaEx)

                    If Not CuentaExplotacion Is Nothing Then
                        If CuentaExplotacion.Centros.Length > 0 Then


                            Dim centroAdm As CCuentaExplotacion.CCentro = CuentaExplotacion.obtenCentro(centroAdministrativo)

                            If Not centroAdm Is Nothing AndAlso Not centroAdm.Sinonimos Is Nothing AndAlso centroAdm.Sinonimos.Length > 0 Then

                                xpath = xpath & " or "

                                Dim imax As Integer = centroAdm.Sinonimos.GetUpperBound(0)

                                For i As Integer = 0 To imax

                                    Dim nombreCentro As Object
                                    nombreCentro = centroAdm.Sinonimos(i)

                                    xpath = xpath & "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & "translate(normalize-space(translate('" & nombreCentro & "','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','')"

                                    If i < centroAdm.Sinonimos.GetUpperBound(0) Then
                                        xpath = xpath & " or "
                                    End If

                                Next

                            End If

                        End If
                    End If

                End If

            End If

            xpath = xpath & ")"

        End If

        'Registro IVA
        Try
            If Not String.IsNullOrEmpty(NRegistroIVA) Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If

                If NRegistroIVA.Contains("*") Then
                    Dim o() As String = NRegistroIVA.Split("*"c)

                    For i As Integer = 0 To o.Length - 1

                        If i = 0 Then
                            ' The VAT register number is matched on @numeroregistro, with the same
                            ' wildcard splitting as the other builders.
                            xpath += "starts-with(@numeroregistro,'" & o(i) & "')"
                        Else
                            xpath += "contains(@numeroregistro,'" & o(i) & "')"
                        End If

                        If i < o.Length - 1 Then xpath += " and "
                    Next
                Else
                    xpath += "@numeroregistro='" & NRegistroIVA & "'"
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try

        If primero Then
            xpath += "]"
        End If

        Return xpath
    End Function

#End Region
#End Region
#Region "Métodos de buscar por destinatario"
    ''' <summary>
    ''' Older index leaf for a supplier list. It always reads the period folder's indFacturas.xml,
    ''' whatever type the caller had, and applies the same filters as the single-supplier leaf; only
    ''' the supplier part differs.
    ''' </summary>
    Private Sub busquedaAdicionArchivos(ByVal sDirDondeBuscar As String, _
                                         ByVal NumeroDocumento As String, _
                                         ByVal proveedores As ColProveedores, _
                                         ByVal TipoIva As String, _
                                         ByVal BaseImponible As Boolean, _
                                         ByVal BaseImponibleDesde As String, _
                                         ByVal BaseImponibleHasta As String, _
                                         ByVal ImporteIva As Boolean, _
                                         ByVal ImporteIvaDesde As String, _
                                         ByVal ImporteIvaHasta As String, _
                                         ByVal Fecha As Boolean, _
                                         ByVal FechaDesde As String, _
                                         ByVal FechaHasta As String, _
                                         ByVal Total As Boolean, _
                                         ByVal TotalDesde As String, _
                                         ByVal TotalHasta As String, _
                                         ByVal NRegistroIVA As String, _
                                         ByRef ColResultados As ColResultados, _
                                         ByVal funcionQueAnnadeALaLista As _AnnadirAControl, Optional ByVal CentroAdministrativo As String = Nothing)

        Dim xml As XmlDocument
        Dim sArchivo As String
        Try
            'Sólo buscamos en aquellas carpetas que contengan un fichero
            If IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "indFacturas.xml")) Then
                sArchivo = IO.Path.Combine(sDirDondeBuscar, "indFacturas.xml")
            End If

            If Not String.IsNullOrEmpty(sArchivo) Then
                xml = New XmlDocument
                xml.Load(sArchivo)
            Else
                Exit Sub
            End If

            Dim xpath As String = "//FACTURAS/FACTURA"
            Dim primero As Boolean = False

            'proveedores
            If Not proveedores Is Nothing AndAlso proveedores.Count > 0 Then
                primero = True
                ' Example: suppliers B1 and B2 give [(@nifproveedor=... or @nifproveedor=...), and
                ' later clauses follow with ' and '. The parentheses keep the supplier
                ' alternatives from absorbing those clauses. An empty or Nothing list adds no
                ' supplier clause at all.
                xpath = xpath & "[("
                Dim bEsPrimera As Boolean = True
                For Each proveedor As CProveedor In proveedores
                    If bEsPrimera Then
                        xpath = xpath & "@nifproveedor=" & CUserFact.LiteralXPath(proveedor.NIF)
                        bEsPrimera = False
                    Else
                        xpath = xpath & " or " & "@nifproveedor=" & CUserFact.LiteralXPath(proveedor.NIF)
                    End If
                Next

                xpath = xpath & ")"
            End If

            'TipoIva
            If Not String.IsNullOrEmpty(TipoIva) Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If
                ' From here on the clauses are built exactly as in the single-supplier leaf.
                xpath += "REGISTROIVA/@tipoiva='" & TipoIva & "'"
            End If

            'Numero de documento
            If Not String.IsNullOrEmpty(NumeroDocumento) AndAlso NumeroDocumento.Trim <> "*" Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If

                If NumeroDocumento.Contains("*") Then
                    Dim o() As String = NumeroDocumento.Split("*"c)
                    ReDim Preserve o(EliminarCadenasVacias(o))
                    If o.Length = 1 AndAlso NumeroDocumento.StartsWith("*") AndAlso Not NumeroDocumento.EndsWith("*") Then
                        xpath += "substring(@numfact,string-length(@numfact)-string-length(" & CUserFact.LiteralXPath(o(0)) & ")+1,string-length(@numfact))  = " & CUserFact.LiteralXPath(o(0))
                    Else
                        o = NumeroDocumento.Split("*"c)
                        For i As Integer = 0 To o.Length - 1
                            If i = 0 Then
                                xpath += "starts-with(@numfact," & CUserFact.LiteralXPath(o(i)) & ")"
                            Else
                                xpath += "contains(@numfact," & CUserFact.LiteralXPath(o(i)) & ")"
                            End If

                            If i < o.Length - 1 Then xpath += " and "
                        Next
                    End If
                Else
                    xpath += "@numfact=" & CUserFact.LiteralXPath(NumeroDocumento)
                End If
            End If

            'BaseImponible
            If BaseImponible Then
                Dim baead As Double = Double.MaxValue

                'BaseImponibleDesde 
                If Not String.IsNullOrEmpty(BaseImponibleDesde) Then
                    If Double.TryParse(BaseImponibleDesde, baead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(REGISTROIVA/@baseimponible,',','.')  >= translate('" & baead & "',',','.')"
                    End If
                End If

                'BaseImponibleHasta
                If Not String.IsNullOrEmpty(BaseImponibleHasta) Then
                    Dim baesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(BaseImponibleHasta, baesa) Then
                        If baead < Double.MaxValue Then Comprobar = (baesa >= baead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(REGISTROIVA/@baseimponible,',','.')  <= translate('" & baesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'ImporteIva
            If ImporteIva Then
                Dim iead As Double = Double.MaxValue

                'ImporteIvaDesde 
                If Not String.IsNullOrEmpty(ImporteIvaDesde) Then
                    If Double.TryParse(ImporteIvaDesde, iead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(REGISTROIVA/@importeiva,',','.')  >= translate('" & iead & "',',','.')"
                    End If
                End If
                'ImporteIvaHasta
                If Not String.IsNullOrEmpty(ImporteIvaHasta) Then
                    Dim iesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(ImporteIvaHasta, iesa) Then
                        If iead < Double.MaxValue Then Comprobar = (iesa >= iead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(REGISTROIVA/@importeiva,',','.')  <= translate('" & iesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'Fecha------------
            If Fecha Then
                'fechadesde 
                If Not String.IsNullOrEmpty(FechaDesde) Then
                    'comprueba que la fecha haya sido definida en el formato Date
                    Dim Comprobar As Boolean = True
                    If FechaDesde.Length = 8 Then
                        Dim fechadsd As Date
                        If Date.TryParse(FechaDesde.Substring(0, 4) & "-" & FechaDesde.Substring(4, 2) & "-" & FechaDesde.Substring(6, 2), fechadsd) Then
                        Else
                            FechaDesde = ""
                            Comprobar = False
                        End If
                    Else
                        Dim fechadsd As Date
                        If (FechaDesde.Contains("-") OrElse FechaDesde.Contains("/")) AndAlso Date.TryParse(FechaDesde, fechadsd) Then
                            FechaDesde = Format(Date.Parse(FechaDesde), "yyyyMMdd")
                        Else
                            FechaDesde = ""
                            Comprobar = False
                        End If
                    End If
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(@fecha,'-','')  >= " & FechaDesde
                    End If
                End If
                'fechahasta
                If Not String.IsNullOrEmpty(FechaHasta) Then
                    'comprueba que la fecha haya sido definida en el formato Date
                    Dim Comprobar As Boolean = True
                    If FechaHasta.Length = 8 Then
                        Dim fechahst As Date
                        If Date.TryParse(FechaHasta.Substring(0, 4) & "-" & FechaHasta.Substring(4, 2) & "-" & FechaHasta.Substring(6, 2), fechahst) Then
                        Else
                            FechaHasta = ""
                            Comprobar = False
                        End If
                    Else
                        Dim fechahst As Date
                        If (FechaHasta.Contains("-") OrElse FechaHasta.Contains("/")) AndAlso Date.TryParse(FechaHasta, fechahst) Then
                            FechaHasta = Format(Date.Parse(FechaHasta), "yyyyMMdd")
                        Else
                            FechaHasta = ""
                            Comprobar = False
                        End If
                    End If
                    If Comprobar AndAlso Not String.IsNullOrEmpty(FechaDesde) Then Comprobar = (FechaHasta >= FechaDesde)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If

                        xpath += "translate(@fecha,'-','')  <= " & FechaHasta
                    End If
                End If
            End If

            'Total
            If Total Then
                Dim tead As Double = Double.MaxValue

                'TotalDesde 
                If Not String.IsNullOrEmpty(TotalDesde) Then
                    If Double.TryParse(TotalDesde, tead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(@total,',','.')  >= translate('" & tead & "',',','.')"
                    End If
                End If
                'TotalHasta
                If Not String.IsNullOrEmpty(TotalHasta) Then
                    Dim tesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(TotalHasta, tesa) Then
                        If tead < Double.MaxValue Then Comprobar = (tesa >= tead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(@total,',','.')  <= translate('" & tesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'centro administrativo
            If Not String.IsNullOrEmpty(CentroAdministrativo) Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If
                xpath = xpath & "(translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') = " & _
                "translate(normalize-space(translate(" & CUserFact.LiteralXPath(CentroAdministrativo) & ",'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','')"

                'Si el centroAdministrativo es FiltroDocsSinCentroAdministrativo, buscamos los documentos sin 
                '   centro administrativo, es decir, no definidos y vacíos.
                If String.Equals(CentroAdministrativo.ToUpper, FiltroDocsSinCentroAdministrativo.ToUpper) Then
                    xpath = xpath & " or " & _
                        "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & _
                        "translate(normalize-space(translate('no asignado','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') or " & _
                        "translate(normalize-space(@centroadministrativo), ' ','') = '' or not(@centroadministrativo)"
                Else
                    ' Same account lookup from the folder path as in the single-supplier leaf. A
                    ' folder path no longer than Procesadas throws, and the outer Catch skips this
                    ' file.
                    Dim indiceCarpetaPeriodo As Integer = CUserFact.m_Configuracion.Procesadas.Length

                    If sDirDondeBuscar(indiceCarpetaPeriodo) = "\" Then indiceCarpetaPeriodo += 1

                    Dim sRutaCompletaDirTrabajo As String = sDirDondeBuscar.Substring(indiceCarpetaPeriodo)

                    Dim ColCarpetas() As String = sRutaCompletaDirTrabajo.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries)


                    If ColCarpetas.Length > 0 Then
                        Dim carpetaCtaEx As String = ColCarpetas(0) 'Cuenta de explotación

                        Dim CuentaExplotacion As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(carpetaCtaEx)

                        If Not CuentaExplotacion Is Nothing Then
                            If CuentaExplotacion.Centros.Length > 0 Then


                                Dim centroAdm As CCuentaExplotacion.CCentro = CuentaExplotacion.obtenCentro(CentroAdministrativo)

                                If Not centroAdm Is Nothing AndAlso Not centroAdm.Sinonimos Is Nothing AndAlso centroAdm.Sinonimos.Length > 0 Then

                                    xpath = xpath & " or "

                                    Dim imax As Integer = centroAdm.Sinonimos.GetUpperBound(0)

                                    For i As Integer = 0 To imax

                                        Dim nombreCentro As Object
                                        nombreCentro = centroAdm.Sinonimos(i)

                                        xpath = xpath & "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & "translate(normalize-space(translate('" & nombreCentro & "','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','')"

                                        If i < centroAdm.Sinonimos.GetUpperBound(0) Then
                                            xpath = xpath & " or "
                                        End If


                                    Next

                                End If

                            End If
                        End If

                    End If

                End If

                xpath = xpath & ")"

            End If

            'Registro IVA
            Try
                If Not String.IsNullOrEmpty(NRegistroIVA) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If

                    If NRegistroIVA.Contains("*") Then
                        Dim o() As String = NRegistroIVA.Split("*"c)

                        For i As Integer = 0 To o.Length - 1

                            If i = 0 Then
                                xpath += "starts-with(@numregiva,'" & o(i) & "')"
                            Else
                                xpath += "contains(@numregiva,'" & o(i) & "')"
                            End If

                            If i < o.Length - 1 Then xpath += " and "
                        Next
                    Else
                        xpath += "@numregiva='" & NRegistroIVA & "'"
                    End If
                End If
            Catch ex As Exception
                Log(ex)
            End Try

            ' Closes the predicate only if the supplier group or a later filter opened it.
            If primero Then xpath += "]"


            Try
                For Each nodo As XmlNode In xml.DocumentElement.SelectNodes(xpath)
                    Try
                        Dim resultado As New CResultado(nodo, xml.DocumentElement.Item("CABECERA"))

                        If resultado.bHaModificado Then xml.Save(sArchivo)
                        If ColResultados Is Nothing Then ColResultados = New ColResultados
                        ColResultados.Add(resultado)
                        If Not funcionQueAnnadeALaLista Is Nothing Then funcionQueAnnadeALaLista(resultado)
                        If DetenBusqueda Then Exit For
                    Catch ex As Exception
                        m_UltimaExcepcion = ex.Message
                        Log(ex)
                    End Try
                Next
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Log(ex)
            End Try

        Catch ex As Exception
            Log(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Index search used when closed-period handling is on. For a certified invoice, certified note
    ''' or electronic invoice whose closing file exists in the period folder, that file is read and
    ''' filtered node by node in code. Otherwise indFacturas.xml is read with the predicate from
    ''' ConfigureXpathGestionPeriodos. The file's TIPODOCUMENTO id must match the requested type
    ''' before any node is examined.
    ''' </summary>
    Private Sub busquedaGestionPeriodos(ByVal sDirDondeBuscar As String, _
                                       ByVal NumeroDocumento As String, _
                                       ByVal proveedor As String, _
                                       ByVal TipoIva As String, _
                                       ByVal BaseImponible As Boolean, _
                                       ByVal BaseImponibleDesde As String, _
                                       ByVal BaseImponibleHasta As String, _
                                       ByVal ImporteIva As Boolean, _
                                       ByVal ImporteIvaDesde As String, _
                                       ByVal ImporteIvaHasta As String, _
                                       ByVal Fecha As Boolean, _
                                       ByVal FechaDesde As String, _
                                       ByVal FechaHasta As String, _
                                       ByVal Total As Boolean, _
                                       ByVal TotalDesde As String, _
                                       ByVal TotalHasta As String, _
                                       ByVal NRegistroIVA As String, _
                                       ByRef ColResultados As ColResultados, _
                                       ByVal funcionQueAnnadeALaLista As _AnnadirAControl, Optional ByVal CentroAdministrativo As String = Nothing, Optional ByVal TipoDocumento As String = Nothing, Optional ByVal UsuarioWeb As String = "")

        Dim xml As XmlDocument
        Dim sArchivo As String
        Try
            Try
                ' The default path is set before the closing-file checks. A missing
                ' indFacturas.xml therefore shows up as a Load exception, logged by the Catch
                ' below, rather than as an early return.
                sArchivo = Path.Combine(sDirDondeBuscar, "indFacturas.xml")
                Dim buscarConXPath As Object

                ' buscarConXPath True selects the XPath search. It becomes False only when a
                ' closed-period file was found.
                buscarConXPath = True

                ' Each closing file is tied to one type: PeriodoCerrado.xml to Factura
                ' Certificada, PeriodoCerradoNotas.xml to Nota de Gasto Certificada and
                ' PeriodoCerradoElectronica.xml to Factura Electrónica. Finding one also turns off
                ' the XPath search.
                If TipoDocumento = "Factura Certificada" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "PeriodoCerrado.xml")) Then
                    sArchivo = IO.Path.Combine(sDirDondeBuscar, "PeriodoCerrado.xml")
                    buscarConXPath = False
                ElseIf TipoDocumento = "Nota de Gasto Certificada" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "PeriodoCerradoNotas.xml")) Then
                    sArchivo = IO.Path.Combine(sDirDondeBuscar, "PeriodoCerradoNotas.xml")
                    buscarConXPath = False
                ElseIf TipoDocumento = "Factura Electrónica" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "PeriodoCerradoElectronica.xml")) Then
                    sArchivo = IO.Path.Combine(sDirDondeBuscar, "PeriodoCerradoElectronica.xml")
                    buscarConXPath = False
                End If

                If Not String.IsNullOrEmpty(sArchivo) Then
                    xml = New XmlDocument
                    xml.Load(sArchivo)
                Else
                    Exit Sub
                End If

                Dim xpath As String = "//FACTURAS/FACTURA"

                ' Without a TIPODOCUMENTO element, the file counts as id 1, the id that the test
                ' below pairs with Factura Certificada. The //TIPODOCUMENTO search covers the
                ' whole document. Its tipo attribute is converted to Integer, so a non-numeric
                ' value throws and the Catch below skips the file.
                Dim tipoDocumentoId As Integer = 1

                If Not IsNothing(xml.DocumentElement.SelectSingleNode("//TIPODOCUMENTO")) Then
                    tipoDocumentoId = xml.DocumentElement.SelectSingleNode("//TIPODOCUMENTO").Attributes("tipo").Value
                End If

                ' The RECEPTOR element under the closing record is read once per file and passed
                ' to every result built from that file.
                Dim cabecera As XmlNode = xml.SelectSingleNode("PERIODOCERRADO//CIERRE//RECEPTOR")

                ' VB And binds tighter than Or, so this reads as three pairs: Factura Certificada
                ' with id 1, Nota de Gasto Certificada with 0, and Factura Electrónica with 2. Any
                ' other requested type, or a file whose id does not match, yields no results from
                ' this file.
                If TipoDocumento.Equals("Factura Certificada") And tipoDocumentoId.Equals(1) Or TipoDocumento.Equals("Nota de Gasto Certificada") And tipoDocumentoId.Equals(0) Or TipoDocumento.Equals("Factura Electrónica") And tipoDocumentoId.Equals(2) Then

                    'XPATH Dinamico
                    Try

                        ' This progress call is matched by terminarEsperaPlain in the Finally of
                        ' this block. The outer Finally calls it again, so it also runs when an
                        ' error happens before this point.
                        ComenzarEsperaPlain("Buscando " & TipoDocumento)

                        ' The closed-period file is filtered in code over every FACTURA node by
                        ' reading child elements. The open-period index instead gets the
                        ' attribute-based predicate from ConfigureXpathGestionPeriodos.
                        If Not buscarConXPath Then
                            'Búsqueda sin XPath

                            For Each nodo As XmlNode In xml.DocumentElement.SelectNodes(xpath)
                                Try
                                    Try
                                        If Not String.IsNullOrEmpty(NumeroDocumento) Then
                                            ' Each filter that is set rejects a node with Continue
                                            ' For, which passes through the empty Finally and
                                            ' skips the remaining checks. The number and the VAT
                                            ' register are compared exactly here; asterisks are
                                            ' not expanded.
                                            If nodo.Item("NUMEROFACTURA").InnerText <> NumeroDocumento Then

                                                Continue For
                                            End If
                                        End If

                                        If Not String.IsNullOrEmpty(NRegistroIVA) Then
                                            If nodo.Item("NUMERO_REGISTRO_IVA").InnerText <> NRegistroIVA Then
                                                Continue For
                                            End If
                                        End If

                                        If Not String.IsNullOrEmpty(proveedor) Then
                                            ' The supplier NIF is read from the NIF child of
                                            ' EMISOR.
                                            If nodo.Item("EMISOR").Item("NIF").InnerText <> proveedor Then
                                                Continue For
                                            End If
                                        End If

                                        If Not String.IsNullOrEmpty(TipoIva) Then
                                            ' The VAT type is compared as numbers through CDbl
                                            ' under es-ES, so a filter of 21 matches a node text
                                            ' of 21,00.
                                            If CDbl(nodo.Item("REGISTROSIVA").Item("REGISTROIVA").Item("TIPOIVA").InnerText) <> CDbl(TipoIva) Then
                                                Continue For
                                            End If
                                        End If

                                        If Fecha Then
                                            Dim FechaInicial As DateTime
                                            Dim FechaFinal As DateTime
                                            ' Both date bounds must be eight digits in yyyyMMdd
                                            ' order. Any other shape throws inside the per-node
                                            ' Try, so every node is logged and skipped. Example:
                                            ' 20130101 and 20131231 give 1 January and 31 December
                                            ' 2013.
                                            FechaInicial = New DateTime(Integer.Parse(FechaDesde.Substring(0, 4)), Integer.Parse(FechaDesde.Substring(4, 2)), Integer.Parse(FechaDesde.Substring(6, 2)))
                                            FechaFinal = New DateTime(Integer.Parse(FechaHasta.Substring(0, 4)), Integer.Parse(FechaHasta.Substring(4, 2)), Integer.Parse(FechaHasta.Substring(6, 2)))
                                            ' VB converts the node text to Date for each
                                            ' comparison. A node before the first date or after
                                            ' the second is skipped, so both ends are included.
                                            If nodo.Item("FECHA").InnerText < FechaInicial Or nodo.Item("FECHA").InnerText > FechaFinal Then
                                                Continue For
                                            End If
                                        End If

                                        If BaseImponible Then
                                            ' Both bounds are required once the flag is set: CDbl
                                            ' of an empty string throws, and the node is logged
                                            ' and skipped. The node text is converted to a number
                                            ' for each comparison, so a base of 1500,50 lies
                                            ' within 1000 to 2000.
                                            If _
                                                Not _
                                                (nodo.Item("REGISTROSIVA").Item("REGISTROIVA").Item("BASEIMPONIBLE").InnerText >= CDbl(BaseImponibleDesde) And
                                                 nodo.Item("REGISTROSIVA").Item("REGISTROIVA").Item("BASEIMPONIBLE").InnerText <= CDbl(BaseImponibleHasta)) Then
                                                Continue For
                                            End If
                                        End If

                                        If ImporteIva Then
                                            If _
                                                Not _
                                                (nodo.Item("REGISTROSIVA").Item("REGISTROIVA").Item("IMPORTEIVA").InnerText >= CDbl(ImporteIvaDesde) And
                                                 nodo.Item("REGISTROSIVA").Item("REGISTROIVA").Item("IMPORTEIVA").InnerText <= CDbl(ImporteIvaHasta)) Then
                                                Continue For
                                            End If
                                        End If

                                        ' Totals follow the same rule on the TOTAL child, with
                                        ' both bounds included.
                                        If Total Then
                                            If _
                                                Not _
                                                (nodo.Item("TOTAL").InnerText >= CDbl(TotalDesde) And
                                                 nodo.Item("TOTAL").InnerText <= CDbl(TotalHasta)) Then
                                                Continue For
                                            End If
                                        End If

                                        ' IO.Path.GetFileName of the folder gives its last
                                        ' segment, for example 201306 for C:\Proc\B123\201306. It
                                        ' goes to CResultado together with the RECEPTOR header,
                                        ' the type, the node and UsuarioWeb.
                                        Dim resultado As New CResultado(cabecera, IO.Path.GetFileName(sDirDondeBuscar), TipoDocumento, nodo, UsuarioWeb)

                                        ' A result that reports bHaModificado makes the file just
                                        ' read be written back at once, whether it is a closing
                                        ' file or the index.
                                        If resultado.bHaModificado Then xml.Save(sArchivo)
                                        If ColResultados Is Nothing Then ColResultados = New ColResultados
                                        ColResultados.Add(resultado)
                                        If Not funcionQueAnnadeALaLista Is Nothing Then funcionQueAnnadeALaLista(resultado)
                                        ' Exit For leaves the node loop after the current result;
                                        ' the Finally of the surrounding Try still runs.
                                        If DetenBusqueda Then Exit For
                                    Catch ex As Exception
                                        m_UltimaExcepcion = ex.Message
                                        Log(ex)
                                    End Try
                                Finally

                                End Try
                            Next
                        Else
                            'Búsqueda con XPath
                            xpath = xpath & ConfigureXpathGestionPeriodos(proveedor, TipoDocumento, TipoIva, NumeroDocumento, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, Fecha, FechaDesde, FechaHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Total, TotalDesde, TotalHasta, CentroAdministrativo, NRegistroIVA, sDirDondeBuscar)
                        End If

                        If buscarConXPath Then
                            ' The predicate built above selects the nodes directly. Each becomes a
                            ' CResultado with the same header, period name and UsuarioWeb as in
                            ' the closed-period branch.
                            For Each nodo As XmlNode In xml.DocumentElement.SelectNodes(xpath)
                                Try
                                    Dim resultado As New CResultado(cabecera, IO.Path.GetFileName(sDirDondeBuscar), TipoDocumento, nodo, UsuarioWeb)

                                    If resultado.bHaModificado Then xml.Save(sArchivo)
                                    If ColResultados Is Nothing Then ColResultados = New ColResultados
                                    ColResultados.Add(resultado)
                                    If Not funcionQueAnnadeALaLista Is Nothing Then funcionQueAnnadeALaLista(resultado)
                                    If DetenBusqueda Then Exit For
                                Catch ex As Exception
                                    m_UltimaExcepcion = ex.Message
                                    Log(ex)
                                End Try
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure outside a single node, such as a predicate that does not
                        ' parse, is recorded in m_UltimaExcepcion and logged, and the Finally
                        ' still calls terminarEsperaPlain.
                        m_UltimaExcepcion = ex.Message
                        Log(ex)
                    Finally
                        Threading.Thread.Sleep(100)
                        terminarEsperaPlain()
                    End Try
                End If

            Catch ex As Exception
                ' Errors while choosing or loading the file are only logged.
                Log(ex)
            End Try
        Finally
            terminarEsperaPlain()
        End Try

    End Sub

#End Region

#Region " Búsqueda por lista de proveedores y centro administrativo "

    ''' <summary>
    ''' Callback-only entry for a supplier list. The collection is passed as Nothing, so hits reach
    ''' the caller only through the callback.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String, _
                      ByVal NumeroDocumento As String, _
                      ByVal Proveedores As ColProveedores, _
                      ByVal TipoDocumento As String, _
                      ByVal PeriodoTributario As String, _
                      ByVal FuncionQueAnnadeALaLista As _AnnadirAControl)

        DetenBusqueda = False
        Buscar(NifCuentaExplotacion, NumeroDocumento, Proveedores, TipoDocumento, PeriodoTributario, Nothing, FuncionQueAnnadeALaLista)

    End Sub

    ''' <summary>
    ''' Collection-only entry for a supplier list. As in the single-NIF version, a Nothing
    ''' collection is created on the first hit and returned through ByRef.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String, _
                      ByVal NumeroDocumento As String, _
                      ByVal Proveedores As ColProveedores, _
                      ByVal TipoDocumento As String, _
                      ByVal PeriodoTributario As String, _
                      ByRef ColResultados As ColResultados)

        DetenBusqueda = False
        Buscar(NifCuentaExplotacion, NumeroDocumento, Proveedores, TipoDocumento, PeriodoTributario, ColResultados, Nothing)

    End Sub

    ''' <summary>
    ''' Folder-search entry for a list of suppliers. It mirrors the single-NIF version but hands the
    ''' list down, so each listed NIF folder is visited; an empty list means every supplier.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String, _
                      ByVal NumeroDocumento As String, _
                      ByVal Proveedores As ColProveedores, _
                      ByVal TipoDocumento As String, _
                      ByVal PeriodoTributario As String, _
                      ByRef ColResultados As ColResultados, _
                      ByVal FuncionQueAnnadeALaLista As _AnnadirAControl)
        Try
            DetenBusqueda = False

            ' These three types go to the list-based index search with Nothing as the period, so
            ' every period folder of the account is read and the caller's PeriodoTributario is not
            ' used on this path.
            If TipoDocumento = "Factura Certificada" _
               Or TipoDocumento = "Nota de Gasto Certificada" _
               Or TipoDocumento = "Factura Electrónica" Then
                'No eliminamos los otros busquedas porque vamos a buscar
                'un numero de factura en facturas no certificadas.

                Buscar(NifCuentaExplotacion, NumeroDocumento, Proveedores, TipoDocumento, Nothing, Nothing, False, Nothing,
                       Nothing, False, Nothing, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, Nothing,
                       ColResultados, FuncionQueAnnadeALaLista)
            Else
                ' Same account check as the single-NIF entry: a False result stores Excepciones(1)
                ' and nothing is searched.
                If Not ChequearSiTieneCuentaExplotacion() Then
                    m_UltimaExcepcion = Excepciones(1) '"Acción cancelada por el usuario"
                    Exit Sub
                End If

                'Establecemos el directorio de trabajo
                Dim sdirProcesadas As String = CUserFact.m_Configuracion.Procesadas
                If Not String.IsNullOrEmpty(NifCuentaExplotacion) Then
                    sdirProcesadas = Path.Combine(sdirProcesadas, NifCuentaExplotacion)
                    'Soluciona problema con los períodos prolongados; ésto es:
                    '    CARPETA            PERIODO TRIBUTARIO    PERIODO A PROBAR
                    '    =======            ==================    ================
                    '    201300             2013,2013
                    '    201301             2013,2013
                    '    201302             2013,2013
                    '    201303             2013,2013
                    '    201304             2013,2013
                    '    201305             2013,2013
                    '    BUSCAR-> 201306    2013,2013              201206 201306
                    '    201307             2013,2013
                    '    201308             2013,2013
                    '    201309             2013,2013
                    '    201310             2013,2013
                    '    201311             2013,2013
                    '    201312             2013,2013
                    '=========================================================================
                    If PeriodoTributario.Contains(",") Then
                        ' Same start,end pair conversion as in the single-NIF entry. Here too
                        ' PeriodoTributario must not be Nothing when a NIF is given, because
                        ' Contains is called on it first.
                        If CUserFact.m_CuentasExplotacion Is Nothing _
                           Then CUserFact.m_CuentasExplotacion = ObtenerCuentasExplotacion()
                        Dim cuentaExplotacion As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(NifCuentaExplotacion)
                        Dim periodoInicioTributario, periodoFinalTributario As Integer
                        If _
                            Integer.TryParse(PeriodoTributario.Split(CChar(","))(0), periodoInicioTributario) AndAlso _
                            Integer.TryParse(PeriodoTributario.Split(CChar(","))(1), periodoFinalTributario) _
                            Then
                            PeriodoTributario = PeriodoACarpeta(cuentaExplotacion, periodoInicioTributario,
                                                                periodoFinalTributario)
                        End If
                    End If

                    If Directory.Exists(sdirProcesadas) Then
                        'Buscamos por periodo->proveedor->documento
                        busquedaEnPeriodos(sdirProcesadas, NumeroDocumento, Proveedores, TipoDocumento, PeriodoTributario,
                                           ColResultados, FuncionQueAnnadeALaLista)
                    End If
                Else
                    For Each sdirCuentaEx As String In Directory.GetDirectories(sdirProcesadas)
                        busquedaEnPeriodos(sdirCuentaEx, NumeroDocumento, Proveedores, TipoDocumento, PeriodoTributario,
                                           ColResultados, FuncionQueAnnadeALaLista)
                        If DetenBusqueda Then Exit For
                    Next

                End If

                ' Same recursion guard as in the single-NIF entry, this time calling the
                ' list-based index search with every value filter off.
                If String.IsNullOrEmpty(TipoDocumento) AndAlso Not bBuscadoEnFacturasCert Then
                    Buscar(NifCuentaExplotacion, NumeroDocumento, Proveedores, TipoDocumento, PeriodoTributario, Nothing,
                           False, Nothing, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, False, Nothing,
                           Nothing, Nothing, ColResultados, FuncionQueAnnadeALaLista)
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Index search over a supplier list without a centre filter. It checks the licence and the
    ''' account but does not fill in a missing account, and Copia Auténtica (ENI) is not sent to the
    ''' indexes. An empty type goes to the period helper without a type parameter; any allowed type
    ''' goes to the helper that passes it to a leaf choosing the index file by type.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String, _
                      ByVal NumeroDocumento As String, _
                      ByVal Proveedores As ColProveedores, _
                      ByVal TipoDocumento As String, _
                      ByVal PeriodoTributario As String, _
                      ByVal TipoIva As String, _
                      ByVal BaseImponible As Boolean, _
                      ByVal BaseImponibleDesde As String, _
                      ByVal BaseImponibleHasta As String, _
                      ByVal ImporteIva As Boolean, _
                      ByVal ImporteIvaDesde As String, _
                      ByVal ImporteIvaHasta As String, _
                      ByVal Fecha As Boolean, _
                      ByVal FechaDesde As String, _
                      ByVal FechaHasta As String, _
                      ByVal Total As Boolean, _
                      ByVal TotalDesde As String, _
                      ByVal TotalHasta As String, _
                      ByVal NRegistroIVA As String, _
                      ByRef ColResultados As ColResultados, _
                      ByVal FuncionQueAnnadeALaLista As _AnnadirAControl)
        Try
            DetenBusqueda = False

            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(2) '"No se tiene licencia correcta"
                Exit Sub
            End If

            If Not ChequearSiTieneCuentaExplotacion() Then
                m_UltimaExcepcion = Excepciones(1) '"Acción cancelada por el usuario"
                Exit Sub
            End If

            ' Lets through an empty type and the three index types. Any other non-empty type,
            ' Copia Auténtica (ENI) included, skips the indexes.
            If Not ((Not String.IsNullOrEmpty(TipoDocumento) AndAlso _
                         TipoDocumento <> "Factura Certificada" AndAlso _
                         TipoDocumento <> "Nota de Gasto Certificada") AndAlso _
                         TipoDocumento <> "Factura Electrónica") Then
                'Buscamos en facturas certificadas o notas de gasto

                'Establecemos el directorio de trabajo
                Dim sdirProcesadas As String = CUserFact.m_Configuracion.Procesadas
                If Not String.IsNullOrEmpty(NifCuentaExplotacion) Then
                    sdirProcesadas = Path.Combine(sdirProcesadas, NifCuentaExplotacion)
                    If Directory.Exists(sdirProcesadas) Then
                        'Buscamos por periodo->proveedor->documento
                        If String.IsNullOrEmpty(TipoDocumento) Then
                            ' An empty type goes to the period helper without a type parameter, so
                            ' the type-based choice of index file does not apply.
                            busquedaEnPeriodos(sdirProcesadas, NumeroDocumento, Proveedores, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, Nothing)
                        Else
                            ' A non-empty type goes to the helper whose leaf picks
                            ' indFacturas.xml, indNotas.xml or indElectronica.xml from it.
                            busquedaEnPeriodos(sdirProcesadas, NumeroDocumento, Proveedores, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, Nothing, TipoDocumento)
                        End If
                    End If
                Else
                    For Each sdirCuentaEx As String In Directory.GetDirectories(sdirProcesadas)
                        If String.IsNullOrEmpty(TipoDocumento) Then
                            busquedaEnPeriodos(sdirCuentaEx, NumeroDocumento, Proveedores, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, Nothing)
                        Else
                            busquedaEnPeriodos(sdirCuentaEx, NumeroDocumento, Proveedores, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, Nothing, TipoDocumento)
                        End If
                        If DetenBusqueda Then Exit For
                    Next

                End If
            End If


            ' Same plain-lookup test as in the single-NIF index search. The flag stops the folder
            ' search from calling back here.
            If (String.IsNullOrEmpty(TipoIva) AndAlso String.IsNullOrEmpty(NRegistroIVA) AndAlso _
                Not BaseImponible AndAlso Not ImporteIva AndAlso Not Fecha) AndAlso _
                Not Total AndAlso (String.IsNullOrEmpty(TipoDocumento) OrElse _
                TipoDocumento <> "Factura Certificada" And TipoDocumento <> "Nota de Gasto Certificada" And TipoDocumento <> "Factura Electrónica") _
               Then
                bBuscadoEnFacturasCert = True
                Buscar(NifCuentaExplotacion, NumeroDocumento, Proveedores, TipoDocumento, PeriodoTributario, ColResultados, FuncionQueAnnadeALaLista)
                bBuscadoEnFacturasCert = False
            End If


        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Index search for one supplier NIF with a centre filter. It has the same licence and account
    ''' checks as the other index searches but does not fill in a missing account; without a NIF,
    ''' all account folders are searched. The centre is passed down to the XPath builders. The
    ''' folder search is added only when no centre is given either.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String, _
                      ByVal NumeroDocumento As String, _
                      ByVal NifProveedor As String, _
                      ByVal TipoDocumento As String, _
                      ByVal PeriodoTributario As String, _
                      ByVal TipoIva As String, _
                      ByVal BaseImponible As Boolean, _
                      ByVal BaseImponibleDesde As String, _
                      ByVal BaseImponibleHasta As String, _
                      ByVal ImporteIva As Boolean, _
                      ByVal ImporteIvaDesde As String, _
                      ByVal ImporteIvaHasta As String, _
                      ByVal Fecha As Boolean, _
                      ByVal FechaDesde As String, _
                      ByVal FechaHasta As String, _
                      ByVal Total As Boolean, _
                      ByVal TotalDesde As String, _
                      ByVal TotalHasta As String, _
                      ByVal NRegistroIVA As String, _
                      ByRef ColResultados As ColResultados, _
                      ByVal FuncionQueAnnadeALaLista As _AnnadirAControl, ByVal CentroAdministrativo As String, Optional ByVal usuarioWeb As String = "")
        Try
            DetenBusqueda = False

            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(2) '"No se tiene licencia correcta"
                Exit Sub
            End If

            If Not ChequearSiTieneCuentaExplotacion() Then
                m_UltimaExcepcion = Excepciones(1) '"Acción cancelada por el usuario"
                Exit Sub
            End If

            ' Same type test as the list-based index search: an empty type and the three index
            ' types pass, while Copia Auténtica (ENI) does not.
            If Not ((Not String.IsNullOrEmpty(TipoDocumento) AndAlso _
                         TipoDocumento <> "Factura Certificada" AndAlso _
                         TipoDocumento <> "Nota de Gasto Certificada") AndAlso _
                         TipoDocumento <> "Factura Electrónica") Then
                'Buscamos en facturas certificadas o notas de gasto

                'Establecemos el directorio de trabajo
                Dim sdirProcesadas As String = CUserFact.m_Configuracion.Procesadas
                If Not String.IsNullOrEmpty(NifCuentaExplotacion) Then
                    sdirProcesadas = Path.Combine(sdirProcesadas, NifCuentaExplotacion)
                    ' For a single account, usuarioWeb is passed down. The loop over all accounts
                    ' below passes an empty string instead.
                    If Directory.Exists(sdirProcesadas) Then
                        'Buscamos por periodo->proveedor->documento
                        busquedaEnPeriodos(sdirProcesadas, NumeroDocumento, NifProveedor, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, CentroAdministrativo, TipoDocumento, usuarioWeb)
                    End If
                Else
                    For Each sdirCuentaEx As String In Directory.GetDirectories(sdirProcesadas)
                        busquedaEnPeriodos(sdirCuentaEx, NumeroDocumento, NifProveedor, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, CentroAdministrativo, TipoDocumento, "")
                        If DetenBusqueda Then Exit For
                    Next

                End If
            End If


            ' The folder search runs only when, besides the other filters, no centre is given,
            ' since the folder walk has no way to test a centre.
            If (String.IsNullOrEmpty(TipoIva) AndAlso String.IsNullOrEmpty(NRegistroIVA) AndAlso _
                Not BaseImponible AndAlso Not ImporteIva AndAlso Not Fecha) AndAlso _
                Not Total AndAlso (String.IsNullOrEmpty(CentroAdministrativo)) AndAlso _
                (String.IsNullOrEmpty(TipoDocumento) OrElse _
                TipoDocumento <> "Factura Certificada" And TipoDocumento <> "Nota de Gasto Certificada" And TipoDocumento <> "Factura Electrónica") Then
                bBuscadoEnFacturasCert = True
                Buscar(NifCuentaExplotacion, NumeroDocumento, NifProveedor, TipoDocumento, PeriodoTributario, ColResultados, FuncionQueAnnadeALaLista)
                bBuscadoEnFacturasCert = False
            End If
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Index search with a centre filter for a supplier list. Every period helper call carries the
    ''' type, so the list leaf picks the index file from it. With an empty type, none of its three
    ''' file names applies and no index results come back, leaving only the folder search below.
    ''' </summary>
    Public Sub Buscar(ByVal NifCuentaExplotacion As String, _
                      ByVal NumeroDocumento As String, _
                      ByVal Proveedores As ColProveedores, _
                      ByVal TipoDocumento As String, _
                      ByVal PeriodoTributario As String, _
                      ByVal TipoIva As String, _
                      ByVal BaseImponible As Boolean, _
                      ByVal BaseImponibleDesde As String, _
                      ByVal BaseImponibleHasta As String, _
                      ByVal ImporteIva As Boolean, _
                      ByVal ImporteIvaDesde As String, _
                      ByVal ImporteIvaHasta As String, _
                      ByVal Fecha As Boolean, _
                      ByVal FechaDesde As String, _
                      ByVal FechaHasta As String, _
                      ByVal Total As Boolean, _
                      ByVal TotalDesde As String, _
                      ByVal TotalHasta As String, _
                      ByVal NRegistroIVA As String, _
                      ByRef ColResultados As ColResultados, _
                      ByVal FuncionQueAnnadeALaLista As _AnnadirAControl, ByVal CentroAdministrativo As String, Optional ByVal UsuarioWeb As String = "")
        Try
            DetenBusqueda = False

            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(2) '"No se tiene licencia correcta"
                Exit Sub
            End If

            If Not ChequearSiTieneCuentaExplotacion() Then
                m_UltimaExcepcion = Excepciones(1) '"Acción cancelada por el usuario"
                Exit Sub
            End If

            If Not ((Not String.IsNullOrEmpty(TipoDocumento) AndAlso _
                         TipoDocumento <> "Factura Certificada" AndAlso _
                         TipoDocumento <> "Nota de Gasto Certificada") AndAlso _
                         TipoDocumento <> "Factura Electrónica") Then
                'Buscamos en facturas certificadas o notas de gasto

                'Establecemos el directorio de trabajo
                Dim sdirProcesadas As String = CUserFact.m_Configuracion.Procesadas
                If Not String.IsNullOrEmpty(NifCuentaExplotacion) Then
                    sdirProcesadas = Path.Combine(sdirProcesadas, NifCuentaExplotacion)
                    ' The helper called here always receives the type and the centre, for a single
                    ' account or for each account in the loop below.
                    If Directory.Exists(sdirProcesadas) Then
                        'Buscamos por periodo->proveedor->documento
                        busquedaEnPeriodos(sdirProcesadas, NumeroDocumento, Proveedores, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, CentroAdministrativo, TipoDocumento)
                    End If
                Else
                    For Each sdirCuentaEx As String In Directory.GetDirectories(sdirProcesadas)
                        busquedaEnPeriodos(sdirCuentaEx, NumeroDocumento, Proveedores, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, FuncionQueAnnadeALaLista, CentroAdministrativo, TipoDocumento)
                        If DetenBusqueda Then Exit For
                    Next

                End If
            End If


            ' Plain lookups with no centre also run the list-based folder search, guarded by the
            ' same flag.
            If (String.IsNullOrEmpty(TipoIva) AndAlso String.IsNullOrEmpty(NRegistroIVA) AndAlso _
                Not BaseImponible AndAlso Not ImporteIva AndAlso Not Fecha) AndAlso _
                Not Total AndAlso (String.IsNullOrEmpty(CentroAdministrativo)) AndAlso _
                (String.IsNullOrEmpty(TipoDocumento) OrElse _
                TipoDocumento <> "Factura Certificada" And TipoDocumento <> "Nota de Gasto Certificada" And TipoDocumento <> "Factura Electrónica") Then
                bBuscadoEnFacturasCert = True
                Buscar(NifCuentaExplotacion, NumeroDocumento, Proveedores, TipoDocumento, PeriodoTributario, ColResultados, FuncionQueAnnadeALaLista)
                bBuscadoEnFacturasCert = False
            End If
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Requests a stop. The running search sees the flag at its next check, after the current
    ''' folder, file or node, and returns with the results gathered so far. Buscar runs
    ''' synchronously and each call resets the flag, so this only has effect when called from the
    ''' callback or from another thread during a search.
    ''' </summary>
    Public Sub detenerBusqueda()
        DetenBusqueda = True
    End Sub

    ''' <summary>
    ''' Period level of the newer index search. It collects the target period folders and the types
    ''' to search, then searches each folder once for each type. With GestionPeriodosCerrados equal
    ''' to 0, the per-type index is read through the leaf that uses ConfigureXpath; any other value
    ''' goes through busquedaGestionPeriodos. Example: two period folders, an empty type and three
    ''' configured types give six leaf calls.
    ''' </summary>
    Private Sub busquedaEnPeriodos(ByVal sdirCuentaEx As String, _
                                   ByVal NumeroDocumento As String, _
                                   ByVal proveedor As String, _
                                   ByVal periodoTributario As String, _
                                   ByVal TipoIva As String, _
                                   ByVal BaseImponible As Boolean, _
                                   ByVal BaseImponibleDesde As String, _
                                   ByVal BaseImponibleHasta As String, _
                                   ByVal ImporteIva As Boolean, _
                                   ByVal ImporteIvaDesde As String, _
                                   ByVal ImporteIvaHasta As String, _
                                   ByVal Fecha As Boolean, _
                                   ByVal FechaDesde As String, _
                                   ByVal FechaHasta As String, _
                                   ByVal Total As Boolean, _
                                   ByVal TotalDesde As String, _
                                   ByVal TotalHasta As String, _
                                   ByVal NRegistroIVA As String, _
                                   ByRef ColResultados As ColResultados, _
                                   ByVal funcionQueAnnadeALaLista As _AnnadirAControl, ByVal CentroAdministrativo As String, ByVal TipoDocumento As String, Optional ByVal UsuarioWeb As String = "")

        Try
            'Hacemos una lista con todos los directorios posibles cuyos documentos han de ser buscados
            Dim listaDirsDondeBuscar As New List(Of String)

            'Hacemos una lista de los tipos de documento que vamos a buscar que en el caso de
            '   venir como parámetro no vacío será una lista con un único elemento
            Dim listaTipoDocs As New List(Of String)

            'Buscamos el directorio del Periodo Tributario
            If Not String.IsNullOrEmpty(periodoTributario) Then
                Dim sdirPeriodo As String = Path.Combine(sdirCuentaEx, periodoTributario)
                ' A named period that does not exist leaves the list empty, so nothing is searched
                ' for this account.
                If Directory.Exists(sdirPeriodo) Then listaDirsDondeBuscar.Add(sdirPeriodo)

            Else
                For Each sdirPeriodo As String In Directory.GetDirectories(sdirCuentaEx)
                    listaDirsDondeBuscar.Add(sdirPeriodo)
                Next
            End If

            'Determinamos los tipos de documentos que hay que buscar
            If String.IsNullOrEmpty(TipoDocumento) Then
                ' With an empty type, every Tipo in CUserFact.m_TiposDocumentos is searched in
                ' turn. Types other than the three certified or electronic ones find nothing in
                ' either leaf.
                For Each tipoDoc As CTipoDocumento In CUserFact.m_TiposDocumentos
                    listaTipoDocs.Add(tipoDoc.Tipo)
                Next
            Else
                listaTipoDocs.Add(TipoDocumento)
            End If

            'Buscamos en el directorio  
            For Each sdirAbuscar As String In listaDirsDondeBuscar
                For Each tipoDoc As String In listaTipoDocs

                    If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                        'Gestión de Períodos Cerrados Desactivada
                        busquedaAdicionArchivos(sdirAbuscar, NumeroDocumento, proveedor, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, funcionQueAnnadeALaLista, CentroAdministrativo, tipoDoc)


                    Else
                        ' Only this branch passes UsuarioWeb on to the result builder.
                        busquedaGestionPeriodos(sdirAbuscar, NumeroDocumento, proveedor, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, funcionQueAnnadeALaLista, CentroAdministrativo, tipoDoc, UsuarioWeb)

                    End If

                ' The inner test ends the remaining types for this folder and the outer test ends
                ' the remaining folders, so a stop leaves both loops.
                If DetenBusqueda Then Exit For
                Next

                If DetenBusqueda Then Exit For
            Next

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Period walk for a supplier list with a type. It takes one named folder or every period
    ''' folder and hands each to the list leaf, which picks the index file by type. As in the other
    ''' index period walks, a comma pair is used literally as a folder name.
    ''' </summary>
    Private Sub busquedaEnPeriodos(ByVal sdirCuentaEx As String, _
                                   ByVal NumeroDocumento As String, _
                                   ByVal proveedores As ColProveedores, _
                                   ByVal periodoTributario As String, _
                                   ByVal TipoIva As String, _
                                   ByVal BaseImponible As Boolean, _
                                   ByVal BaseImponibleDesde As String, _
                                   ByVal BaseImponibleHasta As String, _
                                   ByVal ImporteIva As Boolean, _
                                   ByVal ImporteIvaDesde As String, _
                                   ByVal ImporteIvaHasta As String, _
                                   ByVal Fecha As Boolean, _
                                   ByVal FechaDesde As String, _
                                   ByVal FechaHasta As String, _
                                   ByVal Total As Boolean, _
                                   ByVal TotalDesde As String, _
                                   ByVal TotalHasta As String, _
                                   ByVal NRegistroIVA As String, _
                                   ByRef ColResultados As ColResultados, _
                                   ByVal funcionQueAnnadeALaLista As _AnnadirAControl, ByVal CentroAdministrativo As String, ByVal TipoDocumento As String)

        Try
            If Not String.IsNullOrEmpty(periodoTributario) Then
                Dim sdirPeriodo As String = Path.Combine(sdirCuentaEx, periodoTributario)
                If Directory.Exists(sdirPeriodo) Then
                    busquedaAdicionArchivos(sdirPeriodo, NumeroDocumento, proveedores, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, funcionQueAnnadeALaLista, CentroAdministrativo, TipoDocumento)
                End If
            Else
                For Each sdirPeriodo As String In Directory.GetDirectories(sdirCuentaEx)
                    busquedaAdicionArchivos(sdirPeriodo, NumeroDocumento, proveedores, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, funcionQueAnnadeALaLista, CentroAdministrativo, TipoDocumento)
                    If DetenBusqueda Then Exit For
                Next
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Newer index leaf for one supplier. The index file depends on the type: indFacturas.xml for
    ''' certified invoices, indNotas.xml for certified expense notes and indElectronica.xml for
    ''' electronic invoices. The predicate comes from ConfigureXpath, and each result also receives
    ''' the type.
    ''' </summary>
    Private Sub busquedaAdicionArchivos(ByVal sDirDondeBuscar As String, _
                                         ByVal NumeroDocumento As String, _
                                         ByVal proveedor As String, _
                                         ByVal TipoIva As String, _
                                         ByVal BaseImponible As Boolean, _
                                         ByVal BaseImponibleDesde As String, _
                                         ByVal BaseImponibleHasta As String, _
                                         ByVal ImporteIva As Boolean, _
                                         ByVal ImporteIvaDesde As String, _
                                         ByVal ImporteIvaHasta As String, _
                                         ByVal Fecha As Boolean, _
                                         ByVal FechaDesde As String, _
                                         ByVal FechaHasta As String, _
                                         ByVal Total As Boolean, _
                                         ByVal TotalDesde As String, _
                                         ByVal TotalHasta As String, _
                                         ByVal NRegistroIVA As String, _
                                         ByRef ColResultados As ColResultados, _
                                         ByVal funcionQueAnnadeALaLista As _AnnadirAControl, Optional ByVal CentroAdministrativo As String = Nothing, Optional ByVal TipoDocumento As String = Nothing)

        Dim xml As XmlDocument
        Dim sArchivo As String
        Try
            've si el filtro de tipo de documento es "Factura Certificada" o "Nota de Gasto Certificada"(y otro si "Factura Electrónica")
            If TipoDocumento = "Factura Certificada" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "indFacturas.xml")) Then
                sArchivo = IO.Path.Combine(sDirDondeBuscar, "indFacturas.xml")
            ElseIf TipoDocumento = "Nota de Gasto Certificada" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "indNotas.xml")) Then
                sArchivo = IO.Path.Combine(sDirDondeBuscar, "indNotas.xml")
            ElseIf TipoDocumento = "Factura Electrónica" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "indElectronica.xml")) Then
                sArchivo = IO.Path.Combine(sDirDondeBuscar, "indElectronica.xml")
            End If

            ' Any other type, including empty, or a missing file leaves sArchivo as Nothing, and
            ' the method returns with no results and no error.
            If Not String.IsNullOrEmpty(sArchivo) Then
                xml = New XmlDocument
                xml.Load(sArchivo)
            Else
                Exit Sub
            End If

            ' A failure while building the predicate, such as the folder-prefix lookup for the
            ' centre, reaches the outer Try below and ends the search of this file only.
            Dim xpath As String = "//FACTURAS/FACTURA"

            'proveedores
            xpath += ConfigureXpath(proveedor, TipoDocumento, TipoIva, NumeroDocumento, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, Fecha, FechaDesde, FechaHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Total, TotalDesde, TotalHasta, CentroAdministrativo, NRegistroIVA, sDirDondeBuscar)

            Try
                For Each nodo As XmlNode In xml.DocumentElement.SelectNodes(xpath)
                    Try
                        ' Results here also receive the type, as the third CResultado argument.
                        Dim resultado As New CResultado(nodo, xml.DocumentElement.Item("CABECERA"), TipoDocumento)

                        ' Same save rule as the other leaves: each changed result rewrites the
                        ' chosen index file at once.
                        If resultado.bHaModificado Then xml.Save(sArchivo)
                        If ColResultados Is Nothing Then ColResultados = New ColResultados
                        ColResultados.Add(resultado)
                        If Not funcionQueAnnadeALaLista Is Nothing Then funcionQueAnnadeALaLista(resultado)
                        If DetenBusqueda Then Exit For
                    Catch ex As Exception
                        m_UltimaExcepcion = ex.Message
                        Log(ex)
                    End Try
                Next
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Log(ex)
            End Try

        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Newer index leaf for a supplier list. It picks the index file by type exactly like the
    ''' single-supplier leaf, then builds the predicate inline: an OR group of supplier NIFs first,
    ''' followed by the same filters as the older builders.
    ''' </summary>
    Private Sub busquedaAdicionArchivos(ByVal sDirDondeBuscar As String, _
                                         ByVal NumeroDocumento As String, _
                                         ByVal proveedores As ColProveedores, _
                                         ByVal TipoIva As String, _
                                         ByVal BaseImponible As Boolean, _
                                         ByVal BaseImponibleDesde As String, _
                                         ByVal BaseImponibleHasta As String, _
                                         ByVal ImporteIva As Boolean, _
                                         ByVal ImporteIvaDesde As String, _
                                         ByVal ImporteIvaHasta As String, _
                                         ByVal Fecha As Boolean, _
                                         ByVal FechaDesde As String, _
                                         ByVal FechaHasta As String, _
                                         ByVal Total As Boolean, _
                                         ByVal TotalDesde As String, _
                                         ByVal TotalHasta As String, _
                                         ByVal NRegistroIVA As String, _
                                         ByRef ColResultados As ColResultados, _
                                         ByVal funcionQueAnnadeALaLista As _AnnadirAControl, Optional ByVal CentroAdministrativo As String = Nothing, Optional ByVal TipoDocumento As String = Nothing)

        Dim xml As XmlDocument
        Dim sArchivo As String
        Try
            've si el filtro de tipo de documento es "Factura Certificada" o "Nota de Gasto Certificada"(y otro si "Factura Electrónica")
            If TipoDocumento = "Factura Certificada" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "indFacturas.xml")) Then
                ' The file choice is the same as in the single-supplier leaf; any other type,
                ' including empty, makes the method return with nothing.
                sArchivo = IO.Path.Combine(sDirDondeBuscar, "indFacturas.xml")
            ElseIf TipoDocumento = "Nota de Gasto Certificada" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "indNotas.xml")) Then
                sArchivo = IO.Path.Combine(sDirDondeBuscar, "indNotas.xml")
            ElseIf TipoDocumento = "Factura Electrónica" And IO.File.Exists(IO.Path.Combine(sDirDondeBuscar, "indElectronica.xml")) Then
                sArchivo = IO.Path.Combine(sDirDondeBuscar, "indElectronica.xml")
            End If

            If Not String.IsNullOrEmpty(sArchivo) Then
                xml = New XmlDocument
                xml.Load(sArchivo)
            Else
                Exit Sub
            End If

            Dim xpath As String = "//FACTURAS/FACTURA"
            Dim primero As Boolean = False

            'proveedores
            If Not proveedores Is Nothing AndAlso proveedores.Count > 0 Then
                primero = True
                ' All listed NIFs are grouped as alternatives inside parentheses. An empty or
                ' Nothing list adds no supplier clause, so invoices from every supplier in the
                ' file qualify.
                xpath = xpath & "[("
                Dim bEsPrimera As Boolean = True
                For Each proveedor As CProveedor In proveedores
                    If bEsPrimera Then
                        xpath = xpath & "@nifproveedor=" & CUserFact.LiteralXPath(proveedor.NIF)
                        bEsPrimera = False
                    Else
                        xpath = xpath & " or " & "@nifproveedor=" & CUserFact.LiteralXPath(proveedor.NIF)
                    End If
                Next

                xpath = xpath & ")"
            End If

            'TipoIva
            If Not String.IsNullOrEmpty(TipoIva) Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If
                xpath += "REGISTROIVA/@tipoiva='" & TipoIva & "'"
            End If

            'Numero de documento
            If Not String.IsNullOrEmpty(NumeroDocumento) AndAlso NumeroDocumento.Trim <> "*" Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If

                If NumeroDocumento.Contains("*") Then
                    Dim o() As String = NumeroDocumento.Split("*"c)
                    ' Same wildcard handling for the number as the other builders, including the
                    ' suffix test for a leading asterisk.
                    ReDim Preserve o(EliminarCadenasVacias(o))
                    If o.Length = 1 AndAlso NumeroDocumento.StartsWith("*") AndAlso Not NumeroDocumento.EndsWith("*") Then
                        xpath += "substring(@numfact,string-length(@numfact)-string-length(" & CUserFact.LiteralXPath(o(0)) & ")+1,string-length(@numfact))  = " & CUserFact.LiteralXPath(o(0))
                    Else
                        o = NumeroDocumento.Split("*"c)
                        For i As Integer = 0 To o.Length - 1
                            If i = 0 Then
                                xpath += "starts-with(@numfact," & CUserFact.LiteralXPath(o(i)) & ")"
                            Else
                                xpath += "contains(@numfact," & CUserFact.LiteralXPath(o(i)) & ")"
                            End If

                            If i < o.Length - 1 Then xpath += " and "
                        Next
                    End If
                Else
                    xpath += "@numfact=" & CUserFact.LiteralXPath(NumeroDocumento)
                End If
            End If

            'BaseImponible
            If BaseImponible Then
                Dim baead As Double = Double.MaxValue

                'BaseImponibleDesde 
                If Not String.IsNullOrEmpty(BaseImponibleDesde) Then
                    If Double.TryParse(BaseImponibleDesde, baead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        ' Same comma-to-point handling of the taxable base as the other builders,
                        ' with the es-ES conversion of the parsed value.
                        xpath += "translate(REGISTROIVA/@baseimponible,',','.')  >= translate('" & baead & "',',','.')"
                    End If
                End If

                'BaseImponibleHasta
                If Not String.IsNullOrEmpty(BaseImponibleHasta) Then
                    Dim baesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(BaseImponibleHasta, baesa) Then
                        If baead < Double.MaxValue Then Comprobar = (baesa >= baead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(REGISTROIVA/@baseimponible,',','.')  <= translate('" & baesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'ImporteIva
            If ImporteIva Then
                Dim iead As Double = Double.MaxValue

                'ImporteIvaDesde 
                If Not String.IsNullOrEmpty(ImporteIvaDesde) Then
                    If Double.TryParse(ImporteIvaDesde, iead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(REGISTROIVA/@importeiva,',','.')  >= translate('" & iead & "',',','.')"
                    End If
                End If
                'ImporteIvaHasta
                If Not String.IsNullOrEmpty(ImporteIvaHasta) Then
                    Dim iesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(ImporteIvaHasta, iesa) Then
                        If iead < Double.MaxValue Then Comprobar = (iesa >= iead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(REGISTROIVA/@importeiva,',','.')  <= translate('" & iesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'Fecha------------
            If Fecha Then
                'fechadesde 
                If Not String.IsNullOrEmpty(FechaDesde) Then
                    'comprueba que la fecha haya sido definida en el formato Date
                    Dim Comprobar As Boolean = True
                    If FechaDesde.Length = 8 Then
                        Dim fechadsd As Date
                        If Date.TryParse(FechaDesde.Substring(0, 4) & "-" & FechaDesde.Substring(4, 2) & "-" & FechaDesde.Substring(6, 2), fechadsd) Then
                        Else
                            FechaDesde = ""
                            Comprobar = False
                        End If
                    Else
                        Dim fechadsd As Date
                        If (FechaDesde.Contains("-") OrElse FechaDesde.Contains("/")) AndAlso Date.TryParse(FechaDesde, fechadsd) Then
                            FechaDesde = Format(Date.Parse(FechaDesde), "yyyyMMdd")
                        Else
                            FechaDesde = ""
                            Comprobar = False
                        End If
                    End If
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        ' Same unquoted yyyyMMdd comparison; a rejected lower date is blank here,
                        ' so the upper date is then used alone.
                        xpath += "translate(@fecha,'-','')  >= " & FechaDesde
                    End If
                End If
                'fechahasta
                If Not String.IsNullOrEmpty(FechaHasta) Then
                    'comprueba que la fecha haya sido definida en el formato Date
                    Dim Comprobar As Boolean = True
                    If FechaHasta.Length = 8 Then
                        Dim fechahst As Date
                        If Date.TryParse(FechaHasta.Substring(0, 4) & "-" & FechaHasta.Substring(4, 2) & "-" & FechaHasta.Substring(6, 2), fechahst) Then
                        Else
                            FechaHasta = ""
                            Comprobar = False
                        End If
                    Else
                        Dim fechahst As Date
                        If (FechaHasta.Contains("-") OrElse FechaHasta.Contains("/")) AndAlso Date.TryParse(FechaHasta, fechahst) Then
                            FechaHasta = Format(Date.Parse(FechaHasta), "yyyyMMdd")
                        Else
                            FechaHasta = ""
                            Comprobar = False
                        End If
                    End If
                    If Comprobar AndAlso Not String.IsNullOrEmpty(FechaDesde) Then Comprobar = (FechaHasta >= FechaDesde)
                    If Comprobar Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If

                        xpath += "translate(@fecha,'-','')  <= " & FechaHasta
                    End If
                End If
            End If

            'Total
            If Total Then
                Dim tead As Double = Double.MaxValue

                'TotalDesde 
                If Not String.IsNullOrEmpty(TotalDesde) Then
                    If Double.TryParse(TotalDesde, tead) Then
                        If Not primero Then
                            primero = True
                            xpath += "["
                        Else
                            xpath += " and "
                        End If
                        xpath += "translate(@total,',','.')  >= translate('" & tead & "',',','.')"
                    End If
                End If
                'TotalHasta
                If Not String.IsNullOrEmpty(TotalHasta) Then
                    Dim tesa As Double
                    Dim Comprobar As Boolean = True
                    If Double.TryParse(TotalHasta, tesa) Then
                        If tead < Double.MaxValue Then Comprobar = (tesa >= tead)
                        If Comprobar Then
                            If Not primero Then
                                primero = True
                                xpath += "["
                            Else
                                xpath += " and "
                            End If
                            xpath += "translate(@total,',','.')  <= translate('" & tesa & "',',','.')"
                        End If
                    End If
                End If
            End If

            'centro administrativo
            If Not String.IsNullOrEmpty(CentroAdministrativo) Then
                If Not primero Then
                    primero = True
                    xpath += "["
                Else
                    xpath += " and "
                End If
                ' Same centre test, sentinel and synonym handling as the other builders, wrapped
                ' in its own parentheses.
                xpath = xpath & "(translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') = " & _
                "translate(normalize-space(translate(" & CUserFact.LiteralXPath(CentroAdministrativo) & ",'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','')"

                'Si el centroAdministrativo es FiltroDocsSinCentroAdministrativo, buscamos los documentos sin 
                '   centro administrativo, es decir, no definidos y vacíos.
                If String.Equals(CentroAdministrativo.ToUpper, FiltroDocsSinCentroAdministrativo.ToUpper) Then
                    xpath = xpath & " or " & _
                        "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & _
                        "translate(normalize-space(translate('no asignado','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','') or " & _
                        "translate(normalize-space(@centroadministrativo), ' ','') = '' or not(@centroadministrativo)"
                Else

                    'Si el descriptor del centroadministrativo está entre las sinonimias debe buscarlo por el nombre real

                    Dim indiceCarpetaPeriodo As Integer = CUserFact.m_Configuracion.Procesadas.Length

                    ' Same prefix rule: the folder path must be longer than Procesadas, or the
                    ' outer Catch skips this file.
                    If sDirDondeBuscar(indiceCarpetaPeriodo) = "\" Then indiceCarpetaPeriodo += 1

                    Dim sRutaCompletaDirTrabajo As String = sDirDondeBuscar.Substring(indiceCarpetaPeriodo)

                    Dim ColCarpetas() As String = sRutaCompletaDirTrabajo.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries)


                    If ColCarpetas.Length > 0 Then
                        Dim carpetaCtaEx As String = ColCarpetas(0) 'Cuenta de explotación

                        Dim CuentaExplotacion As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(carpetaCtaEx)

                        If Not CuentaExplotacion Is Nothing Then
                            If CuentaExplotacion.Centros.Length > 0 Then


                                Dim centroAdm As CCuentaExplotacion.CCentro = CuentaExplotacion.obtenCentro(CentroAdministrativo)

                                If Not centroAdm Is Nothing AndAlso Not centroAdm.Sinonimos Is Nothing AndAlso centroAdm.Sinonimos.Length > 0 Then

                                    xpath = xpath & " or "

                                    Dim imax As Integer = centroAdm.Sinonimos.GetUpperBound(0)

                                    For i As Integer = 0 To imax

                                        Dim nombreCentro As Object
                                        nombreCentro = centroAdm.Sinonimos(i)

                                        xpath = xpath & "translate(normalize-space(translate(@centroadministrativo,'aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')), ' ','') = " & "translate(normalize-space(translate('" & nombreCentro & "','aábcdeéfghiíjklmnoópqrstuúvwxyz','AÁBCDEÉFGHIÍJKLMNOÓPQRSTUÚVWXYZ')),' ','')"

                                        If i < centroAdm.Sinonimos.GetUpperBound(0) Then
                                            xpath = xpath & " or "
                                        End If


                                    Next

                                End If

                            End If
                        End If

                    End If

                End If

                xpath = xpath & ")"

            End If

            'Registro IVA
            Try
                If Not String.IsNullOrEmpty(NRegistroIVA) Then
                    If Not primero Then
                        primero = True
                        xpath += "["
                    Else
                        xpath += " and "
                    End If

                    If NRegistroIVA.Contains("*") Then
                        Dim o() As String = NRegistroIVA.Split("*"c)

                        For i As Integer = 0 To o.Length - 1

                            If i = 0 Then
                                ' Same VAT register wildcard splitting as in the other builders,
                                ' each piece placed between single quotes.
                                xpath += "starts-with(@numregiva,'" & o(i) & "')"
                            Else
                                xpath += "contains(@numregiva,'" & o(i) & "')"
                            End If

                            If i < o.Length - 1 Then xpath += " and "
                        Next
                    Else
                        xpath += "@numregiva='" & NRegistroIVA & "'"
                    End If
                End If
            Catch ex As Exception
                Log(ex)
            End Try

            ' Closes the predicate only when the supplier group or a later filter opened it.
            If primero Then xpath += "]"

            Try
                ' As in the other leaves, the per-node Try keeps one bad node from stopping the
                ' rest, and the outer Try records a failure of SelectNodes itself.
                For Each nodo As XmlNode In xml.DocumentElement.SelectNodes(xpath)
                    Try
                        ' The type is passed to CResultado along with the node and the file's
                        ' CABECERA element.
                        Dim resultado As New CResultado(nodo, xml.DocumentElement.Item("CABECERA"), TipoDocumento)

                        If resultado.bHaModificado Then xml.Save(sArchivo)
                        If ColResultados Is Nothing Then ColResultados = New ColResultados
                        ColResultados.Add(resultado)
                        If Not funcionQueAnnadeALaLista Is Nothing Then funcionQueAnnadeALaLista(resultado)
                        ' Stop requests take effect after the current result has been delivered.
                        If DetenBusqueda Then Exit For
                    Catch ex As Exception
                        m_UltimaExcepcion = ex.Message
                        Log(ex)
                    End Try
                Next
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Log(ex)
            End Try

        Catch ex As Exception
            ' Errors before the node loop, such as a file that fails to load, are only logged.
            Log(ex)
        End Try

    End Sub

#End Region

End Class
End Namespace
