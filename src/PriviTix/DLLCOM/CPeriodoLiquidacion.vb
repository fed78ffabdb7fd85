' Manages one tax settlement period of an operating account, whose folder sits under the
' Procesadas root, first in a subfolder named by the account NIF and then in one named by the
' period. The month/year constructors resolve the account and folder and load header values from
' the period's index XML. indexarFact, dexIndexarFact and ForzarEliminacion add or remove document
' entries in the per-period index and in the per-account period index while holding an exclusive
' flgPer flag file in the account folder. Firmar gathers the open entries into a signed CIERRE
' block of the closing document and rewrites each entry's indx pointer file to point at it, and
' VerificarFirma checks those blocks later. The Obtener* methods read the period index and return
' or stream matching entries as CResultado objects, and many failures come back as codes that
' index Excepciones.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml
Imports GalreTec
Imports GartaRia

Namespace DLLCOM
''' <summary>
''' ComClass exposes the public members of this class to COM under the class, interface and events
''' ids declared in the region below.
''' </summary>
<ComClass(CPeriodoLiquidacion.ClassId, CPeriodoLiquidacion.InterfaceId, CPeriodoLiquidacion.EventsId)> _
Public Class CPeriodoLiquidacion
    
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Friend Const ClassId As String = "F2FED32A-9166-4930-85AE-3FBBF8F140B0"
    Friend Const InterfaceId As String = "ECC4B7F1-5B65-454d-AEF8-C3C2DAFAB145"
    Friend Const EventsId As String = "1788AC89-9C71-4844-820D-7CE50FB4F29C"
