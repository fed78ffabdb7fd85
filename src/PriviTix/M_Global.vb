' Holds the module-wide constants, flags and window references the program shares, plus the
' per-workstation control file logic and retrying XML file access. CargaXmlPuestoDeArchivoControl
' reads and decrypts the control file with Key and IV, matches its IDUNICA with GetUniqueID and
' fills xmlControlPorPuesto. The increment functions update yearly counters in that same
' XmlDocument and save it through guardarXmlEnArchivoControlLocal. The blocking subs write a
' BLOQUEADO value and set ControlPorPuestoBloqueado, and controlBloqueoPorPuesto reads the value
' back. CargarXML and GuardarXML wrap the timed retry loops of CargarXmlDocument and
' GuardarXmlDocument with a Yes/No retry prompt. ObtenerIDFicheroOCarpeta returns an identifier
' that does not depend on the path.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Xml
Imports DigifactinCrypt.M_Encriptar
Imports DigiFactIn.DatosAInterpretar
Imports PriviTix.DLLCOM.CUserFact
Imports BelraFen
Imports DalteRix.CSystemLog
Imports System.IO.IsolatedStorage
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions

#Disable Warning IDE1006 ' Naming Styles
Partial Module M_Global
#Enable Warning IDE1006 ' Naming Styles


    ''' <summary>
    ''' Used as the caption of every message box in this module and inside the text of both blocking
    ''' messages.
    ''' </summary>
    Public Const C_NombreProgramaRegistro As String = "DigiFactIn"
    ''' <summary>
    ''' Relative path made of a "Lorvivex" folder and the configuration name from the resources;
    ''' being a property with a setter, it can be replaced at run time.
    ''' </summary>
    Public Property C_RutaConfiguracion As String = IO.Path.Combine("Lorvivex", My.Resources.C_APPLICATION_NAME_CONFIG)
    Public Const C_RutaAutoProveedores = "AutoDetectarProveedores"
    Public Const C_NombreCertificado As String = "CertificadoAportado.pfx"
    Public Const C_ArchivoConfiguracion = "Configuracion.xml"
    Public Const C_ArchivoActualizacion = "Updater.xml"
    Public Const C_ArchivoConfMantenimiento = "configuracionMantenimiento.xml"
    Public Const C_Periodos_Abiertos = "FacturasRecibidas.xml"
    Public Const C_Periodos_Cerrados_Notas = "PeriodoCerradoNotas"
    Public Const C_Ind_FactPeriodo = "indFacturas.xml"
    Public Const C_Ind_CopiaAutenticaPeriodo = "indCopiaAutentica.xml"
    Public Const C_Ind_Periodos = "indPeriodos.xml"
    Public Const C_Ind_NotasPeriodo = "indNotas.xml"
    Public Const C_Ind_PeriodosNotas = "indPeriodosNotas.xml"
    Public Const C_Ind_ElectronicaPeriodo = "indElectronica.xml"
    Public Const C_Ind_PeriodosElectronica = "indPeriodosElectronica.xml"
    Public Const C_TIPO_PERIODO = "tipoperiodo.xml"
    Public Const C_XML_CUENTA = "datoscuentaexplotacion.xml"
    Public Const C_Nodo_Cierre = "CIERRE"
    Public Const TamañoMáximoLogSistema As Double = 2048
    Public Const TamañoMáximoLogMantenimiento As Double = 512
    Public Const C_Flag_Ind_Periodos = "flgPer"
    ''' <summary>
    ''' Evaluated once, when the module is first touched, so later changes to
    ''' DirectorioConfiguracionUsuario do not move the log.
    ''' </summary>
    Public LogSistema As String = IO.Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "Registro.log")

    Public Const C_ArchivoLogXML As String = "RegistroSucesos.xml"
    Public Const C_Flag_ArchivoLogXML As String = "flgArchLog"
    Public Const C_CertAceptados As String = "CertAceptados.xml"
    Public Const C_Flag_CertAceptados As String = "flgCertAceptados"
    Public Const C_Recipiente As String = "recipient"
    Friend CntCrr As String = ""
    Public mtxComprobadaSincronizacion As Mutex
     
    Friend obDatosFactura As clsDatosFacturas

    Public Const DicTelefonos As String = "Telefonos.xml"
    Public Const DicEmails As String = "Emails.xml"
    Public Const DicCCCS As String = "CCCS.xml"
    Public Const DicWebs As String = "Webs.xml"
    Public Const DicFrases As String = "Frases.xml"
    Public Const DicNombres As String = "Nombres.xml"

    Public SalirDeDigiFactIn As Boolean             'para saber si tenemos que salir de DigiFactIn
    ''' <summary>
    ''' Under Option Strict Off the literal 0 converts to False, so both of these constants are
    ''' False.
    ''' </summary>
    Public Const C_SHOW_DEMO_FILES As Boolean = 0
    Public Const C_VALORES_POR_DEFECTO As Boolean = 0
    Public Const C_FacturaCertificada As String = "Factura Certificada"
    Public Const C_Factura As String = "Factura"
    Public Const C_NotasGasto As String = "Nota de Gasto Certificada"
    Public Const C_CopiaAutentica As String = "Copia Auténtica (ENI)"
    Public Const C_FacturaElectronica As String = "Factura Electrónica"
    Public Const C_NO_ASIGNADO As String = "No Asignado"
    Public Const MinDiasAvisoExpiracionLicencia As Integer = 7
    Public Const MinPorcentajeAvisoDocumentosConsumidos As Integer = 90
    Public PuedeDigitalizar As Boolean = True
    Friend nombreProducto As String = ""
     
    Private HiloPlugins As Thread
    Private HiloPluginsPeriodos As Thread

    ' *****************************************************
    ' ***  Diccionario y agrupaciones
    ' *****************************************************

    ' Tags Group
    Public Const C_TIPO As String = "TIPO"
    Public Const C_TIPO_PERSONA As String = "TIPOPERSONA"
    Public Const C_TIPO_RESIDENCIA As String = "TIPORESIDENCIA"
    Public Const C_NIF As String = "NIF"
    Public Const C_NOMBRE As String = "NOMBRE"
    Public Const C_DIRECCION As String = "DIRECCION"
    Public Const C_COD_POSTAL As String = "CODPOSTAL"
    Public Const C_CIUDAD As String = "CIUDAD"
    Public Const C_PROVINCIA As String = "PROVINCIA"
    Public Const C_PAIS As String = "PAIS"
    Public Const C_PERIODO_TRIBUTARIO As String = "PERIODOTRIBUTARIO"

    ' ***************************************
    '***  Numeración de campos y tipos de item
    ' ***************************************
    ' * Para añadir o quitar tipos de datos, hay que volver a numerar o
    ' * poner los nuevos más arriba de C_TBaja en el ACOL
    Public idSiguDato As Integer   'Nºbase para id_CampoDatos del ACOL
    Public maxIdTipoDato As Integer = 36
    Public maxIdAgrFechaIVA As Integer = -1    'Id mas alto de las agrupaciones
    Public maxIdTipoIVA As Integer = -1    'Id mas alto para el ACOL de tipo IVA

    Public bRealizandoOCR As Boolean

    Public NivelLicencia As ENivelLicencia

    ''' <summary>
    ''' Level thresholds the panel compares NivelLicencia with: NIVEL_PROBAR is the search-only level.
    ''' </summary>
    Public Enum NivelesLicencia As UInteger
        NIVEL_PROBAR = ENivelLicencia.Buscador
    End Enum

     
    Friend Modalidad As String = String.Empty

    '¿Debe mostrarse las ventanas de configuración en el arranque?
    Public bConfiguracionInicial As Boolean

    'Registro para el mantenemiento de DigiFactIn
    Public RegMantenimiento As DalteRix.CSystemLog

    'ESPERA
    Public bMostrarTxt As Boolean
     
    Public bMostrarMensajes As Boolean = True
    Public Marquesina As FrmEspera
    Public EsperaPlain As FrmEsperaPlain
    Private EsperaPlainMostrada As New ManualResetEvent(False)
    Public textoLabel2 As String = ""
    Public textoLabel1 As String = ""

    Private MarquesinaExportarCSV As FrmEsperaExportarCSV

    Friend CertificadoSeleccionadoAlEscanear As String = String.Empty

    ' Imagen Zoom Marquesina
    Public MarquesinaZoom As Boolean = False

    Public gFrmMarquesinaZoom As FrmZoomZona = Nothing
    
#Region "Declaraciones para la obtencion del ID de fichero o carpeta"
    ''' <summary>
    ''' The Auto charset lets the runtime choose the Unicode or ANSI entry point; these three
    ''' declarations serve the Windows branch of ObtenerIDFicheroOCarpeta.
    ''' </summary>
    Public Declare Auto Function GetFileInformationByHandle Lib "kernel32" Alias "GetFileInformationByHandle" (ByVal FileHandle As IntPtr, ByRef BY_HANDLE_FILE_INFORMATION As lpFileInformation) As Boolean
    Public Declare Auto Function CreateFile Lib "kernel32" Alias "CreateFile" (ByVal strPathName As String, ByVal iDesiredAccess As Integer, ByVal iShareMode As Integer, ByRef pSecurityAttributes As IntPtr, ByVal iCreationDisposition As Integer, ByVal iFlagsAndAttributes As Integer, ByRef hTemplateFile As IntPtr) As IntPtr
    Public Declare Auto Function CloseHandle Lib "kernel32" Alias "CloseHandle" (ByVal hObject As IntPtr) As Boolean

    Private Const GENERIC_READ As Integer = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000

    Private Const OPEN_EXISTING As Integer = 3
    Private Const CREATE_ALWAYS As Integer = 2
    Private Const FILE_SHARE_READ As Integer = 1
    Private Const FILE_SHARE_WRITE As Integer = 2
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = 128
    ''' <summary>
    ''' Win32 flag that lets CreateFile return a handle for a directory as well as for a file, which
    ''' is how folders get an identifier.
    ''' </summary>
    Private Const FILE_FLAG_BACKUP_SEMANTICS As Integer = &H2000000
    ''' <summary>
    ''' The value CreateFile returns when it cannot open the path; ObtenerIDFicheroOCarpeta compares
    ''' the returned handle with it.
    ''' </summary>
    Private Const INVALID_HANDLE_VALUE As Long = -1
#End Region

#Region "Control por PUESTO"
    Friend Const C_ArchivoControlPorPuesto = "ConfigData01.Dat"
    ''' <summary>
    ''' Encrypted starting content for the per-workstation control file;
    ''' CargaXmlPuestoDeArchivoControl decrypts it with Key and IV only when the real file cannot be
    ''' read, decrypted or parsed, and then marks it blocked at once.
    ''' </summary>
    Friend Const C_ContenidoArchivoControlPorPuestoInicial As String = "QhlZJq2IrwD0AeqpDYG11DStjc7+jR3zmVJK/LR/hUHfidazEHGTbYwFcZn/U6alX7Lj8OMIt9KA7ULV6f69QZybwR/rfvQqZ2/jj8VhbOwjcQKleI+vB4dnQnFMtdcgXksMZo0EmLmbrMal6lSsBr01vtfz919AFyA0ZfjfhrynR+yGsj0M9XN2f83fI3EXk0xFNvBeRl0EQGOB9JUkFHuccR1JnR6J19xcWCcbfVpTND38zpLkJL53HUcl8IvWtJV52wT4HItC6c6BLoHA4g=="

    Friend xmlFicControlPorPuesto As XmlDocument = Nothing
    ''' <summary>
    ''' Set by both blocking subs and by controlBloqueoPorPuesto, and cleared only by
    ''' desbloquearXmlControlPorPuesto; being module-wide, every caller sees the same lock state.
    ''' </summary>
    Friend ControlPorPuestoBloqueado As Boolean = False

    'Fichero restauración control por puesto
    Friend Const C_ArchivoRestoreControlPorPuesto = "ConfigData03.Dat"

    Friend Const C_ArchivoOrganos As String = "ENI_Organos.XML"
    Friend Const C_ArchivoTiposDocumentales As String = "ENI_TipoDoc.XML"
