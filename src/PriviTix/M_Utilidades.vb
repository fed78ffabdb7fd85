Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports PriviTix.DLLCOM

''' <summary>
''' Utilidades de PriviTix: carpetas y archivos de configuración, el almacén XML (o SQLite, cuando
''' Basededatos está activo) de proveedores, cuentas de explotación, tipos de documento e IVA, los
''' diccionarios de la autodetección de proveedores y las comprobaciones de textos leídos.
''' </summary>
Friend Module M_Utilidades

    ''' <summary>
    ''' Cuenta que el manual de calidad recoge en el primer inicio; FrmInicio la muestra.
    ''' </summary>
    Public InformacionCuentaExplotacionPrimerInicio As CCuentaExplotacion

#Region "Carpetas y archivos"

    ''' <summary>
    ''' Carpeta del programa (manuales, demo, ejecutables auxiliares).
    ''' </summary>
    Public Function PathDigiFactIn() As String
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    ''' <summary>
    ''' %APPDATA%\Lorvivex\&lt;aplicación&gt;. La primera vez la crea y deja su ruta en
    ''' HKCU\Software\LorviVex\&lt;aplicación&gt;\CONFIGPATH, que lee DigiFactIn.
    ''' </summary>
    Public Function DirectorioConfiguracionUsuario() As String
        Dim directorio As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex", My.Resources.C_APPLICATION_NAME_CONFIG)
        If Not Directory.Exists(directorio) Then
            Directory.CreateDirectory(directorio)
            Try
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\" & My.Resources.C_APPLICATION_NAME_CONFIG, "CONFIGPATH", directorio)
            Catch ex As Exception
                Log(ex)
            End Try
        End If
        Return directorio
    End Function

    ''' <summary>
    ''' %ProgramData%\Lorvivex\&lt;aplicación&gt;, común a todos los usuarios del puesto.
    ''' </summary>
    Public Function DirectorioConfiguracionComun() As String
        Dim directorio As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvivex", My.Resources.C_APPLICATION_NAME_CONFIG)
        If Not Directory.Exists(directorio) Then Directory.CreateDirectory(directorio)
        Return directorio
    End Function

    ''' <summary>
    ''' Carpeta por defecto de proveedores.xml, cuentasexplotacion.xml, tiposiva.xml...
    ''' </summary>
    Public Function DirectorioXMLConfiguracion() As String
        Return DirectorioConfiguracionUsuario()
    End Function

    ''' <summary>
    ''' Configuracion.xml del usuario; si falta se escribe la inicial de los recursos.
    ''' </summary>
    Public Function ObtenerArchivoConfiguracion() As String
        Dim archivo As String = Path.Combine(DirectorioConfiguracionUsuario(), "Configuracion.xml")
        If Not File.Exists(archivo) Then File.WriteAllText(archivo, My.Resources.Configuracion)
        Return archivo
    End Function

    ''' <summary>
    ''' Updater.xml del usuario; si falta se escribe el de los recursos.
    ''' </summary>
    Public Function ObtenerArchivoActualizacion() As String
        Dim archivo As String = Path.Combine(DirectorioConfiguracionUsuario(), "Updater.xml")
        If Not File.Exists(archivo) Then File.WriteAllText(archivo, My.Resources.updater)
        Return archivo
    End Function

    ''' <summary>
    ''' Configuración del log de mantenimiento; si falta se escribe la de los recursos.
    ''' </summary>
    Public Function ObtenerArchivoConfiguraciontMantenimiento() As String
        Dim archivo As String = Path.Combine(DirectorioConfiguracionUsuario(), C_ArchivoConfMantenimiento)
        If Not File.Exists(archivo) Then File.WriteAllText(archivo, My.Resources.configuracionMantenimiento)
        Return archivo
    End Function

    ''' <summary>
    ''' Ruta completa del XML de un documento a partir de la línea de su índice (ruta relativa a
    ''' Procesadas; lo que sigue a '?' marca el documento de un período cerrado).
    ''' </summary>
    Public Function RutaXML(sLinea As String) As String
        Dim ruta As String = sLinea.Split("?"c)(0).Trim
        If Path.IsPathRooted(ruta) Then Return ruta
        Return Path.Combine(CUserFact.m_Configuracion.Procesadas, ruta)
    End Function

    ''' <summary>
    ''' XML del documento de la línea de índice. El de un período cerrado es el archivo del cierre
    ''' con solo la factura que señala la XPath que sigue a '?'; con GestionPeriodosCerrados = 0, esa
    ''' factura firmada en la forma de modFactura: RECEPTOR el NIF del cierre, PERIODO la carpeta del
    ''' cierre y VERIFICADA True, como toda factura de un período cerrado.
    ''' </summary>
    Public Function ObtenerFacturaXML(sLinea As String) As String
        If Not sLinea.Contains("?") Then Return File.ReadAllText(RutaXML(sLinea))
        Dim doc As New XmlDocument
        doc.Load(RutaXML(sLinea))
        Dim factura As XmlNode = doc.SelectSingleNode(sLinea.Split({"?"c}, 2)(1).Trim)
        For Each otra As XmlNode In doc.SelectNodes("//CIERRE/FACTURAS/FACTURA").Cast(Of XmlNode).Where(Function(f) f IsNot factura).ToList()
            otra.ParentNode.RemoveChild(otra)
        Next
        If CUserFact.m_Configuracion.GestionPeriodosCerrados <> 0 Then Return doc.OuterXml
        Dim unica As New XmlDocument
        unica.LoadXml(My.Resources.modFactura)
        unica.SelectSingleNode("//CABECERA/RECEPTOR").InnerText = factura.SelectSingleNode("../../RECEPTOR/NIF").InnerText
        unica.SelectSingleNode("//CABECERA/PERIODO").InnerText = Path.GetFileName(Path.GetDirectoryName(RutaXML(sLinea)))
        unica.SelectSingleNode("//CABECERA/VERIFICADA").InnerText = CStr(True)
        unica.DocumentElement.ReplaceChild(unica.ImportNode(factura, True), unica.DocumentElement("FACTURA"))
        Return unica.OuterXml
    End Function

    ''' <summary>
    ''' Carpeta de un período: año y mes inicial del período con dos cifras ("2024-07").
    ''' </summary>
    Public Function PeriodoACarpeta(cuenta As CCuentaExplotacion, mes As Integer, agno As Integer) As String
        If cuenta IsNot Nothing AndAlso cuenta.PeriodoTributario = CCuentaExplotacion.EPeriodoTributario.Trismestral Then
            mes = MesATrimestre(mes) * 3 + 1
            Return agno.ToString("0000") & "-" & mes.ToString("00") & "--" & (mes + 2).ToString("00")
        End If
        Return agno.ToString("0000") & "-" & mes.ToString("00")
    End Function

    ''' <summary>
    ''' Período como "mes,año".
    ''' </summary>
    Public Function PeriodoACarpeta(cuenta As CCuentaExplotacion, periodo As String) As String
        Dim partes() As String = periodo.Split(","c)
        Return PeriodoACarpeta(cuenta, CInt(partes(0)), CInt(partes(1)))
    End Function

    ''' <summary>
    ''' Trimestre del mes, desde 0 (enero a marzo) hasta 3.
    ''' </summary>
    Public Function MesATrimestre(mes As Integer) As Integer
        Return (mes - 1) \ 3
    End Function

#End Region

#Region "Almacén de proveedores, cuentas, tipos de documento e IVA"

    Private Function CargarAlmacen(archivo As String, raiz As String) As XmlDocument
        Dim doc As New XmlDocument
        If File.Exists(archivo) Then
            doc.Load(archivo)
        Else
            doc.AppendChild(doc.CreateElement(raiz))
        End If
        Return doc
    End Function

    ''' <summary>Escribe el atributo también vacío: ExportarProveedoresABd y ExportarCExpABd los leen todos.</summary>
    Private Sub Atributo(nodo As XmlElement, nombre As String, valor As Object)
        nodo.SetAttribute(nombre, If(valor Is Nothing, "", CStr(valor)))
    End Sub

    Public Function ObtenerProveedores() As ColProveedores
        If M_SQLite.DesdeBD() Then Return M_SQLite.ObtenerProveedoresBBDD()
        Return New ColProveedores(CargarAlmacen(CUserFact.m_Configuracion.XMLConfigProveedores, "PROVEEDORES").DocumentElement)
    End Function

    ''' <summary>
    ''' Escribe los proveedores en la forma de atributos que lee New CProveedor(nodo) (en minúsculas, como los lee ExportarProveedoresABd).
    ''' </summary>
    Public Sub GuardarProveedores(proveedores As ColProveedores)
        If M_SQLite.DesdeBD() Then
            M_SQLite.GuardarProveedoresBBDD(proveedores)
            Exit Sub
        End If
        Dim doc As New XmlDocument
        Dim raiz As XmlElement = doc.AppendChild(doc.CreateElement("PROVEEDORES"))
        For Each p As CProveedor In proveedores
            Dim nodo As XmlElement = raiz.AppendChild(doc.CreateElement("PROVEEDOR"))
            Atributo(nodo, "tipo", CInt(p.Tipo))
            Atributo(nodo, "tiporesidencia", CInt(p.TipoResidencia))
            Atributo(nodo, "nif", p.NIF)
            Atributo(nodo, "nombre", p.Nombre)
            Atributo(nodo, "direccion", p.Direccion)
            Atributo(nodo, "codpostal", p.codPostal)
            Atributo(nodo, "ciudad", p.Ciudad)
            Atributo(nodo, "provincia", p.Provincia)
            Atributo(nodo, "pais", p.Pais)
            Atributo(nodo, "tienefactreg", p.TieneFactReg)
            Atributo(nodo, "factivageneral", p.FactIvaGeneral)
            Atributo(nodo, "factivareducido", p.FactIvaReducido)
            Atributo(nodo, "factivasuperreducido", p.FactIvaSuperReducido)
            Atributo(nodo, "factformatonumero", p.FactFormatoNumero)
            Atributo(nodo, "factformatofecha", p.FactFormatoFecha)
            Atributo(nodo, "factpagtotal", p.FactPagTotal)
            Atributo(nodo, "filtroocr", p.FiltroOCR)
            Atributo(nodo, "factbaseexenta", p.FactBaseExenta)
            Atributo(nodo, "factretencion", p.FactRetencion)
            Atributo(nodo, "factporcentajeretencion", p.FactPorcentajeRetencion)
            If p.Cuentas IsNot Nothing Then
                Dim cuentas As XmlElement = nodo.AppendChild(doc.CreateElement("CUENTAS"))
                For Each c As CProveedor.CCodigoCuentaCliente In p.Cuentas
                    Dim nc As XmlElement = cuentas.AppendChild(doc.CreateElement("CUENTA"))
                    Atributo(nc, "ccc", c.Cuenta)
                    Atributo(nc, "factoring", c.factoring)
                Next
            End If
        Next
        M_Global.GuardarXML(doc, CUserFact.m_Configuracion.XMLConfigProveedores, "archivo de configuración de proveedores")
    End Sub

    Public Function ObtenerCuentasExplotacion() As ColCuentasExplotacion
        If M_SQLite.DesdeBD() Then Return M_SQLite.ObtenerCuentasExplotacionBBDD()
        Return New ColCuentasExplotacion(CargarAlmacen(CUserFact.m_Configuracion.XMLConfigCuentasExplotacion, "CUENTASEXPLOTACION").DocumentElement)
    End Function

    ''' <summary>
    ''' Escribe las cuentas en la forma que lee New CCuentaExplotacion(nodo), con sus centros.
    ''' </summary>
    Public Sub GuardarCuentasExplotacion(cuentas As ColCuentasExplotacion)
        If M_SQLite.DesdeBD() Then
            M_SQLite.GuardarCuentasExplotacionBBDD(cuentas)
            Exit Sub
        End If
        Dim doc As New XmlDocument
        Dim raiz As XmlElement = doc.AppendChild(doc.CreateElement("CUENTASEXPLOTACION"))
        For Each c As CCuentaExplotacion In cuentas
            If c.Eliminado <> 0 Then Continue For
            Dim nodo As XmlElement = raiz.AppendChild(doc.CreateElement("CUENTAEXPLOTACION"))
            Atributo(nodo, "tipo", CInt(c.Tipo))
            Atributo(nodo, "periodotributario", CInt(c.PeriodoTributario))
            Atributo(nodo, "nif", c.NIF)
            Atributo(nodo, "nombre", c.Nombre)
            Atributo(nodo, "direccion", c.Direccion)
            Atributo(nodo, "codpostal", c.codPostal)
            Atributo(nodo, "ciudad", c.Ciudad)
            Atributo(nodo, "provincia", c.Provincia)
            Atributo(nodo, "pais", c.Pais)
            If c.Centros IsNot Nothing Then
                Dim centros As XmlElement = nodo.AppendChild(doc.CreateElement("CENTROS"))
                For Each centro As CCuentaExplotacion.CCentro In c.Centros
                    Dim nc As XmlElement = centros.AppendChild(doc.CreateElement("CENTRO"))
                    Atributo(nc, "NombreCentro", centro.NombreCentro)
                    Atributo(nc, "Codigo", centro.Codigo)
                    If centro.Sinonimos IsNot Nothing Then
                        Dim sinonimos As XmlElement = nc.AppendChild(doc.CreateElement("SINONIMOS"))
                        For Each s As String In centro.Sinonimos
                            Atributo(sinonimos.AppendChild(doc.CreateElement("SINONIMO")), "valor", s)
                        Next
                    End If
                Next
            End If
        Next
        M_Global.GuardarXML(doc, CUserFact.m_Configuracion.XMLConfigCuentasExplotacion, "archivo de configuración de cuentas de explotación")
    End Sub

    ''' <summary>
    ''' Tipos de documento del archivo de configuración. Con bSesion, los que el llamador COM haya
    ''' fijado para la sesión tienen preferencia.
    ''' </summary>
    Public Function ObtenerTiposDocumentos(bSesion As Boolean) As ColTiposDocumentos
        If bSesion AndAlso CUserFact.TiposDocumentosSesion IsNot Nothing Then Return CUserFact.TiposDocumentosSesion
        Return New ColTiposDocumentos(CargarAlmacen(CUserFact.m_Configuracion.XMLConfigTiposDocumentos, "TIPOSDOCUMENTOS").DocumentElement)
    End Function

    Public Sub GuardarTiposDocumentos(tipos As ColTiposDocumentos)
        Dim doc As New XmlDocument
        Dim raiz As XmlElement = doc.AppendChild(doc.CreateElement("TIPOSDOCUMENTOS"))
        For Each t As CTipoDocumento In tipos
            Atributo(raiz.AppendChild(doc.CreateElement("TIPODOCUMENTO")), "id", t.Tipo)
        Next
        M_Global.GuardarXML(doc, CUserFact.m_Configuracion.XMLConfigTiposDocumentos, "archivo de configuración de tipos de documentos")
    End Sub

    ''' <summary>
    ''' Una colección por cada grupo TIPOSIVA del archivo de impuestos.
    ''' </summary>
    Public Function ObtenerColTiposIVA() As ColTiposIVA()
        Dim doc As XmlDocument = CargarAlmacen(CUserFact.m_Configuracion.XMLConfigImpuestos, "IMPUESTOS")
        Dim grupos As New List(Of ColTiposIVA)
        For Each grupo As XmlNode In doc.DocumentElement.SelectNodes("TIPOSIVA")
            Dim docGrupo As New XmlDocument
            docGrupo.LoadXml(grupo.OuterXml)
            grupos.Add(New ColTiposIVA(docGrupo))
        Next
        Return grupos.ToArray
    End Function

    Public Sub GuardarTiposIva(colecciones As ColTiposIVA())
        For Each col As ColTiposIVA In colecciones
            col.GuardarTiposIVA()
        Next
    End Sub

    ''' <summary>
    ''' Verdadero si las cuentas son las de la configuración y no las que el llamador fijó.
    ''' </summary>
    Public ReadOnly Property ConfCuentasExplotacion As Boolean
        Get
            Return CUserFact.m_Configuracion IsNot Nothing AndAlso CUserFact.CuentaSesion Is Nothing
        End Get
    End Property

    Public ReadOnly Property ConfProveedores As Boolean
        Get
            Return CUserFact.m_Configuracion IsNot Nothing AndAlso CUserFact.ProveedoresSesion Is Nothing
        End Get
    End Property

    Public ReadOnly Property ConfTiposDocumentos As Boolean
        Get
            Return CUserFact.m_Configuracion IsNot Nothing AndAlso CUserFact.TiposDocumentosSesion Is Nothing
        End Get
    End Property

    Public Function ProveedorPorNif(nif As String) As CProveedor
        If CUserFact.m_Proveedores Is Nothing Then CUserFact.m_Proveedores = ObtenerProveedores()
        Return CUserFact.m_Proveedores.Item(nif)
    End Function

    ''' <summary>
    ''' Cuenta del NIF; con bRecargar se vuelve a leer del almacén si no está en memoria.
    ''' </summary>
    Public Function CuentaExplotacionPorNif(nif As String, bRecargar As Boolean) As CCuentaExplotacion
        If CUserFact.m_CuentasExplotacion Is Nothing Then CUserFact.m_CuentasExplotacion = ObtenerCuentasExplotacion()
        Dim cuenta As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(nif)
        If cuenta Is Nothing AndAlso bRecargar Then cuenta = ObtenerCuentasExplotacion().Item(nif)
        Return cuenta
    End Function

    Public Function ColeccionContieneProveedorConNombre(col As ColProveedores, nombre As String) As Boolean
        For Each p As CProveedor In col
            If String.Equals(p.Nombre, nombre, StringComparison.CurrentCultureIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function ColeccionContieneCuentaExplotacionConNombre(col As ColCuentasExplotacion, nombre As String) As Boolean
        For Each c As CCuentaExplotacion In col
            If String.Equals(c.Nombre, nombre, StringComparison.CurrentCultureIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Si no hay ninguna cuenta de explotación, pide la primera con FrmInicio.
    ''' </summary>
    Public Function ChequearSiTieneCuentaExplotacion() As Boolean
        CUserFact.m_CuentasExplotacion = ObtenerCuentasExplotacion()
        If CUserFact.m_CuentasExplotacion.Count > 0 Then Return True
        Dim f As New FrmInicio
        f.DatosAcompletarDuranteLaCarga = InformacionCuentaExplotacionPrimerInicio
        Return f.ShowDialog() = DialogResult.OK
    End Function

    ''' <summary>
    ''' Cambia la carpeta de documentos procesados de la cuenta al nuevo NIF. Si ya existe una
    ''' carpeta con el nuevo NIF, la del anterior se deja (bMover) para crear la cuenta "(Anterior)".
    ''' </summary>
    Public Function CambiarNIFCuenta(nifAnterior As String, nifNuevo As String, ByRef bMover As Boolean, tipoDocumento As String) As Boolean
        Dim dirAnterior As String = Path.Combine(CUserFact.m_Configuracion.Procesadas, nifAnterior)
        Dim dirNuevo As String = Path.Combine(CUserFact.m_Configuracion.Procesadas, nifNuevo)
        If Directory.Exists(dirAnterior) Then
            If Directory.Exists(dirNuevo) Then
                bMover = True
            Else
                Directory.Move(dirAnterior, dirNuevo)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Los documentos guardan el NIF del proveedor en su XML y no se reescriben: el cambio de NIF
    ''' de un proveedor solo afecta a la lista de proveedores y a los diccionarios.
    ''' </summary>
    Public Function CambiarNIFProveedor(nifAnterior As String, nifNuevo As String, ByRef bSoloAnnadirNuevo As Boolean, tipoDocumento As String) As Boolean
        Return Not String.IsNullOrEmpty(nifNuevo)
    End Function

#End Region

#Region "Diccionarios de autodetección de proveedores"

    ''' <summary>
    ''' Archivo, raíz y elemento de cada diccionario, en el orden de M_Global.EDiccionario.
    ''' </summary>
    Private ReadOnly DiccionariosAutoProv As String(,) = {{"Nombres.xml", "NOMBRES", "NOMBRE"}, {"CCCS.xml", "CCCS", "CCC"}, {"Telefonos.xml", "TELEFONOS", "TELEFONO"}, {"Webs.xml", "WEBS", "WEB"}, {"Emails.xml", "EMAILS", "EMAIL"}, {"Frases.xml", "FRASES", "FRASE"}}

    ''' <summary>
    ''' Deja en la carpeta los seis diccionarios XML, vacíos los que falten.
    ''' </summary>
    Public Sub cambiarDicNifXDicXML(carpeta As String)
        If String.IsNullOrEmpty(carpeta) Then Exit Sub
        Directory.CreateDirectory(carpeta)
        For i As Integer = 0 To DiccionariosAutoProv.GetUpperBound(0)
            Dim archivo As String = Path.Combine(carpeta, DiccionariosAutoProv(i, 0))
            If Not File.Exists(archivo) Then File.WriteAllText(archivo, "<" & DiccionariosAutoProv(i, 1) & "/>")
        Next
    End Sub

    Private Function CargarDic(ByRef doc As XmlDocument, archivo As String) As Boolean
        Try
            cambiarDicNifXDicXML(CUserFact.m_Configuracion.DirConfigAutoProveedores)
            doc = New XmlDocument
            doc.Load(Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, archivo))
            Return True
        Catch ex As Exception
            Log(ex)
            Return False
        End Try
    End Function

    Public Function CargarDicTelefonos(ByRef doc As XmlDocument) As Boolean
        Return CargarDic(doc, "Telefonos.xml")
    End Function

    Public Function CargarDicCCCS(ByRef doc As XmlDocument) As Boolean
        Return CargarDic(doc, "CCCS.xml")
    End Function

    Public Function CargarDicNombres(ByRef doc As XmlDocument) As Boolean
        Return CargarDic(doc, "Nombres.xml")
    End Function

    Public Function CargarDicEmails(ByRef doc As XmlDocument) As Boolean
        Return CargarDic(doc, "Emails.xml")
    End Function

    Public Function CargarDicWebs(ByRef doc As XmlDocument) As Boolean
        Return CargarDic(doc, "Webs.xml")
    End Function

    Public Function CargarDicFrases(ByRef doc As XmlDocument) As Boolean
        Return CargarDic(doc, "Frases.xml")
    End Function

    ''' <summary>
    ''' Pasa al nuevo NIF las entradas de los diccionarios del NIF anterior.
    ''' </summary>
    Public Sub CambiarNIFEnDiccionario(nifAnterior As String, nifNuevo As String)
        For i As Integer = 0 To DiccionariosAutoProv.GetUpperBound(0)
            Dim doc As XmlDocument = Nothing
            If Not CargarDic(doc, DiccionariosAutoProv(i, 0)) Then Continue For
            For Each nodo As XmlElement In doc.DocumentElement.SelectNodes("*[@nif=""" & nifAnterior & """]")
                nodo.SetAttribute("nif", nifNuevo)
            Next
            doc.Save(Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, DiccionariosAutoProv(i, 0)))
        Next
    End Sub

    ''' <summary>
    ''' Añade el valor al diccionario para el NIF, si no estaba ya.
    ''' </summary>
    Public Sub AnnadirADiccionario(tipo As EDiccionario, valor As String, nif As String)
        If String.IsNullOrEmpty(valor) Then Exit Sub
        Dim doc As XmlDocument = Nothing
        If Not CargarDic(doc, DiccionariosAutoProv(tipo, 0)) Then Exit Sub
        Dim clave As String = DiccionariosAutoProv(tipo, 2)
        For Each nodo As XmlElement In doc.DocumentElement.SelectNodes(clave & "[@nif=""" & nif & """]")
            If nodo.GetAttribute(clave.ToLower) = valor Then Exit Sub
        Next
        Dim nuevo As XmlElement = doc.DocumentElement.AppendChild(doc.CreateElement(clave))
        nuevo.SetAttribute(clave.ToLower, valor)
        nuevo.SetAttribute("nif", nif)
        doc.Save(Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, DiccionariosAutoProv(tipo, 0)))
    End Sub

    ''' <summary>
    ''' Quita de los diccionarios las entradas de los proveedores eliminados.
    ''' </summary>
    Public Sub EliminarProveedoresDelDiccionario(proveedores As ColProveedores)
        For i As Integer = 0 To DiccionariosAutoProv.GetUpperBound(0)
            Dim doc As XmlDocument = Nothing
            If Not CargarDic(doc, DiccionariosAutoProv(i, 0)) Then Continue For
            For Each p As CProveedor In proveedores
                For Each nodo As XmlNode In doc.DocumentElement.SelectNodes("*[@nif=""" & p.NIF & """]")
                    doc.DocumentElement.RemoveChild(nodo)
                Next
            Next
            doc.Save(Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, DiccionariosAutoProv(i, 0)))
        Next
    End Sub

#End Region

#Region "Comprobaciones de textos"

    ''' <summary>
    ''' Texto del último error de ValidarContraEsquema.
    ''' </summary>
    Public MensajeErrorValidarContraEsquema As String = ""

    Public Function EsNumero(dato As String) As String
        Return GartaRia.M_UtlConfiguracion.EsNumero(dato)
    End Function

    ''' <summary>
    ''' Con bCaracter, dato es un solo carácter leído por OCR: devuelve la cifra que parece, o "".
    ''' </summary>
    Public Function EsNumero(dato As String, Entero As Boolean, Optional bCaracter As Boolean = False) As String
        If bCaracter Then
            Dim c As String = remplazarLetrasXNumeros(dato)
            Return If(c.Length > 0 AndAlso c.All(AddressOf Char.IsDigit), c, "")
        End If
        Return GartaRia.M_UtlConfiguracion.EsNumero(dato, Entero)
    End Function

    Public Function EsNumeroEnteroConSigno(dato As String) As String
        Dim negativo As Boolean = dato.Trim.StartsWith("-") OrElse dato.Trim.EndsWith("-")
        Dim numero As String = GartaRia.M_UtlConfiguracion.EsNumero(dato, True)
        Return If(negativo AndAlso numero.Length > 0, "-" & numero, numero)
    End Function

    Public Function EsMoneda(dato As String) As String
        Return GartaRia.M_UtlConfiguracion.EsNumero(dato, False)
    End Function

    Public Function ObtenerMoneda(texto As String) As String
        Return EsMoneda(texto)
    End Function

    Public Function EsFecha(dato As String) As String
        Return GartaRia.M_UtlConfiguracion.EsFecha(dato)
    End Function

    Public Function ObtenerFechas(texto As String) As String
        Return EsFecha(texto)
    End Function

    ''' <summary>
    ''' La fecha leída en forma dd/MM/yyyy, o "" si no lo es.
    ''' </summary>
    Public Function comprobarFecha(texto As String) As String
        Dim fecha As Date
        If Date.TryParse(EsFecha(texto), fecha) Then Return fecha.ToString("dd/MM/yyyy")
        Return ""
    End Function

    Public Function Verificar_NIF(ByRef valor As String) As Boolean
        Return GartaRia.M_UtlConfiguracion.Verificar_NIF(valor)
    End Function

    ''' <summary>
    ''' CIF español: letra de organización, siete cifras y el dígito o letra de control.
    ''' </summary>
    Public Function Verificar_CIF(ByVal valor As String) As Boolean
        valor = LimpiarCaracteresCIF(valor)
        If Not System.Text.RegularExpressions.Regex.IsMatch(valor, "^[ABCDEFGHJKLMNPQRSUVW]\d{7}[0-9A-J]$") Then Return False
        Dim suma As Integer = 0
        For i As Integer = 1 To 7
            Dim d As Integer = CInt(valor.Substring(i, 1))
            If i Mod 2 = 1 Then
                d *= 2
                suma += d \ 10 + d Mod 10
            Else
                suma += d
            End If
        Next
        Dim control As Integer = (10 - suma Mod 10) Mod 10
        Dim ultimo As Char = valor(8)
        Return ultimo = CStr(control) OrElse ultimo = "JABCDEFGHI"(control)
    End Function

    ''' <summary>
    ''' NIF/CIF en mayúsculas, sin espacios, guiones, puntos ni el prefijo de país ES.
    ''' </summary>
    Public Function LimpiarCaracteresCIF(valor As String) As String
        If valor Is Nothing Then Return ""
        Dim limpio As String = System.Text.RegularExpressions.Regex.Replace(valor.ToUpper, "[\s\-\./]", "")
        If limpio.StartsWith("ES") AndAlso limpio.Length = 11 Then limpio = limpio.Substring(2)
        Return limpio
    End Function

    Public Function CambiarPuntoPorComa(texto As String) As String
        Return texto.Replace(".", ",")
    End Function

    Public Function remplazarLetrasXNumeros(texto As String) As String
        Return GartaRia.M_UtlConfiguracion.remplazarLetrasXNumeros(texto)
    End Function

    Public Function remplazarLetrasXNumerosConservandoEspacios(texto As String) As String
        Return String.Join(" ", texto.Split(" "c).Select(Function(t) remplazarLetrasXNumeros(t)))
    End Function

    ''' <summary>
    ''' La letra que el OCR confunde con la cifra dada (0→O, 1→I, 5→S, 8→B, 2→Z, 6→G).
    ''' </summary>
    Public Function remplazarNumeroXLetras(c As String) As String
        Dim i As Integer = "015826".IndexOf(c)
        Return If(i >= 0, "OISBZG"(i).ToString, c)
    End Function

    ''' <summary>
    ''' Falso si el nombre es el de un dispositivo de Windows (CON, PRN, AUX, NUL, COM1..., LPT1...).
    ''' </summary>
    Public Function comprobarNombreArchivo(nombre As String) As Boolean
        Return Not System.Text.RegularExpressions.Regex.IsMatch(nombre.Trim, "^(CON|PRN|AUX|NUL|COM[1-9]|LPT[1-9])(\..*)?$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' El nombre, con un sufijo "_n" si ya hay una plantilla así en la carpeta de la plantilla.
    ''' </summary>
    Public Function ComprobarNombrePlantilla(plantilla As CPlantillaOCR, nombre As String) As String
        If String.IsNullOrEmpty(plantilla.DireccionEnDisco) Then Return nombre
        Dim carpeta As String = Path.GetDirectoryName(plantilla.DireccionEnDisco)
        Dim candidato As String = nombre
        Dim n As Integer = 1
        While File.Exists(Path.Combine(carpeta, candidato & ".xml"))
            candidato = nombre & "_" & n
            n += 1
        End While
        Return candidato
    End Function

    ''' <summary>
    ''' Índice de la fecha a tomar: la del par más cercano (pos) si está entera, o si no la más
    ''' larga de las leídas.
    ''' </summary>
    Public Function comprobarTamanioFecha(fechas As ArrayList, posiciones As ArrayList, pos As Integer, ultima As String) As Integer
        Dim mayor As Integer = 0
        For i As Integer = 1 To fechas.Count - 1
            If CStr(fechas(i)).Length > CStr(fechas(mayor)).Length Then mayor = i
        Next
        If pos >= 0 AndAlso pos < fechas.Count AndAlso CStr(fechas(pos)).Length >= CStr(fechas(mayor)).Length Then Return pos
        Return mayor
    End Function

    ''' <summary>
    ''' Copia una carpeta, y con bSubcarpetas también las que contiene.
    ''' </summary>
    Public Sub DirectoryCopy(origen As String, destino As String, bSubcarpetas As Boolean)
        Directory.CreateDirectory(destino)
        For Each archivo As String In Directory.GetFiles(origen)
            File.Copy(archivo, Path.Combine(destino, Path.GetFileName(archivo)), True)
        Next
        If bSubcarpetas Then
            For Each carpeta As String In Directory.GetDirectories(origen)
                DirectoryCopy(carpeta, Path.Combine(destino, Path.GetFileName(carpeta)), True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Una carpeta base vale si está vacía o si tiene la estructura del sistema de gestión de
    ''' períodos elegido: índice de períodos cerrados (indPeriodos) o de documentos (indx).
    ''' </summary>
    Public Function puedoCambiarGestionPeriodos(carpeta As String, bPeriodosCerrados As Boolean) As Boolean
        If Not Directory.Exists(carpeta) OrElse Directory.GetFileSystemEntries(carpeta).Length = 0 Then Return True
        If bPeriodosCerrados Then
            Return File.Exists(Path.Combine(carpeta, "indPeriodos.xml")) OrElse File.Exists(Path.Combine(carpeta, "indPeriodosNotas.xml"))
        End If
        Return Directory.Exists(Path.Combine(carpeta, C_DIR_INDX))
    End Function

    Public Function EsEnTipoDato(idTipo As Integer) As Boolean
        Return [Enum].IsDefined(GetType(CDatoFactura.ETipoDato), idTipo)
    End Function

    Public Function EsEnTipoDato(titulo As String) As Boolean
        Return [Enum].GetNames(GetType(CDatoFactura.ETipoDato)).Contains(titulo)
    End Function

    ''' <summary>
    ''' "ESP - España" a partir del código o del nombre del país de codigopaises.xml.
    ''' </summary>
    Public Function ObtenerPais(valor As String) As String
        If String.IsNullOrEmpty(valor) Then Return valor
        Dim doc As New XmlDocument
        doc.LoadXml(My.Resources.codigopaises)
        Dim clave As String = valor.Split("-"c)(0).Trim.ToUpper
        For Each pais As XmlNode In doc.DocumentElement.ChildNodes
            If pais.Attributes("codigo").Value.ToUpper = clave OrElse pais.Attributes("nombre").Value.ToUpper = valor.Trim.ToUpper Then
                Return pais.Attributes("codigo").Value & " - " & pais.Attributes("nombre").Value
            End If
        Next
        Return valor
    End Function

    Public Sub DeseleccionarCombos(contenedor As Control)
        For Each c As Control In contenedor.Controls
            If TypeOf c Is ComboBox Then
                CType(c, ComboBox).SelectionLength = 0
            ElseIf c.HasChildren Then
                DeseleccionarCombos(c)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Valida un archivo XML, leyéndolo, contra el esquema dado como texto.
    ''' </summary>
    Public Function ValidarContraEsquema(archivoXML As String, esquema As String) As Boolean
        Try
            Dim ajustes As New XmlReaderSettings
            ajustes.ValidationType = ValidationType.Schema
            ajustes.Schemas.Add(Nothing, XmlReader.Create(New StringReader(esquema)))
            Using lector As XmlReader = XmlReader.Create(archivoXML, ajustes)
                While lector.Read()
                End While
            End Using
            Return True
        Catch ex As Exception
            MensajeErrorValidarContraEsquema = ex.Message
            Log(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Valida el texto del archivo, leído con la página de códigos del sistema y con cada '&amp;'
    ''' cambiado por '_' (como lo lee después la importación), contra el esquema dado como texto.
    ''' </summary>
    Public Function ValidarContraEsquema_String(archivoXML As String, esquema As String) As Boolean
        Try
            Dim doc As New XmlDocument
            doc.LoadXml(File.ReadAllText(archivoXML, System.Text.Encoding.Default).Replace("&", "_"))
            doc.Schemas.Add(Nothing, XmlReader.Create(New StringReader(esquema)))
            doc.Validate(Nothing)
            Return True
        Catch ex As Exception
            MensajeErrorValidarContraEsquema = ex.Message
            Log(ex)
            Return False
        End Try
    End Function

#End Region

End Module