#End Region

    Private Inicializado As Boolean
    ''' <summary>
    ''' Messages indexed by the numeric codes that CasoExcepcion, Firmar, VerificarFirma and
    ''' RutaDocumentoFirmado use. A returned code such as 3, 9, 10 or 11 is the position of its
    ''' message here, so reordering or inserting entries changes the meaning of every returned code.
    ''' </summary>
    Dim Excepciones() As String = {"Éxito", "Acción cancelada por usuario", "No se ha podido sincronizar el equipo con el Real Observatorio de la Armada", "Existen facturas dentro del período con un descuadre en el registro de IVA", "La firma del período no puede ser verificada", "El período no ha sido firmado", "El directorio donde se encuentra el período no existe", "No se ha localizado el archivo xml con las facturas y la firma", "La contraseña introducida no es válida", "Este Período ya está cerrado", "No se ha localizado el certificado en el sistema", "Existen facturas dentro del período a las que no se les ha asignado Número de Registro de IVA"}
    Dim m_UltimaExcepcion As String
    ''' <summary>
    ''' Stop request polled by the delegate-based Obtener* loops before each callback. Setting it to
    ''' True from elsewhere in the assembly ends the loop in progress, and each loop resets it to
    ''' False both on entry and on exit.
    ''' </summary>
    Friend DetenBusqueda As Boolean

    ''' <summary>
    ''' Read-once accessor. The Finally clause runs after the return value has been taken, so the
    ''' caller gets the stored message and the field is emptied. A second read returns an empty
    ''' string until another method records a failure.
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

    ''' <summary>
    ''' Maps a code to its message. Code 500 is the escape value for text not found in Excepciones
    ''' and returns the message stored by the string overload without clearing it, unlike
    ''' UltimaExcepcion. Any other code must be a valid index, otherwise an IndexOutOfRangeException
    ''' is raised.
    ''' </summary>
    Public Function CasoExcepcion(ByVal Codigo As Integer) As String
        If Codigo = 500 Then
            Return m_UltimaExcepcion
        Else
            Return Excepciones(Codigo)
        End If
    End Function

    ''' <summary>
    ''' Inverse of the integer overload. Null or empty text gives 0, and a known message gives its
    ''' index, for example the invalid password message gives 8. Unknown text is kept in
    ''' m_UltimaExcepcion and 500 is returned, so that CasoExcepcion(500) can give the text back.
    ''' </summary>
    Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer
        If String.IsNullOrEmpty(strExcepcion) Then Return 0
        Dim inx As Integer = Array.IndexOf(Of String)(Excepciones, strExcepcion)
        If inx > -1 Then
            Return inx
        Else
            m_UltimaExcepcion = strExcepcion
            Return 500
        End If
    End Function

    'Propiedades del Período de Liquidación
    'Directorio de la Cuenta de Explotación
    'Cuenta de Explotación
    'Fecha de Inicio del Período
    'Fecha de Fín Del Período
    'Estado del Período
    '    Abierto
    '    Cerrado
    Dim m_DirPeriodoLiquidacion As String
    ''' <summary>
    ''' While Inicializador runs, this is the account folder up to the point where the period folder
    ''' name is appended. Afterwards it is the period folder, whose parent is the account folder
    ''' holding the period index files and flgPer.
    ''' </summary>
    Public ReadOnly Property Directorio() As String
        Get
            Directorio = m_DirPeriodoLiquidacion
        End Get
    End Property
    Dim m_Fecha As String
    Public Property Fecha() As String
        Get
            Fecha = m_Fecha
        End Get
        Set(ByVal Value As String)
            m_Fecha = Value
        End Set
    End Property
    ''' <summary>
    ''' This property and Agno split Fecha on '-', taking field 1 as the month and field 0 as the
    ''' year. Fecha must therefore have at least two dash-separated fields: one without a dash makes
    ''' MesInicial raise IndexOutOfRangeException, and Nothing makes both raise
    ''' NullReferenceException.
    ''' </summary>
    Public ReadOnly Property MesInicial() As String
        Get
            Dim fechas() As String
            fechas = m_Fecha.Split(New Char() {"-"})
            MesInicial = fechas(1)
        End Get
    End Property
    Public ReadOnly Property Agno() As String
        Get
            Dim fechas() As String
            fechas = m_Fecha.Split(New Char() {"-"})
            Agno = fechas(0)
        End Get
    End Property
    ''' <summary>
    ''' Period state as stored text. Inicializador starts it at Abierto and may replace it from the
    ''' index header, and indexarFact turns Verificado into Recerrar. Firmar sets Verificado, while
    ''' dexIndexarFact and ForzarEliminacion recompute it when entries are removed.
    ''' </summary>
    Dim m_Estado As String
    Public Property Estado() As String
        Get
            Estado = m_Estado
        End Get
        Set(ByVal Value As String)
            m_Estado = Value
        End Set
    End Property

    ''' <summary>
    ''' Entry count of the period index, recomputed by the indexing methods after each change. When
    ''' it is loaded from a header element or a period attribute through CallByName, the text is
    ''' converted to Double by late binding.
    ''' </summary>
    Dim m_totalFacturas As Double
    Public Property TotalFacturas() As Double
        Get
            TotalFacturas = m_totalFacturas
        End Get
        Set(ByVal Value As Double)
            m_totalFacturas = Value
        End Set
    End Property

    ''' <summary>
    ''' Account record that supplies the NIF for folder paths and the receiver data written into the
    ''' closing document. It is Friend, so other classes of the assembly can assign it directly.
    ''' </summary>
    Friend m_CuentaExplotacion As DLLCOM.CCuentaExplotacion
    ''' <summary>
    ''' Exposes the account as its NIF text, so reading it needs m_CuentaExplotacion to be set. The
    ''' setter looks the NIF up in the shared list held by CUserFact, loading that list on first
    ''' use, and takes the first account with an equal NIF. If none matches, the current account is
    ''' left unchanged.
    ''' </summary>
    Public Property CuentaExplotacion() As String
        Get
            CuentaExplotacion = m_CuentaExplotacion.NIF
        End Get
        Set(ByVal Value As String)
            If CUserFact.m_CuentasExplotacion Is Nothing Then CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
            For Each cuenta As DLLCOM.CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                If cuenta.NIF = Value Then
                    m_CuentaExplotacion = cuenta
                    Exit For
                End If
            Next
        End Set
    End Property

    Dim m_RutaXML As String
    Public Property RutaXML As String
        Get
            Return m_RutaXML
        End Get
        Set(value As String)
            m_RutaXML = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts the period either as 'month,year' or as 'year-month'. The comma form is tried first:
    ''' '3,7' gives month 3 and year 7, and the document type is passed on. Text without a comma
    ''' makes the first Integer.Parse fail with FormatException, so the dash form is used instead:
    ''' '7-3' also gives month 3 and year 7, but the type is not forwarded and the default index
    ''' name applies. Null or empty text leaves the object uninitialised.
    ''' </summary>
    Friend Sub New(ByVal cuenta As CCuentaExplotacion, ByVal periodo As String, Optional TipoDocumento As String = Nothing)
        Dim terMes, terAgno As Integer

        If Not String.IsNullOrEmpty(periodo) Then
            Try
                terMes = Integer.Parse(periodo.Split(New Char() {","})(0))
                terAgno = Integer.Parse(periodo.Split(New Char() {","})(1))
                Inicializador(cuenta, terMes, terAgno, TipoDocumento)
            Catch ex As FormatException
                terMes = Integer.Parse(periodo.Split(New Char() {"-"})(1))
                terAgno = Integer.Parse(periodo.Split(New Char() {"-"})(0))
                Inicializador(cuenta, terMes, terAgno)
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Takes the month and year from the date. Any failure in Inicializador is logged and leaves
    ''' the object only partly set up.
    ''' </summary>
    Friend Sub New(ByVal cuenta As CCuentaExplotacion, ByVal periodo As Date)
        Try
            Dim MesInicial As Integer = periodo.Month
            Dim Agno As Integer = periodo.Year
            Inicializador(cuenta, MesInicial, Agno)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other constructors, this one does not catch exceptions from Inicializador.
    ''' </summary>
    Friend Sub New(ByVal cuenta As CCuentaExplotacion, ByVal MesInicial As Integer, ByVal Agno As Integer)
        Inicializador(cuenta, MesInicial, Agno)
    End Sub

    ''' <summary>
    ''' Shared setup for the month/year constructors, where order matters. First the account folder
    ''' is resolved and used to create the two descriptor files. Then the period folder name from
    ''' PeriodoACarpeta is appended, and only after that is the period index header read, so header
    ''' values override the defaults set here.
    ''' </summary>
    Private Sub Inicializador(ByVal cuenta As CCuentaExplotacion, ByVal MesInicial As Integer, ByVal Agno As Integer, Optional ByVal TipoDocumento As String = Nothing)
        m_CuentaExplotacion = cuenta

        ' Every period starts Abierto, and a state stored in the index header replaces it below.
        ' The next step sets the folder to the account folder, Procesadas combined with the NIF,
        ' as returned by M_Arrays.CreaRuta.
        m_Estado = EstadoPeriodo.Abierto

        ' REVISADO '
        m_DirPeriodoLiquidacion = M_Arrays.CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, cuenta.NIF))

        ' REVISADO '
        If Not File.Exists(System.IO.Path.Combine(m_DirPeriodoLiquidacion, "tipoperiodo.xml")) Then
            Dim xmlTipoPeriodo As New XmlDocument
            ' Written only when missing, with idtipo set to the account's tax period type as an
            ' integer. An existing file is not updated here.
            xmlTipoPeriodo.LoadXml("<TIPOPERIODO><TIPO idtipo=""" & CInt(cuenta.PeriodoTributario) & """ /></TIPOPERIODO>")
            xmlTipoPeriodo.Save(System.IO.Path.Combine(m_DirPeriodoLiquidacion, "tipoperiodo.xml"))
        End If
        ' REVISADO '
        If Not File.Exists(System.IO.Path.Combine(m_DirPeriodoLiquidacion, "datoscuentaexplotacion.xml")) Then
            ' Also written only once per account folder. Any failure while building or saving it
            ' is swallowed by the empty Catch, so setup carries on without this file.
            Try
                Dim xmlDatosCuentaExplotacion As New XmlDocument
                xmlDatosCuentaExplotacion.LoadXml("<CUENTASEXPLOTACION></CUENTASEXPLOTACION>")
                Dim xmlCuenta As XmlNode
                xmlCuenta = xmlDatosCuentaExplotacion.CreateElement("CUENTAEXPLOTACION")
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("tipo"))
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("periodotributario"))
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("nif"))
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("nombre"))
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("direccion"))
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("codpostal"))
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("ciudad"))
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("provincia"))
                xmlCuenta.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("pais"))

                ' Enum fields are stored as their integer values, and the remaining attributes
                ' copy the account's text fields.
                xmlCuenta.Attributes("tipo").Value = CInt(cuenta.Tipo)
                xmlCuenta.Attributes("periodotributario").Value = CInt(cuenta.PeriodoTributario)
                xmlCuenta.Attributes("nif").Value = cuenta.NIF
                xmlCuenta.Attributes("nombre").Value = cuenta.Nombre
                xmlCuenta.Attributes("direccion").Value = cuenta.Direccion
                xmlCuenta.Attributes("codpostal").Value = cuenta.codPostal
                xmlCuenta.Attributes("ciudad").Value = cuenta.Ciudad
                xmlCuenta.Attributes("provincia").Value = cuenta.Provincia
                xmlCuenta.Attributes("pais").Value = cuenta.Pais

                ' A CENTROS element is created once, and each centre becomes a CENTRO carrying its
                ' name and code. When a centre has synonyms, they go as SINONIMO id elements under
                ' a single SINONIMOS child of that centre.
                If cuenta.Centros IsNot Nothing Then
                    If xmlCuenta("CENTROS") Is Nothing Then
                        xmlCuenta.AppendChild(xmlDatosCuentaExplotacion.CreateElement("CENTROS"))
                    End If
                    Dim xmlCentro As XmlNode
                    For Each centro As DLLCOM.CCuentaExplotacion.CCentro In cuenta.Centros
                        xmlCentro = xmlDatosCuentaExplotacion.CreateElement("CENTRO")
                        xmlCentro.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("nombrecentro"))
                        xmlCentro.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("codigo"))
                        xmlCentro.Attributes("nombrecentro").Value = centro.NombreCentro
                        xmlCentro.Attributes("codigo").Value = centro.Codigo
                        If centro.Sinonimos IsNot Nothing Then
                            If xmlCentro("SINONIMOS") Is Nothing Then
                                xmlCentro.AppendChild(xmlDatosCuentaExplotacion.CreateElement("SINONIMOS"))
                            End If
                            Dim xmlSinonimo As XmlNode
                            For Each Sinonimo As String In centro.Sinonimos
                                xmlSinonimo = xmlDatosCuentaExplotacion.CreateElement("SINONIMO")
                                xmlSinonimo.Attributes.Append(xmlDatosCuentaExplotacion.CreateAttribute("id"))
                                xmlSinonimo.Attributes("id").Value = Sinonimo
                                xmlCentro("SINONIMOS").AppendChild(xmlSinonimo)
                            Next
                        End If
                        xmlCuenta("CENTROS").AppendChild(xmlCentro)
                    Next
                End If
                xmlDatosCuentaExplotacion.DocumentElement.AppendChild(xmlCuenta)
                xmlDatosCuentaExplotacion.Save(System.IO.Path.Combine(m_DirPeriodoLiquidacion, "datoscuentaexplotacion.xml"))
            Catch
            End Try
        End If
        ' REVISADO '
        m_Fecha = M_Utilidades.PeriodoACarpeta(cuenta, MesInicial, Agno)

        ' m_Fecha serves both as the period id and as the name of its folder under the account
        ' folder.
        m_DirPeriodoLiquidacion = IO.Path.Combine(Me.Directorio, m_Fecha)

        ' A period with no folder yet keeps the defaults set above; nothing here creates the
        ' folder.
        If IO.Directory.Exists(Me.Directorio) Then
            Dim archivoIndexFact As String = "indFacturas.xml"
            ' Only the notes type switches to indNotas.xml. Every other value, including Nothing,
            ' reads indFacturas.xml, so electronic invoices also get their header from the invoice
            ' index here.
            If Not IsNothing(TipoDocumento) AndAlso TipoDocumento = "Nota de Gasto Certificada" Then
                archivoIndexFact = "indNotas.xml"
            End If
            If IO.File.Exists(IO.Path.Combine(Me.Directorio, archivoIndexFact)) Then
                Dim xmlIndFactura As New XmlDocument()
                xmlIndFactura.Load(IO.Path.Combine(Me.Directorio, archivoIndexFact))
                Dim AbsCabecera As XmlNode = xmlIndFactura.DocumentElement.SelectSingleNode("//CABECERA")
                If AbsCabecera IsNot Nothing Then
                    Dim minNode As XmlNode
                    For Each minNode In AbsCabecera.ChildNodes
                        If minNode.LocalName = "#comment" OrElse minNode.LocalName = "DIRECTORIO" Then Continue For
                        ' Each header child is applied by name as a property assignment through
                        ' late binding, so FECHA, ESTADO, CUENTAEXPLOTACION and TOTALFACTURAS
                        ' reach Fecha, Estado, CuentaExplotacion and TotalFacturas. DIRECTORIO is
                        ' skipped above because Directorio has no setter. A child whose name
                        ' matches no settable property raises an exception out of Inicializador.
                        CallByName(Me, minNode.Name, CallType.Set, minNode.InnerText)
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a period from a PERIODO element of a period index. The element's grandparent is taken
    ''' as the index root, whose CABECERA holds the account NIF. Each attribute of the element, such
    ''' as fecha, estado or totalfacturas, is then applied to the property of that name. Unlike
    ''' Inicializador, this writes no descriptor files and reads no period index header.
    ''' </summary>
    Friend Sub New(ByVal xmlPeriodo As XmlNode)
        Try
            Dim xmlCabecera As XmlNode = xmlPeriodo.ParentNode.ParentNode("CABECERA")
            If xmlCabecera IsNot Nothing Then CuentaExplotacion = xmlCabecera("CUENTAEXPLOTACION").InnerText.Trim
            Dim xmlatr As XmlAttribute
            For Each xmlatr In xmlPeriodo.Attributes
                CallByName(Me, xmlatr.Name, CallType.Set, xmlatr.Value)
            Next
            Try
                If CUserFact.m_CuentasExplotacion Is Nothing Then CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                ' Replaces the account chosen by the setter with the entry the shared collection
                ' returns for the NIF. The folder is then composed directly from Procesadas, the
                ' NIF and Fecha.
                m_CuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(CuentaExplotacion)
                m_DirPeriodoLiquidacion = IO.Path.Combine(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, CuentaExplotacion), Fecha)
            Catch ex As Exception
                M_Global.Log(ex.ToString)
            End Try
        Catch ex As Exception
            M_Global.Log(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Wraps crearArchivoFlagIndexacion with a user prompt. A result of 1 ends the wait indicator
    ''' and asks whether to retry, looping while the user answers Yes and returning AccesoMal on No.
    ''' Fallo is passed through, and any other result ends the loop with the initial value 0. On
    ''' success the open flag stream is left in archivoFlag, and the caller must close it and delete
    ''' the flag file.
    ''' </summary>
    Private Function obtenerAccesoIndexacion(ByRef archivoFlag As IO.FileStream) As Integer
        obtenerAccesoIndexacion = 0
        Dim repetir As Boolean = False
        Do

            Dim intRet As Integer = crearArchivoFlagIndexacion(archivoFlag)
            If intRet = 1 Then
                M_Global.terminarEsperaPlain()
                If MsgBox("No se puede indexar este número de factura" + vbCrLf + vbCrLf +
                          "Esto se debe a que el usuario actual no puede escribir en el área del disco donde se encuentran la base de datos documental (ruta de Procesadas)" + vbCr + vbCr +
                          "¿Desea reintentar el acceso al archivo?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical,
                          "Error al indexar la factura") = MsgBoxResult.Yes Then
                    repetir = True
                Else
                    repetir = False
                    Return SalidaFuncion.AccesoMal
                End If

            ElseIf intRet = SalidaFuncion.Fallo Then
                repetir = False
                Return SalidaFuncion.Fallo
            Else
                repetir = False
            End If
        Loop Until repetir = False
    End Function
    ''' <summary>
    ''' Takes the lock used by indexarFact, dexIndexarFact and ForzarEliminacion, which Firmar also
    ''' opens directly. The lock is flgPer in the account folder, the parent of the period folder,
    ''' opened with FileMode.Create and FileShare.None. While one holder keeps it open, a second
    ''' one, in this or another process, gets an IOException.
    ''' </summary>
    Private Function crearArchivoFlagIndexacion(ByRef archivo As IO.FileStream) As Integer
        Dim carp As Object = IO.Path.GetDirectoryName(m_DirPeriodoLiquidacion)
        Dim repetir As Boolean = False
        Dim contador As Integer = 0
        Dim Abierto As Boolean = False
        Do

            Try
                archivo = IO.File.Open(IO.Path.Combine(carp, "flgPer"), FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                repetir = False
                Abierto = True

            Catch ios As IOException
                ' An IOException is retried while contador is at most 5, each time after 500 ms.
                ' That makes six retries after the first try, about three seconds in all, before
                ' AccesoMal is returned.
                If contador <= 5 Then
                    Thread.Sleep(500)
                    contador += 1
                    repetir = True
                Else
                    repetir = False
                End If

            Catch ex As Exception
                ' Errors other than IOException, such as denied access, return Fallo at once and
                ' leave the message in CUserFact.MensajesError.
                CUserFact.MensajesError = ex.Message
                Return SalidaFuncion.Fallo
            End Try
        Loop Until repetir = False

        If Abierto Then
            Return SalidaFuncion.AccesoOK
        Else
            Return SalidaFuncion.AccesoMal
        End If
    End Function

    'Indexar Factura
    'Esta función debe localizar la entrada de la factura en el archivo de índices de Facturas y reemplazar el valor del nodo correspondiente
    ' REVISADO '
    Friend Function indexarFact(ByVal xmlnod As XmlNode, ByVal rutaXML As String, ByVal tipoDocumento As String) As Integer
        ' Adds or refreshes the entry for one document, taken from the FACTURA and CABECERA of
        ' xmlnod, in the period index and in the period's row of the account's period index. It
        ' then writes the indx pointer file that maps the entry's ORDEN_RECEPCION to rutaXML.
        ' tipoDocumento chooses the file set: 'Factura Certificada' uses
        ' indFacturas/indPeriodos/indx, 'Nota de Gasto Certificada' uses
        ' indNotas/indPeriodosNotas/indxNotas, and 'Factura Electrónica' uses
        ' indElectronica/indPeriodosElectronica/indxElectronica.
        Dim archivoFlg As IO.FileStream
        Dim carp As Object = IO.Path.GetDirectoryName(m_DirPeriodoLiquidacion)
        ' Everything after this point runs under the flgPer lock. Each later Return inside the Try
        ' below goes through its Finally, which closes the stream and deletes the flag.
        Dim accesoArchivos As Integer = obtenerAccesoIndexacion(archivoFlg)
        If accesoArchivos = SalidaFuncion.AccesoMal Then
            CUserFact.MensajesError = "No se puede indexar este número de factura" + vbCrLf + vbCrLf +
                          "Esto se debe a que el usuario actual no puede escribir en el área del disco donde se encuentran la base de datos documental (ruta de Procesadas)"
            Return SalidaFuncion.Fallo
        ElseIf accesoArchivos = SalidaFuncion.Fallo Then
            Return SalidaFuncion.Fallo
        End If
        Dim m_objFlujo As StreamWriter
        Try
            'Creamos el archivo para bloquear el proceso de indexación hasta que se termine de escribir el archivo de índice 
            Dim docIndexFacts As New XmlDocument
            Dim docIndexPeriodos As New XmlDocument
            Dim nodIndFacturas, nodPeriodo As XmlNode
            Dim nodCabeceraFactura As XmlNode = xmlnod.SelectSingleNode("//CABECERA")
            Dim nodFacturaXML As XmlNode = xmlnod.SelectSingleNode("//FACTURA")
            'Abrimos para lectura el archivo indxFacturas's
            If Not File.Exists(System.IO.Path.Combine(CreaRuta(Directorio), "indFacturas.xml")) And tipoDocumento = "Factura Certificada" Then
                ' A missing index starts from the template resource, with its header filled from
                ' the current Fecha, Estado and account NIF; the same template serves all three
                ' types. Any other tipoDocumento leaves both documents empty, so the first
                ' DocumentElement use below throws and the method returns Fallo.
                docIndexFacts.LoadXml(My.Resources.indFacturas)
                Dim nodAbsCabecera As XmlNode = docIndexFacts.SelectSingleNode("//CABECERA")
                nodAbsCabecera("FECHA").InnerText = m_Fecha
                nodAbsCabecera("ESTADO").InnerText = m_Estado
                nodAbsCabecera("CUENTAEXPLOTACION").InnerText = m_CuentaExplotacion.NIF
            ElseIf tipoDocumento = "Factura Certificada" Then
                docIndexFacts.Load(System.IO.Path.Combine(Me.Directorio, "indFacturas.xml"))
            End If

            If Not File.Exists(System.IO.Path.Combine(CreaRuta(Directorio), "indNotas.xml")) And tipoDocumento = "Nota de Gasto Certificada" Then
                docIndexFacts.LoadXml(My.Resources.indFacturas)
                Dim nodAbsCabecera As XmlNode = docIndexFacts.SelectSingleNode("//CABECERA")
                nodAbsCabecera("FECHA").InnerText = m_Fecha
                nodAbsCabecera("ESTADO").InnerText = m_Estado
                nodAbsCabecera("CUENTAEXPLOTACION").InnerText = m_CuentaExplotacion.NIF
            ElseIf tipoDocumento = "Nota de Gasto Certificada" Then
                docIndexFacts.Load(System.IO.Path.Combine(Me.Directorio, "indNotas.xml"))
            End If

            If Not File.Exists(System.IO.Path.Combine(CreaRuta(Directorio), "indElectronica.xml")) And tipoDocumento = "Factura Electrónica" Then
                docIndexFacts.LoadXml(My.Resources.indFacturas)
                Dim nodAbsCabecera As XmlNode = docIndexFacts.SelectSingleNode("//CABECERA")
                nodAbsCabecera("FECHA").InnerText = m_Fecha
                nodAbsCabecera("ESTADO").InnerText = m_Estado
                nodAbsCabecera("CUENTAEXPLOTACION").InnerText = m_CuentaExplotacion.NIF
            ElseIf tipoDocumento = "Factura Electrónica" Then
                docIndexFacts.Load(System.IO.Path.Combine(Me.Directorio, "indElectronica.xml"))
            End If

            'Abrimos para leectura del archivo de índice de períodos
            If Not File.Exists(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodos.xml")) And tipoDocumento = "Factura Certificada" Then
                ' Each document type has its own period index file, kept in the account folder,
                ' the parent of Directorio.
                docIndexPeriodos.LoadXml(My.Resources.indPeriodos)
            ElseIf tipoDocumento = "Factura Certificada" Then
                docIndexPeriodos.Load(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodos.xml"))
            End If

            If Not File.Exists(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodosNotas.xml")) And tipoDocumento = "Nota de Gasto Certificada" Then
                docIndexPeriodos.LoadXml(My.Resources.indPeriodos)
            ElseIf tipoDocumento = "Nota de Gasto Certificada" Then
                docIndexPeriodos.Load(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodosNotas.xml"))
            End If

            If Not File.Exists(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodosElectronica.xml")) And tipoDocumento = "Factura Electrónica" Then
                docIndexPeriodos.LoadXml(My.Resources.indPeriodos)
            ElseIf tipoDocumento = "Factura Electrónica" Then
                docIndexPeriodos.Load(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodosElectronica.xml"))
            End If

            'Tratamos de obtener el nodo Factura del objeto RutaDomDoc
            Try
                ' Entries are keyed by the indx attribute, which holds ORDEN_RECEPCION. Errors
                ' from this lookup are swallowed and treated as no entry.
                nodIndFacturas = docIndexFacts.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@indx='" + nodFacturaXML("ORDEN_RECEPCION").InnerText + "']")
            Catch ex As Exception
            End Try
            'Si el nodo no existe durante el proceso de indexación se crea y se rellena con la información suministrada por los parámetros
            'Y se le añaden los nodos hijos llamados DOCUMENTO
            If nodIndFacturas Is Nothing Then
                ' A new entry gets every attribute empty, so its cierre is empty and it counts as
                ' open for Firmar and the open/closed filters. An existing entry keeps its cierre
                ' value, since that attribute is not assigned below.
                nodIndFacturas = docIndexFacts.DocumentElement("FACTURAS").AppendChild(docIndexFacts.CreateElement("FACTURA"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("numfact"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("numregiva"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("nifproveedor"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("fecha"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("baseexenta"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("total"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("cierre"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("verificada"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("indx"))
                nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("centroadministrativo"))
            End If
            'Una vez localizado o creado el nodo se rellenan los atributos del nodo  
            nodIndFacturas.Attributes("nifproveedor").Value = nodFacturaXML.SelectSingleNode("EMISOR/NIF").InnerText
            nodIndFacturas.Attributes("verificada").Value = nodCabeceraFactura("VERIFICADA").InnerText
            nodIndFacturas.Attributes("numfact").Value = nodFacturaXML("NUMEROFACTURA").InnerText
            nodIndFacturas.Attributes("numregiva").Value = nodFacturaXML("NUMERO_REGISTRO_IVA").InnerText
            nodIndFacturas.Attributes("fecha").Value = nodFacturaXML("FECHA").InnerText
            ' A missing BASEEXENTA or TOTAL element is stored as 0.
            If nodFacturaXML("BASEEXENTA") IsNot Nothing Then
                nodIndFacturas.Attributes("baseexenta").Value = nodFacturaXML("BASEEXENTA").InnerText
            Else
                nodIndFacturas.Attributes("baseexenta").Value = 0
            End If
            If nodFacturaXML("TOTAL") IsNot Nothing Then
                nodIndFacturas.Attributes("total").Value = nodFacturaXML("TOTAL").InnerText
            Else
                nodIndFacturas.Attributes("total").Value = 0
            End If

            nodIndFacturas.Attributes("indx").Value = nodFacturaXML("ORDEN_RECEPCION").InnerText
            ' The centroadministrativo attribute mirrors the source: it is set when the FACTURA
            ' has the element and removed when it does not.
            If nodFacturaXML("CENTROADMINISTRATIVO") IsNot Nothing Then
                If nodIndFacturas.Attributes("centroadministrativo") Is Nothing Then
                    nodIndFacturas.Attributes.Append(docIndexFacts.CreateAttribute("centroadministrativo"))
                End If
                nodIndFacturas.Attributes("centroadministrativo").Value = nodFacturaXML("CENTROADMINISTRATIVO").InnerText
            ElseIf nodIndFacturas.Attributes("centroadministrativo") IsNot Nothing Then
                nodIndFacturas.Attributes.RemoveNamedItem("centroadministrativo")
            End If

            'Rellenar los nodos del archivo de facturas

            'Actualizar el Número de Registro de IVA, el número de factura, la fecha y la base exenta en los campos correspondientes.
            'Iniciamos el bucle "For Each" sobre la colección de nodos
            Dim nodIva As XmlNode
            ' Keeps one REGISTROIVA child per VAT rate, matched on tipoiva and updated in place. A
            ' child for a rate that is no longer in the source document stays in the entry.
            For Each nodIva In nodFacturaXML.SelectNodes("REGISTROIVA")
                'Si no existe el nodo documento en el índice de documentos del período, hay que crearlo Append Child.
                Dim nodRegistroIva As XmlNode = nodIndFacturas.SelectSingleNode("REGISTROIVA[@tipoiva='" & nodIva("TIPOIVA").InnerText & "']")
                If nodRegistroIva Is Nothing Then
                    nodRegistroIva = nodIndFacturas.AppendChild(docIndexFacts.CreateElement("REGISTROIVA"))
                    nodRegistroIva.Attributes.Append(docIndexFacts.CreateAttribute("tipoiva"))
                    nodRegistroIva.Attributes.Append(docIndexFacts.CreateAttribute("baseimponible"))
                    nodRegistroIva.Attributes.Append(docIndexFacts.CreateAttribute("importeiva"))
                End If
                'Rellenamos los atributos del nodo documento con los parámetros correspondientes    
                nodRegistroIva.Attributes("tipoiva").Value = nodIva("TIPOIVA").InnerText
                nodRegistroIva.Attributes("baseimponible").Value = nodIva("BASEIMPONIBLE").InnerText
                nodRegistroIva.Attributes("importeiva").Value = nodIva("IMPORTEIVA").InnerText
            Next

            ' The header total is the number of FACTURA entries after the change. Re-indexing an
            ' existing document leaves it unchanged, while adding a new one raises it by 1.
            m_totalFacturas = docIndexFacts.DocumentElement.SelectNodes("FACTURAS/FACTURA").Count
            docIndexFacts.DocumentElement("CABECERA")("TOTALFACTURAS").InnerText = m_totalFacturas

            Dim absCabecera As XmlNode = docIndexPeriodos.SelectSingleNode("//CABECERA")
            ' The account NIF in the period index header is filled in only when it is empty.
            If String.IsNullOrEmpty(absCabecera("CUENTAEXPLOTACION").InnerText) Then
                absCabecera("CUENTAEXPLOTACION").InnerText = m_CuentaExplotacion.NIF
            End If
            ' Adding to a period that is already signed marks it Recerrar, so Firmar will ask to
            ' reopen it and sign the new entries. The state is then copied into the index header
            ' and into the period row.
            If Estado = EstadoPeriodo.Verificado Then Estado = EstadoPeriodo.Recerrar
            docIndexFacts.SelectSingleNode("//CABECERA/ESTADO").InnerText = m_Estado

            'Cargamos el nodo del Período correspondiente
            'Si el nodo no existe durante el proceso de indexación se crea y se rellena con la información suministrada por los parámetros
            'Y se le añaden los nodos hijos llamados DOCUMENTO
            nodPeriodo = docIndexPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & m_Fecha & "']")

            ' The period row is found by its fecha attribute and created on first use. Its
            ' totalfacturas mirrors the count just computed.
            If nodPeriodo Is Nothing Then
                nodPeriodo = docIndexPeriodos.DocumentElement("PERIODOS").AppendChild(docIndexPeriodos.CreateElement("PERIODO"))
                nodPeriodo.Attributes.Append(docIndexPeriodos.CreateAttribute("fecha"))
                nodPeriodo.Attributes.Append(docIndexPeriodos.CreateAttribute("estado"))
                nodPeriodo.Attributes.Append(docIndexPeriodos.CreateAttribute("totalfacturas"))
            End If
            'Una vez localizado o creado el nodo se rellenan los atributos del nodo
            nodPeriodo.Attributes("fecha").Value = m_Fecha
            nodPeriodo.Attributes("estado").Value = m_Estado
            nodPeriodo.Attributes("totalfacturas").Value = m_totalFacturas

            ' TOTALPERIODOS is the number of PERIODO rows. The else branch only runs when there
            ' are no rows and writes the same value.
            If docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count > 0 Then
                docIndexPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText =
                 docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count
            Else
                docIndexPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = 0
            End If

            Dim accTotalFacturas As Integer
            Dim xn As XmlNode
            ' The header TOTALFACTURAS is the sum of totalfacturas over all period rows; for
            ' example, rows of 12 and 30 give 42. The attribute text is converted to Integer by
            ' late binding.
            For Each xn In docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                accTotalFacturas += xn.Attributes("totalfacturas").Value
            Next

            absCabecera.Item("TOTALFACTURAS").InnerText = accTotalFacturas

            'Creación de los archivos de índice de búsqueda por indx. 
            'Pasos para la creación de los archivos indx.
            'A. Obtener la carpeta de archivos indx
            Dim dirIndx As String = ""
            ' Pointer files go into a per-type folder under Procesadas, and they are written
            ' before the index XML files are saved below.
            If tipoDocumento = "Factura Certificada" Then
                dirIndx = CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, "indx"))
            ElseIf tipoDocumento = "Nota de Gasto Certificada" Then
                dirIndx = CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, "indxNotas"))
            ElseIf tipoDocumento = "Factura Electrónica" Then
                dirIndx = CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, "indxElectronica"))
            End If
            'se agrupan por bloques de 10.000
            Try
                Dim indxF As Long
                ' Pointer files are bucketed by 10,000. Indx 9999 stays in the type folder, 10000
                ' to 19999 go to subfolder 0, and 25000 goes to subfolder 1, because 25000 / 10000
                ' truncates to 2 and 1 is subtracted. A non-numeric indx stays in the type folder,
                ' and Firmar uses the same rule to find the files again.
                If Long.TryParse(nodFacturaXML("ORDEN_RECEPCION").InnerText, indxF) Then
                    If Math.Truncate(indxF / 10000) > 0 Then
                        dirIndx = CreaRuta(IO.Path.Combine(dirIndx, Math.Truncate(indxF / 10000) - 1))
                    End If
                End If
                'B. Obtener el Directorio donde lo guardamos
                Dim m_Archivo As String = IO.Path.Combine(dirIndx, nodFacturaXML("ORDEN_RECEPCION").InnerText)
                ' The pointer file is named after the indx and is overwritten each time. Its first
                ' line, RutaXML=, is what Firmar reads to locate the document.
                m_objFlujo = New StreamWriter(m_Archivo, False)
                m_objFlujo.NewLine = vbCrLf
                ' The path is stored relative to Procesadas by removing the root followed by a
                ' backslash. Firmar adds the root back when the stored path does not exist as
                ' given.
                Dim strRutaXML As String = rutaXML.Replace(CUserFact.m_Configuracion.Procesadas & "\", "")
                m_objFlujo.WriteLine("RutaXML=" & strRutaXML)
                ' Hour and minute are not zero-padded in this format.
                m_objFlujo.WriteLine("Fecha=" & Format(Now, "yyyy-MM-dd H:m:ss.fff"))

            Finally
                Try
                    m_objFlujo.Close()
                Catch
                End Try
            End Try

            'Guardar archivo de información de Facturas
            If tipoDocumento = "Factura Certificada" Then
                ' Each type saves its two documents through M_Global.GuardarXML. A false result
                ' shows a message, logs it, sets MensajesError and returns Fallo, by which point
                ' the pointer file has already been written.
                If Not M_Global.GuardarXML(docIndexFacts, System.IO.Path.Combine(M_Arrays.CreaRuta(Directorio), "indFacturas.xml"), "archivo de índice de facturas") Then
                    Windows.Forms.MessageBox.Show("No se ha podido guardar el archivo de índice de facturas")
                    M_Global.Log("CPeriodoLiquidacion.indexarFact: No se ha podido guardar el archivo de índice de facturas")
                    CUserFact.MensajesError = "CPeriodoLiquidacion.indexarFact: No se ha podido guardar el archivo de índice de facturas"
                    Return SalidaFuncion.Fallo
                End If
                If Not M_Global.GuardarXML(docIndexPeriodos, System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodos.xml"), "archivo de índice de períodos de liquidación") Then
                    Windows.Forms.MessageBox.Show("No se ha podido guardar el archivo de índice de períodos de liquidación")
                    M_Global.Log("CPeriodoLiquidacion.indexarFact: No se ha podido guardar el archivo de índice de períodos de liquidación")
                    CUserFact.MensajesError = "CPeriodoLiquidacion.indexarFact: No se ha podido guardar el archivo de índice de períodos de liquidación"
                    Return SalidaFuncion.Fallo
                End If
            End If

            If tipoDocumento = "Nota de Gasto Certificada" Then
                If Not M_Global.GuardarXML(docIndexFacts, System.IO.Path.Combine(M_Arrays.CreaRuta(Directorio), "indNotas.xml"), "archivo de índice de notas de gasto") Then
                    Windows.Forms.MessageBox.Show("No se ha podido guardar el archivo de índice de notas de gasto")
                    M_Global.Log("CPeriodoLiquidacion.indexarNotas: No se ha podido guardar el archivo de índice de notas de gasto")
                    CUserFact.MensajesError = "CPeriodoLiquidacion.indexarNotas: No se ha podido guardar el archivo de índice de notas de gasto"
                    Return SalidaFuncion.Fallo
                End If
                If Not M_Global.GuardarXML(docIndexPeriodos, System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodosNotas.xml"), "archivo de índice de períodos de liquidación") Then
                    Windows.Forms.MessageBox.Show("No se ha podido guardar el archivo de índice de períodos de liquidación")
                    M_Global.Log("CPeriodoLiquidacion.indexarNotas: No se ha podido guardar el archivo de índice de períodos de liquidación")
                    CUserFact.MensajesError = "CPeriodoLiquidacion.indexarNotas: No se ha podido guardar el archivo de índice de períodos de liquidación"
                    Return SalidaFuncion.Fallo
                End If
            End If
            If tipoDocumento = "Factura Electrónica" Then
                If Not M_Global.GuardarXML(docIndexFacts, System.IO.Path.Combine(M_Arrays.CreaRuta(Directorio), "indElectronica.xml"), "archivo de índice de notas de gasto") Then
                    Windows.Forms.MessageBox.Show("No se ha podido guardar el archivo de índice de notas de gasto")
                    M_Global.Log("CPeriodoLiquidacion.indexarNotas: No se ha podido guardar el archivo de índice de notas de gasto")
                    CUserFact.MensajesError = "CPeriodoLiquidacion.indexarNotas: No se ha podido guardar el archivo de índice de notas de gasto"
                    Return SalidaFuncion.Fallo
                End If
                If Not M_Global.GuardarXML(docIndexPeriodos, System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), "indPeriodosElectronica.xml"), "archivo de índice de períodos de liquidación") Then
                    Windows.Forms.MessageBox.Show("No se ha podido guardar el archivo de índice de períodos de liquidación")
                    M_Global.Log("CPeriodoLiquidacion.indexarNotas: No se ha podido guardar el archivo de índice de períodos de liquidación")
                    CUserFact.MensajesError = "CPeriodoLiquidacion.indexarNotas: No se ha podido guardar el archivo de índice de períodos de liquidación"
                    Return SalidaFuncion.Fallo
                End If
            End If

        Catch ex As Exception
            ' Any exception in the steps above is shown, logged, stored in MensajesError and
            ' returned as Fallo.
            Windows.Forms.MessageBox.Show(ex.ToString)
            M_Global.Log(ex)
            CUserFact.MensajesError = ex.Message
            Return SalidaFuncion.Fallo
        Finally
            ' Closes the lock stream and deletes flgPer on every exit from the Try. A failed
            ' delete is only logged, and the next holder's FileMode.Create truncates the leftover
            ' file.
            archivoFlg.Close()
            Dim rutaFlg As String = String.Empty
            Try
                rutaFlg = IO.Path.Combine(carp, "flgPer")
                File.Delete(rutaFlg)
            Catch
                M_Global.Log("No se ha podido borrar el archivo flag de indexación de facturas con ruta: " & rutaFlg)
            End Try
        End Try
        Return SalidaFuncion.Satisfactorio
    End Function

    ' REVISADO '
    Friend Function dexIndexarFact(ByVal indx As String, Optional ByVal tipoDocumento As String = Nothing) As Integer
        ' Removes the entry whose indx attribute equals the argument, then updates counts and
        ' state in the period index and in the period row. An indx with no entry writes nothing
        ' and still returns Satisfactorio. It uses the same flgPer lock as indexarFact.
        Dim archivoFlg As IO.FileStream
        Dim carp As Object = IO.Path.GetDirectoryName(m_DirPeriodoLiquidacion)
        Dim accesoArchivos As Integer = obtenerAccesoIndexacion(archivoFlg)
        If accesoArchivos = SalidaFuncion.AccesoMal Then
            CUserFact.MensajesError = "No se puede indexar este número de factura" + vbCrLf + vbCrLf +
                          "Esto se debe a que el usuario actual no puede escribir en el área del disco donde se encuentran la base de datos documental (ruta de Procesadas)"
            Return SalidaFuncion.Fallo
        ElseIf accesoArchivos = SalidaFuncion.Fallo Then
            Return SalidaFuncion.Fallo
        End If
        Dim deleteFile As Boolean = False
        Try
            Dim docIndexFacts As New XmlDocument
            Dim docIndexPeriodos As New XmlDocument
            Dim archivoIndFacturas As String
            Dim archivoIndPeriodos As String = "indPeriodos.xml"
            ' The notes and electronic types select their own files, while Nothing and any other
            ' value use indFacturas.xml and indPeriodos.xml. Both files must exist, because a
            ' missing one makes Load throw and the method returns Fallo.
            If Not IsNothing(tipoDocumento) AndAlso tipoDocumento = "Nota de Gasto Certificada" Then
                archivoIndFacturas = IO.Path.Combine(CreaRuta(Me.Directorio), "indNotas.xml")
                archivoIndPeriodos = "indPeriodosNotas.xml"
            Else
                archivoIndFacturas = IO.Path.Combine(CreaRuta(Me.Directorio), "indFacturas.xml")
            End If
            If tipoDocumento = "Factura Electrónica" Then
                archivoIndFacturas = IO.Path.Combine(CreaRuta(Me.Directorio), "indElectronica.xml")
                archivoIndPeriodos = "indPeriodosElectronica.xml"
            End If
            docIndexFacts.Load(archivoIndFacturas)
            docIndexPeriodos.Load(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), archivoIndPeriodos))

            'Tratamos de obtener el nodo Factura del docIndexFacts
            Dim nodIndFactura As XmlNode = _
                                docIndexFacts.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@indx='" & indx & "']")
            If nodIndFactura IsNot Nothing Then
                docIndexFacts.DocumentElement("FACTURAS").RemoveChild(nodIndFactura)

                ' The header total is refreshed before the branch, so it reads 0 when the last
                ' entry has been removed.
                m_totalFacturas = docIndexFacts.DocumentElement.SelectNodes("FACTURAS/FACTURA").Count
                'Guardar archivo de información de facturas
                docIndexFacts.DocumentElement("CABECERA")("TOTALFACTURAS").InnerText = m_totalFacturas
                If m_totalFacturas > 0 Then
                    m_totalFacturas = docIndexFacts.DocumentElement.SelectNodes("FACTURAS/FACTURA").Count
                    ' Only a Recerrar period can change state here: if no open entry is left, it
                    ' goes back to Verificado. For example, a signed period with five closed
                    ' entries plus one open entry added later returns to Verificado when that open
                    ' entry is removed.
                    If m_Estado = EstadoPeriodo.Recerrar Then
                        If docIndexFacts.DocumentElement.SelectNodes("FACTURAS/FACTURA[@cierre='']").Count = 0 Then
                            m_Estado = EstadoPeriodo.Verificado
                        Else
                            m_Estado = EstadoPeriodo.Recerrar
                        End If
                    End If

                    docIndexFacts.DocumentElement("CABECERA")("ESTADO").InnerText = m_Estado

                    ' These two lines expect a period row for Fecha. A missing row throws, and the
                    ' method returns Fallo without saving.
                    docIndexPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & Me.Fecha & "']").Attributes("estado").Value = m_Estado
                    docIndexPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & Me.Fecha & "']").Attributes("totalfacturas").Value = m_totalFacturas

                    Dim accTotalFacturas As Integer
                    Dim xn As XmlNode
                    For Each xn In docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                        accTotalFacturas += xn.Attributes("totalfacturas").Value
                    Next

                    ' This is the same sum of totalfacturas over all rows as in indexarFact.
                    docIndexPeriodos.DocumentElement("CABECERA")("TOTALFACTURAS").InnerText = accTotalFacturas
                Else

                    Try
                        File.Delete(archivoIndFacturas)
                    Catch
                    End Try
                    ' With no entries left, the emptied index is saved at archivoIndFacturas after
                    ' the delete, and the period's node is then removed from the period index.
                    ' When no period remains, that file is deleted.
                    docIndexFacts.Save(archivoIndFacturas)
                    deleteFile = True
                End If
               
                ' deleteFile is set only when the period has no entries left. The row is then
                ' removed, and the period index is either saved with recomputed totals or deleted
                ' when no period remains. If the row is not found, the period index is left
                ' untouched.
                If deleteFile Then
                    Dim nodPeriodo As XmlNode = docIndexPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & Me.Fecha & "']")
                    If Not IsNothing(nodPeriodo) Then
                        docIndexPeriodos.DocumentElement("PERIODOS").RemoveChild(nodPeriodo)
                        If docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count > 0 Then
                            docIndexPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count

                            Dim accTotalFacturas As Integer

                            Dim xn As XmlNode
                            For Each xn In docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                                accTotalFacturas += xn.Attributes("totalfacturas").Value
                            Next

                            docIndexPeriodos.DocumentElement("CABECERA")("TOTALFACTURAS").InnerText = accTotalFacturas
                            docIndexPeriodos.Save(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), archivoIndPeriodos))
                        Else
                            Try
                                File.Delete(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), archivoIndPeriodos))
                            Catch
                            End Try
                        End If
                    End If
                Else
                    'Guardar el archivo de información de períodos
                    docIndexPeriodos.Save(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), archivoIndPeriodos))
                    ' With entries still left, the period index is saved first and then the
                    ' period's own index.
                    docIndexFacts.Save(archivoIndFacturas)
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            CUserFact.MensajesError = ex.Message
            Return SalidaFuncion.Fallo
        Finally
            archivoFlg.Close()
            Dim rutaFlg As String = String.Empty
            Try
                rutaFlg = IO.Path.Combine(carp, "flgPer")
                File.Delete(rutaFlg)
            Catch
                M_Global.Log("No se ha podido borrar el archivo flag de indexación de facturas con ruta: " & rutaFlg)
            End Try
        End Try
        Return SalidaFuncion.Satisfactorio
    End Function

    ' REVISADO '
    Friend Function ForzarEliminacion(ByVal indx As String) As Integer
        ' Removes an entry like dexIndexarFact does, but picks the files from the configuration
        ' instead of a document type: FacturasONotas 0 means notes, anything else means invoices.
        ' Electronic indexes are therefore not touched here, and the state is recomputed whatever
        ' it was before.
        Dim archivoFlg As IO.FileStream
        Dim carp As Object = IO.Path.GetDirectoryName(m_DirPeriodoLiquidacion)
        Dim accesoArchivos As Integer = obtenerAccesoIndexacion(archivoFlg)
        If accesoArchivos = SalidaFuncion.AccesoMal Then
            CUserFact.MensajesError = "No se puede indexar este número de factura" + vbCrLf + vbCrLf +
                          "Esto se debe a que el usuario actual no puede escribir en el área del disco donde se encuentran la base de datos documental (ruta de Procesadas)"
            Return SalidaFuncion.Fallo
        ElseIf accesoArchivos = SalidaFuncion.Fallo Then
            Return SalidaFuncion.Fallo
        End If
        Dim deleteFile As Boolean = False
        Try
            Dim docIndexFacts As New XmlDocument
            Dim docIndexPeriodos As New XmlDocument
            Dim indFact As String = "indFacturas.xml"
            If CUserFact.m_Configuracion.FacturasONotas = 0 Then
                indFact = "indNotas.xml"
            End If
            Dim indPer As String = "indPeriodos.xml"
            If CUserFact.m_Configuracion.FacturasONotas = 0 Then
                indPer = "indPeriodosNotas.xml"
            End If
            docIndexFacts.Load(System.IO.Path.Combine(CreaRuta(Me.Directorio), indFact))
            docIndexPeriodos.Load(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), indPer))

            'Tratamos de obtener el nodo Factura del docIndexFacts
            Dim nodIndFactura As XmlNode = _
                                docIndexFacts.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@indx='" & indx & "']")

            ' The entry is expected to exist. When it is missing, RemoveChild receives Nothing and
            ' throws, and the method returns Fallo.
            docIndexFacts.DocumentElement("FACTURAS").RemoveChild(nodIndFactura)
            If docIndexFacts.DocumentElement.SelectNodes("FACTURAS/FACTURA").Count > 0 Then
                'Guardar archivo de información de facturas
                m_totalFacturas = docIndexFacts.DocumentElement.SelectNodes("FACTURAS/FACTURA").Count

                m_totalFacturas = docIndexFacts.DocumentElement.SelectNodes("FACTURAS/FACTURA").Count
                ' With entries left, the state becomes Verificado when none of them is open and
                ' Abierto otherwise, even for a period that was Recerrar. For example, removing
                ' the only open entry of a period leaves only closed ones and marks it Verificado.
                If docIndexFacts.DocumentElement.SelectNodes("FACTURAS/FACTURA[@cierre='']").Count = 0 Then
                    m_Estado = EstadoPeriodo.Verificado
                Else
                    m_Estado = EstadoPeriodo.Abierto
                End If

                docIndexFacts.DocumentElement("CABECERA")("ESTADO").InnerText = m_Estado
                docIndexFacts.DocumentElement("CABECERA")("TOTALFACTURAS").InnerText = m_totalFacturas

                docIndexPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & Me.Fecha & "']").Attributes("estado").Value = m_Estado
                docIndexPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & Me.Fecha & "']").Attributes("totalfacturas").Value = m_totalFacturas

                ' The period index is saved in the else branch below, after its row was updated
                ' above.
                docIndexFacts.Save(System.IO.Path.Combine(CreaRuta(Me.Directorio), indFact))
            Else
                Try
                    File.Delete(System.IO.Path.Combine(Me.Directorio, indFact))
                Catch
                End Try
                deleteFile = True
            End If

            ' When no entries remain, the period row is removed, only TOTALPERIODOS is refreshed
            ' before saving, and the period index file is deleted once no rows are left. A missing
            ' row makes RemoveChild throw, and the method returns Fallo.
            If deleteFile Then
                Dim nodPeriodo As XmlNode = docIndexPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & Me.Fecha & "']")
                docIndexPeriodos.DocumentElement("PERIODOS").RemoveChild(nodPeriodo)
                If docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count > 0 Then
                    docIndexPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = docIndexPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count
                    docIndexPeriodos.Save(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), indPer))
                Else
                    Try
                        File.Delete(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), indPer))
                    Catch
                    End Try
                End If
            Else
                'Guardar el archivo de información de períodos
                docIndexPeriodos.Save(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), indPer))
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            CUserFact.MensajesError = ex.Message
            Return SalidaFuncion.Fallo
        Finally
            archivoFlg.Close()
            Dim rutaFlg As String = String.Empty
            Try
                rutaFlg = IO.Path.Combine(carp, "flgPer")
                File.Delete(rutaFlg)
            Catch
                M_Global.Log("No se ha podido borrar el archivo flag de indexación de facturas con ruta: " & rutaFlg)
            End Try
        End Try
        Return SalidaFuncion.Satisfactorio
    End Function

    ''' <summary>
    ''' True only when the entry's cierre attribute is non-empty, as Firmar leaves it. An open entry
    ''' falls through to the function's default of False. A missing entry or index file is caught
    ''' and logged, and also gives False, with the message in m_UltimaExcepcion.
    ''' </summary>
    Public Function EsFacturaCerrada(ByVal indx As String) As Boolean
        Try
            Dim indElemento As XmlDocument = New XmlDocument
            ' Here only FacturasONotas = 1 reads the invoice index, and every other value reads
            ' indNotas.xml. The other methods switch to notes only when the value is 0.
            If CUserFact.m_Configuracion.FacturasONotas = 1 Then
                indElemento.Load(System.IO.Path.Combine(M_Arrays.CreaRuta(Directorio), "indFacturas.xml"))
            Else
                indElemento.Load(System.IO.Path.Combine(M_Arrays.CreaRuta(Directorio), "indNotas.xml"))
            End If

            Dim ndfactura As XmlNode = indElemento.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@indx='" & indx & "']")
            If Not String.IsNullOrEmpty(ndfactura.Attributes("cierre").Value) Then
                Return True
            End If

        Catch ex As Exception
            M_Global.Log(ex)
            m_UltimaExcepcion = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the VAT register number of an open entry and saves the index, refusing closed
    ''' entries with False. An empty value makes the entry match the numregiva='' filters again, so
    ''' Firmar then returns 11 unless forced.
    ''' </summary>
    Friend Function ModifRegIva(ByVal indx As String, ByVal newRegIva As String) As Boolean
        Try
            Dim indElemento As XmlDocument = New XmlDocument
            ' REVISADO '
            Dim indFact As String = "indFacturas.xml"
            If CUserFact.m_Configuracion.FacturasONotas = 0 Then
                indFact = "indNotas.xml"
            End If
            indElemento.Load(System.IO.Path.Combine(M_Arrays.CreaRuta(Directorio), indFact))

            Dim ndfactura As XmlNode = indElemento.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@indx='" & indx & "']")
            If Not String.IsNullOrEmpty(ndfactura.Attributes("cierre").Value) Then
                Return False
            End If
            Try
                ndfactura.Attributes("numregiva").Value = newRegIva
                indElemento.Save(System.IO.Path.Combine(M_Arrays.CreaRuta(Directorio), indFact))
                Return True
            Catch ex As Exception
                M_Global.Log(ex)
                m_UltimaExcepcion = ex.Message
                Return False
            End Try
        Catch ex As Exception
            M_Global.Log(ex)
            m_UltimaExcepcion = ex.Message
            Return False
        End Try
    End Function

    'Firmar el período
    Public Function Firmar() As Integer
        ' Signs without forcing, so unverified entries or entries with no VAT register number stop
        ' the signature.
        Return Firmar(False)

    End Function
    ' REVISADO '
    Public Function Firmar(ByVal forzar As Boolean) As Integer
        ' The licence gate comes first. When the program must report its state and the workstation
        ' control is blocked, a message is shown and the method returns the sum of
        ' SalidaFuncion.MaxDocumentos and the blocked value.
        If EstadoLicencia.DeboInformarEstadoPrograma Then
            If M_Global.ControlPorPuestoBloqueado Then
                MsgBox("No se puede firmar el período, DigiFactIn está bloqueado", MsgBoxStyle.Critical, "DigiFactIn Bloqueado")
                Return SalidaFuncion.MaxDocumentos + SalidaFuncion.DigiFactInBloqueado
            End If
        End If

        ' With a document limit active, the background control thread is joined first, under a
        ' wait indicator, and LiteBloqueada is checked afterwards. bloqDocs and bloqFacts, passed
        ' to guardarMaxDocsRegistDigitUltAnnoLite together with the period's year, then decide
        ' whether signing is blocked.
        If EstadoLicencia.MaxDocumentos > 0 Then
            Dim cargandoContenido As Boolean = False
            If Not CUserFact.hiloControlLite Is Nothing AndAlso CUserFact.hiloControlLite.IsAlive Then
                M_Global.ComenzarEsperaPlain("Cargando contenido...")
                cargandoContenido = True
                CUserFact.hiloControlLite.Join()
            End If

            If M_Global.LiteBloqueada Then
                MsgBox("No se puede firmar el período, DigiFactIn está bloqueado", MsgBoxStyle.Critical, "DigiFactIn Bloqueado")
                Return SalidaFuncion.MaxDocumentos + SalidaFuncion.DigiFactInBloqueado
            End If

            Dim bloqDocs As Boolean = False
            Dim bloqFacts As Boolean = False
            Dim ruta_certificado As String = ""
            If Not cargandoContenido Then M_Global.ComenzarEsperaPlain("Cargando contenido...")
            M_Global.guardarMaxDocsRegistDigitUltAnnoLite(CUserFact.m_Configuracion.Procesadas, M_Global.xmlFicControlLiteLocal, M_Global.xmlFicControlLiteBD, bloqDocs, bloqFacts, ruta_certificado, M_Global.pathFicheroControlLiteLocal, M_Global.pathFicheroControlLiteBD, Agno)
            M_Global.terminarEsperaPlain()

            If bloqFacts OrElse bloqDocs Then
                Return SalidaFuncion.MaxDocumentos + SalidaFuncion.DigiFactInBloqueado
            End If
        End If

        Try
            ' From here on, return codes are Excepciones indices that CasoExcepcion can turn into
            ' text; 10 means no certificate was found.
            If Not M_Global.VerificarExisteCertificado() Then
                m_UltimaExcepcion = Excepciones(10)
                CUserFact.MensajesError = Excepciones(10)
                Return 10
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            CUserFact.MensajesError = ex.Message
            m_UltimaExcepcion = ex.Message
            Return SalidaFuncion.Fallo
        End Try

        Dim archivoIndex As String = "indFacturas.xml",
            carpetaIndex As String = "indx",
            archivoCierre As String = "PeriodoCerrado",
            archivoPeriodos As String = "indPeriodos.xml",
            tipoDocumento As String = "Factura Certificada"

        ' FacturasONotas 0 switches all five names to the notes set, and any other value keeps the
        ' invoice set. Electronic invoices are not signed by this method.
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then
            carpetaIndex = "indxNotas"
            archivoIndex = "indNotas.xml"
            archivoCierre = "PeriodoCerradoNotas"
            archivoPeriodos = "indPeriodosNotas.xml"
            tipoDocumento = "Nota de Gasto Certificada"
        End If

        Try
            Dim docTempIndFact = New XmlDocument
            docTempIndFact.Load(System.IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
            ' XPath '!=' on an attribute only matches entries that have that attribute. The checks
            ' below therefore count entries whose verificada is present and not 'True' (code 3)
            ' and entries whose numregiva is empty (code 11). With forzar, both checks are
            ' bypassed.
            If docTempIndFact.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@verificada!='True']").Count > 0 Then
                If Not forzar Then
                    m_UltimaExcepcion = Excepciones(3)
                    Return 3
                End If
            End If
            If docTempIndFact.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@numregiva='']").Count > 0 Then
                If Not forzar Then
                    m_UltimaExcepcion = Excepciones(11)
                    Return 11
                End If
            End If

        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return SalidaFuncion.Fallo
        End Try

        ' Recerrar means entries were indexed after the last signature. The user is asked to
        ' reopen the period: OK logs the reopening and continues, so the new open entries get an
        ' extra CIERRE block, and any other answer cancels with code 1.
        If m_Estado = EstadoPeriodo.Recerrar Then
            CUserFact.MensajesError = "¿Realmente desea reabrir el periodo tributario para añadir los nuevos documentos?" + vbCrLf + vbCrLf + "Si es así pulse en continuar"
            Dim frmLog As New FrmMensajesError(True, False)
            frmLog.lbinfo.Text = "Si desea reabrir el período para añadirle nuevos documentos digitalizados pulse continuar"
            frmLog.btnRevisar.Text = "No reabrir"
            frmLog.btnValidar.Visible = False
            If frmLog.ShowDialog() = DialogResult.OK Then
                M_Global.XmlLog("ReApertura de Período " & Fecha & " en la cuenta de: " & m_CuentaExplotacion.Nombre, "",
                            "Se va a reabrir el período para añadir facturas", "")
            Else
                m_UltimaExcepcion = Excepciones(1)
                Return 1
            End If
        ElseIf m_Estado = EstadoPeriodo.Verificado Then
            ' A Verificado period has nothing new to sign and returns 9, while Abierto goes
            ' straight on.
            m_UltimaExcepcion = Excepciones(9)
            Return 9
        End If

        Dim carp As Object = IO.Path.GetDirectoryName(m_DirPeriodoLiquidacion)
        Dim archivoFlg As IO.FileStream
        Try
            ' flgPer is taken here without retries or a prompt. If another holder has it, Open
            ' throws and the outer Catch returns Fallo. The lock blocks indexing while entries are
            ' being stamped and signed.
            Try
                'Creamos el archivo para bloquear el proceso de indexación hasta que se termine de escribir el archivo de índice 
                archivoFlg = IO.File.Open(IO.Path.Combine(carp, "flgPer"), FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                'Primero, hay que generar un check point de tiempo con el servidor ROA.
                Dim xmlPeriodoCerrado As New XmlDocument
                Dim xmlDocIndFact As New XmlDocument
                Dim archivos() As String
                ' When the configured seal type is ROA synchronisation, a failed synchronisation
                ' stops the process before anything is written and returns 2.
                If CUserFact.m_Configuracion.SelladoTiempo = E_TipoSellado.SincronizacionROA Then
                    If M_Global.SincronizarConROA <> SalidaFuncion.Satisfactorio Then
                        m_UltimaExcepcion = Excepciones(2)
                        Return 2
                    End If
                End If
                Try
                    ' Closing files are matched by prefix, and names whose remainder starts with
                    ' 'Notas' are dropped. For invoices, of PeriodoCerrado.xml and
                    ' PeriodoCerradoNotas.xml only the first is kept. A listing error leaves
                    ' archivos as Nothing, so the template is used.
                    archivos = Directory.GetFiles(m_DirPeriodoLiquidacion, archivoCierre & "*.xml")
                    archivos = Array.FindAll(archivos, Function(a As String) Not IO.Path.GetFileName(a).Substring(archivoCierre.Length).StartsWith("Notas", StringComparison.OrdinalIgnoreCase))
                Catch
                End Try
                ' An existing closing document is reopened, so each signing appends one more
                ' CIERRE block to it. When there is none, the resource template is the starting
                ' point.
                If archivos IsNot Nothing AndAlso archivos.Length > 0 Then
                    xmlPeriodoCerrado.Load(archivos(archivos.Length - 1))
                Else
                    xmlPeriodoCerrado.LoadXml(My.Resources.PeriodoCerrado)
                End If

                ' The closing id is the local time with padded hour and minute. For example, 9 h
                ' 5 min 4 s 123 ms gives "T090504123" after the eight date digits. The same value
                ' is used as the CIERRE id, as the cierre stamp of
                ' every entry signed now, and as the reference passed to FirmarXML and
                ' VerificarXML.
                Dim horaCierre As String = Format(Now, "yyyyMMddTHHmmssfff")
                ' A CIERRE block carries the receiver data from the account, plus a FACTURAS list
                ' that is filled below with copies of the documents being closed.
                Dim nodCierre As XmlNode = xmlPeriodoCerrado.DocumentElement.AppendChild(xmlPeriodoCerrado.CreateElement("CIERRE"))
                nodCierre.Attributes.Append(xmlPeriodoCerrado.CreateAttribute("id"))
                nodCierre.Attributes("id").Value = horaCierre

                nodCierre.AppendChild(xmlPeriodoCerrado.CreateElement("RECEPTOR"))
                nodCierre("RECEPTOR").AppendChild(xmlPeriodoCerrado.CreateElement("TIPOPERSONA"))
                nodCierre("RECEPTOR")("TIPOPERSONA").InnerText = CInt(m_CuentaExplotacion.Tipo)

                nodCierre("RECEPTOR").AppendChild(xmlPeriodoCerrado.CreateElement("NIF"))
                nodCierre("RECEPTOR")("NIF").InnerText = m_CuentaExplotacion.NIF
                nodCierre("RECEPTOR").AppendChild(xmlPeriodoCerrado.CreateElement("NOMBRE"))
                nodCierre("RECEPTOR")("NOMBRE").InnerText = m_CuentaExplotacion.Nombre
                nodCierre("RECEPTOR").AppendChild(xmlPeriodoCerrado.CreateElement("DIRECCION"))
                nodCierre("RECEPTOR")("DIRECCION").InnerText = m_CuentaExplotacion.Direccion
                nodCierre("RECEPTOR").AppendChild(xmlPeriodoCerrado.CreateElement("CODPOSTAL"))
                nodCierre("RECEPTOR")("CODPOSTAL").InnerText = m_CuentaExplotacion.codPostal
                nodCierre("RECEPTOR").AppendChild(xmlPeriodoCerrado.CreateElement("CIUDAD"))
                nodCierre("RECEPTOR")("CIUDAD").InnerText = m_CuentaExplotacion.Ciudad
                nodCierre("RECEPTOR").AppendChild(xmlPeriodoCerrado.CreateElement("PROVINCIA"))
                nodCierre("RECEPTOR")("PROVINCIA").InnerText = m_CuentaExplotacion.Provincia
                nodCierre.AppendChild(xmlPeriodoCerrado.CreateElement("FACTURAS"))

                'Cargamos el archivo índice de facturas
                xmlDocIndFact.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
                ' Both arrays grow by one per collected entry through ReDim Preserve. They stay
                ' Nothing when no open entry has a pointer file, and the block is then signed with
                ' an empty FACTURAS list.
                Dim facturasAbiertas() As SFacturaAbierta = Nothing
                Dim docsTransaccionales() As CDocTransaccional = Nothing
                Dim cancelar As Boolean = False
                Dim rutaPeriodo As String
                Try
                    Dim nodFactura As XmlNode
                    Dim ruta As String
                    'Recuperamos los nodos de factura
                    For Each nodFactura In xmlDocIndFact.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@cierre='']")
                        ' Only entries with an empty cierre are collected. Each pointer file path
                        ' is rebuilt with the same 10,000-entry buckets that indexarFact uses.
                        Dim indxStr As String = nodFactura.Attributes("indx").Value
                        ruta = IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndex)
                        Try
                            Dim indxF As Long
                            If Long.TryParse(indxStr, indxF) Then
                                If Math.Truncate(indxF / 10000) > 0 Then
                                    ruta = IO.Path.Combine(ruta, Math.Truncate(indxF / 10000) - 1)
                                End If
                            End If
                        Catch
                        End Try
                        ruta = IO.Path.Combine(ruta, indxStr)
                        ' An entry whose pointer file is missing is skipped, so it stays open and
                        ' is left out of this signature.
                        If Not IO.File.Exists(ruta) Then Continue For
                        'Buscamos la ruta de la factura accediento al archivo de Factura y recuperando la ruta de la factura que contiene. 
                        Try
                            'Abrimos la factura en modo compartido de escritura/lectura, de modo que si el archivo no existe lo crea.
                            Dim indFac = 0
                            If Not facturasAbiertas Is Nothing Then
                                indFac = facturasAbiertas.Length
                            End If
                            ReDim Preserve facturasAbiertas(indFac)
                            facturasAbiertas(indFac) = New SFacturaAbierta()
                            ' A '.mod' file next to each pointer file is opened exclusively and
                            ' kept open until the Finally below, which closes and deletes all of
                            ' them. Failing to open one aborts the signature with Fallo.
                            facturasAbiertas(indFac).FactAbierta = File.Open(ruta & ".mod", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
                            facturasAbiertas(indFac).ruta = ruta & ".mod"
                        Catch ex As Exception
                            M_Global.Log(ex.ToString)
                            m_UltimaExcepcion = ex.Message
                            cancelar = True
                            Return SalidaFuncion.Fallo
                        End Try

                        Try
                            Dim strmr As StreamReader
                            Dim cntMod() As String
                            Dim rutaXmlFactura As String
                            'Si el archivo de índice no existe se continua la ejecución
                            Try
                                strmr = New StreamReader(ruta)
                                cntMod = strmr.ReadToEnd().Split(New Char() {vbCr})
                            Catch
                            Finally
                                strmr.Close()
                            End Try
                            ' The pointer file is split on carriage returns, and its first line is
                            ' 'RutaXML=...'. The split on '=' with a count of 2 keeps everything
                            ' after the first '=', so a path that itself contains '=' survives.
                            rutaXmlFactura = cntMod(0).Split(New Char() {"="}, 2)(1)
                            ' Stored paths are normally relative to Procesadas, so the root is
                            ' added when the path does not exist as given.
                            If Not File.Exists(rutaXmlFactura) Then rutaXmlFactura = IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, rutaXmlFactura)

                            Dim xmlDocIndFacTemp As New XmlDocument
                            xmlDocIndFacTemp.Load(rutaXmlFactura)
                            Dim xmlEmisor As XmlNode = xmlDocIndFacTemp.DocumentElement.SelectSingleNode("FACTURA/EMISOR")
                            Dim rutaPdfFirmado As String = xmlDocIndFacTemp.DocumentElement.SelectSingleNode("FACTURA/PDF_FIRMADO").InnerText
                            ' PDF_FIRMADO is rewritten in the copy as emitter NIF, document type
                            ' and original value. For example, NIF X, type 'Factura Certificada'
                            ' and 'd.pdf' give 'X\Factura Certificada\d.pdf'. The source document
                            ' on disk is not saved.
                            rutaPdfFirmado = xmlEmisor("NIF").InnerText & "\" & tipoDocumento & "\" & rutaPdfFirmado
                            xmlDocIndFacTemp.DocumentElement.SelectSingleNode("FACTURA/PDF_FIRMADO").InnerText = rutaPdfFirmado

                            ' Takes a deep copy of the document's FACTURA into the CIERRE block.
                            nodCierre("FACTURAS").AppendChild(xmlPeriodoCerrado.ImportNode(xmlDocIndFacTemp.DocumentElement("FACTURA"), True))

                            'Modificamos la fecha de cierre de la factura para indicar que está cerrada.
                            nodFactura.Attributes("cierre").Value = horaCierre

                            ' The stamp above changes only the in-memory index, which is saved
                            ' only after the signature verifies. This XPath finds the copied
                            ' FACTURA inside the closing document by CIERRE id and
                            ' ORDEN_RECEPCION, and is later joined to the closing file path in the
                            ' pointer file.
                            Dim xPathX As String = "//CIERRE[@id='" & horaCierre & "']/FACTURAS/FACTURA[ORDEN_RECEPCION = '" & indxStr & "']"
                            Dim indDoc As Integer = 0
                            If Not docsTransaccionales Is Nothing Then
                                indDoc = docsTransaccionales.Length
                            End If
                            ReDim Preserve docsTransaccionales(indDoc)
                            docsTransaccionales(indDoc) = New CDocTransaccional
                            docsTransaccionales(indDoc).NewDoc = xPathX
                            ' OldDoc keeps the original relative path, and IndxDoc the pointer
                            ' file to rewrite once the closing file is saved.
                            docsTransaccionales(indDoc).OldDoc = rutaXmlFactura.Replace(CUserFact.m_Configuracion.Procesadas & "\", "")
                            docsTransaccionales(indDoc).IndxDoc = ruta
                        Catch ex As Exception
                            M_Global.Log(ex)
                            CUserFact.MensajesError = "No se ha podido cerrar el Período: " & m_CuentaExplotacion.Nombre & "  " & Fecha & vbCrLf & vbCrLf &
                                                       "Posiblemente se deba a algún tipo de fallo en la unidad de red" & vbCrLf & vbCrLf &
                                                       "Espere unos minutos y vuelva a intentarlo."
                            m_UltimaExcepcion = ex.Message
                            cancelar = True
                            Return SalidaFuncion.Fallo
                        End Try
                    Next

                    Dim cert As X509Certificate2
                    Try
                        ' Code 10 also covers M_Global.Certificado returning Nothing at this
                        ' point.
                        cert = M_Global.Certificado
                        If cert Is Nothing Then
                            CUserFact.MensajesError &= vbCrLf & Excepciones(10)
                            m_UltimaExcepcion = Excepciones(10)
                            cancelar = True
                            Return 10
                        End If
                    Catch ex As Exception
                        CUserFact.MensajesError = ex.Message
                        m_UltimaExcepcion = ex.Message
                        cancelar = True
                        Return SalidaFuncion.Fallo
                    End Try

                    Dim key As RSA
                    Try
                        ' Any exception while obtaining or casting the private key ends the
                        ' signature with Fallo.
                        key = CType(cert.PrivateKey, RSA)
                    Catch ex As Exception
                        CUserFact.MensajesError = ex.Message
                        m_UltimaExcepcion = ex.Message
                        cancelar = True
                        Return SalidaFuncion.Fallo
                    End Try

                    ' FirmarXML receives the whole closing document and the CIERRE id. The node it
                    ' returns is imported and appended to the root, and then VerificarXML checks
                    ' that id with the same key before anything is saved.
                    Dim nodPeriodo As XmlNode = M_Global.FirmarXML(xmlPeriodoCerrado, key, cert, horaCierre, True)
                    xmlPeriodoCerrado.DocumentElement.AppendChild(xmlPeriodoCerrado.ImportNode(nodPeriodo, True))

                    ' Only a verified signature changes the index and closing files. The index is
                    ' saved with the stamped cierre values and state Verificado, the period row
                    ' takes the same state if it exists, and then the closing document is saved.
                    If M_Global.VerificarXML(xmlPeriodoCerrado, horaCierre, key) Then
                        Try
                            m_Estado = EstadoPeriodo.Verificado
                            xmlDocIndFact.DocumentElement.SelectSingleNode("CABECERA/ESTADO").InnerText = EstadoPeriodo.Verificado
                            xmlDocIndFact.Save(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
                            Dim xmlDocPeriodos As New XmlDocument
                            xmlDocPeriodos.Load(System.IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), archivoPeriodos))
                            Dim nodPer As XmlNode = xmlDocPeriodos.DocumentElement.SelectSingleNode("PERIODOS/PERIODO[@fecha='" & Me.Fecha & "']")
                            If nodPer IsNot Nothing Then
                                nodPer.Attributes("estado").Value = m_Estado
                            End If
                            xmlDocPeriodos.Save(IO.Path.Combine(IO.Path.GetDirectoryName(Directorio), archivoPeriodos))
                            Try
                                ' The closing document is first saved under the fixed name. If
                                ' that throws, it is saved under a name with a time suffix whose
                                ' hour is not zero-padded, and rutaPeriodo records whichever name
                                ' was written.
                                rutaPeriodo = IO.Path.Combine(m_DirPeriodoLiquidacion, archivoCierre & ".xml")
                                xmlPeriodoCerrado.Save(rutaPeriodo)
                            Catch
                                rutaPeriodo = IO.Path.Combine(m_DirPeriodoLiquidacion, archivoCierre & Format(Now, "yyyyMMddTHmssfff") & ".xml")
                                xmlPeriodoCerrado.Save(rutaPeriodo)
                            End Try
                            M_Global.XmlLog("Cierre de Período: " & Fecha & " en la cuenta de: " & m_CuentaExplotacion.Nombre, "",
                                        "Se cierra el período ", "")
                        Catch ex As Exception
                            M_Global.Log(ex)
                            CUserFact.MensajesError = ex.Message
                            cancelar = True
                            Return SalidaFuncion.Fallo
                        End Try
                    Else
                        ' A signature that does not verify leaves the index and closing files
                        ' untouched and returns 4, since the stamps exist only in memory.
                        cancelar = True
                        M_Global.Log("Firma No Verificada")
                        m_UltimaExcepcion = Excepciones(4)
                        Return 4
                    End If
                Catch ex As Exception
                    M_Global.Log(ex)
                    CUserFact.MensajesError = ex.Message
                    m_UltimaExcepcion = ex.Message
                    cancelar = True
                    Return SalidaFuncion.Fallo
                Finally
                    ' cancelar is set on every failure path inside this Try, so pointer files are
                    ' rewritten only after a successful save. Each becomes 'RutaXML=<closing file
                    ' relative to Procesadas>?<XPath of the copy>', so later readers find the
                    ' signed copy inside the closing document instead of the original file.
                    If Not cancelar Then
                        If Not docsTransaccionales Is Nothing Then
                            Dim strmw As StreamWriter
                            For Each docTrans As CDocTransaccional In docsTransaccionales
                                Try
                                    strmw = New StreamWriter(docTrans.IndxDoc, False)
                                    strmw.NewLine = vbCrLf
                                    docTrans.NewDoc = rutaPeriodo.Replace(CUserFact.m_Configuracion.Procesadas & "\", "") & "?" & docTrans.NewDoc
                                    strmw.WriteLine("RutaXML=" & docTrans.NewDoc)
                                    strmw.WriteLine("Fecha=" & Format(Now, "yyyy-MM-dd H:m:ss.fff"))
                                Catch
                                Finally
                                    Try
                                        strmw.Close()
                                    Catch ex As Exception
                                    End Try
                                End Try
                            Next
                        End If
                    End If

                    ' The .mod files are closed and deleted on success and on failure alike, and
                    ' errors here are ignored.
                    If Not facturasAbiertas Is Nothing Then
                        For Each factura As SFacturaAbierta In facturasAbiertas
                            Try
                                factura.FactAbierta.Close()
                                File.Delete(factura.ruta)
                            Catch
                            End Try
                        Next
                    End If
                End Try
            Catch ex As Exception
                M_Global.Log(ex)
                CUserFact.MensajesError = ex.Message
                m_UltimaExcepcion = ex.Message
                Return SalidaFuncion.Fallo
            End Try
        Finally
            ' Closing and deleting the lock are each guarded, because archivoFlg is Nothing when
            ' the Open above failed.
            Try
                archivoFlg.Close()
            Catch
            End Try
            'Borramos el archivo flag utilizado para bloquear el proceso de indexación de facturas
            Try
                IO.File.Delete(IO.Path.Combine(carp, "flgPer"))
            Catch
            End Try

        End Try

        Return SalidaFuncion.Satisfactorio
    End Function

    ''' <summary>
    ''' Checks every CIERRE block of the closing file chosen for the current document kind. It
    ''' requires the period to be Verificado (code 5), its folder to exist (6) and a closing file to
    ''' be found (7). Each of these failing cases stores its message and returns False.
    ''' </summary>
    Public Function VerificarFirma() As Boolean
        If m_Estado <> EstadoPeriodo.Verificado Then
            m_UltimaExcepcion = Excepciones(5)
            Return False
        End If
        Dim archivos() As String
        Dim docCierre As New XmlDocument()
        If Not Directory.Exists(m_DirPeriodoLiquidacion) Then
            m_UltimaExcepcion = Excepciones(6)
            Return False
        End If
        ' The closure file of the current document kind is checked, the last name returned.
        Dim archivoCierre As String = If(CUserFact.m_Configuracion.FacturasONotas = 0, "PeriodoCerradoNotas", "PeriodoCerrado")
        archivos = Directory.GetFiles(m_DirPeriodoLiquidacion, archivoCierre & "*.xml")
        archivos = Array.FindAll(archivos, Function(a As String) Not IO.Path.GetFileName(a).Substring(archivoCierre.Length).StartsWith("Notas", StringComparison.OrdinalIgnoreCase))
        If archivos IsNot Nothing AndAlso archivos.Length > 0 Then
            docCierre.Load(archivos(archivos.Length - 1))
        Else
            m_UltimaExcepcion = Excepciones(7)
            Return False
        End If

        Try
            Dim nodCierre As XmlNode
            ' Each block is verified by its first attribute, the id, and VerificarXML gets no key
            ' here. The first block that fails returns False without setting m_UltimaExcepcion.
            For Each nodCierre In docCierre.DocumentElement.SelectNodes("//CIERRE")
                Dim horaCierre As String = nodCierre.Attributes(0).Value
                Dim Validacion As Boolean
                Validacion = M_Global.VerificarXML(docCierre, horaCierre, Nothing)
                If Validacion = False Then Return False
            Next
        Catch ex As Exception
            M_Global.Log(ex)
            m_UltimaExcepcion = ex.Message
            Return False
        End Try
        Return True
    End Function

    ' REVISADO '
    Public Function RutaDocumentoFirmado(ByRef DocumentoFirmado As String) As Integer
        ' Returns, through the ByRef argument, the last path listed for PeriodoCerrado*.xml
        ' together with code 0, or an empty string with code 5. This pattern has no Notas filter
        ' and does not depend on FacturasONotas, so a notes closing file can also match.
        Dim archivos() As String
        Try
            archivos = Directory.GetFiles(m_DirPeriodoLiquidacion, "PeriodoCerrado*.xml")
        Catch
        End Try
        If archivos IsNot Nothing AndAlso archivos.Length > 0 Then
            DocumentoFirmado = archivos(archivos.Length - 1)
            m_UltimaExcepcion = Excepciones(0)
            Return 0
        Else
            DocumentoFirmado = ""
            m_UltimaExcepcion = Excepciones(5)
            Return 5
        End If
    End Function

    ' REVISADO '
    Friend Sub CalculoFacturas(ByRef TotalFacts As Integer, ByRef factAbiertas As Integer, ByRef factNoverificadas As Integer)
        ' All three outputs are reset first, so a missing index yields 0, 0 and 0. An index that
        ' exists but cannot be parsed throws from Load, which sits outside the Try.
        TotalFacts = 0
        factAbiertas = 0
        factNoverificadas = 0
        Dim archivoIndex As String = "indFacturas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Return
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Try
            TotalFacts = xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA").Count
            factAbiertas = xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@cierre='']").Count
            ' An entry counts as unverified when verificada is present and not 'True' or numregiva
            ' is empty, the same rule as Firmar's two checks and ObtenerFacturasNoVerificadas.
            factNoverificadas = xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@verificada!='True' or @numregiva='']").Count
        Catch ex As Exception
            M_Global.Log(ex.ToString)
        End Try

    End Sub

    ' REVISADO '
    Public Function ObtenerFacturasNoVerificadas() As ColResultados
        ' An entry with verificada='True' but an empty numregiva matches this filter and not the
        ' one in ObtenerFacturasVerificadas.
        Dim Coleccion As New ColResultados
        Dim archivoIndex As String = "indFacturas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        ' A missing index file gives an empty collection. Each match becomes a CResultado built
        ' from the entry and the index header.
        If Not IO.File.Exists(ruta) Then Return Coleccion
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@verificada!='True' or @numregiva='']")
            Coleccion.Add(New CResultado(xn, nodCabecera))
        Next
        ObtenerFacturasNoVerificadas = Coleccion
    End Function

    ' REVISADO '
    Public Delegate Sub _AnnadirAControl(ByVal Resultado As CResultado)
    ''' <summary>
    ''' Streams the same entries to a callback instead of building a collection. The loop checks
    ''' DetenBusqueda before each call and stops when it is True, and the Finally resets it so the
    ''' next search starts clean.
    ''' </summary>
    Public Sub ObtenerFacturasNoVerificadas(ByVal fAddToControl As _AnnadirAControl)
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), "indFacturas.xml")
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then ruta = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), "indNotas.xml")
        If Not IO.File.Exists(ruta) Then Exit Sub
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(ruta)
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        Try
            DetenBusqueda = False
            For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@verificada!='True' or @numregiva='']")
                If DetenBusqueda Then Return
                fAddToControl.Invoke(New CResultado(xn, nodCabecera))
            Next
        Finally
            DetenBusqueda = False
        End Try
    End Sub

    ' REVISADO '
    Public Function ObtenerFacturasVerificadas() As ColResultados
        Dim Coleccion As New ColResultados
        Dim archivoIndex As String = "indFacturas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Return Coleccion
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        ' Complement of the unverified filter for entries that carry both attributes: verificada
        ' is 'True' and numregiva is non-empty.
        For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@verificada='True' and @numregiva!='']")
            Coleccion.Add(New CResultado(xn, nodCabecera))
        Next
        Return Coleccion
    End Function

    ' REVISADO '
    Public Sub ObtenerFacturasVerificadas(ByVal fAddToControl As _AnnadirAControl)
        Dim archivoIndex As String = "indFacturas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Exit Sub
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        Try
            DetenBusqueda = False
            ' Uses the same DetenBusqueda stop rule as the other streaming overloads.
            For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@verificada='True' and @numregiva!='']")
                If DetenBusqueda Then Return
                fAddToControl.Invoke(New CResultado(xn, nodCabecera))
            Next
        Finally
            DetenBusqueda = False
        End Try
    End Sub

    ' REVISADO '
    Public Function ObtenerFacturasAbiertas() As ColResultados
        ' Returns the open entries, those with an empty cierre. This overload and the collection
        ' form of ObtenerFacturas pass the document type to CResultado; the other overloads do
        ' not.
        Dim Coleccion As New ColResultados
        Dim archivoIndex As String = "indFacturas.xml"
        Dim tipoDocumento As String = "Factura Certificada"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then tipoDocumento = "Nota de Gasto Certificada"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Return Coleccion
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@cierre='']")
            Coleccion.Add(New CResultado(xn, nodCabecera, tipoDocumento))
        Next
        ObtenerFacturasAbiertas = Coleccion
    End Function

    ' REVISADO '
    Public Sub ObtenerFacturasAbiertas(ByVal fAddToControl As _AnnadirAControl)
        Dim archivoIndex As String = "indFacturas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Exit Sub
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        Try
            DetenBusqueda = False
            For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@cierre='']")
                If DetenBusqueda Then Return
                fAddToControl.Invoke(New CResultado(xn, nodCabecera))
            Next
        Finally
            DetenBusqueda = False
        End Try
    End Sub

    ' REVISADO '
    Public Function ObtenerFacturasCerradas() As ColResultados
        Dim Coleccion As New ColResultados
        Dim archivoIndex As String = "indFacturas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Return Coleccion
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        ' Closed entries are those stamped with a CIERRE id by Firmar.
        For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@cierre!='']")
            Coleccion.Add(New CResultado(xn, nodCabecera))
        Next
        ObtenerFacturasCerradas = Coleccion
    End Function

    ' REVISADO '
    Public Sub ObtenerFacturasCerradas(ByVal fAddToControl As _AnnadirAControl)
        Dim archivoIndex As String = "indFacturas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Exit Sub
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        Try
            DetenBusqueda = False
            For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA[@cierre!='']")
                If DetenBusqueda Then Return
                fAddToControl.Invoke(New CResultado(xn, nodCabecera))
            Next
        Finally
            DetenBusqueda = False
        End Try
    End Sub

    ' REVISADO '
    Public Function ObtenerFacturas() As ColResultados
        ' Returns every entry of the period index, with the document type chosen from
        ' FacturasONotas.
        Dim Coleccion As New ColResultados
        Dim archivoIndex As String = "indFacturas.xml"
        Dim tipoDocumento = "Factura Certificada"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then
            tipoDocumento = "Nota de Gasto Certificada"
            archivoIndex = "indNotas.xml"
        End If
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Return Coleccion
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
            Coleccion.Add(New CResultado(xn, nodCabecera, tipoDocumento))
        Next
        ObtenerFacturas = Coleccion
    End Function

    ' REVISADO '
    Public Sub ObtenerFacturas(ByVal fAddToControl As _AnnadirAControl)
        Dim archivoIndex As String = "indFacturas.xml"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then archivoIndex = "indNotas.xml"
        Dim ruta As String = IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex)
        If Not IO.File.Exists(ruta) Then Exit Sub
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(IO.Path.Combine(M_Arrays.CreaRuta(Me.Directorio), archivoIndex))
        Dim nodCabecera As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("CABECERA")
        Dim xn As XmlNode
        Try
            DetenBusqueda = False
            For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
                If DetenBusqueda Then Return
                fAddToControl.Invoke(New CResultado(xn, nodCabecera))
            Next
        Finally
            DetenBusqueda = False
        End Try
    End Sub

    ''' <summary>
    ''' Streams the FACTURA copies of a closing document, or of any document with the same shape,
    ''' taking rutaXml as absolute or relative to Procesadas. Each CResultado pairs one entry with
    ''' the document's RECEPTOR and the given period and type. More than 100 entries prompt the
    ''' user, and Cancel loads nothing.
    ''' </summary>
    Public Sub ObtenerFacturas(ByVal fAddToControl As _AnnadirAControl, ByVal rutaXml As String, ByVal periodo As String, ByVal tipoDocumento As String)
        Try
            DetenBusqueda = False
            Dim xmlDoc As New XmlDocument()
            If IO.File.Exists(rutaXml) Then
                xmlDoc.Load(rutaXml)
            Else
                xmlDoc.Load(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, rutaXml))
            End If
            Dim firma As SignPdf = New GalreTec.SignPdf

            ' The first RECEPTOR in document order is used for every entry, including entries from
            ' later CIERRE blocks.
            Dim nodReceptor As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("//RECEPTOR")
            Dim xn As XmlNode
            Dim i As Integer = 1
            Dim FacturasGT100 As Boolean = True

            If xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA").Count > 100 Then
                Dim Mensaje As String = "El periodo contiene " & xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA").Count.ToString & " facturas. Esto provocará que la carga de facturas demore un tiempo. ¿Desea cargar las facturas?"
                Dim Titulo As String = "Se necesita su autorización para continuar"
                If MessageBox.Show(Mensaje, Titulo, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
                    FacturasGT100 = False
                End If
            End If

            If FacturasGT100 Then
                M_Global.ComenzarEsperaPlain("Cargando " & xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA").Count & " facturas, espere un momento...")

                For Each xn In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
                    If DetenBusqueda Then Return
                    Dim rs As New CResultado(nodReceptor, periodo, tipoDocumento, xn, "")
                    fAddToControl.Invoke(rs)
                    i += 1
                Next

                Dim finCarga As Date = Date.Now()

                M_Global.terminarEsperaPlain()

            End If
        Catch ex As Exception
            ' Errors, including a missing file, are reported only through MensajesError and are
            ' not rethrown.
            CUserFact.MensajesError = ex.Message
        Finally
            DetenBusqueda = False
        End Try
    End Sub
    ''' <summary>
    ''' Fecha also serves as the display text of the period.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Fecha
    End Function

End Class

End Namespace