#End Region

#Region "CONTROL LITE"
    'Fichero de Control Lite. Existe un fichero local que se puede actualizar.
    'Existe tamb. el fichero que esta en el directorio indx. En este unicamente se guardara el resumen anual de Documentos digitalizados
    'y de Documentos registrados. Se guarda totalmente encriptado para evitar alteraciones durante
    'la fase de Interrupción de licencia.
    ' Ver el RWLicencia

    Friend xmlFicControlLiteLocal As XmlDocument = Nothing         'Doc xml del fichero local visible que se puede actualizar
    Friend xmlFicControlLiteBD As XmlDocument = Nothing    'Doc xml del fichero local en indx que no se puede actualizar

    Friend xmlControlLiteLocal As PriviTix.DLLCOM.XmlControlLite            'Obj a pasar a xml de xmlFicControlLiteLocal
    Friend xmlControlLiteBD As PriviTix.DLLCOM.XmlControlLite            'Obj a pasar a xml de xmlFicControlLiteBD

    Friend xmlControlPorPuesto As PriviTix.DLLCOM.XmlControlPorPuesto

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Resolved against DirectorioConfiguracionComun by pathFicheroControlLiteLocal.
    ''' </summary>
    Friend Const C_ArchivoControlLiteLocal = "registrarConf.exe"            'Nombre nuevo y sin GUID, extraido de regloc.exe
    ''' <summary>
    ''' Bare file name that pathFicheroControlLiteBD looks for in the ApplicationData folder before
    ''' moving the file under indx.
    ''' </summary>
    Friend Const C_NombreArchivoControlLiteBD As String = "000000000000"
    ''' <summary>
    ''' Already contains the indx subfolder, so combining it with the Procesadas folder yields that
    ''' folder, then indx, then the bare name.
    ''' </summary>
    Friend Const C_ArchivoControlLiteBD As String = "indx\000000000000"      'Tamb. sin guid y sin extension 

    ' Declaraciones para el control lite

    'Llave y IV para encriptar sobre el archivo plano
    Friend Key() As Byte = New Byte(31) {}

    ''' <summary>
    ''' 16-byte initialization vector paired with the 32-byte Key in every Decriptar call of this
    ''' module.
    ''' </summary>
    Friend IV() As Byte = New Byte(15) {}
#End Region

    Friend LiteBloqueada As Boolean = False

    ''' <summary>
    ''' HWND_TOPMOST as hWndInsertAfter places a window above all non-topmost windows; the SWP_
    ''' flags are combined with Or, e.g. SWP_NOSIZE Or SWP_NOMOVE = &amp;H3 changes only the
    ''' Z-order.
    ''' </summary>
    Public Const HWND_TOPMOST As Integer = -1
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const SWP_NOZORDER As Integer = &H4
    Public Const SWP_NOACTIVATE As Integer = &H10
    Public Const SWP_SHOWWINDOW = &H40
    Public Const SWP_HIDEWINDOW = &H80
    Public Const SWP_DRAWFRAME = &H20

    ''' <summary>
    ''' Win32 SetWindowPos: moves, resizes or re-orders the window according to uFlags and returns
    ''' False when the call fails.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowPos")> _
    Public Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    End Function

    Friend ControlLicencia As ControlLicencias

    Public bMostrarFechaError As Boolean = True

#Region "ObtenerIDFicheroOCarpeta"

    ''' <summary>
    ''' Builds an identifier for a file or folder from its volume serial number and file index, not
    ''' from its path.
    ''' </summary>
    ''' <summary>
    ''' stat(2) of the C library, for systems without kernel32: the buffer starts with st_dev and
    ''' st_ino, two 64-bit fields on x86-64 and Arm64.
    ''' </summary>
    <DllImport("libc", EntryPoint:="stat", SetLastError:=True, CharSet:=CharSet.Ansi)>
    Private Function StatLibc(ByVal path As String, ByVal buffer As Byte()) As Integer
    End Function

    ''' <summary>
    ''' Returns "volume-lowindex-highindex" on Windows or "device-inode-0" on Unix; every failure
    ''' returns an empty string, so callers can test for String.Empty.
    ''' </summary>
    Public Function ObtenerIDFicheroOCarpeta(ByVal fileName As String) As String
        Log("Obtener ID Fichero o Carpeta")
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' Device and inode play the part of the volume serial and the file index.
            Dim buffer(255) As Byte
            ' A non-zero result from stat means the path could not be examined; this gives the
            ' same empty result as the Windows failure branches.
            If StatLibc(fileName, buffer) <> 0 Then Return String.Empty
            ' Example: device 2049 and inode 131 give "2049-131-0"; the fixed 0 keeps the same
            ' three-part shape as the Windows form.
            Return String.Format("{0}-{1}-0", BitConverter.ToUInt64(buffer, 0), BitConverter.ToUInt64(buffer, 8))
        End If
        Dim lFileInfo As New lpFileInformation
        Dim i As Long = 0
        Dim intFileIndexLow As System.Int64 = 0
        Dim finfo As Object
        Dim intFileIndex As Long
        Dim strVolSerialNr As String = String.Empty
        ' Desired access 0 asks for no read or write rights, since only metadata is queried; share
        ' mode 1 is FILE_SHARE_READ, and FILE_FLAG_BACKUP_SEMANTICS lets folders be opened too.
        finfo = CreateFile(fileName, i, 1, System.IntPtr.Zero, OPEN_EXISTING, FILE_FLAG_BACKUP_SEMANTICS, 0)
        If finfo <> INVALID_HANDLE_VALUE Then
            If GetFileInformationByHandle(CType(finfo, IntPtr), lFileInfo) Then
                intFileIndex = lFileInfo.nFileIndexHigh
                intFileIndexLow = lFileInfo.nFileIndexLow
                ' Example: serial 1234, low index 56 and high index 7 give "1234-56-7"; the low
                ' part comes before the high part.
                strVolSerialNr = String.Format("{0}-{1}-{2}", _
                                               lFileInfo.dwVolumeSerialNumber.ToString, _
                                               intFileIndexLow.ToString, _
                                               intFileIndex.ToString)
            Else
                strVolSerialNr = String.Empty
            End If
        Else
            strVolSerialNr = String.Empty
        End If
        ' Runs after both branches, so the handle is released whether or not the file information
        ' was read.
        CloseHandle(CType(finfo, IntPtr))
        Return strVolSerialNr
    End Function

#End Region

#Region "Control por Puesto"


    ''' <summary>
    ''' Same common configuration folder as the control-lite local file.
    ''' </summary>
    Friend Function pathFicheroControlPorPuesto() As String
        Return Path.Combine(M_Utilidades.DirectorioConfiguracionComun, C_ArchivoControlPorPuesto)
    End Function

    Friend Function pathFicheroRestoreControlPorPuesto() As String
        Return Path.Combine(M_Utilidades.DirectorioConfiguracionComun, C_ArchivoRestoreControlPorPuesto)
    End Function

    ''' <summary>
    ''' Writes -1 into BLOQUEADO, the inconsistency lock that controlBloqueoPorPuesto also
    ''' recognises. The file is saved first, then the flag is set, then the message is shown. If the
    ''' node is missing, the exception is only logged, so the flag stays unchanged and no message
    ''' appears.
    ''' </summary>
    Friend Sub bloqueoPorAlteracionArchivoControlPorPuesto(ByRef xmlControl As XmlDocument, ByRef textoCodif As String, pathficControlLocal As String)

        Try

            Dim elem As XmlNode = Nothing
            ' An XPath step without // matches only a direct child of the root element.
            elem = xmlControl.DocumentElement.SelectSingleNode("BLOQUEADO")
            elem.Attributes("valor").Value = "-1"

            'grabo el nuevo archivo de ControlLocal
            guardarXmlEnArchivoControlLocal(xmlControl, textoCodif, pathficControlLocal)
            'A partir de este momento la aplicacion no se puede usar, hay que reactivar el programa
            ControlPorPuestoBloqueado = True
            'Informamos del bloqueo
            mostrarMensajeBloqueoPorInconsistencia()

        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Writes 1 into BLOQUEADO to record the document-count limit, in the same save, flag, message
    ''' order as the inconsistency lock.
    ''' </summary>
    Friend Sub bloqueoPornumeroDocumentosRegistDigitControlPorPuesto(ByRef xmlControl As XmlDocument, ByRef textoCodif As String, pathficControlLocal As String)

        Try
            Dim elem As XmlNode = Nothing
            elem = xmlControl.DocumentElement.SelectSingleNode("BLOQUEADO")
            elem.Attributes("valor").Value = "1"

            'grabo el nuevo archivo de ControlLocal
            guardarXmlEnArchivoControlLocal(xmlControl, textoCodif, pathficControlLocal)
            'A partir de este momento la aplicacion no se puede usar, hay que reactivar el programa
            ControlPorPuestoBloqueado = True
            mostrarMensajeBloqueoPorPasarNumeroRegistros()

        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the file loads and decrypts, and False when the fallback content was used
    ''' and blocked. The ByRef arguments receive the document and both the encrypted and the
    ''' decrypted text.
    ''' </summary>
    Friend Function CargaXmlPuestoDeArchivoControl(ByRef xmlControlLocal As XmlDocument,
                                                   ficControlLocal As String,
                                                    ByRef textoCodifLocal As String,
                                                    ByRef textoDecodifLocal As String) As Boolean

        Dim elem As XmlNode = Nothing
        Dim idDeFicheroControlLocal As String = String.Empty
        Dim idDeBD As String = String.Empty
        Dim textCodif As String
        Try

            ' Any failure from here to the JSON conversion (missing file, no access, bad
            ' decryption, invalid XML) goes to the outer Catch.
            Dim sr As New StreamReader(ficControlLocal)
            textoCodifLocal = sr.ReadToEnd()
            sr.Close()

            textoDecodifLocal = Decriptar(textoCodifLocal, Key, IV)
            xmlControlLocal = New XmlDocument()
            xmlControlLocal.LoadXml(textoDecodifLocal)

            'Comprobar si el IDUNICA esta en xmlficcontrolLocal y coincide con el de BD; si no coincide se graba el de BD y se borran los registros anuales previos.
            'Si no esta IDUNICA, se añade con el de BD.
            Try
                ' Errors in this inner block are only logged, and loading continues with the
                ' document as it stands.
                idDeBD = (New DigiFactInMessageCreator).GetUniqueID()
                elem = xmlControlLocal.DocumentElement.SelectSingleNode("//IDUNICA[@id]")

                If elem IsNot Nothing Then
                    idDeFicheroControlLocal = elem.Attributes("id").Value
                    If Not String.IsNullOrEmpty(idDeFicheroControlLocal) Then
                        ' Example: file id "A" and idDeBD "B" make the id "B" and remove every
                        ' ANNO node, so the yearly counters restart for the new id; an empty
                        ' idDeBD leaves the file unchanged.
                        If Not String.IsNullOrEmpty(idDeBD) AndAlso Not String.Equals(idDeFicheroControlLocal, idDeBD) Then
                            elem.Attributes("id").Value = idDeBD
                            Dim documentosanuales As XmlNodeList = xmlControlLocal.DocumentElement.SelectNodes("//ANNO")
                            For Each node As XmlNode In documentosanuales
                                xmlControlLocal.DocumentElement.RemoveChild(node)
                            Next
                            ' Saved to pathFicheroControlPorPuesto, not to the ficControlLocal
                            ' argument.
                            guardarXmlEnArchivoControlLocal(xmlControlLocal, textCodif, pathFicheroControlPorPuesto)
                        End If
                    Else
                        ' An empty id in the file is replaced by any different idDeBD, and the
                        ' yearly counters are kept.
                        If String.Equals(idDeFicheroControlLocal, idDeBD) = False Then
                            elem.Attributes("id").Value = idDeBD
                            guardarXmlEnArchivoControlLocal(xmlControlLocal, textCodif, pathFicheroControlPorPuesto)
                        End If


                    End If
                Else
                    ' With no IDUNICA node, the element is copied from the EsqControlPorPuesto
                    ' template resource; ImportNode is needed because a node from another
                    ' XmlDocument cannot be appended directly.
                    Dim xmlControlLocalPrueba = New XmlDocument()
                    xmlControlLocalPrueba.LoadXml(My.Resources.EsqControlPorPuesto)
                    Dim elemLocal As XmlNode = xmlControlLocalPrueba("CONTROLPORPUESTO")("IDUNICA")
                    elemLocal.Attributes("id").Value = idDeBD
                    Dim NewElem As XmlNode = xmlControlLocal.ImportNode(elemLocal, True)
                    xmlControlLocal.DocumentElement.AppendChild(NewElem)
                    guardarXmlEnArchivoControlLocal(xmlControlLocal, textCodif, pathFicheroControlPorPuesto)
                End If
            Catch ex As Exception
                Log(ex)
            End Try
            ' The JSON round trip turns the XML into the XmlControlPorPuesto object kept in the
            ' module field, and it is built from the document after reconciliation.
            Dim ss As String = Newtonsoft.Json.JsonConvert.SerializeXmlNode(xmlControlLocal)
            xmlControlPorPuesto = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DLLCOM.XmlControlPorPuesto)(ss)


            Return True

        Catch ex As Exception
            ' Fallback: the built-in starting content replaces the unreadable file, and the
            ' bloqueo call then writes it to ficControlLocal in its blocked state.
            textoCodifLocal = C_ContenidoArchivoControlPorPuestoInicial
            textoDecodifLocal = Decriptar(textoCodifLocal, Key, IV)
            xmlControlLocal = New XmlDocument()
            xmlControlLocal.LoadXml(textoDecodifLocal)
            bloqueoPorAlteracionArchivoControlPorPuesto(xmlControlLocal, textoCodifLocal, ficControlLocal)
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Adds incremento to docdigitalizados of the current year's ANNO node and saves. Returns
    ''' False, without saving, when a counter is not numeric or a step throws.
    ''' </summary>
    Friend Function IncrementarDigitalizacionesPorPuesto(incremento As Integer,
                                                        ByRef xmlControlLocal As XmlDocument,
                                                        pathficControlLocal As String) As Boolean

        Dim elemLocal As XmlNode = Nothing
        Dim numdocdigit As Integer = 0
        Dim textCodif As String
        Dim textDecodif As String = ""
        Dim anno As Integer = Today.Year

        Try

            ' The year is taken from Today, so the count always goes to the node whose num matches
            ' the current year.
            elemLocal = xmlControlLocal.DocumentElement.SelectSingleNode("//ANNO[@num='" & anno & "']")
            If elemLocal Is Nothing Then
                ' A year with no node gets one from the template with docdigitalizados =
                ' incremento and docregistrados = 0.
                Dim xmlControlLocalPrueba = New XmlDocument()
                xmlControlLocalPrueba.LoadXml(My.Resources.EsqControlPorPuesto)
                Dim elemlocalAux As XmlNode = xmlControlLocalPrueba("CONTROLPORPUESTO")("ANNO")
                elemlocalAux.Attributes("num").Value = anno
                elemlocalAux.Attributes("docdigitalizados").Value = incremento
                elemlocalAux.Attributes("docregistrados").Value = 0
                Dim NewElemlocal As XmlNode = xmlControlLocal.ImportNode(elemlocalAux, True)
                xmlControlLocal.DocumentElement.AppendChild(NewElemlocal)
            Else
                ' Option Strict Off converts the attribute text implicitly, e.g. "10" plus an
                ' increment of 3 is written back as "13"; text that is not numeric throws here.
                numdocdigit = elemLocal.Attributes("docdigitalizados").Value
                numdocdigit = numdocdigit + incremento
                elemLocal.Attributes("docdigitalizados").Value = numdocdigit
            End If
            ' Saved on both branches; True is returned only if guardarXmlEnArchivoControlLocal
            ' does not throw.
            guardarXmlEnArchivoControlLocal(xmlControlLocal, textCodif, pathficControlLocal)
            Return True

        Catch ex As Exception

            Log(ex)
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Same flow as IncrementarDigitalizacionesPorPuesto, but the year comes from the caller and
    ''' the step is always 1 on docregistrados.
    ''' </summary>
    Friend Function IncrementarRegistrosPorPuesto(anno As Integer,
                                                        ByRef xmlControlLocal As XmlDocument,
                                                        pathficControlLocal As String) As Boolean

        Dim elemLocal As XmlNode = Nothing
        Dim numdocregist As Integer = 0
        Dim textCodif As String

        Try
            elemLocal = xmlControlLocal.DocumentElement.SelectSingleNode("//ANNO[@num='" & anno & "']")
            If elemLocal Is Nothing Then
                Dim xmlControlLocalPrueba = New XmlDocument()
                xmlControlLocalPrueba.LoadXml(My.Resources.EsqControlPorPuesto)
                Dim elemlocalAux As XmlNode = xmlControlLocalPrueba("CONTROLPORPUESTO")("ANNO")
                elemlocalAux.Attributes("num").Value = anno
                elemlocalAux.Attributes("docdigitalizados").Value = 0
                ' A new year starts with one registered document and no digitized ones.
                elemlocalAux.Attributes("docregistrados").Value = 1
                Dim NewElemlocal As XmlNode = xmlControlLocal.ImportNode(elemlocalAux, True)
                xmlControlLocal.DocumentElement.AppendChild(NewElemlocal)
            Else
                ' Example: "4" becomes 5 and is written back as "5".
                numdocregist = elemLocal.Attributes("docregistrados").Value
                numdocregist = numdocregist + 1
                elemLocal.Attributes("docregistrados").Value = numdocregist
            End If
            guardarXmlEnArchivoControlLocal(xmlControlLocal, textCodif, pathficControlLocal)
            Return True
        Catch ex As Exception
            Log(ex)
            Return False
        End Try

    End Function


    'Comprueba si el XML de control por puesto esta bloqueado
    Friend Function controlBloqueoPorPuesto(ByRef xmlControl As XmlDocument) As Boolean

        'Leemos el archivo restaurado a ver si esta bloqueado;

        Try

            ' Only the valor values -1 and 3 block and show a message; any other number, including
            ' 0, returns False. A missing BLOQUEADO node or a non-numeric valor throws when read,
            ' and the Catch returns False without blocking.
            Dim elem As XmlNode = Nothing
            elem = xmlControl.DocumentElement.SelectSingleNode("BLOQUEADO")
            Dim bloq As Integer = elem.Attributes("valor").Value

            If elem IsNot Nothing Then
                If bloq = -1 Then
                    ControlPorPuestoBloqueado = True
                    'Informamos del bloqueo
                    mostrarMensajeBloqueoPorInconsistencia()
                    Return True
                ElseIf bloq = 3 Then
                    ControlPorPuestoBloqueado = True
                    'Informamos del bloqueo
                    mostrarMensajeBloqueoPorPasarNumeroRegistros()
                    Return True
                End If
            End If
            Return False

        Catch ex As Exception
            Log(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writing 0 is the unlocked state. The flag is cleared only after the save, so a failing save
    ''' leaves ControlPorPuestoBloqueado as it was.
    ''' </summary>
    Friend Sub desbloquearXmlControlPorPuesto(ByRef xmlControlLocal As XmlDocument,
                                                        ByRef textoCodif As String,
                                                        pathficControl As String)

        Try
            Dim elem As XmlNode = Nothing
            elem = xmlControlLocal.DocumentElement.SelectSingleNode("BLOQUEADO")
            elem.Attributes("valor").Value = "0"
            'grabo el nuevo archivo de ControlLocal
            guardarXmlEnArchivoControlLocal(xmlControlLocal, textoCodif, pathficControl)
            'A partir de este momento la aplicacion Ya se puede usar
            ControlPorPuestoBloqueado = False
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Trace: each failure on an existing file waits 500 ms and counts one try. The sixth failure
    ''' sets intentos to 6, and the seventh failure exits with False without a message: 7 reads and
    ''' about 3 seconds in all.
    ''' </summary>
    Friend Function CargarXmlDocument(ByRef xmlDocument As XmlDocument, pathFichero As String, mensajeNoSePuedeAccederFichero As String) As Boolean

        'Lectura usando un Using y un FileStream. 
        'Estamos en un bucle hasta que lee o hasta que se agotan los intentos.

        QuararelLog.LogServidor("CargarXMLDocument")
        Dim Bloqueado As Boolean = False
        Dim intentos As Integer = 0
        Do
            Try
                ' FileShare.Read admits other readers; a process holding the file for writing
                ' makes the FileStream constructor throw and enter the retry path.
                Using fichero As IO.Stream = IO.Stream.Synchronized(New IO.FileStream(pathFichero, FileMode.Open, FileAccess.Read, FileShare.Read))
                    xmlDocument.Load(fichero)
                    fichero.Close()
                End Using
                Bloqueado = False
                Return True
            Catch ex As Exception
                QuararelLog.LogServidor("CargarXMLDocument exception" + ex.ToString + "---" + ex.InnerException?.ToString)
                If IO.File.Exists(pathFichero) AndAlso intentos <= 5 Then
                    Thread.Sleep(500)
                    Bloqueado = True
                    intentos += 1
                Else
                    Bloqueado = False
                    ' The critical message appears only when the file is missing before the
                    ' retries run out; after all retries on an existing file, the function returns
                    ' False silently and leaves the prompt to CargarXML.
                    If intentos <= 5 Then
                        terminarEsperaPlain()
                        MsgBox(mensajeNoSePuedeAccederFichero, MsgBoxStyle.Critical, C_NombreProgramaRegistro)
                    End If
                End If
            End Try

        Loop Until Not Bloqueado
        Return False

    End Function

    ''' <summary>
    ''' Same retry counting as CargarXmlDocument: up to 7 write attempts 500 ms apart while the file
    ''' exists.
    ''' </summary>
    Friend Function GuardarXmlDocument(ByRef xmlDocument As XmlDocument, pathFichero As String, mensajeNoSePuedeAccederFichero As String) As Boolean

        'Escritura usando un Using y un FileStream. 
        'Estamos en un bucle hasta que escribe o hasta que se agotan los intentos.
        Dim Bloqueado As Boolean = False
        Dim intentos As Integer = 0
        Do
            Try
                ' FileMode.Create truncates an existing file, and FileShare.None makes any other
                ' open handle, even a reader's, fail this open and trigger a retry.
                Using fichero As IO.Stream = IO.Stream.Synchronized(New IO.FileStream(pathFichero, FileMode.Create, FileAccess.Write, FileShare.None))
                    xmlDocument.Save(fichero)
                    fichero.Close()
                End Using
                Bloqueado = False
                Return True
            Catch ex As Exception
                ' When the file does not exist yet, for instance because its folder is missing,
                ' there is no retry and the message is shown at once.
                If IO.File.Exists(pathFichero) AndAlso intentos <= 5 Then
                    Thread.Sleep(500)
                    Bloqueado = True
                    intentos += 1
                Else
                    Bloqueado = False
                    If intentos <= 5 Then
                        terminarEsperaPlain()
                        MsgBox(mensajeNoSePuedeAccederFichero, MsgBoxStyle.Critical, C_NombreProgramaRegistro)
                    End If
                End If
            End Try
        Loop Until Not Bloqueado

        Return False

    End Function

    ''' <summary>
    ''' Each Yes to the prompt runs the full 7-attempt loop of CargarXmlDocument again; True is
    ''' returned only after a successful load, and No returns False.
    ''' </summary>
    Public Function CargarXML(ByRef xmlDoc As XmlDocument, pathFichero As String, descripcionArchivoAlQueSeAccede As String) As Boolean
        Dim reintentar As Boolean = False
        QuararelLog.LogServidor("CargarXML")

        Do
            If Not CargarXmlDocument(xmlDoc, pathFichero, "No se puede acceder a la ruta del " & descripcionArchivoAlQueSeAccede) Then
                terminarEsperaPlain()
                ' This prompt follows the message CargarXmlDocument may already have shown, so the
                ' user can see two dialogs for one failure.
                If MsgBox("No se puede leer el " + descripcionArchivoAlQueSeAccede + ", es posible" &
                          " que el archivo esté bloqueado por otro proceso." & ControlChars.Cr & ControlChars.Cr & "¿Desea reintentar el acceso al archivo?",
                          MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Error al leer la configuración") = MsgBoxResult.Yes Then
                    reintentar = True
                Else
                    reintentar = False
                    Return False
                End If
            Else
                reintentar = False
                Return True
            End If
        Loop Until Not reintentar

        Return False
    End Function

    ''' <summary>
    ''' Same structure as CargarXML, but it retries GuardarXmlDocument until the save succeeds or
    ''' the user answers No.
    ''' </summary>
    Public Function GuardarXML(ByRef xmlDoc As XmlDocument, pathFichero As String, descripcionArchivoAlQueSeAccede As String) As Boolean
        Dim reintentar As Boolean = False
        Do
            If Not GuardarXmlDocument(xmlDoc, pathFichero, "No se puede acceder a la ruta del " & descripcionArchivoAlQueSeAccede) Then
                terminarEsperaPlain()
                If MsgBox("No se puede guardar el " + descripcionArchivoAlQueSeAccede + ", es posible" &
                          " que el archivo esté bloqueado por otro proceso." & ControlChars.Cr & ControlChars.Cr & "¿Desea reintentar el acceso al archivo?",
                           MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Error al leer la configuración") = MsgBoxResult.Yes Then
                    reintentar = True
                Else
                    reintentar = False
                    Return False
                End If
            Else
                reintentar = False
                Return True
            End If

        Loop Until Not reintentar

        Return False
    End Function

    Friend Function pathFicheroControlLiteLocal() As String
        Return Path.Combine(M_Utilidades.DirectorioConfiguracionComun, C_ArchivoControlLiteLocal)
    End Function

    ''' <summary>
    ''' Returns the path under the Procesadas folder, first moving a copy left in ApplicationData
    ''' into indx; once moved, later calls find no source and skip the move.
    ''' </summary>
    Friend Function pathFicheroControlLiteBD() As String
        Dim rutaFicheroControlLiteBD As String
        rutaFicheroControlLiteBD = Path.Combine(m_Configuracion.Procesadas, C_ArchivoControlLiteBD)
        ' Comprobamos si el archivo esta en el directorio de datos de la aplicacion
        Dim rutaDatos As String = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "", C_NombreArchivoControlLiteBD)
        ' En ese caso lo movemos al directorio indx.
        If IO.File.Exists(rutaDatos) Then
            Try
                ' A failing move (destination present, no access) is ignored, and the indx path is
                ' returned even though the file stayed in ApplicationData.
                IO.File.Move(rutaDatos, rutaFicheroControlLiteBD)
            Catch ex As Exception

            End Try

        End If

        Return rutaFicheroControlLiteBD
    End Function

    ''' <summary>
    ''' Ends the wait window before the error dialog; called for the -1 lock by the inconsistency
    ''' bloqueo sub and by controlBloqueoPorPuesto.
    ''' </summary>
    Friend Sub mostrarMensajeBloqueoPorInconsistencia()
        terminarEsperaPlain()
        mensajeBox("Existen archivos de " & C_NombreProgramaRegistro & " erróneos" & ControlChars.CrLf &
            ControlChars.CrLf & "Póngase en contacto con su distribuidor.", C_NombreProgramaRegistro & " ha sido bloqueado", MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Ends the wait window first as well; called after writing the limit lock and when
    ''' controlBloqueoPorPuesto reads the value 3.
    ''' </summary>
    Friend Sub mostrarMensajeBloqueoPorPasarNumeroRegistros()
        terminarEsperaPlain()
        mensajeBox("Ha llegado al límite de documentos registrados o digitalizados para esta versión de " & C_NombreProgramaRegistro & ControlChars.CrLf &
            ControlChars.CrLf & "Póngase en contacto con su distribuidor para ampliar el límite de documentos", C_NombreProgramaRegistro & " ha sido bloqueado", MessageBoxIcon.Error)
    End Sub

End Module
