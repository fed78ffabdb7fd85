' Plantillas OCR
Imports System.Drawing.Imaging
Imports System.IO
Imports DalteRix
Imports GartaRia
Imports System.Drawing
Imports TorneTra
Imports DigifactinCrypt
Imports DigiFactIn.DatosAInterpretar

Namespace DLLCOM
<System.Runtime.InteropServices.ComVisible(False)>
Friend Class CPlantillaOCR
#Disable Warning IDE1006 ' Estilos de nombres
    ''' <summary>
    ''' Concept text gathered by one call of ObtenerDatosOCR or ObtenerConceptos, tagged with the
    ''' page it came from so that CambiarConceptos can join the pages in ascending order.
    ''' </summary>
    Private Structure SOrdConcepto
        Dim pagina As Integer
        Dim Conceptos As String
    End Structure
    ''' <summary>
    ''' Grows by one entry for each call that meets concept lines and is Nothing when no concepts
    ''' are pending. CambiarConceptos sets it back to Nothing after merging.
    ''' </summary>
    Private OrdenConceptos() As SOrdConcepto
    ''' <summary>
    ''' Template zones. AddZona appends at the end, while EliminarZona and EliminarZonasXTipo set
    ''' slots to Nothing and then resize. Most loops in this class read members of every slot
    ''' without a null check, so the slots are expected to be filled outside those methods.
    ''' </summary>
    Friend m_Zonas() As CZona
    Private m_Nombre As String
    Private m_DireccionEnDisco As String
    ''' <summary>
    ''' XML last loaded from the .pla4 file or built for it. cargarConfiguracion replaces it before
    ''' every save, so its content after a save reflects the zones in memory.
    ''' </summary>
    Private m_ConfiguracionXML As System.Xml.XmlDocument
    Private m_AnotacionesImagen As New ColAnotaciones
    ''' <summary>
    ''' Data items the zones point to. The same CDatoFactura is reached both from its zone and from
    ''' this collection, and LimpiarDatos swaps in a fresh collection of clones.
    ''' </summary>
    Friend m_ColDatos As New ColDatosFactura(True)
    Private m_TipoDocumento As CTipoDocumento
    Private m_Proveedor As CProveedor
    Private m_NumDecimales As Integer
    Private m_OCRXPortapapeles As Boolean
    Private m_OCRMatricial As Boolean
    Private m_SinOCR As Boolean
    ''' <summary>
    ''' Set once zonaConceptos has searched the zones, so the search is not repeated. AddZona and
    ''' EliminarZona clear it when a Conceptos zone is added or removed.
    ''' </summary>
    Private bComprobadaZonaConceptos As Boolean
    ''' <summary>
    ''' Cached slot of the first Conceptos zone. The value -1 means none was found yet, so
    ''' idConceptos searches again on each read until one exists.
    ''' </summary>
    Private m_IdConceptos As Integer = -1
    ''' <summary>
    ''' Zone chosen for a single-field re-read. SimularOCRCompleto consumes it together with the
    ''' text in ZonaReleerCampoOCR and then sets it back to Nothing.
    ''' </summary>
    Friend ZonaReleerCampo As CZona
    Friend ZonaReleerCampoOCR As TorneTra.ResultadoOcr
    Private m_CuentaExplotacion As CCuentaExplotacion = Nothing
    ''' <summary>
    ''' Returns the cached slot, or scans m_Zonas for the first zone whose data type is Conceptos,
    ''' skipping zones without data or type. The cache holds a slot number, not a zone object;
    ''' EliminarZona resets it to -1 when it removes a Conceptos OCR zone.
    ''' </summary>
    Private ReadOnly Property idConceptos As Integer
        Get
            If m_IdConceptos = -1 Then
                If m_Zonas IsNot Nothing Then
                    For i As Integer = 0 To m_Zonas.Length - 1
                        If m_Zonas(i).Dato IsNot Nothing Then
                            If m_Zonas(i).Dato.Tipo IsNot Nothing Then
                                If m_Zonas(i).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                                    m_IdConceptos = i
                                    Return i
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            Return m_IdConceptos
        End Get
    End Property
    ''' <summary>
    ''' Performs the same search as idConceptos but caches the zone object. Once
    ''' bComprobadaZonaConceptos is set, the stored result is returned without a new scan, even when
    ''' it is Nothing, until that flag is cleared.
    ''' </summary>
    Private ReadOnly Property zonaConceptos As CZona
        Get
            If bComprobadaZonaConceptos = False Then
                ' A zone already cached is kept when only the flag is cleared. Only EliminarZona
                ' sets m_zonaConceptos back to Nothing.
                If m_zonaConceptos Is Nothing Then
                    If m_Zonas IsNot Nothing Then
                        For Each zona As CZona In m_Zonas
                            If zona.Dato IsNot Nothing Then
                                If zona.Dato.Tipo IsNot Nothing Then
                                    If zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                                        m_zonaConceptos = zona
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
                bComprobadaZonaConceptos = True
            End If
            Return m_zonaConceptos
        End Get
    End Property
    ''' <summary>
    ''' Raised by GuardarPlantillaComo with the name passed to it. That method does not change
    ''' Nombre or DireccionEnDisco, so handlers receive the new name to act on.
    ''' </summary>
    Public Event SeHaGuardadoComo(nuevoNombre As String)
    ''' <summary>
    ''' Raised by ComprobacionesSAP after it replaces m_Proveedor using the NIF read by OCR.
    ''' </summary>
    Public Event CambioProveedor(Proveedor As CProveedor)
    Friend ReadOnly Property Zonas As CZona()
        Get
            Return m_Zonas
        End Get
    End Property
    Public Property Nombre As String
        Get
            Return m_Nombre
        End Get
        Set(value As String)
            m_Nombre = value
        End Set
    End Property
    Public Property DireccionEnDisco As String
        Get
            Return m_DireccionEnDisco
        End Get
        Set(value As String)
            m_DireccionEnDisco = value
            ' A value holding a backslash is taken as a full path. The zone base path then becomes
            ' a folder named after the file with a file of the same name inside it, e.g.
            ' C:\Pla\B1\Factura\Acme.pla4 gives C:\Pla\B1\Factura\Acme\Acme.
            If value <> "" AndAlso value.Contains("\") Then
                CtrlEdImg.RutaPlantillaActual = IO.Path.Combine(IO.Path.Combine(IO.Path.GetDirectoryName(value), IO.Path.GetFileNameWithoutExtension(value)), IO.Path.GetFileNameWithoutExtension(value))
            Else
                ' Any other value rebuilds the base from the template root, the provider NIF, the
                ' document type and Nombre. Without a provider, RutaPlantillaActual is left
                ' unchanged.
                If Proveedor IsNot Nothing Then
                    Dim RutaPla As String = GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.RutaGuardarPlantillas, Proveedor.NIF)), TipoDocumento.Tipo))
                    CtrlEdImg.RutaPlantillaActual = IO.Path.Combine(IO.Path.Combine(RutaPla, GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre)), GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre))
                End If
            End If
        End Set
    End Property
    Public Property ConfiguracionXML As System.Xml.XmlDocument
        Get
            Return m_ConfiguracionXML
        End Get
        Set(value As System.Xml.XmlDocument)
            m_ConfiguracionXML = value
        End Set
    End Property
    Public ReadOnly Property AnotacionesImagen As ColAnotaciones
        Get
            Return m_AnotacionesImagen
        End Get
    End Property
    Public Property TipoDocumento As CTipoDocumento
        Get
            Return m_TipoDocumento
        End Get
        Set(ByVal value As CTipoDocumento)
            m_TipoDocumento = value
        End Set
    End Property
    Public Property Proveedor As CProveedor
        Get
            Return m_Proveedor
        End Get
        Set(ByVal Value As CProveedor)
            m_Proveedor = Value
            ' Reloads the account list of zones whose data type id is 17 and stops after the
            ' second such zone: the first match sets encontrado, and the second exits after its
            ' reload. m_Zonas is read without a check on the array, so zones must exist before a
            ' provider is assigned.
            Dim encontrado As Boolean
            For Each zona As CZona In m_Zonas
                If zona Is Nothing Then
                    Continue For
                End If
                If zona.Dato.Tipo.idTipoDato = 17 Then
                    zona.CntrlZona.recargarCCC()
                    If encontrado Then
                        Exit For
                    Else
                        encontrado = True
                    End If
                End If
            Next
        End Set
    End Property
    Public Property NumDecimales As Integer
        Get
            Return m_NumDecimales
        End Get
        Set(ByVal Value As Integer)
            m_NumDecimales = Value
        End Set
    End Property
    Public Property OCRXPortapapeles As Boolean
        Get
            Return m_OCRXPortapapeles
        End Get
        Set(ByVal Value As Boolean)
            m_OCRXPortapapeles = Value
        End Set
    End Property
    Public Property OCRMatricial As Boolean
        Get
            Return m_OCRMatricial
        End Get
        Set(ByVal Value As Boolean)
            m_OCRMatricial = Value
        End Set
    End Property
    Public Property SinOCR As Boolean
        Get
            Return m_SinOCR
        End Get
        Set(value As Boolean)
            m_SinOCR = value
        End Set
    End Property
    Public Property ColDatos As ColDatosFactura
        Get
            Return m_ColDatos
        End Get
        Set(ByVal Value As ColDatosFactura)
            m_ColDatos = Value
        End Set
    End Property
    Friend Event AccionCreaPlantilla()
    Private m_zonaConceptos As CZona
    Private WithEvents m_PanelPlantilla As CPanelDatos
    Public Property PanelPlantilla() As CPanelDatos
        Get
            ' Created on first read and bound to this template, so the property never returns
            ' Nothing. Code that only needs an existing panel tests m_PanelPlantilla instead.
            If m_PanelPlantilla Is Nothing Then
                Me.m_PanelPlantilla = New CPanelDatos(Me)
            End If
            Return m_PanelPlantilla
        End Get
        Set(ByVal Value As CPanelDatos)
            m_PanelPlantilla = Value
        End Set
    End Property
    Friend WithEvents CtrlEdImg As CntrlEditImaging
    ''' <summary>
    ''' Tells whether the file on disk matches the template in memory. AddZona, EliminarZona and the
    ''' editor events clear it, and the save methods set it.
    ''' </summary>
    Friend Guardada As Boolean
    ''' <summary>
    ''' Set when a Conceptos OCR zone is added and cleared when one is removed.
    ''' </summary>
    Friend Terminada As Boolean
    ''' <summary>
    ''' Marks a template built by the first constructor. The ZonaMovida and ZonaFiltroModificado
    ''' events are ignored for it.
    ''' </summary>
    Friend PlantillaMinima As Boolean
    Friend VersionPlantilla As Integer
    Public Property CuentaExplotacion As CCuentaExplotacion
        Get
            Return m_CuentaExplotacion
        End Get
        Set(value As CCuentaExplotacion)
            m_CuentaExplotacion = value
            ' Reloads the months of the PeriodoLiquidacion zone and the centres of the
            ' Centro_Administrativo zone. Both kinds share one encontrado flag, so the loop stops
            ' after the second match of either kind: a period zone followed by a centre zone are
            ' both reloaded, and then the loop exits.
            Dim encontrado As Boolean
            If m_Zonas IsNot Nothing Then
                For Each zona As CZona In m_Zonas
                    If zona Is Nothing Then Continue For
                    If zona.Dato IsNot Nothing AndAlso zona.Dato.Tipo IsNot Nothing Then
                        If zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                            ' For automatically entered periods, NoCambiar is raised only around
                            ' the reload and lowered again afterwards.
                            If zona.Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Automatico Then
                                zona.CntrlZona.NoCambiar = True
                            End If
                            zona.CntrlZona.recargarMesesPeriodo()
                            If zona.Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Automatico Then
                                zona.CntrlZona.NoCambiar = False
                            End If
                            If encontrado = True Then
                                Exit For
                            Else
                                encontrado = True
                            End If
                        End If
                        If zona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Centro_Administrativo Then
                            zona.CntrlZona.recargarCentrosAdm()
                            If encontrado = True Then
                                Exit For
                            Else
                                encontrado = True
                            End If
                        End If
                    End If
                Next
            End If
        End Set
    End Property
    Private ArchOCRAutoProv As String
    ''' <summary>
    ''' True while cargarPlantilla runs. During that time AddZona and EliminarZona leave Guardada
    ''' alone, and AddZonasCalculadas does not show the reference dialog.
    ''' </summary>
    Private bCargandoPlantilla As Boolean
    ''' <summary>
    ''' Set by volverAHacerOCR for a retry, so that SimularOCRCompleto skips its SAP parsing branch.
    ''' It is cleared at the end of a normal run.
    ''' </summary>
    Private bFalloOCRAutomatic As Boolean
    ' OCR Zonas
    Private bAutoProvOCRMatricial As Boolean
    ''' <summary>
    ''' When set, the next SimularOCRCompleto(0) clears it and returns False without reading
    ''' anything.
    ''' </summary>
    Friend bAutoDectProv As Boolean
    ''' <summary>
    ''' Invoice number text waiting to be formatted, held together with DatoNumero and DatoFecha.
    ''' DarFormato reads all three, and SimularOCRCompleto clears them after each full run.
    ''' </summary>
    Private NumeroFactLeidoOCR As String
    Private DatoNumero As CDatoFactura
    Private DatoFecha As CDatoFactura
    Friend UnionConceptos As String = String.Empty
    ''' <summary>
    ''' Page where the number zone was found in the last SimularOCRCompleto. Each run starts it at
    ''' the page shown in the editor when the run begins.
    ''' </summary>
    Friend NumPaginaZonaNumero As Integer = 1
    Friend ResultOCRCompleto As usemelleTia
#Enable Warning IDE1006 ' Estilos de nombres
    ''' <summary>
    ''' Builds a template holding only default manual zones: Numero and Fecha, plus
    ''' NumeroRegistroIVA and PeriodoLiquidacion unless EstadoLicencia.VersionNotasDeDespacho is
    ''' set, plus LineasDetalle when form recognition reads concepts. No file path or provider is
    ''' set here.
    ''' </summary>
    Friend Sub New(ByVal ctrEdImg As CntrlEditImaging, ByVal tipoDocumento As String)
        Me.CtrlEdImg = ctrEdImg
        If EstadoLicencia.VersionNotasDeDespacho = False Then
            If CUserFact.opcUsarFormRecognition = True AndAlso CUserFact.opcGetConceptosFormRecognition Then
                ' ReDim takes upper bounds: 4 means five slots, 3 means four and 1 means two,
                ' matching the zones created below.
                ReDim Preserve m_Zonas(4)
            Else
                ReDim Preserve m_Zonas(3)
            End If
        Else
            ReDim Preserve m_Zonas(1)
        End If
        m_Zonas(0) = New CZona(Me, 0, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.Manual))
        m_Zonas(1) = New CZona(Me, 1, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.Manual))
        If EstadoLicencia.VersionNotasDeDespacho = False Then
            m_Zonas(2) = New CZona(Me, 2, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, CDatoFactura.ETipoIntroduccion.Manual))
            m_Zonas(3) = New CZona(Me, 3, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual))
            If CUserFact.opcUsarFormRecognition = True AndAlso CUserFact.opcGetConceptosFormRecognition Then
                m_Zonas(4) = New CZona(Me, 4, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.LineasDetalle, CDatoFactura.ETipoIntroduccion.Manual))
            End If
        End If
        ' Marks the template as minimal, so the ZonaMovida and ZonaFiltroModificado events neither
        ' mark it unsaved nor save it.
        Me.PlantillaMinima = True
    End Sub
    ''' <summary>
    ''' Opens an existing template where it is, without copying it into the provider folder.
    ''' </summary>
    Friend Sub New(ByVal ctrEdImg As CntrlEditImaging, ByVal archPlantilla As String, ByVal TipoDoc As CTipoDocumento, _
                   ByVal Proveedor As CProveedor)
        Me.New(ctrEdImg, archPlantilla, TipoDoc, Proveedor, False)
    End Sub
    ''' <summary>cargarla si existen sus archivos</summary>
    ''' <param name="archPlantilla">direccion donde se guardara o leera la plantilla</param>
    ''' <param name="TipoDoc">el tipo documento</param>
    ''' <param name="Proveedor">el proveedor q representa la plantilla</param>
    ''' <param name="copiar">si se va a crear la plantilla en un directorio interno o se va leer</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal ctrEdImg As CntrlEditImaging, ByVal archPlantilla As String, ByVal TipoDoc As CTipoDocumento, _
                   ByVal Proveedor As CProveedor, ByVal copiar As Boolean)
        ' Works out the template name and .pla4 path from archPlantilla and copies the template
        ' into the provider folder when copiar is set. An unsaved template also gets its default
        ' zones and an annotation page. Guardada ends True only when an existing file was taken or
        ' copied.
        QuararelLog.LogServidor("CPlantillaOCR")
        Me.CtrlEdImg = ctrEdImg
        Dim direccionArchivoPla As String = Nothing
        Dim yaExiste As Boolean = False
        ' si existe su nombre en Archivo*_1.. bucle mientras exista yaExiste = true
        Try

            Me.m_Proveedor = Proveedor
            Me.m_TipoDocumento = TipoDoc
            ' Text holding characters that are invalid in paths is treated as a plain template
            ' name and turned into a file name.
            Dim caracteresPermitidos() As Char = Path.GetInvalidPathChars()
            Dim caraInValido As Boolean
            For Each car As Char In caracteresPermitidos
                If archPlantilla.Contains(car) Then
                    caraInValido = True
                    Exit For
                End If
            Next
            If caraInValido Then
                Nombre = archPlantilla
                direccionArchivoPla = GartaRia.M_Arrays.adaptStrANombreFichero(archPlantilla)
            Else
                ' A rooted path names an existing file, and Nombre comes from its file name. Files
                ' not ending in 4 get Ant appended unless SAP integration is on: C:\Pla\Acme.pla
                ' yields a name ending in Ant, while C:\Pla\Acme.pla4 does not.
                If archPlantilla.Contains(Path.DirectorySeparatorChar) AndAlso Path.IsPathRooted(archPlantilla) Then
                    Nombre = GartaRia.M_Arrays.convNombreFicheroAStr(Path.GetFileNameWithoutExtension(archPlantilla))
                    If archPlantilla.EndsWith("4") = False AndAlso CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.ninguna Then
                        Nombre &= "Ant"
                    End If
                    direccionArchivoPla = archPlantilla
                Else
                    ' Anything else is a bare name; File.Exists below resolves it against the
                    ' current directory.
                    Nombre = archPlantilla
                    direccionArchivoPla = GartaRia.M_Arrays.adaptStrANombreFichero(archPlantilla)
                End If
            End If
        Catch ex As Exception
            Dim logcte As String = ex.ToString
            QuararelLog.LogServidor(logcte & "---" & ex.InnerException.ToString)
            M_Global.Log(ex)
        End Try
        QuararelLog.LogServidor(direccionArchivoPla.ToString)
        ' An existing file is either copied into RutaGuardarPlantillas\NIF\Tipo when copiar is
        ' set, or used where it is.
        If File.Exists(direccionArchivoPla) Then
            If copiar Then
                Dim ruta As String = GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.RutaGuardarPlantillas, Proveedor.NIF)), TipoDoc.Tipo))
                Me.DireccionEnDisco = IO.Path.Combine(ruta, String.Concat(GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre), ".pla4"))
                QuararelLog.LogServidor(ruta)
                ' If the copy would land on the source file or on an existing template, the user
                ' is asked for a new name, and PonerNuevoNombre changes Nombre and
                ' DireccionEnDisco.
                If Me.DireccionEnDisco.ToUpper = direccionArchivoPla.ToUpper OrElse File.Exists(Me.DireccionEnDisco.ToUpper) Then
                    yaExiste = Me.PonerNuevoNombre(ruta)
                End If
                ' The copy goes ahead after a rename, or when the target is free. A cancelled
                ' rename on an occupied target leaves the constructor early, with no zones and
                ' Guardada False.
                If yaExiste OrElse Not File.Exists(Me.DireccionEnDisco.ToUpper) Then
                    File.Copy(direccionArchivoPla, Me.DireccionEnDisco)
                    Dim rutaacopiar As String
                    ' After a rename, each file of the source zone folder is copied into the
                    ' folder named after the new Nombre, and the old base name in the file name is
                    ' swapped for the new one: renaming Acme to Beta turns Acme1Coord.xml into
                    ' Beta1Coord.xml.
                    If yaExiste Then
                        rutaacopiar = IO.Path.Combine(IO.Path.GetDirectoryName(direccionArchivoPla), IO.Path.GetFileNameWithoutExtension(direccionArchivoPla))
                        Dim di As New IO.DirectoryInfo(rutaacopiar)
                        For Each archi As FileInfo In di.GetFiles("*.*")
                            My.Computer.FileSystem.CopyFile(archi.FullName, IO.Path.Combine(IO.Path.Combine(ruta, GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre)), _
                                                                                            archi.Name.Replace(IO.Path.GetFileNameWithoutExtension(direccionArchivoPla), IO.Path.GetFileNameWithoutExtension(Me.DireccionEnDisco))))
                        Next
                    Else
                        ' Without a rename, the whole zone folder is copied under the template's
                        ' name.
                        rutaacopiar = IO.Path.Combine(IO.Path.GetDirectoryName(direccionArchivoPla), IO.Path.GetFileNameWithoutExtension(direccionArchivoPla))

                        My.Computer.FileSystem.CopyDirectory(rutaacopiar, IO.Path.Combine(ruta, GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre)))
                    End If
                Else
                    Exit Sub
                End If
            Else
                ' Without copiar, the file is used in place.
                Me.DireccionEnDisco = direccionArchivoPla
            End If
            Me.Guardada = True
        Else
            ' With no file at the given path, a .pla4 of that name already present in the provider
            ' folder makes the user pick another name. Otherwise the given path is kept for a
            ' later save.
            Dim ruta As String = IO.Path.Combine(IO.Path.Combine(CUserFact.m_Configuracion.RutaGuardarPlantillas, Proveedor.NIF), TipoDoc.Tipo)
            If File.Exists(IO.Path.Combine(ruta, String.Concat(IO.Path.GetFileName(direccionArchivoPla), ".pla4"))) Then
                Me.PonerNuevoNombre(ruta)
                If TipoDoc IsNot Nothing Then
                    Me.m_TipoDocumento = TipoDoc
                End If
                If Proveedor IsNot Nothing Then
                    Me.m_Proveedor = Proveedor
                End If
            Else
                If TipoDoc IsNot Nothing Then
                    Me.m_TipoDocumento = TipoDoc
                End If
                If Proveedor IsNot Nothing Then
                    Me.m_Proveedor = Proveedor
                End If
                Me.DireccionEnDisco = direccionArchivoPla
            End If
            QuararelLog.LogServidor(ruta)
        End If
        ' An unsaved template gets the default zone set only when it has no zones yet, using the
        ' same layout as the minimal constructor.
        If Not Me.Guardada Then
            If Zonas Is Nothing Then
                If EstadoLicencia.VersionNotasDeDespacho = False Then
                    If CUserFact.opcUsarFormRecognition = True AndAlso CUserFact.opcGetConceptosFormRecognition Then
                        ReDim Preserve m_Zonas(4)
                    Else
                        ReDim Preserve m_Zonas(3)
                    End If
                Else
                    ReDim Preserve m_Zonas(1)
                End If
                m_Zonas(0) = New CZona(Me, 0, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.Manual))
                m_Zonas(1) = New CZona(Me, 1, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.Manual))
                If EstadoLicencia.VersionNotasDeDespacho = False Then
                    m_Zonas(2) = New CZona(Me, 2, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, CDatoFactura.ETipoIntroduccion.Manual))
                    m_Zonas(3) = New CZona(Me, 3, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual))
                    If CUserFact.opcUsarFormRecognition = True AndAlso CUserFact.opcGetConceptosFormRecognition Then
                        m_Zonas(4) = New CZona(Me, 4, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.LineasDetalle, CDatoFactura.ETipoIntroduccion.Manual))
                    End If
                End If
            End If
            ' The editor needs annotations for the current page. When it has none or only one, an
            ' entry for the current page is added.
            If CtrlEdImg.Anotaciones Is Nothing OrElse CtrlEdImg.Anotaciones.Count = 1 OrElse CtrlEdImg.Anotaciones.Count = 0 Then
                If CtrlEdImg.Anotaciones Is Nothing Then
                    Dim anotaciones As New ColAnotaciones
                    CtrlEdImg.AsignarArchivoAnotaciones(anotaciones)
                End If
                CtrlEdImg.Anotaciones.Add(New CAnotacion(CtrlEdImg.PaginaActual))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends the number as text to the name, e.g. Acme with 2 becomes Acme2.
    ''' </summary>
    Friend Sub AgnadirNumeroPla(ByVal Numero As Integer)
        Nombre &= Numero
    End Sub
    ''' <summary>Devuelve True si se le ha puesto un nuevo nombre a la plantilla, False si se cancelo el dialogo</summary>
    ''' <param name="ruta"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function PonerNuevoNombre(ByVal ruta As String) As Boolean
        ' Looks for a free name before asking. numero starts at 0, so with Acme_0.pla4 and
        ' Acme_1.pla4 already in ruta the dialog proposes Acme_2. Whatever the user types is taken
        ' as is.
        Dim numero As Integer
        Dim nuevoNombre As String = Nombre & "_" & numero
        While File.Exists(IO.Path.Combine(ruta, GartaRia.M_Arrays.adaptStrANombreFichero(nuevoNombre) & ".pla4"))
            numero += 1
            nuevoNombre = Nombre & "_" & numero
        End While
        Dim frmInput As New FrmInputBox("Ya hay una plantilla con ese nombre" & vbNewLine & "por favor, indique otro nombre", My.Resources.Cadenas.TituloPlantilas)
        frmInput.txtEntrada.Text = nuevoNombre
        If frmInput.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Nombre = frmInput.txtEntrada.Text
            Me.DireccionEnDisco = IO.Path.Combine(ruta, GartaRia.M_Arrays.adaptStrANombreFichero(frmInput.txtEntrada.Text) & ".pla4")
            Return True
        Else
            ' A cancel leaves Nombre and DireccionEnDisco unchanged and records the reason in
            ' CUserFact.MensajesError.
            CUserFact.MensajesError = "Cancelado por usuario"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the .pla4 XML into ConfiguracionXML and rebuilds the zones from its child nodes. Any
    ''' exception is logged and stops zone loading at the node where it happened.
    ''' </summary>
    Private Sub CargarConfiguracionArchivoPla()
        ' 3.Cargarlo en la plantilla
        Try
            Me.ConfiguracionXML = New Xml.XmlDocument
            Me.ConfiguracionXML.Load(Me.m_DireccionEnDisco)
            ' numdecimales falls back to 2 when the attribute is missing or is not an integer.
            If Me.ConfiguracionXML.DocumentElement.Attributes IsNot Nothing Then
                If Me.ConfiguracionXML.DocumentElement.Attributes("numdecimales") IsNot Nothing Then
                    If Not Int32.TryParse(Me.ConfiguracionXML.DocumentElement.Attributes("numdecimales").Value, Me.NumDecimales) Then
                        Me.NumDecimales = 2
                    End If
                Else
                    Me.NumDecimales = 2
                End If
                ' cargarConfiguracion writes these flags as True or False, which Boolean.Parse
                ' reads back. Any other text throws, and the catch below ends loading.
                If Me.ConfiguracionXML.DocumentElement.Attributes("ocrxportapapeles") IsNot Nothing Then
                    Me.OCRXPortapapeles = Boolean.Parse(Me.ConfiguracionXML.DocumentElement.Attributes("ocrxportapapeles").Value)
                End If
                If Me.ConfiguracionXML.DocumentElement.Attributes("ocrmatricial") IsNot Nothing Then
                    Me.OCRMatricial = Boolean.Parse(Me.ConfiguracionXML.DocumentElement.Attributes("ocrmatricial").Value)
                End If
                If Me.ConfiguracionXML.DocumentElement.Attributes("sinocr") IsNot Nothing Then
                    Me.SinOCR = Boolean.Parse(Me.ConfiguracionXML.DocumentElement.Attributes("sinocr").Value)
                End If
            End If
            ' Each child node becomes a zone. Its position among all child nodes is passed as the
            ' OCR order, which AddZona keeps for ZONA nodes that carry no ordocr attribute.
            Dim nodes As Xml.XmlNodeList = Me.ConfiguracionXML.DocumentElement.ChildNodes
            Dim iterador As Integer
            For Each node As Xml.XmlNode In nodes
                AddZona(node, iterador)
                iterador += 1
            Next
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the per-page zone files of the template folder into CtrlEdImg.LZonasPlaV4Pagina and
    ''' builds one annotation per file in m_AnotacionesImagen. The folder is the parent of
    ''' RutaPlantillaActual, so DireccionEnDisco must have set that path first. A missing folder
    ''' throws from Directory.GetFiles into the catch of cargarPlantilla.
    ''' </summary>
    Private Sub CargarZonasXmlPla()
        If CtrlEdImg.LZonasPlaV4Pagina IsNot Nothing Then
            CtrlEdImg.LZonasPlaV4Pagina.Clear()
        End If
        CtrlEdImg.LZonasPlaV4Pagina = New List(Of PlantillaXmlV4)

        Dim rutaZonas As String = CtrlEdImg.RutaPlantillaActual
        Dim Archivos As List(Of String) = IO.Directory.GetFiles(IO.Directory.GetParent(rutaZonas).FullName, "*.xml", IO.SearchOption.TopDirectoryOnly).ToList

        Dim plaV4 As PlantillaXmlV4

        rutaZonas &= "*.xml"
        plaV4 = New PlantillaXmlV4
        Dim a As CAnotacion
        Dim paginaBuscada As String = ""
        ' With no zone files at all, the method ends without adding annotations.
        If File.Exists(rutaZonas) = False Then
            If Archivos.Count = 0 Then
                Exit Sub
            End If
        Else
            plaV4.DeserializarDesdeXML(rutaZonas)
            CtrlEdImg.LZonasPlaV4Pagina.Add(plaV4)
            a = New CAnotacion(plaV4.PaginaZonas)
            a.RutaAnotacioneV4 = CtrlEdImg.RutaPlantillaActual & CtrlEdImg.EditImageWpf.cteExtensionArchivosZonas
            a.RutaAnotacioneV4Coord = CtrlEdImg.RutaPlantillaActual & "Coord" & CtrlEdImg.EditImageWpf.cteExtensionArchivosZonas
            If m_AnotacionesImagen Is Nothing Then
                m_AnotacionesImagen = New ColAnotaciones
            End If
            m_AnotacionesImagen.Add(a)
        End If
        Dim siguientePagina As String = ""
        For iteradorArchXml = 0 To Archivos.Count - 1
            siguientePagina = Archivos(iteradorArchXml)
            ' A file equal to rutaZonas was already added above.
            If siguientePagina = rutaZonas Then
                Continue For
            End If
            plaV4 = New PlantillaXmlV4
            plaV4.DeserializarDesdeXML(siguientePagina)
            CtrlEdImg.LZonasPlaV4Pagina.Add(plaV4)
            a = New CAnotacion(plaV4.PaginaZonas)

            ' The page number chooses the zone file names of the annotation. Page 1 uses the base
            ' path, and page n uses the base path plus n-1: base ...\Acme\Acme with page 3 gives
            ' ...\Acme\Acme2 and ...\Acme\Acme2Coord, each followed by the zone file extension.
            paginaBuscada = ""
            If plaV4.PaginaZonas > 1 Then
                paginaBuscada = (plaV4.PaginaZonas - 1).ToString.Trim
            End If
            a.RutaAnotacioneV4 = CtrlEdImg.RutaPlantillaActual & paginaBuscada & CtrlEdImg.EditImageWpf.cteExtensionArchivosZonas
            a.RutaAnotacioneV4Coord = CtrlEdImg.RutaPlantillaActual & paginaBuscada & "Coord" & CtrlEdImg.EditImageWpf.cteExtensionArchivosZonas
            If m_AnotacionesImagen Is Nothing Then
                m_AnotacionesImagen = New ColAnotaciones
            End If
            m_AnotacionesImagen.Add(a)
        Next
    End Sub
    ''' <summary></summary>
    ''' <returns>True si no se ha podido cargar la plantilla</returns>
    ''' <remarks></remarks>
    Public Function cargarPlantilla() As Boolean
        ' Returns False both after a successful load and when there is no file to load; True comes
        ' back only when an exception escapes, such as a missing zone folder. bCargandoPlantilla
        ' is held throughout, so added zones do not mark the template unsaved or open the
        ' reference dialog.
        Try
            If String.IsNullOrEmpty(m_DireccionEnDisco) OrElse Not File.Exists(m_DireccionEnDisco) Then
                Return Nothing
            End If
            bCargandoPlantilla = True
            CargarConfiguracionArchivoPla()
            CargarZonasXmlPla()
            Me.CtrlEdImg.AsignarArchivoAnotaciones(Me.AnotacionesImagen)
            Try
                ' Without SAP integration, every template must have NumeroRegistroIVA and
                ' PeriodoLiquidacion zones, and LineasDetalle when form recognition reads
                ' concepts. Any that are missing are appended as manual zones after the file is
                ' read.
                If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.ninguna Then
                    If Zonas IsNot Nothing Then
                        Dim encontrada As Boolean
                        Dim a As CZona
                        For Each a In Zonas
                            If a.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.NumeroRegistroIVA Then
                                encontrada = True
                                Exit For
                            End If
                        Next
                        If encontrada = False Then
                            Dim tam As Integer = Zonas.Length
                            ' ReDim to the old length adds exactly one slot at index tam; five
                            ' zones grow to six, with the new one at index 5.
                            ReDim Preserve m_Zonas(tam)
                            m_Zonas(tam) = New CZona(Me, tam, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, CDatoFactura.ETipoIntroduccion.Manual))
                        End If
                        ' Assigning Nothing to a Boolean makes it False, which resets the flag for
                        ' the next search.
                        encontrada = Nothing
                        For Each a In Zonas
                            If a.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                                encontrada = True
                                Exit For
                            End If
                        Next
                        If encontrada = False Then
                            Dim tam As Integer = Zonas.Length
                            ReDim Preserve m_Zonas(tam)
                            m_Zonas(tam) = New CZona(Me, tam, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual))
                        End If
                        If CUserFact.opcUsarFormRecognition = True AndAlso CUserFact.opcGetConceptosFormRecognition Then
                            encontrada = Nothing
                            For Each a In Zonas
                                If a.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle Then
                                    encontrada = True
                                    Exit For
                                End If
                            Next
                            If encontrada = False Then
                                Dim tam As Integer = Zonas.Length
                                ReDim Preserve m_Zonas(tam)
                                m_Zonas(tam) = New CZona(Me, tam, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.LineasDetalle, CDatoFactura.ETipoIntroduccion.Manual))
                            End If
                        End If
                    Else
                        ' A file that yielded no zones gets the same default layout as a new
                        ' template.
                        If EstadoLicencia.VersionNotasDeDespacho = False Then
                            If CUserFact.opcUsarFormRecognition = True AndAlso CUserFact.opcGetConceptosFormRecognition Then
                                ReDim Preserve m_Zonas(4)
                            Else
                                ReDim Preserve m_Zonas(3)
                            End If
                        Else
                            ReDim Preserve m_Zonas(1)
                        End If
                        m_Zonas(0) = New CZona(Me, 0, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.Manual))
                        m_Zonas(1) = New CZona(Me, 1, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.Manual))
                        If EstadoLicencia.VersionNotasDeDespacho = False Then
                            m_Zonas(2) = New CZona(Me, 2, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, CDatoFactura.ETipoIntroduccion.Manual))
                            m_Zonas(3) = New CZona(Me, 3, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual))
                            If CUserFact.opcUsarFormRecognition = True AndAlso CUserFact.opcGetConceptosFormRecognition Then
                                m_Zonas(4) = New CZona(Me, 4, CZona.ETipoZona.ZonaManual, ColDatos.Add(CDatoFactura.ETipoDato.LineasDetalle, CDatoFactura.ETipoIntroduccion.Manual))
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
            ' Annotations are handed to the editor again, because the zone set may have changed
            ' since the first assignment.
            Me.CtrlEdImg.AsignarArchivoAnotaciones(Me.AnotacionesImagen)
            Return Nothing
        Catch ex As Exception
            M_Global.Log(ex)
        Finally
            bCargandoPlantilla = False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Copies an existing file that has an extension to a random temp name without one and returns
    ''' that path. The original path is returned when the file is missing, has no extension, or the
    ''' copy fails.
    ''' </summary>
    Private Function quitarExtension(ByVal archivo As String) As String
        If System.IO.File.Exists(archivo) Then
            If IO.Path.HasExtension(archivo) Then
                Dim direccionTemp As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName))
                Try
                    IO.File.Copy(archivo, direccionTemp)
                    Return direccionTemp
                Catch ex As Exception
                End Try
            End If
        End If
        Return archivo
    End Function
    ''' <summary>
    ''' Returns 1 when nothing can be saved, either because no document is loaded in the editor or
    ''' because the target is locked. Otherwise it returns 0, also after an error that is shown in a
    ''' message box.
    ''' </summary>
    Public Function GuardarPlantilla() As Integer
        Try
            If String.IsNullOrEmpty(Me.CtrlEdImg.Imagen) Then
                MsgBox("No se puede guardar una plantilla si no hay un documento cargado", 48 + 0, "No se ha guardado la plantilla")
                Return 1
            End If
            ' The .pla4 path is rebuilt as RutaGuardarPlantillas\NIF\Tipo\Nombre.pla4, and
            ' RutaPlantillaActual as that folder plus Nombre\Nombre. When the current file exists,
            ' the save still goes to this rebuilt path.
            Dim ruta As String = GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.RutaGuardarPlantillas, Proveedor.NIF)), TipoDocumento.Tipo))
            CtrlEdImg.RutaPlantillaActual = IO.Path.Combine(IO.Path.Combine(ruta, GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre)), GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre))
            Dim direccionArchivoPla As String = IO.Path.Combine(ruta, String.Concat(GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre), ".pla4"))
            ' With no current file, an older .pla4 of the same name is deleted first. File.Delete
            ' is tried up to five times with 500 ms between attempts, so a locked file is waited
            ' on for about 2 seconds before giving up.
            If String.IsNullOrEmpty(m_DireccionEnDisco) OrElse Not File.Exists(m_DireccionEnDisco) Then
                If Directory.Exists(ruta) Then
                    If File.Exists(direccionArchivoPla) Then
                        Dim bloqueado As Boolean = False
                        Dim cont As Integer = 0
                        Do
                            Try
                                If cont > 0 Then
                                    Threading.Thread.Sleep(500)
                                End If
                                cont += 1
                                File.Delete(direccionArchivoPla)
                                bloqueado = False
                            Catch ex As IO.IOException
                                bloqueado = True
                            End Try
                        Loop While cont < 5 AndAlso bloqueado = True
                        If File.Exists(direccionArchivoPla) Then
                            MsgBox("No se ha podido guardar la plantilla porque el archivo está bloqueado por otro proceso." & vbNewLine & "Archivo: " & ruta, CInt(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), "No se ha podido guardar la plantilla")
                            Return 1
                        End If
                    End If
                    m_DireccionEnDisco = direccionArchivoPla
                Else
                    ' When the provider folder is missing, the save goes to DireccionEnDisco
                    ' instead.
                    direccionArchivoPla = Me.DireccionEnDisco
                End If
            End If
            If Not Directory.Exists(IO.Path.GetDirectoryName(CtrlEdImg.RutaPlantillaActual)) Then
                Directory.CreateDirectory(IO.Path.GetDirectoryName(CtrlEdImg.RutaPlantillaActual))
            End If
            ' cargarConfiguracion rebuilds ConfiguracionXML from the current zones, so the saved
            ' file reflects memory rather than what was loaded.
            Me.cargarConfiguracion()
            Me.ConfiguracionXML.Save(direccionArchivoPla)
            ' Only the current page's annotations are saved here; GuardarPlantillaComo visits
            ' every page.
            Me.CtrlEdImg.GuardarAnotaciones(Me.CtrlEdImg.PaginaActual, True)

            Me.m_AnotacionesImagen = Me.CtrlEdImg.Anotaciones
            Me.Guardada = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Guardar Plantilla", MessageBoxButtons.OK)
        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Saves only the OCR filter profiles of the current page's zones through the editor; the .pla4
    ''' file is not rewritten. It runs when a zone's filter set changes: on the editor's filter
    ''' event, after a field re-read, and after a full OCR run that found a better filter.
    ''' </summary>
    Public Function GuardarPlantillaSoloXML() As Integer
        Try
            If String.IsNullOrEmpty(CtrlEdImg.Imagen) Then
                MsgBox("No se puede guardar una plantilla si no hay un documento cargado", 48 + 0, "No se ha guardado la plantilla")
                Return 1
            End If
            Dim ruta As String = GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.RutaGuardarPlantillas, Proveedor.NIF)), TipoDocumento.Tipo))
            CtrlEdImg.RutaPlantillaActual = IO.Path.Combine(IO.Path.Combine(ruta, GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre)), GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre))
            Dim dirArchPla As String = IO.Path.Combine(ruta, String.Concat(GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre), ".pla4"))
            ' When no file existed yet, m_DireccionEnDisco takes the rebuilt path, so that a later
            ' GuardarPlantilla finds it.
            If String.IsNullOrEmpty(m_DireccionEnDisco) OrElse Not File.Exists(m_DireccionEnDisco) Then
                If Directory.Exists(ruta) Then
                    m_DireccionEnDisco = dirArchPla
                Else
                    dirArchPla = Me.DireccionEnDisco
                End If
            End If
            CtrlEdImg.GuardarPerfilesOCRPlantillaXML(CtrlEdImg.PaginaActual)
            Me.Guardada = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Guardar Plantilla Solo XML", MessageBoxButtons.OK)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes the template under a new name in the provider folder. An older file of that name is
    ''' deleted with the same retry as GuardarPlantilla, then the XML is saved, every page's
    ''' annotations are saved, and SeHaGuardadoComo is raised. Nombre and DireccionEnDisco keep
    ''' their old values.
    ''' </summary>
    Public Function GuardarPlantillaComo(ByVal NombreArchivo As String) As Integer
        If String.IsNullOrEmpty(Me.CtrlEdImg.Imagen) Then
            MsgBox("No se puede guardar una plantilla si no hay un documento cargado", 48 + 0, "No se ha guardado la plantilla")
            Return 1
        End If
        ' The per-page zone list starts empty for the new save.
        CtrlEdImg.LZonasPlaV4Pagina = New List(Of PlantillaXmlV4)
        Dim directorio As String = GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.RutaGuardarPlantillas, Proveedor.NIF)), TipoDocumento.Tipo))
        Dim dirArchPla As String = Nothing
        If Directory.Exists(directorio) Then
            dirArchPla = IO.Path.Combine(directorio, String.Concat(GartaRia.M_Arrays.adaptStrANombreFichero(NombreArchivo), ".pla4"))
            If File.Exists(dirArchPla) Then
                Dim bloqueado As Boolean = False
                Dim cont As Integer = 0
                Do
                    Try
                        If cont > 0 Then
                            Threading.Thread.Sleep(500)
                        End If
                        cont += 1
                        File.Delete(dirArchPla)
                        bloqueado = False
                    Catch ex As IO.IOException
                        bloqueado = True
                    End Try
                Loop While cont < 5 AndAlso bloqueado = True
            End If
            ' A file still present after the retries is treated as locked: nothing is written and
            ' 1 is returned.
            If File.Exists(dirArchPla) Then
                MsgBox("No se ha podido guardar la plantilla porque el archivo está bloqueado por otro proceso." & vbNewLine & "Archivo: " & directorio, CInt(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), "No se ha podido guardar la plantilla")
                Return 1
            End If
        End If
        CtrlEdImg.RutaPlantillaActual = IO.Path.Combine(IO.Path.Combine(directorio, GartaRia.M_Arrays.adaptStrANombreFichero(NombreArchivo)), GartaRia.M_Arrays.adaptStrANombreFichero(NombreArchivo))
        If Not Directory.Exists(IO.Path.GetDirectoryName(CtrlEdImg.RutaPlantillaActual)) Then
            Directory.CreateDirectory(IO.Path.GetDirectoryName(CtrlEdImg.RutaPlantillaActual))
        End If

        Me.cargarConfiguracion()
        Me.ConfiguracionXML.Save(dirArchPla)
        Dim paginaInicial As Integer = CtrlEdImg.EditImageWpf.PaginaActual
        Dim totPage As Integer = CtrlEdImg.TotalPaginas
        ' Every page is visited to save its annotations, then the editor returns to page paginaInicial.
        For i = 1 To totPage
            CtrlEdImg.IrA(i, False)
            CtrlEdImg.GuardarAnotaciones(i, True)
        Next
        ' ANOTACIONES TRAS GUARDAR PLANTILLA
        Me.m_AnotacionesImagen = Me.CtrlEdImg.Anotaciones
        ' The page that was shown before saving is shown again.
        CtrlEdImg.IrA(paginaInicial, False)
        Me.Guardada = True ' OJO PUEDE QUE EL GUARDAR ANOTACIONES ME PONGA GUARDADA = FALSE
        RaiseEvent SeHaGuardadoComo(NombreArchivo)
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the .pla4 to dirDondeGuardar, and its zone folder into a folder named after the
    ''' destination, renaming each file to the destination base name. Always returns 0 and reports
    ''' problems in message boxes.
    ''' </summary>
    Public Function GuardarAArchivo(ByVal dirDondeGuardar As String) As Integer
        Try
            Dim bloqueado As Boolean = False
            Try
                ' File.Copy does not overwrite, so an existing destination raises IOException just
                ' as a lock does and uses up the five attempts.
                If File.Exists(Me.DireccionEnDisco) Then
                    Dim cont As Integer = 0
                    Do
                        Try
                            If cont > 0 Then
                                Threading.Thread.Sleep(500)
                            End If
                            cont += 1
                            File.Copy(Me.DireccionEnDisco, dirDondeGuardar)
                            bloqueado = False
                        Catch ex As IO.IOException
                            bloqueado = True
                        End Try
                    Loop While cont < 5 AndAlso bloqueado = True
                End If
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
            If Not bloqueado Then
                Dim rutaOrigenParaCopiar As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.DireccionEnDisco), IO.Path.GetFileNameWithoutExtension(Me.DireccionEnDisco))

                Dim di As New IO.DirectoryInfo(rutaOrigenParaCopiar)
                Dim rutaDestinNombre As String = IO.Path.Combine(IO.Path.GetDirectoryName(dirDondeGuardar), IO.Path.GetFileNameWithoutExtension(dirDondeGuardar))
                If Not Directory.Exists(rutaDestinNombre) Then
                    Directory.CreateDirectory(rutaDestinNombre)
                End If
                ' Files whose name contains Coord keep that suffix. With destination
                ' D:\Exp\Beta.pla4, AcmeCoord.xml becomes D:\Exp\Beta\BetaCoord.xml and Acme.xml
                ' becomes D:\Exp\Beta\Beta.xml. Existing targets are overwritten.
                For Each archi As FileInfo In di.GetFiles("*.*")
                    If archi.Name.Contains("Coord") Then
                        My.Computer.FileSystem.CopyFile(archi.FullName, IO.Path.Combine(rutaDestinNombre, _
                         String.Concat(IO.Path.GetFileNameWithoutExtension(dirDondeGuardar), "Coord", archi.Extension)), True)
                    Else
                        My.Computer.FileSystem.CopyFile(archi.FullName, IO.Path.Combine(rutaDestinNombre, _
                         String.Concat(IO.Path.GetFileNameWithoutExtension(dirDondeGuardar), archi.Extension)), True)
                    End If

                Next
            Else
                MessageBox.Show("No se ha podido guardar a archivo la plantilla porque el archivo está bloqueado por otro proceso." & vbNewLine & "Archivo: " & Me.DireccionEnDisco, "Error al guardar a archivo la plantilla", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "DigiFactIn CPlantillaOCR", MessageBoxButtons.OK, MessageBoxIcon.Information)
            M_Global.Log(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary></summary>
    ''' <param name="Zona"></param>
    ''' <param name="orden">Se rellena con el orden de la zona</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function contieneZona(ByVal Zona As CZona, ByRef orden As Integer) As Boolean
        ' Matches zones by IdZona and returns the zone's slot through orden. When the zone or the
        ' array is missing, or nothing matches, orden is left untouched and False is returned.
        If Zona IsNot Nothing Then
            Dim aux As Integer
            If m_Zonas IsNot Nothing Then
                For Each zon As CZona In m_Zonas
                    If Zona.IdZona = zon.IdZona Then
                        orden = aux
                        Return True
                    End If
                    aux += 1
                Next
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' An unsaved template only takes the new name and a path resolved by CompletarRuta. A saved
    ''' template renames its .pla4 file, moves its zone folder and renames each file inside,
    ''' replacing the file-name form of the old Nombre with the new one.
    ''' </summary>
    Public Overloads Function CambiarNombre(ByVal nuevoNombre As String) As Boolean
        If Not Guardada Then
            Nombre = IO.Path.GetFileNameWithoutExtension(nuevoNombre)
            Me.DireccionEnDisco = Me.CompletarRuta(nuevoNombre)
            If File.Exists(Me.DireccionEnDisco) Then
                Me.Guardada = True
            End If
            Return True
        End If
        ' rutaPlantillaOriginal holds the new name and rutaPlantillaRemplazo the current one, both
        ' in file-name form.
        Dim rutaPlantillaOriginal As String = GartaRia.M_Arrays.adaptStrANombreFichero(nuevoNombre)
        Dim rutaPlantillaRemplazo As String = GartaRia.M_Arrays.adaptStrANombreFichero(Me.Nombre)
        Dim bloqueado As Boolean = False
        Dim cont As Integer = 0
        Dim rutaPlantillaOriginalCompleta As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.m_DireccionEnDisco), rutaPlantillaRemplazo)
        Do
            Try
                If cont > 0 Then
                    Threading.Thread.Sleep(500)
                End If
                cont += 1
                ' Uses the same five-attempt retry as the save methods. If the move still fails,
                ' nothing else is changed and False is returned.
                File.Move(Me.m_DireccionEnDisco, IO.Path.Combine(IO.Path.GetDirectoryName(Me.m_DireccionEnDisco), rutaPlantillaOriginal & ".pla4"))
                bloqueado = False
            Catch ex As IO.IOException
                bloqueado = True
            End Try
        Loop While cont < 5 AndAlso bloqueado = True
        If bloqueado Then
            MsgBox("No se ha podido cambiar el nombre a la plantilla porque el archivo está bloqueado por otro proceso." & vbNewLine & "Archivo: " & Me.m_DireccionEnDisco, CInt(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), "Error al cambiar el nombre a la plantilla")
            Return False
        End If
        Dim rutaPlantillaDestinoCompleta As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.m_DireccionEnDisco), rutaPlantillaOriginal)
        ' Renaming Acme to Beta moves folder Acme to Beta and renames Acme1Coord.xml inside it to
        ' Beta1Coord.xml.
        If Directory.Exists(rutaPlantillaOriginalCompleta) Then
            My.Computer.FileSystem.MoveDirectory(rutaPlantillaOriginalCompleta, rutaPlantillaDestinoCompleta)
            Dim direc As New IO.DirectoryInfo(rutaPlantillaDestinoCompleta)
            For Each archivosZonas As IO.FileInfo In direc.GetFiles("*.*")
                My.Computer.FileSystem.RenameFile(archivosZonas.FullName, archivosZonas.Name.Replace(rutaPlantillaRemplazo, rutaPlantillaOriginal))
            Next
        End If
        ' m_DireccionEnDisco still points at the old file here, but only its folder is used to
        ' build the new paths.
        Nombre = nuevoNombre
        Me.DireccionEnDisco = IO.Path.Combine(IO.Path.GetDirectoryName(Me.m_DireccionEnDisco), rutaPlantillaOriginal & ".pla4")
        Me.CtrlEdImg.RutaPlantillaActual = IO.Path.Combine(IO.Path.Combine(IO.Path.GetDirectoryName(Me.m_DireccionEnDisco), rutaPlantillaOriginal), rutaPlantillaOriginal)
        Return True
    End Function
    Private Function SiExisteCompletaRuta(ByVal NombreArchivo As String) As String
        Dim direccion As String = CompletarRuta(NombreArchivo)
        If File.Exists(direccion) Then
            Return direccion
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Turns a name into an absolute path under Application.StartupPath unless it already has a
    ''' drive. A name starting with a slash is appended, because Path.Combine would discard the
    ''' first part when the second is rooted: \pla\a.pla4 becomes StartupPath &amp; \pla\a.pla4.
    ''' Other names, including ./ and ../ forms, go through Path.Combine. Empty input returns an
    ''' empty string.
    ''' </summary>
    Private Function CompletarRuta(ByVal NombreArchivo As String) As String
        If String.IsNullOrEmpty(NombreArchivo) Then
            Return ""
        End If
        Dim direccion As String
        If Not (NombreArchivo.Contains(":\") Or NombreArchivo.Contains(":/")) Then
            If Not (NombreArchivo.StartsWith("\") Or NombreArchivo.StartsWith("/")) Or (NombreArchivo.StartsWith(".\") Or NombreArchivo.StartsWith("./") Or NombreArchivo.StartsWith("..\") Or NombreArchivo.StartsWith("../")) Then
                direccion = IO.Path.Combine(Application.StartupPath, NombreArchivo)
            Else
                direccion = Application.StartupPath() & NombreArchivo
            End If
        Else
            direccion = NombreArchivo
        End If
        Return direccion
    End Function
    ''' <summary>
    ''' Returns the zone at that slot, or Nothing past the end. Only the upper bound is tested.
    ''' </summary>
    Friend Function ordenZona(ByVal iterador As Integer) As CZona
        If iterador < m_Zonas.Length Then
            Return m_Zonas(iterador)

        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Counts the zones on a page; zones with page 0 are counted toward page 1.
    ''' </summary>
    Friend Function ZonasEnPagina(ByVal pag As Integer) As Integer
        Dim i As Integer = 0
        If m_Zonas IsNot Nothing Then
            For Each zona As CZona In m_Zonas
                If zona.Pagina = pag OrElse (zona.Pagina = 0 AndAlso pag = 1) Then
                    i += 1
                End If
            Next
        End If
        Return i
    End Function
    ''' <summary>
    ''' Removes a zone or, for zones the template has to keep, turns it back into a manual or
    ''' calculated zone. Removing an automatic zone removes all automatic zones. A real removal also
    ''' drops the zone's calculated and percentage partners, its OCR marks and its data, and then
    ''' the calculated Total once no zone with an accounting check remains.
    ''' </summary>
    Friend Sub EliminarZona(ByVal zona As CZona, Optional ByVal EliminarMarcaOCR As Boolean = True)
        Dim calculado As Boolean
        Dim tipoZonaElimCon As CZona.ETipoZona
        Try
            ' A zone that is not in the array skips straight to the Finally block.
            Dim ord As Integer = System.Array.IndexOf(Me.Zonas, zona)
            Dim existeZona As Boolean = ord > -1
            If existeZona Then

                If zona.Tipo = CZona.ETipoZona.ZonaAutomatica Then
                    Me.EliminarZonasAutomaticas()
                    Exit Sub
                End If
                ' Removing the Conceptos OCR zone invalidates both concept caches and marks the
                ' template as not finished.
                If Me.Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos AndAlso Zonas(ord).Tipo = CZona.ETipoZona.ZonaOCR Then
                    Me.Terminada = False
                    Me.m_IdConceptos = -1
                    Me.m_zonaConceptos = Nothing
                End If
                Dim quitarCalc As Boolean = True
                ' Zones after the removed one on the same page move up one OCR order, so removing
                ' order 1 of orders 0, 1 and 2 leaves orders 0 and 1. The same loop notes whether
                ' any other zone has an accounting check.
                For index = 0 To m_Zonas.Length - 1
                    If Not (index = ord) Then
                        If CUInt(m_Zonas(index).Dato.Tipo.tipoComprobacion) > 0 Then
                            calculado = True
                        End If
                        If m_Zonas(index).Pagina = m_Zonas(ord).Pagina AndAlso m_Zonas(index).OrdOCR > m_Zonas(ord).OrdOCR Then
                            m_Zonas(index).m_ordOcr -= 1
                        End If
                    End If
                Next
                ' d is the data this zone refers to; it is used to tell whether the reference
                ' points to a calculated zone.
                Dim d As CDatoFactura = Me.ColDatos.Item(m_Zonas(ord).Dato.refDato)
                ' These zones are reset instead of removed: the fixed fields, zones whose data
                ' refers to non-calculated data, and Total while other zones still have accounting
                ' checks.
                If (Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero _
                                OrElse Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha _
                                OrElse Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.NumeroRegistroIVA _
                                OrElse Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion _
                                OrElse Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle) _
                                OrElse (m_Zonas(ord).Dato.Tipo.TipoDatoRef > -1 AndAlso m_Zonas(ord).Dato.refDato > -1 _
                                AndAlso Not (d IsNot Nothing AndAlso d.ZonaRef IsNot Nothing AndAlso d.ZonaRef.Tipo = CZona.ETipoZona.ZonaCalculada)) _
                                OrElse (m_Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total AndAlso calculado) Then

                    ' Fixed fields fall back to manual; referenced data and Total fall back to
                    ' calculated. A zone that already has that type is left unchanged.
                    If Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero _
                        OrElse Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha _
                        OrElse Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.NumeroRegistroIVA _
                        OrElse Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle _
                        OrElse Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                        tipoZonaElimCon = CZona.ETipoZona.ZonaManual
                    ElseIf m_Zonas(ord).Dato.refDato > -1 OrElse m_Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                        tipoZonaElimCon = CZona.ETipoZona.ZonaCalculada
                    End If
                    If m_Zonas(ord).Tipo = tipoZonaElimCon Then
                        Exit Sub
                    End If
                    ' With EliminarMarcaOCR set, the editor moves to the zone's page and erases
                    ' its mark; errors there are ignored.
                    If m_Zonas(ord).Tipo = CZona.ETipoZona.ZonaOCR AndAlso EliminarMarcaOCR Then
                        Try
                            Me.CtrlEdImg.IrA(m_Zonas(ord).Pagina, True)
                            Me.CtrlEdImg.BorrarMarcaOCR(m_Zonas(ord).OrdOCR)
                        Catch
                        End Try
                    End If
                    ' Order and page -1 match what AddZonasCalculadas gives calculated zones.
                    Zonas(ord).m_ordOcr = -1
                    Zonas(ord).m_Pagina = -1
                    Zonas(ord).CambiarTipo(tipoZonaElimCon)
                    Exit Sub
                End If

                ' The calculated partner is found through the ZonaRef of the referenced data and
                ' removed together with its data and control.
                If Me.m_Zonas(ord).Dato.Tipo.TipoDatoRef > -1 AndAlso m_Zonas(ord).Dato.refDato > -1 Then ' El dato de la zona es calculado, pudiendo tener otro calculo 
                    Dim ordenCalculo As Integer = System.Array.IndexOf(Me.m_Zonas, Me.ColDatos.Item(m_Zonas(ord).Dato.refDato).ZonaRef)
                    Me.m_Zonas(ordenCalculo).CntrlZona.Dispose()
                    Me.ColDatos.Remove(m_Zonas(ordenCalculo).Dato)
                    Me.m_Zonas(ordenCalculo) = Nothing
                End If
                ' A non-numeric Porcentaje refers to a percentage type, so the zone whose
                ' percentage data refers back to this data is removed as well.
                If Not Double.TryParse(Me.m_Zonas(ord).Dato.Tipo.Porcentaje, Nothing) Then
                    Dim contadorPorcentaje As Integer = 0
                    Dim encontrado As Boolean = False
                    For Each zonaPorc As CZona In Me.m_Zonas
                        If zonaPorc IsNot Nothing AndAlso zonaPorc.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje AndAlso zonaPorc.Dato.refDato = Me.m_Zonas(ord).Dato.IdDato Then
                            encontrado = True
                            Exit For
                        End If
                        contadorPorcentaje += 1
                    Next
                    If encontrado Then
                        Me.m_Zonas(contadorPorcentaje).CntrlZona.Dispose()
                        Me.ColDatos.Remove(Me.m_Zonas(contadorPorcentaje).Dato)
                        Me.m_Zonas(contadorPorcentaje) = Nothing
                    End If
                End If
                ' OCR zones also lose their marks in the editor.
                If Me.m_Zonas(ord).Tipo = CZona.ETipoZona.ZonaOCR Then
                    Me.CtrlEdImg.IrA(Me.m_Zonas(ord).Pagina, False)
                    ' For a Conceptos zone on a multi-page document, marks on every other page are
                    ' erased from the last mark down to that page's zone count, with a save after
                    ' each erase; then marks on the zone's own page are erased from the last mark
                    ' down to the zone's order. On a single page only the own-page erase runs, and
                    ' the template is left unsaved.
                    If Me.m_Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos AndAlso Not String.IsNullOrEmpty(CtrlEdImg.Imagen) Then
                        Dim boolGuardada As Boolean = False
                        If CtrlEdImg.TotalPaginas > 1 Then
                            For i = 1 To CtrlEdImg.TotalPaginas
                                Me.Guardada = True
                                If Not i = Me.m_Zonas(ord).Pagina Then
                                    Me.CtrlEdImg.IrA(i, False)

                                    Dim ultimaMarcaOCRPag As Integer = Me.CtrlEdImg.UltimaMarcaOCR
                                    Dim primeraMarcaZonaQuitarPag As Integer = Me.ZonasEnPagina(i)
                                    For k = ultimaMarcaOCRPag To primeraMarcaZonaQuitarPag Step -1
                                        Me.CtrlEdImg.BorrarMarcaOCR(k)
                                        Me.GuardarPlantilla()
                                        boolGuardada = True
                                    Next
                                End If
                            Next
                            Me.CtrlEdImg.IrA(Me.m_Zonas(ord).Pagina, False)
                            Dim ultimaMarcaOCR = Me.CtrlEdImg.UltimaMarcaOCR
                            Dim primeraMarcaZonaQuitar As Integer = Me.m_Zonas(ord).OrdOCR
                            For i As Integer = ultimaMarcaOCR To primeraMarcaZonaQuitar Step -1
                                Me.CtrlEdImg.BorrarMarcaOCR(i)
                            Next
                            GuardarPlantilla()
                        Else
                            Dim ultimaMarcaOCR = Me.CtrlEdImg.UltimaMarcaOCR
                            Dim primeraMarcaZonaQuitar As Integer = Me.m_Zonas(ord).OrdOCR
                            For i As Integer = ultimaMarcaOCR To primeraMarcaZonaQuitar Step -1
                                Me.CtrlEdImg.BorrarMarcaOCR(i)
                            Next
                            Me.Guardada = False
                        End If
                    Else
                        If Not Me.m_Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos AndAlso Not String.IsNullOrEmpty(CtrlEdImg.Imagen) Then
                            If EliminarMarcaOCR Then
                                Me.CtrlEdImg.BorrarMarcaOCR(Me.m_Zonas(ord).OrdOCR)
                            End If
                        End If

                    End If
                End If
                Try
                    If Me.m_Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                        Me.bComprobadaZonaConceptos = False
                    End If
                Catch ex As Exception
                    M_Global.Log(ex.ToString())
                End Try
                ' The data is removed from ColDatos, but the zone still sits in its slot, so
                ' quitarCalc can still read its type.
                Me.ColDatos.Remove(Me.m_Zonas(ord).Dato)
                quitarCalc = Not (Me.m_Zonas(ord).Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total)
                Me.m_Zonas(ord).CntrlZona.Dispose()
                Me.m_Zonas(ord) = Nothing
                ' Removing a non-Total zone rechecks the rest. When no remaining zone has an
                ' accounting check, the calculated zone at slot posTotal is removed. posTotal
                ' ends as the slot of the first Total zone, counting null slots: for Numero,
                ' Fecha, Nothing, Total it is 3.
                If quitarCalc Then
                    calculado = False
                    Dim posTotal As Integer = 0
                    For ind As Integer = 0 To m_Zonas.Length - 1
                        Dim zon As CZona = m_Zonas(ind)
                        If zon IsNot Nothing Then
                            If CUInt(zon.Dato.Tipo.tipoComprobacion) > 0 Then
                                calculado = True
                                Exit For
                            End If
                            If zon.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                                quitarCalc = False
                            End If
                        End If
                        If quitarCalc Then
                            posTotal += 1
                        End If
                    Next
                    ' With no Total at all, posTotal ends equal to the array length. The access
                    ' below then throws into the empty Catch and nothing more is removed.
                    If Not calculado Then
                        Try
                            If Me.m_Zonas(posTotal).Tipo = CZona.ETipoZona.ZonaCalculada Then
                                Me.m_Zonas(posTotal).CntrlZona.Dispose()
                                Me.ColDatos.Remove(Me.m_Zonas(posTotal).Dato)
                                Me.m_Zonas(posTotal) = Nothing
                            End If
                        Catch
                        End Try
                    End If
                End If
                ' m_Zonas is resized to the bound returned by GartaRia.M_Arrays.EliminarNulos once
                ' every removed slot is Nothing.
                ReDim Preserve Me.m_Zonas(GartaRia.M_Arrays.EliminarNulos(Me.m_Zonas))
            End If
        Finally
            ' Automatic zones are excluded, so ImportesAutomaticos, which adds automatic zones, is
            ' not rerun on their removal.
            If zona.Tipo <> CZona.ETipoZona.ZonaAutomatica Then
                ImportesAutomaticos()
                If bCargandoPlantilla = False Then
                    Me.Guardada = False
                End If
            End If
            If m_PanelPlantilla IsNot Nothing Then
                Me.m_PanelPlantilla.RellenarCampos()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Builds a fresh ZONAS document with the four options as attributes and one node per zone from
    ''' CZona.crearNodo. Automatic and calculated zones are left out; calculated ones are added
    ''' again through AddZonasCalculadas when AddZona rebuilds the saved zones on load.
    ''' </summary>
    Private Sub cargarConfiguracion()
        Me.ConfiguracionXML = New Xml.XmlDocument
        Dim padre As Xml.XmlNode = Me.ConfiguracionXML.CreateElement("ZONAS")
        padre.Attributes.Append(Me.ConfiguracionXML.CreateAttribute("numdecimales"))
        ' Values are assigned through implicit conversion to text, e.g. 2 or True.
        padre.Attributes("numdecimales").Value = Me.NumDecimales
        padre.Attributes.Append(Me.ConfiguracionXML.CreateAttribute("ocrxportapapeles"))
        padre.Attributes("ocrxportapapeles").Value = Me.OCRXPortapapeles
        padre.Attributes.Append(Me.ConfiguracionXML.CreateAttribute("ocrmatricial"))
        padre.Attributes("ocrmatricial").Value = Me.OCRMatricial
        padre.Attributes.Append(Me.ConfiguracionXML.CreateAttribute("sinocr"))
        padre.Attributes("sinocr").Value = Me.SinOCR
        If m_Zonas IsNot Nothing Then
            For Each zona As CZona In m_Zonas
                If (zona IsNot Nothing) AndAlso (zona.Tipo <> CZona.ETipoZona.ZonaAutomatica) AndAlso Not (zona.Tipo = CZona.ETipoZona.ZonaCalculada) Then
                    padre.AppendChild(zona.crearNodo(Me.ConfiguracionXML))
                End If
            Next
        End If
        Me.ConfiguracionXML.AppendChild(padre)
    End Sub
    ''' <summary>
    ''' Writes a marker line to the fixed temp file cntrlOBMEZA, replacing any earlier file of that
    ''' name, and returns its path.
    ''' </summary>
    Public Function ArchivoControl() As String
        Dim direccion As String = IO.Path.Combine(IO.Path.GetTempPath, "cntrlOBMEZA")
        Dim stw As New System.IO.StreamWriter(New System.IO.FileStream(direccion, IO.FileMode.Create))
        stw.WriteLine("DIGIFACTV41")
        stw.Close()
        Return direccion
    End Function
    ''' <summary>
    ''' Reads one text for the zone with OCR order 0 on page 1, with no number or date format.
    ''' </summary>
    Public Function ObtenerDatosOCR(ByVal txtOCR As String) As Boolean
        Return ObtenerDatosOCR(txtOCR:=txtOCR, Pag:=1, formatoFecha:=Nothing, formatoNumero:=Nothing, orden:=0)
    End Function
    ''' <summary>
    ''' Counts the OCR zones placed on a page. Slots are read without a null check.
    ''' </summary>
    Private Function NumeroZonasOCRPag(ByVal pagina As Integer) As Integer
        Dim numZonas As Integer = 0
        If m_Zonas IsNot Nothing Then
            For Each zona In m_Zonas
                If zona.Pagina = pagina AndAlso zona.Tipo = CZona.ETipoZona.ZonaOCR Then
                    numZonas += 1
                End If
            Next
        End If
        Return numZonas
    End Function
    ''' <summary>
    ''' Keeps digits and whitespace and then drops the spaces, so ' 6 asiento' gives 6.
    ''' Char.IsNumber also accepts other Unicode numeric characters.
    ''' </summary>
    Private Function ObtenerValorNumericoCampoLineaSuperior(texto As String) As String
        Dim Valor As String = String.Empty
        For Each letra As Char In texto
            If Char.IsNumber(letra) OrElse Char.IsWhiteSpace(letra) Then
                Valor &= letra
            End If
        Next
        Valor = Valor.Replace(" ", "")
        Return Valor
    End Function
    ''' <summary>
    ''' Works like ObtenerValorNumericoCampoLineaSuperior, but letters are first mapped to digits by
    ''' M_Utilidades and the result is cut to longitud characters; digits 123456 with longitud 2
    ''' give 12.
    ''' </summary>
    Private Function ObtenerValorNumericoCampoLineaSuperiorLongitudFija(texto As String, longitud As Integer) As String
        Dim textoFactorNum As String = M_Utilidades.remplazarLetrasXNumerosConservandoEspacios(texto)
        Dim Valor As String = String.Empty
        For Each letra As Char In textoFactorNum
            If Char.IsNumber(letra) OrElse Char.IsWhiteSpace(letra) Then
                Valor &= letra
            End If
        Next
        Valor = Valor.Replace(" ", "")
        If Valor.Length > longitud Then
            Return Valor.Substring(0, longitud)
        Else
            Return Valor
        End If
    End Function
    ''' <summary>
    ''' Maps letters to digits, keeps digits, whitespace and slashes, and returns at most the first
    ''' 10 characters. Spaces are kept, so they count toward those 10.
    ''' </summary>
    Private Function ObtenerValorFechaCampoLineaSuperior(texto As String) As String
        Dim textoFactorNum As String = M_Utilidades.remplazarLetrasXNumeros(texto)
        Dim Valor As String = String.Empty
        For Each letra As Char In textoFactorNum
            If Char.IsNumber(letra) OrElse Char.IsWhiteSpace(letra) OrElse letra = "/" Then
                Valor &= letra
            End If
        Next
        If Valor.Length >= 10 Then
            Return Valor.Substring(0, 10)
        Else
            Return Valor.Substring(0)
        End If
    End Function

    ''' <summary>
    ''' Lower-cases the line, drops tildes, and makes sure each listed title spelling is followed by
    ''' a colon, so the caller can split on colons. Replace acts on every occurrence of a title, and
    ''' a title already followed by a colon anywhere in the line is left as is.
    ''' </summary>
    Private Function AsegurarDosPuntosDespuesDeTitulos(linea As String) As String
        Dim listaTitulos As New List(Of String) From {"entrada", "diario", "folio", "asiento", "fecha", "entmda", "diano", "d¡ano", "d¡ario", _
                                                               "d¡ar¡o", "entnida", "entn1a", "entwda", "entiada", "enh2da", "diauio", "as¡ento", "diado", "diaño", _
                                                               "intmada", "d¡a,io", "entnda", "diajio", "diatio", "entrcja", "entitda", "díano", "as¡ent4r", "entradic", _
                                                               "fntrada", "entmdm", "as¡ent4", "d¡aiio", "fdlio", _
                                                               "asiénto", "entmde", "ent¡ada", "entru1a", "dmano", "entrnda", "dano", "fobo", "fccha", "entrtda", "feclu", "entrad4", "foho", "fecba"}

        Dim nlinea As String = linea.ToLower.Replace("~", String.Empty)
        For Each titulo As String In listaTitulos
            If nlinea.Contains(titulo) Then
                If nlinea.Contains(titulo & ":") = False Then
                    nlinea = nlinea.Replace(titulo, titulo & ":")
                End If
            End If
        Next
        Return nlinea

    End Function
    ''' <summary>
    ''' Splits the normalised line at the colons, so each part holds the value of the title before
    ''' it. With six or more parts, DIARIO reads part 2 as at most two digits, FOLIO part 3, ASIENTO
    ''' part 4 as at most eleven digits, FECHA part 5 as a date, and any other field part 1. Shorter
    ''' lines use part 1, or the whole line when there is no colon. With part 3 ' 6 asiento', FOLIO
    ''' gives 6.
    ''' </summary>
    Private Function ObtenerCampoNotaDespachoLineaSuperior(linea As String, datoZona As CDatoFactura) As String
        Dim nlinea As String = AsegurarDosPuntosDespuesDeTitulos(linea)
        Dim lineaSep As String() = nlinea.Split(":")
        If lineaSep.Length >= 6 Then
            Select Case datoZona.Tipo.enXML
                Case "DIARIO"
                    Return ObtenerValorNumericoCampoLineaSuperiorLongitudFija(lineaSep(2), 2)
                Case "FOLIO"
                    Return ObtenerValorNumericoCampoLineaSuperior(lineaSep(3))
                Case "ASIENTO"
                    Return ObtenerValorNumericoCampoLineaSuperiorLongitudFija(lineaSep(4), 11)
                Case "FECHA"
                    Return ObtenerValorFechaCampoLineaSuperior(lineaSep(5))
                Case Else
                    Return ObtenerValorNumericoCampoLineaSuperior(lineaSep(1))
            End Select
        ElseIf lineaSep.Length >= 2 Then
            If datoZona.Tipo.enXML = "FECHA" Then
                Return ObtenerValorFechaCampoLineaSuperior(lineaSep(1))
            Else
                Return ObtenerValorNumericoCampoLineaSuperior(lineaSep(1))
            End If
        Else
            If datoZona.Tipo.enXML = "FECHA" Then
                Return ObtenerValorFechaCampoLineaSuperior(lineaSep(0))
            Else
                Return ObtenerValorNumericoCampoLineaSuperior(lineaSep(0))
            End If
        End If
    End Function
    ''' <summary>
    ''' ma and mu become spaces; the listed accented vowels, ^ and ~ are dropped; letters are mapped
    ''' to digits, and brackets become 1. The result is split into tokens. Lines with fewer than two
    ''' tokens give Nothing, and fields other than N_FOLIO and N_BIEN return the original line.
    ''' </summary>
    Private Function ObtenerCampoNotaDespachoLineaInferior(linea As String, datoZona As CDatoFactura) As String
        Dim nlinea As String = linea.ToLower.Replace("ma", " ").Replace("mu", " ").Replace("  ", " ").Replace("â", "").Replace("ê", "").Replace("î", "").Replace("ô", "").Replace("û", "").Replace("ã", "").Replace("õ", "").Replace("^", "").Replace("~", "") 'Espacios a eliminar.
        nlinea = M_Utilidades.remplazarLetrasXNumerosConservandoEspacios(nlinea)

        nlinea = nlinea.Replace("[", "1").Replace("]", "1")
        Dim lineaSep As String() = nlinea.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
        Dim Valor As String = String.Empty
        Dim contador As Integer = 0
        If lineaSep.Length >= 2 Then
            Select Case datoZona.Tipo.enXML
                ' N_FOLIO is the first token that parses as Long; a token longer than nine digits
                ' gives 1.
                Case "N_FOLIO"
                    Dim numAux As Long
                    While contador < lineaSep.Length AndAlso Not Long.TryParse(lineaSep(contador), numAux)
                        contador += 1
                    End While
                    If contador >= lineaSep.Length Then Return Nothing
                    If lineaSep(contador).Length > 9 Then
                        Return "1" 'lo truncamos
                    Else
                        Return lineaSep(contador)
                    End If
                ' N_BIEN needs eleven digits. An 11-digit first number is returned as is. A first
                ' number under five digits is skipped, and the following numeric tokens are joined
                ' until eleven digits are reached, cutting any excess: tokens 123 45678 901234
                ' skip 123 and join the rest into 45678901234.
                Case "N_BIEN"
                    Dim numAux As Long
                    While contador < lineaSep.Length AndAlso Not Long.TryParse(lineaSep(contador), numAux)
                        contador += 1
                    End While
                    If contador >= lineaSep.Length Then Return Nothing
                    If lineaSep(contador).Length = 11 Then
                        Return lineaSep(contador)
                    Else
                        If lineaSep(contador).Length < 5 Then
                            contador += 1
                        End If
                        While contador < lineaSep.Length AndAlso Not Long.TryParse(lineaSep(contador), numAux)
                            contador += 1
                        End While
                        If contador >= lineaSep.Length Then Return Nothing
                        Dim indexInicial As Integer = contador
                        If lineaSep(contador).Length = 11 Then
                            Return lineaSep(contador)
                        ElseIf lineaSep(contador).Length > 11 Then
                            Return lineaSep(contador).Substring(0, 11)
                        Else
                            Dim val As String = lineaSep(indexInicial)
                            contador += 1
                            While val.Length < 11 AndAlso contador < lineaSep.Length
                                While contador < lineaSep.Length AndAlso Not Long.TryParse(lineaSep(contador), numAux)
                                    contador += 1
                                End While
                                If contador < lineaSep.Length Then val &= lineaSep(contador)
                                contador += 1
                            End While
                            If val.Length = 11 Then
                                Return val
                            Else
                                Return val.Substring(0, Math.Min(11, val.Length))
                            End If
                        End If
                    End If
                Case Else
                    Return linea
            End Select
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first zone whose data type has that XML name; zones without data are skipped.
    ''' </summary>
    Private Function obZonaPorNombreEnXML(ByVal nombreEnXML As String) As CZona
        For Each zon As CZona In Me.m_Zonas
            If zon.Dato IsNot Nothing AndAlso zon.Dato.Tipo.enXML = nombreEnXML Then
                Return zon
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Puts back slashes that OCR read as 1, when the word has the format's length but not its
    ''' number of slash-separated parts. The part lengths mark where slashes belong: format
    ''' !!/!!/!!!! and word 0311212024 become 03/12/2024, because positions 2 and 5 hold 1 and
    ''' position 10 lies past the end.
    ''' </summary>
    Private Sub comprobarBarra(ByVal formato As String, ByRef palabra As String)
        Dim aux As String() = formato.Split("/")
        If aux.Length > 1 Then
            Dim auxPalabra As String() = palabra.Split("/")
            If Not auxPalabra.Length = aux.Length And formato.Length = palabra.Length Then
                Dim contaAux As Integer = 0
                For Each sde As String In aux
                    Dim sum As Integer = sde.Length + contaAux
                    If sum < palabra.Length Then
                        If palabra(sum) = "1" Then
                            palabra = palabra.Remove(sum, 1).Insert(sum, "/")
                        End If
                    End If
                    contaAux += (sde.Length + 1)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks each word against the format, split into colon pieces when the format has no colon. !
    ''' and $ take a digit, ? takes a letter, and any other character must match itself. con starts
    ''' at -1, so a full match leaves it at formato.Length - 1; ??-!!! matches AB-123. Each piece
    ''' overwrites facturaEncontrada, so the last piece decides. A format with * matches only !*
    ''' with a numeric piece.
    ''' </summary>
    Private Sub comprobarFormatoNumero(ByRef facturaEncontrada As Boolean, ByVal PalabraSinEspacio As String(), ByVal formato As String, ByRef factura As String)
        For Each pa As String In PalabraSinEspacio
            Dim aux() As String
            If formato.Split(":").Length = 1 Then
                aux = pa.Split(":")
            Else
                ReDim Preserve aux(0)
                aux(0) = pa
            End If
            Dim cont As Integer = 0
            Dim con As Integer = -1
            For Each str As String In aux
                cont = 0
                con = -1
                comprobarBarra(formato, str)
                If formato.Contains("*") Then
                    facturaEncontrada = False
                    If formato = "!*" AndAlso IsNumeric(str) Then
                        facturaEncontrada = True
                        factura = str
                    End If
                    Return
                End If
                If str.Length = formato.Length Then
                    For Each car As Char In str
                        If Char.IsDigit(car) AndAlso (formato(cont) = "!" OrElse formato(cont) = "$") Then
                            con += 1
                        ElseIf Char.IsLetter(car) And formato(cont) = "?" Then
                            con += 1
                        ElseIf formato(cont) = car Then
                            con += 1
                        Else
                            con = -1
                            Exit For
                        End If
                        cont += 1
                    Next
                End If
                If con = formato.Length - 1 Then
                    facturaEncontrada = True
                    factura = str
                Else
                    facturaEncontrada = False
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Reports through facturaEncontrada and factura; the return value is always 0. A format
    ''' without spaces is tried first on the word with its spaces removed and then on each
    ''' space-separated part, and the outcome of the second check is the one kept.
    ''' </summary>
    Public Function comprobarNumeroconFormato(ByRef facturaEncontrada As Boolean, ByVal palabra As String, ByRef factura As String, ByVal formato As String) As Integer
        Dim PalabraSinEspacio As String()
        If formato.Split(" "c).Length = 1 Then
            Dim PalabraDividida() As String
            ReDim Preserve PalabraSinEspacio(0)
            PalabraSinEspacio(0) = palabra.Replace(" ", String.Empty)
            comprobarFormatoNumero(facturaEncontrada, PalabraSinEspacio, formato, factura)
            PalabraDividida = palabra.Split(" ")
            comprobarFormatoNumero(facturaEncontrada, PalabraDividida, formato, factura)
        Else
            ReDim Preserve PalabraSinEspacio(0)
            PalabraSinEspacio(0) = palabra
            comprobarFormatoNumero(facturaEncontrada, PalabraSinEspacio, formato, factura)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Interprets OCR text for the zone with OCR order orden on page Pag and writes what it finds
    ''' into that zone's data. Plain fields take lines directly, an unformatted number is kept in
    ''' NumeroFactLeidoOCR, and text with no zone at that order is collected as concepts.
    ''' DatosInterpretados then supplies candidate amounts, numbers and dates for money, number,
    ''' document-number and date zones.
    ''' </summary>
    Public Function ObtenerDatosOCR(ByVal txtOCR As String, ByVal Pag As Integer, ByVal formatoFecha As String, ByVal formatoNumero As String, ByVal orden As Integer) As Boolean
        ' The flag starts as False. Finding candidates sets it True and a rejected value sets it
        ' False again; its final value is the return value.
        M_Global.bRealizandoOCR = Nothing
        Dim valor As String = Nothing
        Dim DatoNumeFac As String = Nothing
        Dim DatoFech As String = Nothing
        Try
            Dim lineas As String() = txtOCR.Split(ControlChars.Cr)

            ' The text is split on CR, and the LF split is tried when there is no CR.
            If lineas.Length = 1 Then
                lineas = txtOCR.Split(ControlChars.Lf)
            End If
            Dim iterador As Integer = 0
            Dim concept As Boolean
            Dim ini As Integer
            Dim datosInter As New DigiFactIn.DatosAInterpretar.DatosInterpretados
            datosInter.Lineas = lineas
            datosInter.Pagina = Pag
            datosInter.formatoFecha = formatoFecha
            datosInter.formatoNumero = formatoNumero
            ' Proveedor and CuentaExplotacion must be set, because their NIF and postal code are
            ' passed to the interpreter.
            datosInter.CIFProveedor = Proveedor.NIF
            datosInter.CIFCuentaExplotacion = CuentaExplotacion.NIF
            datosInter.CodPostalCuentaExplotacion = CuentaExplotacion.codPostal
            datosInter.CodPostalProveedor = Proveedor.codPostal
            Dim NumZOCR As Integer = NumeroZonasOCRPag(Pag)
            ' obZona never returns Conceptos zones, so a Conceptos order, or an order with no
            ' zone, takes the concepts branch below.
            Dim zOcr As CZona = obZona(orden, Pag)
            For Each linea As String In lineas
                Dim cantCharsLinea As Integer = linea.Trim.Length
                Dim canSimbolos As Integer = 0
                For Each car As Char In linea.Trim()
                    If Char.IsControl(car) Then
                        canSimbolos += 1
                    End If
                Next
                ' Lines made only of control characters are skipped; empty lines still go through.
                If cantCharsLinea > 0 AndAlso canSimbolos >= cantCharsLinea Then
                    Continue For
                End If
                If zOcr IsNot Nothing Then
                    If zOcr.Dato IsNot Nothing Then
                        ' Plain fields (not Numero, no date format, neither money nor percentage)
                        ' take the trimmed line as their value. Each line overwrites the previous
                        ' one, so the last accepted line remains.
                        If zOcr.Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Numero AndAlso formatoFecha = "" AndAlso (zOcr.Dato.Tipo.tipoValor <> CTipoDato.ETipoValor.Moneda AndAlso zOcr.Dato.Tipo.tipoValor <> CTipoDato.ETipoValor.Porcentaje) Then
                            If zOcr.Dato.cambiarValor(linea.Trim(), CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                                CUserFact.MensajesError = String.Concat(CUserFact.MensajesError, zOcr.Dato.Tipo.TextoExtendido, vbTab, zOcr.Dato.UltimaExcepcion, ControlChars.NewLine)
                            End If
                            If zOcr.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha Then
                                Me.DatoFecha = zOcr.Dato
                            End If
                            ' Data type id 14 must not be negative: a negative value read is
                            ' replaced by its absolute value, so -12.5 becomes 12.5.
                            If zOcr.Dato.Tipo.idTipoDato = 14 AndAlso zOcr.Dato.Valor < 0 Then
                                Dim aux As Double = zOcr.Dato.Valor * (-1)
                                If zOcr.Dato.cambiarValor(aux.ToString, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                                    CUserFact.MensajesError = String.Concat(CUserFact.MensajesError, zOcr.Dato.Tipo.TextoExtendido, vbTab, zOcr.Dato.UltimaExcepcion, ControlChars.NewLine)
                                End If
                            End If
                        ElseIf formatoNumero = "" And formatoFecha = "" AndAlso (zOcr.Dato.Tipo.tipoValor <> CTipoDato.ETipoValor.Moneda AndAlso zOcr.Dato.Tipo.tipoValor <> CTipoDato.ETipoValor.Porcentaje) Then ' Si el formatoNumero es igual que espacio, buscamos por las demás propiedades que pueda tener el dato.
                            ' An unformatted Numero zone keeps the raw line for DarFormato instead
                            ' of having it assigned.
                            If zOcr.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero Then ' Añade numFact si no tiene formato y Dato es Numero completo
                                NumeroFactLeidoOCR = linea.Trim
                                Me.DatoNumero = zOcr.Dato
                            End If
                        End If
                        datosInter.InterpretarLinea(iterador, 1)
                    End If
                Else 'Conceptos
                    If zonaConceptos IsNot Nothing Then
                        ' Each call creates one new OrdenConceptos entry tagged with Pag; later
                        ' lines from the same call are appended with line breaks.
                        If concept = False Then
                            ini = 0
                            If OrdenConceptos IsNot Nothing Then
                                ini = OrdenConceptos.Length
                            End If

                            ReDim Preserve OrdenConceptos(ini)
                            OrdenConceptos(ini).pagina = Pag
                            concept = True
                        End If
                        If iterador = 0 Then
                            OrdenConceptos(ini).Conceptos &= linea.Trim
                        Else
                            OrdenConceptos(ini).Conceptos &= ControlChars.NewLine & linea.Trim
                        End If
                    End If
                End If
                iterador += 1
            Next
            Dim NumeroMayor As String = ""
            If Not IsNothing(datosInter) Then
                datosInter.OtrosNumeros.Sort()
                datosInter.Numeros.Sort()
                datosInter.OtrasFechas.Sort()
                ' After the ascending sort the last entry is the largest. When no formats are
                ' given, the largest number is taken if it is positive; otherwise the largest of
                ' OtrosNumeros is used.
                If datosInter.Numeros.Count > 0 AndAlso Double.Parse(datosInter.Numeros(datosInter.Numeros.Count - 1).ToString) > 0 AndAlso datosInter.formatoFecha = "" And datosInter.formatoNumero = "" Then
                    M_Global.bRealizandoOCR = True
                    valor = datosInter.Numeros(datosInter.Numeros.Count - 1).ToString
                    NumeroMayor = valor
                ElseIf datosInter.OtrosNumeros.Count > 0 And datosInter.formatoFecha = "" And datosInter.formatoNumero = "" Then
                    M_Global.bRealizandoOCR = True
                    valor = datosInter.OtrosNumeros(datosInter.OtrosNumeros.Count - 1).ToString
                    NumeroMayor = valor
                End If
                ' The invoice number prefers OtraFactura, then the first of OtrasFacturas. The
                ' date prefers OtraFecha, then the last of OtrasFechas, and either passes through
                ' M_Utilidades.comprobarFecha.
                If Not datosInter.OtraFactura = "" Then
                    M_Global.bRealizandoOCR = True
                    DatoNumeFac = datosInter.OtraFactura
                ElseIf datosInter.OtrasFacturas.Count >= 1 Then
                    M_Global.bRealizandoOCR = True
                    DatoNumeFac = datosInter.OtrasFacturas(0).ToString
                End If
                If datosInter.OtraFecha <> "" Then
                    M_Global.bRealizandoOCR = True
                    DatoFech = M_Utilidades.comprobarFecha(datosInter.OtraFecha)
                ElseIf datosInter.OtrasFechas.Count >= 1 Then
                    M_Global.bRealizandoOCR = True
                    Dim F1 As String = datosInter.OtrasFechas(datosInter.OtrasFechas.Count - 1).ToString
                    DatoFech = M_Utilidades.comprobarFecha(F1)
                ElseIf IsNothing(DatoFecha) Then
                    DatoFech = ""
                    If zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then
                        M_Global.bRealizandoOCR = False
                    End If
                End If

            End If
            ' Money and percentage zones take the largest number found.
            If Not String.IsNullOrEmpty(NumeroMayor) AndAlso (zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje) Then
                If zOcr.Dato.cambiarValor(NumeroMayor, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                    CUserFact.MensajesError = CUserFact.MensajesError & zOcr.Dato.Tipo.TextoExtendido & vbTab & zOcr.Dato.UltimaExcepcion & ControlChars.NewLine
                    M_Global.bRealizandoOCR = False
                End If
                If zOcr.Dato.Tipo.idTipoDato = 14 AndAlso zOcr.Dato.Valor < 0 Then
                    Dim aux As Double = zOcr.Dato.Valor * (-1)
                    If zOcr.Dato.cambiarValor(aux.ToString, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                        M_Global.bRealizandoOCR = False
                        CUserFact.MensajesError = CUserFact.MensajesError & zOcr.Dato.Tipo.TextoExtendido & vbTab & zOcr.Dato.UltimaExcepcion & ControlChars.NewLine
                    End If
                End If
            End If


            ' valor is kept only for the Total zone.
            If Not IsNothing(zOcr) AndAlso zOcr.Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Total Then
                valor = Nothing
            End If
            If zOcr IsNot Nothing AndAlso zOcr.Dato IsNot Nothing AndAlso (zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje) Then
                If Not IsNothing(valor) And zOcr.Dato.Tipo.Texto = "Total" Then
                    If zOcr.Dato.cambiarValor(valor, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                        CUserFact.MensajesError = CUserFact.MensajesError & zOcr.Dato.Tipo.TextoExtendido & vbTab & zOcr.Dato.UltimaExcepcion & ControlChars.NewLine
                        M_Global.bRealizandoOCR = False
                    End If
                End If
            ElseIf zOcr IsNot Nothing AndAlso zOcr.Dato IsNot Nothing AndAlso (zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Numero OrElse zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.NumeroEntero) Then
                ' Number and integer zones are set to 0.
                If zOcr.Dato.cambiarValor(0, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                    CUserFact.MensajesError = CUserFact.MensajesError & zOcr.Dato.Tipo.TextoExtendido & vbTab & zOcr.Dato.UltimaExcepcion & ControlChars.NewLine
                    M_Global.bRealizandoOCR = False
                End If
            ElseIf zOcr IsNot Nothing AndAlso zOcr.Dato IsNot Nothing AndAlso zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Cadena Then
                ' The Nº Doc. zone takes the interpreted invoice number, or keeps its current
                ' value when none was found, and becomes DatoNumero for DarFormato.
                If zOcr.Dato.Tipo.Texto = "Nº Doc." Then
                    If IsNothing(DatoNumeFac) AndAlso Not IsNothing(zOcr.Dato.Valor) Then
                        DatoNumeFac = zOcr.Dato.Valor.ToString
                    End If
                    NumeroFactLeidoOCR = DatoNumeFac
                    If zOcr.Dato.cambiarValor(DatoNumeFac, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                        CUserFact.MensajesError = CUserFact.MensajesError & zOcr.Dato.Tipo.TextoExtendido & vbTab & zOcr.Dato.UltimaExcepcion & ControlChars.NewLine
                        M_Global.bRealizandoOCR = False
                    End If
                    DatoNumero = zOcr.Dato
                End If
            ElseIf zOcr IsNot Nothing AndAlso zOcr.Dato IsNot Nothing AndAlso zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then
                If Not IsNothing(DatoFech) AndAlso Not String.IsNullOrEmpty(DatoFech) Then
                    If zOcr.Dato.cambiarValor(DatoFech, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                        CUserFact.MensajesError = CUserFact.MensajesError & zOcr.Dato.Tipo.TextoExtendido & vbTab & zOcr.Dato.UltimaExcepcion & ControlChars.NewLine
                        M_Global.bRealizandoOCR = False
                    Else
                        If zOcr.Dato.Tipo.Texto = "Fecha" Then
                            DatoFecha = zOcr.Dato
                        End If
                    End If
                End If
            End If
            ' DarFormato runs without clearing the pending state once an invoice number was found,
            ' or when number and date data are both known and this zone is a date or number zone.
            If datosInter.OtraFactura <> "" OrElse datosInter.OtrasFacturas.Count > 0 Then
                DarFormato(False)
            ElseIf Not DatoNumero Is Nothing AndAlso Not DatoFecha Is Nothing AndAlso (zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha OrElse zOcr.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Numero) Then
                DarFormato(False)
            End If

            ' Reports progress for this page to the editor.
            CtrlEdImg.SimularOCRImg_OcrProgress(Pag, True)
        Catch ex As Exception
            M_Global.Log(ex.ToString)
            M_Global.bRealizandoOCR = False
            Return False
        End Try
        Return M_Global.bRealizandoOCR
    End Function
    ''' <summary>
    ''' Retries a zone with several OCR filter sets and keeps the most repeated value among the most
    ''' confident reads. Each non-empty result goes through ObtenerDatosOCR, and the value left in
    ''' zona.Dato is recorded. OtrosRes is reused unless it is a single result without text. Returns
    ''' True, with newFiltro set to the filter set of the chosen read, when any read succeeded.
    ''' </summary>
    Private Function ObtenerMejorResultado(plantillaProveedor As CPlantillaOCR, ByRef zona As CZona, Imagen As Bitmap, resultadoPagTotal As Integer, FormatoNumero As String, FormatoFecha As String, orden As Integer, Optional OtrosRes As List(Of ResultadoOcr) = Nothing, Optional ByRef newFiltro As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar = Nothing) As Boolean
        Try
            Dim resultado As List(Of ResultadoOcr) = Nothing
            If Not IsNothing(OtrosRes) AndAlso OtrosRes.Count > 0 Then
                If OtrosRes.Count = 1 AndAlso OtrosRes(0).Texto = Nothing Then
                    resultado = FactoriaOcr.ProcesarOcrMultiple(Imagen)
                Else
                    resultado = OtrosRes
                End If
            Else
                resultado = FactoriaOcr.ProcesarOcrMultiple(Imagen)
            End If
            Dim ValoresCoincidentes As New List(Of String)
            Dim contadorCoincidencia As New List(Of Integer)
            Dim OrdenOCRMultiple As New List(Of Integer)
            Dim ConfianzaList As New List(Of Double)

            Dim res = (From f As ResultadoOcr In resultado Where Not String.IsNullOrEmpty(f.Texto))
            Dim indiceResultado As Integer = 0
            Dim valorLeido As String = ""
            For Each r As ResultadoOcr In res
                QuararelLog.LogServidor(r.Texto)

                If plantillaProveedor.ObtenerDatosOCR(r.Texto, resultadoPagTotal, FormatoFecha, FormatoNumero, orden) Then
                    valorLeido = zona.Dato.Valor.ToString
                    Dim contResul As Integer = 0
                    Dim euros As Boolean = False
                    ' A money read whose integer part is 0, such as 0,50, adds a vote to each
                    ' earlier different value ending in the same decimals, such as 12,50, and is
                    ' not recorded itself.
                    If zona.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda Then
                        Dim partes() As String = valorLeido.Split(",")
                        If partes(0) = "0" AndAlso partes.Length = 2 Then
                            For Each valCalc As String In ValoresCoincidentes
                                If Not valorLeido = valCalc AndAlso valCalc.EndsWith(partes(1)) Then
                                    If contResul < contadorCoincidencia.Count Then
                                        contadorCoincidencia(contResul) += 1
                                    Else
                                        contadorCoincidencia.Add(1)
                                    End If
                                    If contResul < ConfianzaList.Count Then
                                        If ConfianzaList(contResul) < res(indiceResultado).Confianza Then
                                            ConfianzaList(contResul) = res(indiceResultado).Confianza
                                        End If
                                    Else
                                        ConfianzaList.Add(res(indiceResultado).Confianza)
                                    End If
                                    OrdenOCRMultiple.Add(indiceResultado)
                                    euros = True
                                End If
                                contResul += 1
                            Next
                            If euros Then
                                indiceResultado += 1
                                Continue For
                            End If
                        End If
                    End If
                    ' Votes are kept by position in ValoresCoincidentes: a new value votes for
                    ' itself and for every earlier equal entry, and ConfianzaList keeps the
                    ' highest confidence for each position. Reads of 12,50, 12,50 and 1,50 leave
                    ' counts of 2, 1 and 1.
                    ValoresCoincidentes.Add(zona.Dato.Valor.ToString)
                    For Each valCalc As String In ValoresCoincidentes
                        If valCalc = ValoresCoincidentes(ValoresCoincidentes.Count - 1) Then
                            If contResul < contadorCoincidencia.Count Then
                                contadorCoincidencia(contResul) += 1
                            Else
                                contadorCoincidencia.Add(1)
                            End If
                            If contResul < ConfianzaList.Count Then
                                If ConfianzaList(contResul) < res(indiceResultado).Confianza Then
                                    ConfianzaList(contResul) = res(indiceResultado).Confianza
                                End If
                            Else
                                ConfianzaList.Add(res(indiceResultado).Confianza)
                            End If
                            OrdenOCRMultiple.Add(indiceResultado)
                        End If
                        contResul += 1
                    Next
                End If
                indiceResultado += 1
            Next
            ' Only positions whose confidence equals the overall maximum can win. Among them the
            ' highest count wins, and on a tie the earliest position wins.
            If ConfianzaList.Count > 0 Then
                Dim indice As Integer = 0
                Dim maxVeces As Integer = 0
                Dim contConfia As Integer = 0
                Dim ConfMax As Double = ConfianzaList.Max()
                For Each h As Integer In contadorCoincidencia
                    If maxVeces < h And ConfMax = ConfianzaList(contConfia) Then
                        indice = contConfia
                        maxVeces = h
                    End If
                    contConfia += 1
                Next
                zona.Dato.cambiarValor(ValoresCoincidentes(indice), CDatoFactura.ETipoIntroduccion.OCR)
                valorLeido = ValoresCoincidentes(indice)
                newFiltro = res(OrdenOCRMultiple(indice)).ConjuntoDeFiltrosUsado
                Return True
            End If
            Return Nothing
        Catch ex As Exception
            M_Global.Log(ex)
            Return Nothing
        End Try
    End Function
    ''' <param name="LiberarDatos">Cuando es false, no se quedan los datos vacios, persiste la informacion</param>
    ''' <remarks></remarks>
    Friend Sub DarFormato(Optional ByVal LiberarDatos As Boolean = True)
        ' Rewrites NumeroFactLeidoOCR into DatoNumero following DatoNumero.Formato. DatoNumero
        ' must be set whenever NumeroFactLeidoOCR is not empty.
        If Not String.IsNullOrEmpty(NumeroFactLeidoOCR) Then ' Miramos si existe NumeroFactLeidoOCR y le damos el formato
            Dim caracteres As Char()
            Dim formato As String
            Dim c As Integer
            Dim num, igual As Boolean
            If Not String.IsNullOrEmpty(DatoNumero.Formato) Then
                ' Format !* takes the whole text as a number through M_Utilidades.EsNumero.
                If DatoNumero.Formato = "!*" Then
                    DatoNumero.cambiarValor(M_Utilidades.EsNumero(NumeroFactLeidoOCR), CDatoFactura.ETipoIntroduccion.OCR)
                Else
                    ' Spaces are kept only when the format contains them.
                    If DatoNumero.Formato.Contains(" ") = False Then
                        NumeroFactLeidoOCR = NumeroFactLeidoOCR.Replace(" ", "")
                    End If
                    formato = DatoNumero.Formato
                    c = 0
                    Dim iter As Integer = 0
                    ' Year used for $ positions: the year of DatoFecha when it holds a date,
                    ' otherwise the current year.
                    Dim fecha As String = Now.Year
                    Dim letras As String = "abcdefghijklmnñopqrstuvwxyz-/\0123456789_|. "
                    If Not DatoFecha Is Nothing Then
                        If TypeOf DatoFecha.Valor Is DateTime Then
                            fecha = CType(DatoFecha.Valor, DateTime).Year
                        Else
                            Dim fe1 As DateTime
                            If DateTime.TryParse(DatoFecha.Valor.ToString, fe1) Then
                                fecha = fe1.Year
                            End If

                        End If
                    End If
                    ' Comprueba todos los caracteres que faltan  x insertar segun el formato.
                    For Each car As Char In NumeroFactLeidoOCR
                        ' Characters outside letras are skipped without using up a format
                        ' position.
                        If letras.Contains(Char.ToLower(car)) Then
                            ' After a * position (num), the remaining characters are copied,
                            ' converted to digits while igual is set, which happens after a !
                            ' position.
                            If num Then
                                If igual Then
                                    Dim aux As String = M_Utilidades.EsNumero(car, True, True)
                                    If String.IsNullOrEmpty(aux) Then
                                        Continue For
                                    End If
                                    ReDim Preserve caracteres(c)
                                    caracteres(c) = aux
                                Else
                                    ReDim Preserve caracteres(c)
                                    caracteres(c) = car
                                End If
                            Else
                                ' Each kept character fills format position c, and reading stops
                                ' once the format is used up.
                                If c < formato.Length Then
                                    Select Case formato(c)
                                        ' ! keeps the character as a digit through EsNumero;
                                        ' characters it cannot convert are dropped.
                                        Case "!" ' Un número.
                                            igual = True
                                            Dim aux As String = M_Utilidades.EsNumero(car, True, True)
                                            If String.IsNullOrEmpty(aux) Then
                                                Continue For
                                            End If
                                            ReDim Preserve caracteres(c)
                                            caracteres(c) = aux
                                        ' ? keeps a letter, turns a digit into a letter through
                                        ' remplazarNumeroXLetras when possible, and writes a space
                                        ' otherwise.
                                        Case "?" ' Una letra 
                                            Dim letras2 As String = "abcdefghijklmnñopqrstuvwxyz"
                                            igual = False
                                            If letras2.Contains(Char.ToLower(car)) Then
                                                ReDim Preserve caracteres(c)
                                                caracteres(c) = car
                                            Else
                                                If Char.IsDigit(car) Then
                                                    Dim letra As String = M_Utilidades.remplazarNumeroXLetras(car)
                                                    If letras2.Contains(Char.ToLower(letra)) Then
                                                        ReDim Preserve caracteres(c)
                                                        caracteres(c) = letra
                                                        c += 1
                                                        Continue For
                                                    End If
                                                End If
                                                ReDim Preserve caracteres(c)
                                                caracteres(c) = " "c
                                            End If
                                        ' $ counts up in iter and writes year digits back over the
                                        ' positions filled so far: the 2nd $ writes the last two
                                        ' year digits, and the 4th writes all four. For format
                                        ' $$$$-!!! with year 2024, positions 0 and 1 get 24 at the
                                        ' second $, and positions 0 to 3 get 2024 at the fourth.
                                        Case "$"
                                            igual = False
                                            ReDim Preserve caracteres(c)
                                            iter += 1
                                            If iter = 4 Then
                                                caracteres(c - 3) = fecha(0)
                                                caracteres(c - 2) = fecha(1)
                                                caracteres(c - 1) = fecha(2)

                                                caracteres(c) = fecha(3)
                                            ElseIf iter = 2 Then
                                                caracteres(c - 1) = fecha(2)
                                                caracteres(c) = fecha(3)
                                            End If
                                        ' * keeps a digit and switches to copying the rest of the
                                        ' text.
                                        Case "*"
                                            Dim aux As String = M_Utilidades.EsNumero(car, True, True)
                                            If String.IsNullOrEmpty(aux) Then
                                                Continue For
                                            End If
                                            ReDim Preserve caracteres(c)
                                            num = True
                                            caracteres(c) = aux
                                        ' Any other format character replaces the OCR character,
                                        ' so literal separators always match the format.
                                        Case Else
                                            igual = False
                                            ReDim Preserve caracteres(c)
                                            caracteres(c) = formato(c)
                                    End Select
                                Else
                                    Exit For
                                End If
                            End If
                            c += 1
                        End If
                    Next
                    Try
                        ' The result is cut to the format's length, e.g. 10 characters for a
                        ' 10-character format.
                        If caracteres.Length > formato.Length Then
                            Dim C2 As Char() = New Char(formato.Length - 1) {}
                            For cont As Integer = 0 To formato.Length - 1
                                C2(cont) = caracteres(cont)
                            Next
                            caracteres = New Char(formato.Length) {}
                            caracteres = C2
                        End If
                        DatoNumero.cambiarValor(caracteres, CDatoFactura.ETipoIntroduccion.OCR)
                    Catch
                    End Try
                    DatoNumero.cambiarValor(caracteres, CDatoFactura.ETipoIntroduccion.OCR)
                End If
            Else
                ' With no format the raw text is used. Under VersionNotasDeDespacho, a NumBastidor
                ' is taken from M_Global.ExtraerNumBastidor and BuscarMejorBastidor, or corrected
                ' by CorregiNumBastidor.
                If Not EstadoLicencia.VersionNotasDeDespacho Then
                    DatoNumero.cambiarValor(NumeroFactLeidoOCR, CDatoFactura.ETipoIntroduccion.OCR)
                Else
                    If M_Global.ExtraerNumBastidor(NumeroFactLeidoOCR) Then
                        NumeroFactLeidoOCR = M_Global.BuscarMejorBastidor()
                    Else
                        NumeroFactLeidoOCR = M_Global.CorregiNumBastidor(NumeroFactLeidoOCR, True)
                    End If
                    DatoNumero.cambiarValor(NumeroFactLeidoOCR, CDatoFactura.ETipoIntroduccion.OCR)
                End If
            End If
            If LiberarDatos Then
                DatoNumero = Nothing
                NumeroFactLeidoOCR = ""
                DatoFecha = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends concept lines from the text file at txtOCR to a new OrdenConceptos entry for Pag.
    ''' Collected lines are those whose OCR order has no zone, or whose zone's IdDato equals the
    ''' Conceptos type. The file is decoded with the system default encoding and split on CR. Always
    ''' returns False; bRealizandoOCR is True only while it runs.
    ''' </summary>
    Public Function ObtenerConceptos(ByVal txtOCR As String, ByVal Pag As Integer) As Boolean
        M_Global.bRealizandoOCR = True
        Try
            If System.IO.File.Exists(txtOCR) Then
                Dim fs As IO.Stream = New IO.FileStream(txtOCR, IO.FileMode.Open)
                Dim byte1(fs.Length - 1) As Byte
                Dim S As String
                Dim lineas() As String
                Try
                    fs.Read(byte1, 0, byte1.Length)
                    If byte1.Length > 0 Then
                        S = System.Text.Encoding.Default.GetString(byte1)
                    End If
                Catch ex As Exception
                    M_Global.Log(ex.ToString)
                Finally
                    fs.Close()
                End Try
                If S IsNot Nothing Then
                    lineas = S.Split(ControlChars.Cr)
                    Dim iterador As Integer = 0
                    Dim concept As Boolean
                    Dim ini As Integer
                    For Each linea As String In lineas
                        Dim zOcr As CZona = obZona(iterador, Pag)
                        If zOcr Is Nothing OrElse zOcr.Dato.IdDato = CDatoFactura.ETipoDato.Conceptos Then
                            If zonaConceptos IsNot Nothing Then
                                If concept = False Then
                                    ini = 0
                                    If OrdenConceptos IsNot Nothing Then
                                        ini = OrdenConceptos.Length
                                    End If
                                    ReDim Preserve OrdenConceptos(ini)
                                    OrdenConceptos(ini).pagina = Pag
                                    concept = True
                                End If
                                OrdenConceptos(ini).Conceptos &= ControlChars.NewLine & linea.Trim
                            End If
                        End If
                        iterador += 1
                    Next
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex.ToString)
        Finally
            M_Global.bRealizandoOCR = False
        End Try
        Return Nothing
    End Function
    ''' <returns></returns>
    Public Function CambiarConceptos() As Boolean
        ' Joins the OrdenConceptos entries in ascending page order, skipping blank ones and ending
        ' each with a line break. It then clears OrdenConceptos and writes the text into the first
        ' Conceptos zone, writing an empty text when nothing is pending. Returns True, or False on
        ' an exception.
        Try
            Dim conceptos As String = ""
            If OrdenConceptos IsNot Nothing Then
                Dim paginas As List(Of SOrdConcepto)
                If OrdenConceptos.Length > 0 Then
                    paginas = New List(Of SOrdConcepto)
                    For Each con As SOrdConcepto In OrdenConceptos
                        paginas.Add(con)
                    Next
                    Dim ind As Integer
                    While paginas.Count > 0
                        ' 500 is the starting minimum. Each pass takes the lowest page left, so
                        ' entries for pages 3, 1 and 2 are joined as 1, 2, 3.
                        Dim pag As Integer = 500
                        For Each page As SOrdConcepto In paginas
                            If page.pagina < pag Then
                                pag = page.pagina
                                ind = paginas.IndexOf(page)
                            End If
                        Next
                        If Not String.IsNullOrEmpty(paginas(ind).Conceptos.Trim) Then
                            conceptos &= paginas(ind).Conceptos & ControlChars.NewLine
                            If conceptos.Length < paginas(ind).Conceptos.Length Then
                                conceptos = paginas(ind).Conceptos & ControlChars.NewLine
                            End If
                        End If
                        paginas.Remove(paginas(ind))
                    End While
                    OrdenConceptos = Nothing
                End If
            End If
            If Me.idConceptos > -1 Then
                m_Zonas(Me.idConceptos).Dato.cambiarValor(conceptos, CDatoFactura.ETipoIntroduccion.OCR)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Overload for callers that have no VAT type.
    ''' </summary>
    Friend Function AddZona(ByVal tipo As CZona.ETipoZona, ByVal tipoDato As CTipoDato, ByVal ordenOCR As Integer, ByVal pagina As Integer) As CZona
        Return AddZona(tipo, tipoDato, Nothing, ordenOCR, pagina)
    End Function

    ''' <summary>
    ''' Builds a zone from a .pla4 node: ZONA nodes become OCR zones with OCR order orden, and
    ''' ZONA_MANUAL nodes become manual zones. titulo gives the data type. A value outside the known
    ''' types that equals Otros names a custom type in the otros attribute; it is created as numeric
    ''' for Ejercicio, or as text, and saved when missing. Nodes with idzona override order, page
    ''' and zone type, and their DATO child creates or updates the data.
    ''' </summary>
    Friend Function AddZona(ByVal nod As Xml.XmlNode, ByVal orden As Integer) As CZona
        Dim dato As CDatoFactura
        Dim tipo As CZona.ETipoZona
        Dim page As Integer
        Dim ordenCalc As Integer
        Dim tipoIntro As CDatoFactura.ETipoIntroduccion
        If nod.Attributes.Count > 0 Then
            If nod.Attributes("titulo") IsNot Nothing Then
                Dim titulo As CDatoFactura.ETipoDato
                Select Case nod.LocalName
                    Case "ZONA"
                        tipo = CZona.ETipoZona.ZonaOCR
                        tipoIntro = CDatoFactura.ETipoIntroduccion.OCR
                        ordenCalc = orden
                    Case "ZONA_MANUAL"
                        tipo = CZona.ETipoZona.ZonaManual
                        tipoIntro = CDatoFactura.ETipoIntroduccion.Manual
                End Select
                titulo = Integer.Parse(nod.Attributes("titulo").Value)
                If Not M_Utilidades.EsEnTipoDato(titulo) Then
                    If Integer.Parse(nod.Attributes("titulo").Value) = CDatoFactura.ETipoDato.Otros Then
                        Dim nombreDato As String = nod.Attributes("otros").Value
                        If CUserFact.m_TiposDatos Is Nothing Then
                            CUserFact.m_TiposDatos = New ColTiposDatos
                        End If
                        Dim tipoDato As CTipoDato
                        If Not CUserFact.m_TiposDatos.Contains(nombreDato) Then
                            ' 1º Crear_Tipo_Dato
                            Select Case nombreDato
                                Case "Ejercicio"
                                    tipoDato = New CTipoDato(nombreDato, nombreDato, CTipoDato.ETipoValor.Numero, CTipoDato.ETipoComprobacion.NoInterfiere)
                                Case Else
                                    tipoDato = New CTipoDato(nombreDato, nombreDato, CTipoDato.ETipoValor.Cadena, CTipoDato.ETipoComprobacion.NoInterfiere)
                            End Select
                            CUserFact.m_TiposDatos.Add(tipoDato)
                            ' 2º Añadir_datos_Nuevos_A_la_coleccion
                            Dim colDatAux As New ColTiposDatos
                            For Each dat As CTipoDato In colDatAux
                                If dat.DatoCreado Then
                                    If CUserFact.m_TiposDatos.Item(dat.enXML) Is Nothing Then
                                        CUserFact.m_TiposDatos.Add(dat)
                                    End If
                                End If
                            Next
                            ' 3º Guardar_Coleccion
                            CUserFact.m_TiposDatos.GuardarTiposDatos()
                        Else
                            tipoDato = CUserFact.m_TiposDatos.Item(nombreDato)
                        End If
                        dato = Me.ColDatos.Item(tipoDato)
                        If dato Is Nothing Then
                            dato = Me.ColDatos.Add(tipoDato, tipoIntro, Nothing)
                        End If
                    End If
                Else
                    If CUserFact.m_TiposDatos Is Nothing Then
                        CUserFact.m_TiposDatos = New ColTiposDatos
                    End If
                    dato = Me.ColDatos.Item(titulo)
                    If dato Is Nothing Then
                        dato = ColDatos.Add(titulo, tipoIntro)
                    End If
                End If

                If nod.Attributes("pagina") IsNot Nothing Then
                    page = Integer.Parse(nod.Attributes("pagina").Value)
                End If
            End If
            If nod.Attributes("idzona") IsNot Nothing Then
                For Each atrib As Xml.XmlAttribute In nod.Attributes
                    Select Case atrib.Name
                        Case "ordocr"
                            ordenCalc = Integer.Parse(atrib.Value)
                        Case "pagina"
                            page = Integer.Parse(atrib.Value)
                        Case "tipo"
                            tipo = CInt(atrib.Value)
                    End Select
                Next
                ' A DATO child that fails to load is ignored, and any data already found from
                ' titulo is kept.
                Try
                    If nod.SelectSingleNode("DATO") IsNot Nothing Then
                        Try
                            Dim datoZona As New CDatoFactura(Nothing, nod.SelectSingleNode("DATO"))
                            If m_ColDatos Is Nothing Then
                                m_ColDatos = New ColDatosFactura(True)
                            End If
                            dato = Me.ColDatos.Item(datoZona.Tipo, datoZona.TipoIva)
                            If dato Is Nothing Then
                                dato = Me.ColDatos.Add(nod.SelectSingleNode("DATO"))
                            Else
                                dato.Modificar(nod.SelectSingleNode("DATO"))
                            End If
                        Catch
                        End Try
                    End If
                Catch
                End Try
            End If
        End If
        Return AddZona(tipo, dato.Tipo, dato.TipoIva, ordenCalc, page)
    End Function
    ''' <summary>
    ''' Adds or updates the zone for a data type and VAT type and returns it, or Nothing on an
    ''' exception. An OCR or manual zone for an accounting type or Total first removes all automatic
    ''' zones. An existing zone with the same data type, and the same VAT type when one is given, is
    ''' reused with its type, order and page replaced; otherwise a new zone is appended.
    ''' </summary>
    Friend Function AddZona(ByVal tipo As CZona.ETipoZona, ByVal tipoDato As CTipoDato, ByVal tipoIVA As CTipoIva, ByVal ordenOCR As Integer, ByVal pagina As Integer) As CZona
        Dim nuevaZona As Boolean = True
        Dim ultima As Integer = 0
        Dim zonaCo As CZona
        Try
            If tipo = CZona.ETipoZona.ZonaOCR OrElse tipo = CZona.ETipoZona.ZonaManual Then
                If tipoDato IsNot Nothing Then
                    Dim comp As Boolean = CUInt(tipoDato.tipoComprobacion) > 0
                    If comp OrElse tipoDato.idTipoDato = CDatoFactura.ETipoDato.Total Then
                        EliminarZonasAutomaticas()
                    End If
                End If
            End If
            If m_Zonas IsNot Nothing Then
                ultima = m_Zonas.Length
                Dim Iguales As Boolean
                For Each zon As CZona In m_Zonas
                    If zon.Dato.Tipo.idTipoDato = tipoDato.idTipoDato Then
                        If tipoIVA Is Nothing Then
                            Iguales = True
                        ElseIf zon.Dato.TipoIva.Tipo = tipoIVA.Tipo Then
                            Iguales = True
                        End If
                        If Iguales Then
                            zon.CambiarTipo(tipo)
                            zon.m_ordOcr = ordenOCR
                            zon.m_Pagina = pagina
                            nuevaZona = False
                            zonaCo = zon
                            If tipoDato.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                                Me.Terminada = True
                            End If
                            Exit For
                        End If
                    End If
                Next
            End If

            If nuevaZona Then
                Dim tipoIntro As CDatoFactura.ETipoIntroduccion
                Select Case tipo
                    Case CZona.ETipoZona.ZonaCalculada
                        tipoIntro = CDatoFactura.ETipoIntroduccion.Calculo
                    Case CZona.ETipoZona.ZonaManual
                        tipoIntro = CDatoFactura.ETipoIntroduccion.Manual
                    Case CZona.ETipoZona.ZonaOCR
                        tipoIntro = CDatoFactura.ETipoIntroduccion.OCR
                End Select
                Dim Dat As CDatoFactura = ColDatos.Item(tipoDato, tipoIVA)
                If Dat Is Nothing Then
                    Dat = ColDatos.Add(tipoDato, tipoIntro, tipoIVA)
                End If
                ' ReDim to the old length appends one slot; ultima is 0 when no zones exist yet.
                ReDim Preserve m_Zonas(ultima)
                m_Zonas(ultima) = New CZona(Me, ultima, ordenOCR, tipo, pagina, Dat)
                zonaCo = m_Zonas(ultima)
                If Dat.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos AndAlso tipo = CZona.ETipoZona.ZonaOCR Then
                    Me.Terminada = True
                End If
                Me.AddZonasCalculadas(Dat, tipoIVA)
            End If
            If m_PanelPlantilla IsNot Nothing Then
                Me.PanelPlantilla.RellenarCampos()
            End If
            If Not zonaCo Is Nothing Then
                If zonaCo.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                    Me.bComprobadaZonaConceptos = False
                End If
            End If
            Return zonaCo
        Catch ex As Exception
            M_Global.Log(ex)
            Return Nothing
        Finally
            ' Outside loading, adding a user zone marks the template unsaved; automatic and
            ' calculated zones do not.
            If bCargandoPlantilla = False Then
                If Not zonaCo Is Nothing Then
                    If zonaCo.Tipo <> CZona.ETipoZona.ZonaAutomatica AndAlso Not zonaCo.Tipo = CZona.ETipoZona.ZonaCalculada Then
                        Me.Guardada = False
                    End If
                End If
            End If
        End Try
    End Function
    ''' <summary>
    ''' Links data to the data its type depends on and creates calculated zones when needed.
    ''' TipoDatoRef above 0 links to a zone of that type with the same VAT type, or adds a
    ''' calculated one. Otherwise a non-numeric Porcentaje names a type as id plus a number, so id12
    ''' gives type 12. References come from FrmSelecDatoRef, skipped while loading, or from refDato.
    ''' Data with an accounting check also gets a calculated Total zone when none exists.
    ''' </summary>
    Public Sub AddZonasCalculadas(ByVal dato As CDatoFactura, ByVal tipoIVA As CTipoIva)
        Dim Encontrado As Boolean
        Try
            If dato.Tipo.TipoDatoRef <> -1 Then
                If dato.Tipo.TipoDatoRef > 0 Then
                    If CUserFact.m_TiposDatos.Item(dato.Tipo.TipoDatoRef) IsNot Nothing Then
                        Dim tipoDato As CTipoDato = CUserFact.m_TiposDatos.Item(dato.Tipo.TipoDatoRef)
                        Encontrado = True
                        For Each datoZona As CZona In Me.Zonas
                            If datoZona.Dato.Tipo = tipoDato Then
                                If tipoIVA Is Nothing OrElse datoZona.Dato.TipoIva.Tipo = tipoIVA.Tipo Then
                                    Encontrado = False
                                    datoZona.Dato.AsignarDatoRef(dato)
                                    dato.AsignarDatoRef(datoZona.Dato)
                                    Exit For
                                End If
                            End If
                        Next
                        If Encontrado Then
                            ' AddZona calls back into this method for the new data, so chains of
                            ' dependent types are followed.
                            Dim dat As CZona = AddZona(CZona.ETipoZona.ZonaCalculada, tipoDato, tipoIVA, -1, -1)
                        End If
                    End If
                Else
                    If Not Double.TryParse(dato.Tipo.Porcentaje, Nothing) Then
                        Dim tDatPorcentaje As CTipoDato = CUserFact.m_TiposDatos.Item(CInt(dato.Tipo.Porcentaje.Replace("id", "")))

                        If tDatPorcentaje IsNot Nothing Then
                            Encontrado = True
                            For Each datoZona As CZona In Me.Zonas
                                If datoZona.Dato.Tipo = tDatPorcentaje Then
                                    If tipoIVA Is Nothing OrElse datoZona.Dato.TipoIva.Tipo = tipoIVA.Tipo Then
                                        Encontrado = False
                                        datoZona.Dato.AsignarDatoRef(dato)
                                        dato.AsignarDatoRef(datoZona.Dato)
                                        Exit For
                                    End If
                                End If
                            Next
                            If Encontrado Then
                                Dim dat As CZona = AddZona(CZona.ETipoZona.ZonaCalculada, tDatPorcentaje, tipoIVA, -1, -1)
                                dato.AsignarDatoPorcentaje(dat.Dato)
                                dat.Dato.AsignarDatoRef(dato)
                            End If
                        End If
                    End If
                    If dato.refDato = -1 Then
                        If Not bCargandoPlantilla Then
                            Dim frmDatoRef As New FrmSelecDatoRef(ColDatos, dato)
                            If frmDatoRef.ShowDialog = DialogResult.OK Then
                                dato.AsignarDatoRef(frmDatoRef.DatoSeleccionado, True)
                            End If
                        End If
                    Else
                        Dim d As CDatoFactura = ColDatos.Item(dato.refDato)
                        If d IsNot Nothing Then
                            dato.AsignarDatoRef(d)
                        End If
                    End If
                End If
            End If
            If CUInt(dato.Tipo.tipoComprobacion) > 0 Then
                Dim Aux As Boolean
                For Each datoZona As CZona In Me.m_Zonas
                    If datoZona.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                        Aux = True
                        Exit For
                    End If
                Next
                If Not Aux Then
                    Dim tipoD As CTipoDato = CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Total)
                    Dim dat As CZona = AddZona(CZona.ETipoZona.ZonaCalculada, tipoD, Nothing, -1, -1)
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reruns AddZonasCalculadas for every filled slot, then refreshes an existing panel.
    ''' </summary>
    Public Sub AddTodasZonasCalculadas()
        Try
            For p = 0 To Me.m_Zonas.Length - 1
                If Not m_Zonas(p) Is Nothing Then
                    Dim d As CDatoFactura = Me.m_Zonas(p).Dato
                    Dim t As CTipoIva = Me.m_Zonas(p).Dato.TipoIva
                    Me.AddZonasCalculadas(d, t)
                End If
            Next
            Try
                If Me.m_PanelPlantilla IsNot Nothing Then
                    Me.PanelPlantilla.RellenarCampos()
                End If
            Catch ex As Exception
                M_Global.Log(ex)
            End Try

        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the zone at an OCR order on a page. Conceptos zones are never returned, so their
    ''' lines reach the concepts path in ObtenerDatosOCR and ObtenerConceptos.
    ''' </summary>
    Friend Function obZona(ByVal orden As Integer, ByVal pagina As Integer) As CZona
        For Each zona As CZona In m_Zonas
            If zona.Pagina = pagina AndAlso zona.OrdOCR = orden AndAlso zona.Dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Conceptos Then
                Return zona
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' A VAT type of Nothing matches any zone of that data type.
    ''' </summary>
    Friend Function obZona(ByVal tipoDato As CTipoDato, ByVal tipoIVA As CTipoIva) As CZona
        For Each zon As CZona In m_Zonas
            If zon.Dato IsNot Nothing AndAlso zon.Dato.Tipo = tipoDato Then
                If tipoIVA Is Nothing OrElse (zon.Dato.TipoIva IsNot Nothing AndAlso zon.Dato.TipoIva.Tipo = tipoIVA.Tipo) Then
                    Return zon
                End If
            End If
        Next
        Return Nothing
    End Function
    Public Overrides Function ToString() As String
        Return Me.Nombre
    End Function
    Public Function TieneZonasOCR() As Boolean
        If m_Zonas IsNot Nothing Then
            For Each zona As CZona In m_Zonas
                If zona Is Nothing Then
                    Continue For
                End If
                If zona.Tipo = CZona.ETipoZona.ZonaOCR Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns 1 when the template is SinOCR, and 2 when the editor's OCR fails or when
    ''' SimularOCRCompleto fails with Tag 2 (Tag is then reset to 1) or with no Tag. In every other
    ''' case it returns 0, including a failed read with any other Tag.
    ''' </summary>
    Public Function IniciarOCR() As Integer
        If Me.SinOCR Then
            Return 1
        End If
        Dim tieneZO As Boolean
        For Each zona As CZona In m_Zonas
            If zona.Tipo = CZona.ETipoZona.ZonaOCR Then
                tieneZO = True
                Exit For
            End If
        Next

        If Me.CtrlEdImg.IniciarOCR(Me.OCRMatricial, False, False, "", bFalloOCRAutomatic, False) Then
            If Me.SimularOCRCompleto(0) = False Then
                If CtrlEdImg.Tag = 2 Then
                    CtrlEdImg.Tag = 1
                    Return 2
                ElseIf IsNothing(CtrlEdImg.Tag) Then
                    Return 2
                End If
            End If
        Else
            Return 2
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' When the editor drops every OCR zone of its current page, the matching template zones are
    ''' removed without erasing the marks again. A copy of the array is walked because EliminarZona
    ''' shrinks m_Zonas, and zones already gone, such as partners removed with an earlier zone, are
    ''' skipped.
    ''' </summary>
    Private Sub CtrlEdImg_EliminadasZonasOCR() Handles CtrlEdImg.EliminadasZonasOCR
        If (Me.m_AnotacionesImagen Is Me.CtrlEdImg.Anotaciones) Then
            For Each zona As CZona In CType(Me.m_Zonas.Clone(), CZona())
                If System.Array.IndexOf(Me.m_Zonas, zona) = -1 Then Continue For
                If zona.Tipo = CZona.ETipoZona.ZonaOCR Then
                    If zona.Pagina = Me.CtrlEdImg.PaginaActual Then
                        Me.EliminarZona(zona, False)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Handles removal of the last zone on the current page. The OCR zone with the highest order
    ''' there is found: if the editor still has marks beyond it, only the last mark is erased;
    ''' otherwise the template zone itself is removed. With no OCR zone on the page, the last editor
    ''' zone is erased, or a message says there is nothing to remove.
    ''' </summary>
    Private Sub CtrlEdImg_EliminadaUltimaZona() Handles CtrlEdImg.EliminadaUltimaZona
        If (Me.m_AnotacionesImagen Is Me.CtrlEdImg.Anotaciones) Then
            Dim ordmayor As Integer = -1 'La primera vez que entra dentro de la página la ordmayor va a ser -1, de esta manera entra en el if.
            Dim zonaMayor As CZona
            For Each zona As CZona In Me.m_Zonas
                If zona.Tipo = CZona.ETipoZona.ZonaOCR Then
                    If zona.Pagina = Me.CtrlEdImg.PaginaActual AndAlso zona.OrdOCR > ordmayor Then
                        ordmayor = zona.OrdOCR
                        zonaMayor = zona
                    End If
                End If
            Next
            If zonaMayor IsNot Nothing Then
                If zonaMayor.Dato.Tipo.Texto = "Conceptos" Then
                    If Me.CtrlEdImg.EditImageWpf.NumeroZonas - 1 > zonaMayor.OrdOCR Then
                        Me.CtrlEdImg.BorrarMarcaOCR(Me.CtrlEdImg.EditImageWpf.NumeroZonas - 1)
                        Me.Guardada = False
                    ElseIf Not (Me.CtrlEdImg.UltimaMarcaOCR - 1 > zonaMayor.OrdOCR) Then
                        Me.EliminarZona(zonaMayor)
                        Me.Guardada = True
                    End If
                Else
                    If Me.CtrlEdImg.UltimaMarcaOCR > (zonaMayor.OrdOCR + 1) Then
                        Me.CtrlEdImg.EditImageWpf.BorrarZonaIndex(Me.CtrlEdImg.EditImageWpf.NumeroZonas - 1)
                        Me.Guardada = False
                    ElseIf Not (Me.CtrlEdImg.UltimaMarcaOCR - 1 > zonaMayor.OrdOCR) Then
                        Me.EliminarZona(zonaMayor)
                        Me.Guardada = False
                    End If
                End If
            Else
                If Me.CtrlEdImg.EditImageWpf.NumeroZonas > 0 Then
                    Me.CtrlEdImg.EditImageWpf.BorrarZonaIndex(Me.CtrlEdImg.EditImageWpf.NumeroZonas - 1)
                    Me.Guardada = False
                Else
                    System.Windows.Forms.MessageBox.Show("En la página actual no hay zonas que eliminar.", "DigiFactIn. Eliminar la última zona de la página.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
    End Sub
    Private Sub EliminarRestoZonasConceptosOtrasPaginas()
    End Sub
    Private Delegate Sub _generico()
    ''' <summary>
    ''' Runs IniciarOCR on the editor's thread, using Invoke when called from the retry thread.
    ''' bFalloOCRAutomatic makes the rerun skip the SAP parsing that failed.
    ''' </summary>
    Private Sub volverAHacerOCR()
        If Me.CtrlEdImg.InvokeRequired Then
            Dim g As New _generico(AddressOf volverAHacerOCR)
            Me.CtrlEdImg.Invoke(g)
        Else
            Me.bFalloOCRAutomatic = True
            Me.IniciarOCR()
        End If
    End Sub
    ''' <summary>
    ''' When the template has no accounting zones and the configuration allows reading amounts, adds
    ''' automatic zones for each non-zero amount in M_Global.obDatosFactura: bases and taxes per VAT
    ''' type, the retention and the total. AddZona reuses a zone with the same data and VAT type, so
    ''' repeated calls update values instead of adding zones.
    ''' </summary>
    Friend Sub ImportesAutomaticos()
        If Not ContieneZonasContables() Then
            If CUserFact.m_Configuracion.LeerImporte = EImportesAutomaticosOCR.Permite_la_lectura Then
                If Not M_Global.obDatosFactura Is Nothing Then
                    If CUserFact.m_TiposDatos Is Nothing Then
                        CUserFact.m_TiposDatos = New ColTiposDatos
                    End If
                    If M_Global.obDatosFactura.resdbBaseGeneral <> 0 Then
                        Dim zo As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), CUserFact.m_Configuracion.TiposIVA.Item("General"), -1, -1)
                        zo.Dato.cambiarValor(M_Global.obDatosFactura.resdbBaseGeneral, CDatoFactura.ETipoIntroduccion.Automatico)
                    End If
                    If M_Global.obDatosFactura.resdbImpIVAGeneral <> 0 Then
                        Dim zo As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), CUserFact.m_Configuracion.TiposIVA.Item("General"), -1, -1)
                        zo.Dato.cambiarValor(M_Global.obDatosFactura.resdbImpIVAGeneral, CDatoFactura.ETipoIntroduccion.Automatico)
                    End If
                    If M_Global.obDatosFactura.resdbBaseReducido <> 0 Then
                        Dim zo As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), CUserFact.m_Configuracion.TiposIVA.Item("Reducido"), -1, -1)
                        zo.Dato.cambiarValor(M_Global.obDatosFactura.resdbBaseReducido, CDatoFactura.ETipoIntroduccion.Automatico)
                    End If
                    If M_Global.obDatosFactura.resdbImpIVAReducido <> 0 Then
                        Dim zo As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), CUserFact.m_Configuracion.TiposIVA.Item("Reducido"), -1, -1)
                        zo.Dato.cambiarValor(M_Global.obDatosFactura.resdbImpIVAReducido, CDatoFactura.ETipoIntroduccion.Automatico)
                    End If
                    If M_Global.obDatosFactura.resdbBaseSuperReducido <> 0 Then
                        Dim zo As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), CUserFact.m_Configuracion.TiposIVA.Item("Superreducido"), -1, -1)
                        zo.Dato.cambiarValor(M_Global.obDatosFactura.resdbBaseSuperReducido, CDatoFactura.ETipoIntroduccion.Automatico)
                    End If
                    If M_Global.obDatosFactura.resdbImpIVASuperReducido <> 0 Then
                        Dim zo As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), CUserFact.m_Configuracion.TiposIVA.Item("SuperReducido"), -1, -1)
                        zo.Dato.cambiarValor(M_Global.obDatosFactura.resdbImpIVASuperReducido, CDatoFactura.ETipoIntroduccion.Automatico)
                    End If
                    If M_Global.obDatosFactura.resdbImporteRetencion <> 0 Then
                        Dim zo As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Retencion), -1, -1)
                        zo.Dato.cambiarValor(M_Global.obDatosFactura.resdbImporteRetencion, CDatoFactura.ETipoIntroduccion.Automatico)
                    End If
                    If M_Global.obDatosFactura.resdbTotalFactura <> 0 Then
                        Dim zo As CZona = Me.AddZona(CZona.ETipoZona.ZonaAutomatica, CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Total), Nothing, -1, -1)
                        zo.Dato.cambiarValor(M_Global.obDatosFactura.resdbTotalFactura, CDatoFactura.ETipoIntroduccion.Automatico)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' With SAP integration, makes the supplier matching the NIF and name read into the Prov. NIF
    ''' and Prov. Nombre zones current. An unknown valid NIF creates a supplier, as Persona.Fisica
    ''' for a valid NIF and Persona.Juridica otherwise. Stored suppliers not already present by NIF
    ''' or name are merged in and the list is saved. m_Proveedor is set directly, so the account
    ''' reload in the Proveedor setter does not run.
    ''' </summary>
    Public Sub ComprobacionesSAP()

        If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.Sap Then
            Dim zoNIF As CZona = obZona(CUserFact.m_TiposDatos.Item("Prov. NIF"), Nothing)
            Dim zoNomEmpresa As CZona = obZona(CUserFact.m_TiposDatos.Item("Prov. Nombre"), Nothing)
            If zoNIF IsNot Nothing AndAlso zoNomEmpresa IsNot Nothing Then

                Dim NIF As String = zoNIF.Dato.Valor
                Dim Nom As String = zoNomEmpresa.Dato.Valor

                If M_Utilidades.Verificar_NIF(NIF) OrElse M_Utilidades.Verificar_CIF(NIF) Then
                    If CUserFact.m_Proveedores Is Nothing Then
                        CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
                    End If
                    If Proveedor Is Nothing OrElse Proveedor <> CUserFact.m_Proveedores.Item(NIF) Then
                        If CUserFact.m_Proveedores.Item(NIF) IsNot Nothing Then
                            Me.m_Proveedor = CUserFact.m_Proveedores.Item(NIF)
                            RaiseEvent CambioProveedor(Me.m_Proveedor)
                        Else
                            Dim persona As CEmpresa.Persona
                            If M_Utilidades.Verificar_NIF(NIF) Then
                                persona = CEmpresa.Persona.Fisica
                            Else
                                persona = CEmpresa.Persona.Juridica
                            End If
                            Me.m_Proveedor = New CProveedor(persona, CProveedor.Residencia.Residente, NIF, Nom)
                            CUserFact.m_Proveedores.Add(Me.m_Proveedor)
                            Dim ColProv As ColProveedores = M_Utilidades.ObtenerProveedores()
                            For Each prv As CProveedor In ColProv
                                If CUserFact.m_Proveedores.Contains(prv.NIF) = False AndAlso Not M_Utilidades.ColeccionContieneProveedorConNombre(CUserFact.m_Proveedores, prv.Nombre) Then
                                    CUserFact.m_Proveedores.Add(prv)
                                End If
                            Next
                            M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)
                            RaiseEvent CambioProveedor(Me.m_Proveedor)
                        End If
                    End If
                Else
                    CUserFact.MensajesError &= "Revise el campo Proveedor Nif y Proveedor Nombre, al parecer los datos son incorrectos" & vbNewLine
                    M_Global.MostrarErrores()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' True when any zone has an accounting check or is Total. Zones that throw, such as empty
    ''' slots, are skipped.
    ''' </summary>
    Public Function ContieneZonasContables() As Boolean
        Dim result As Boolean
        Try
            If Zonas IsNot Nothing AndAlso Zonas.Length > 0 Then
                For Each zon As CZona In Zonas
                    Try
                        If CUInt(zon.Dato.Tipo.tipoComprobacion) > 0 OrElse zon.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                            Return True
                        End If
                    Catch
                    End Try
                Next
            End If
        Catch ex As Exception
            result = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' True when a Numero zone has been assigned and holds a value.
    ''' </summary>
    Public Function ContieneZonaNumero() As Boolean
        Try
            If Zonas IsNot Nothing AndAlso Zonas.Length > 0 Then
                For Each zon As CZona In Zonas
                    Try
                        If zon.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero Then
                            If zon.Dato.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.NoAsignado AndAlso Not IsNothing(zon.Dato.Valor) Then
                                Return True
                            End If
                        End If
                    Catch
                    End Try
                Next
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' True when a Fecha zone has been assigned, whatever its value.
    ''' </summary>
    Public Function ContieneZonaFecha() As Boolean
        Dim result As Boolean
        Try
            If Zonas IsNot Nothing AndAlso Zonas.Length > 0 Then
                For Each zon As CZona In Zonas
                    Try
                        If zon.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha Then
                            If zon.Dato.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.NoAsignado Then
                                Return True
                            End If
                        End If
                    Catch
                    End Try
                Next
            End If
        Catch ex As Exception
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Removes every zone of a type together with its data and control, then resizes the array.
    ''' Returns True on success and False on an exception.
    ''' </summary>
    Friend Function EliminarZonasXTipo(ByVal tipZona As CZona.ETipoZona) As Boolean
        Try
            For i As Integer = 0 To Me.m_Zonas.Length - 1
                If Me.m_Zonas(i) IsNot Nothing AndAlso Me.m_Zonas(i).Tipo = tipZona Then
                    Me.ColDatos.Remove(Me.m_Zonas(i).Dato)
                    Me.m_Zonas(i).CntrlZona.Dispose()
                    Me.m_Zonas(i) = Nothing
                End If
            Next
            ReDim Preserve Me.m_Zonas(GartaRia.M_Arrays.EliminarNulos(Me.m_Zonas))
        Catch ex As Exception
            Return Nothing
        End Try
        Return True 'Exito
    End Function
    Friend Function EliminarZonasAutomaticas() As Boolean
        Return Me.EliminarZonasXTipo(CZona.ETipoZona.ZonaAutomatica)
    End Function
    ''' <summary>Limpia todos los datos de las zonas, para volver a aplicar la plantilla a otro documento</summary>
    Public Sub LimpiarDatos()
        ' Keeps the zones but gives each one a fresh copy of its data. Automatic zones are removed
        ' first. Each clone goes into a new collection, references between data are rebuilt by
        ' refDato inside that collection, and all data is marked NoAsignado. A template without
        ' zones that is not minimal only drops its data and panel.
        Try
            If m_Zonas Is Nothing AndAlso Not Me.PlantillaMinima Then
                m_ColDatos = Nothing
                m_PanelPlantilla = Nothing
                Exit Sub
            End If
            Me.EliminarZonasAutomaticas()
            Dim Origen As New ColDatosFactura(True)
            For Each zon As CZona In Me.m_Zonas
                zon.AsignarDato(zon.Dato.Clone(Origen))
                zon.bLimpiarZona = True
            Next
            For Each dt As CDatoFactura In Origen
                If dt.refDato > -1 Then
                    dt.AsignarDatoRef(Origen.Item(dt.refDato))
                End If
            Next
            For Each dat As CDatoFactura In Origen
                dat.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.NoAsignado
            Next
            m_ColDatos = Nothing
            m_ColDatos = Origen
            If Me.PanelPlantilla IsNot Nothing Then
                Me.PanelPlantilla.RellenarCampos()
            End If
        Catch
        End Try
    End Sub
    Private Sub m_PanelPlantilla_AccionCreaPlantilla() Handles m_PanelPlantilla.AccionCreaPlantilla
        RaiseEvent AccionCreaPlantilla()
    End Sub
    ''' <summary>
    ''' Moving a zone marks the template unsaved only while its annotations are the ones the editor
    ''' shows and it is not minimal.
    ''' </summary>
    Private Sub CtrlEdImg_ZonaMovida() Handles CtrlEdImg.ZonaMovida
        If (Me.m_AnotacionesImagen Is Me.CtrlEdImg.Anotaciones AndAlso Not Me.PlantillaMinima) Then
            Me.Guardada = False
        End If
    End Sub
    ''' <summary>
    ''' A filter change is saved at once, under the same condition as a moved zone.
    ''' </summary>
    Private Sub CtrlEdImg_ZonaFiltroModificado() Handles CtrlEdImg.ZonaFiltroModificado
        If (Me.m_AnotacionesImagen Is Me.CtrlEdImg.Anotaciones AndAlso Not Me.PlantillaMinima) Then
            GuardarPlantillaSoloXML()
        End If
    End Sub
    ''' <summary>
    ''' Distributes OCR results into the zones after the editor has run OCR; only CodigoEstado 0
    ''' does anything. One of four paths runs: SAP parsing of the first annotation's text, amounts
    ''' from full-page matrix OCR, a single-field re-read, or the normal walk over every page's
    ''' zones. Returns True only when the normal walk reads enough zones and the invoice checks
    ''' pass.
    ''' </summary>
    Public Function SimularOCRCompleto(ByVal CodigoEstado As Integer) As Boolean
        QuararelLog.LogServidor("OCRCompleto")
        Dim resultado As Boolean = False
        Dim ConError As Boolean
        If CodigoEstado = 0 Then
            Try
                If bAutoDectProv Then
                    bAutoDectProv = False
                    Return resultado
                End If
                ' Results are applied only when the editor shows this template's annotations.
                If Me.m_AnotacionesImagen IsNot Nothing AndAlso Me.CtrlEdImg.Anotaciones IsNot Nothing AndAlso Me.m_AnotacionesImagen Is Me.CtrlEdImg.Anotaciones Then
                    Try
                        ' Acualizar Valores Web
                        If Me.ZonaReleerCampo Is Nothing AndAlso CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.Sap AndAlso Not bFalloOCRAutomatic Then
                            Try
                                Dim oProcesarTxtSAP As New ClsProcesarTxtSAP
                                ' The nine SAP fields go, in this order, to the zones with OCR
                                ' orders 0 to 8 on page 1. A field with no zone is appended to the
                                ' Conceptos zone.
                                Dim sResult(8) As String
                                QuararelLog.LogServidor("Numeros de anotaciones: " & Me.m_AnotacionesImagen.Count.ToString)
                                If oProcesarTxtSAP.ProcesarTxtSAPObmeza(Me.m_AnotacionesImagen.Item(0).TxtOCROutput) Then
                                    Try
                                        sResult(0) = oProcesarTxtSAP.NCentroDestino
                                        sResult(1) = oProcesarTxtSAP.NFactura
                                        sResult(2) = oProcesarTxtSAP.FechaFactura
                                        sResult(3) = M_Utilidades.EsNumero(oProcesarTxtSAP.NSAP)
                                        sResult(4) = M_Utilidades.EsNumero(oProcesarTxtSAP.Ejercio)
                                        sResult(5) = oProcesarTxtSAP.ClaseDoc
                                        sResult(6) = oProcesarTxtSAP.CIF
                                        sResult(7) = oProcesarTxtSAP.Proveedor
                                        sResult(8) = oProcesarTxtSAP.ImporteTotal
                                        Dim iniciopar As Integer = 0
                                        For Each linea As String In sResult
                                            Dim zOcr As CZona = obZona(iniciopar, 1)
                                            If Not zOcr Is Nothing Then
                                                If Not zOcr.Dato Is Nothing Then
                                                    If zOcr.Dato.cambiarValor(linea.Trim(), CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                                                        CUserFact.MensajesError = String.Concat(CUserFact.MensajesError, zOcr.Dato.Tipo.TextoExtendido, vbTab, zOcr.Dato.UltimaExcepcion, ControlChars.NewLine)
                                                    End If
                                                End If
                                            Else
                                                If Not zonaConceptos Is Nothing Then
                                                    zonaConceptos.Dato.cambiarValor(zonaConceptos.Dato.Valor & ControlChars.NewLine & linea.Trim(), CDatoFactura.ETipoIntroduccion.OCR)
                                                End If
                                            End If
                                            iniciopar = iniciopar + 1
                                        Next
                                    Catch ex As Exception
                                        ConError = True
                                    End Try
                                Else
                                    ConError = True
                                End If
                                CtrlEdImg.CargarAnotaciones(1)
                                ' A failed parse reruns OCR on a background STA thread, and
                                ' volverAHacerOCR switches back to the editor's thread.
                                If ConError Then
                                    Dim TReadDoc As New Threading.Thread(AddressOf Me.volverAHacerOCR)
                                    TReadDoc.IsBackground = True
                                    TReadDoc.SetApartmentState(Threading.ApartmentState.STA)
                                    TReadDoc.Start()
                                End If
                            Catch ex As Exception
                                CUserFact.MensajesError = ex.ToString
                            End Try
                            ComprobacionesSAP()
                            Return resultado
                        End If
                        ' Matrix OCR for automatic supplier detection turns the full-page result
                        ' into amounts and automatic zones, and the flag is cleared for the next
                        ' run.
                        If bAutoProvOCRMatricial Then
                            Try
                                M_Global.obDatosFactura = New BelraFen.clsDatosFacturas
                                M_Global.obDatosFactura.ProcesarResultadoDatosOCR(CtrlEdImg.ResultadoOCRCompleto, "")
                                Me.LeerImportes(M_Global.obDatosFactura, Me.Proveedor)
                                Me.ImportesAutomaticos()
                            Finally
                                bAutoProvOCRMatricial = False
                            End Try
                            Return resultado
                        End If
                        ' ZONA_OCR_RELECTURA
                        If ZonaReleerCampo IsNot Nothing Then
                            ' A Conceptos re-read takes the text joined by the editor. Numero and
                            ' Fecha go through DarFormato, which clears the pending state. Money
                            ' and percentages are cleaned by ObtenerMoneda, and dates by
                            ' ObtenerFechas, before they are assigned.
                            If ZonaReleerCampo.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                                Me.m_Zonas(Me.idConceptos).Dato.cambiarValor(CtrlEdImg.pUnirConceptos, CDatoFactura.ETipoIntroduccion.OCR)
                            Else
                                If Not String.IsNullOrEmpty(ZonaReleerCampoOCR.Texto) Then
                                    Dim textoCampo As String = ZonaReleerCampoOCR.Texto
                                    If ZonaReleerCampo.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero Then
                                        ZonaReleerCampo.Dato.cambiarValor(textoCampo, CDatoFactura.ETipoIntroduccion.OCR)
                                        NumeroFactLeidoOCR = ZonaReleerCampo.Dato.Valor.ToString
                                        DatoNumero = ZonaReleerCampo.Dato
                                        DarFormato()
                                    ElseIf ZonaReleerCampo.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha Then
                                        Try
                                            textoCampo = M_Utilidades.ObtenerFechas(textoCampo)
                                        Catch ex As Exception
                                        End Try
                                        If ZonaReleerCampo.Dato.cambiarValor(textoCampo, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                                            CUserFact.MensajesError &= "No se ha podido realizar correctamente la lectura automática por OCR del campo Fecha, por favor, revise el campo Fecha " & textoCampo & ControlChars.NewLine
                                        End If
                                        DatoFecha = ZonaReleerCampo.Dato
                                        DarFormato()
                                    Else
                                        If ZonaReleerCampo.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse ZonaReleerCampo.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                                            textoCampo = M_Utilidades.ObtenerMoneda(textoCampo)
                                        End If
                                        If ZonaReleerCampo.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then
                                            Try
                                                textoCampo = M_Utilidades.ObtenerFechas(textoCampo)
                                            Catch ex As Exception
                                            End Try
                                        End If
                                        ZonaReleerCampo.Dato.cambiarValor(textoCampo, CDatoFactura.ETipoIntroduccion.OCR)
                                        If ZonaReleerCampo.Dato.Tipo.idTipoDato = 14 AndAlso ZonaReleerCampo.Dato.Valor < 0 Then
                                            Dim aux As Double = ZonaReleerCampo.Dato.Valor * (-1)
                                            If ZonaReleerCampo.Dato.cambiarValor(aux.ToString, CDatoFactura.ETipoIntroduccion.OCR) > 0 Then
                                                CUserFact.MensajesError = String.Concat(CUserFact.MensajesError, ZonaReleerCampo.Dato.Tipo.TextoExtendido, vbTab, ZonaReleerCampo.Dato.UltimaExcepcion, ControlChars.NewLine)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ZonaReleerCampo = Nothing
                            Return resultado

                        End If
                        ' ZONA_OCR_FIN
                        Dim bLecturaFallida As Boolean = False
                        Dim contErr As Integer = 0
                        Dim numLineasLeidas As Integer = 0
                        ' Normal walk: the pending number is cleared, the current page is stored
                        ' in NumPaginaZonaNumero, and the editor starts from page 1.
                        DatoNumero = Nothing
                        Me.NumPaginaZonaNumero = Me.CtrlEdImg.PaginaActual
                        CtrlEdImg.IrA(1, False)
                        Dim pos As Boolean = False
                        For Each zonaimg As CAnotacion In Me.m_AnotacionesImagen
                            ' Annotations for pages beyond the document are skipped.
                            If zonaimg.Pagina > CtrlEdImg.TotalPaginas Then
                                Continue For
                            End If
                            CtrlEdImg.SimularOCRImg_OcrProgress(zonaimg.Pagina, False)
                            Dim obtenerResultOcr As Boolean = False
                            Dim resultaZonasLineas As Integer = 0
                            Dim resultadoZonas As New List(Of String)
                            Dim resultadosOcr As New List(Of ResultadoOcr)
                            Dim resultadoOcrMultiple As New List(Of List(Of ResultadoOcr))
                            CtrlEdImg.IrA(zonaimg.Pagina, False)
                            If Not bAutoDectProv Then
                                ' resultadoZonas holds one text per OCR order. resultaZonasLineas
                                ' counts the zones left blank and is added to contErr.
                                resultadoZonas = CtrlEdImg.StarTorneTraZonas(zonaimg.Pagina, obtenerResultOcr, resultadosOcr, resultadoOcrMultiple, OCRXPortapapeles, resultaZonasLineas)
                                contErr = contErr + resultaZonasLineas
                                numLineasLeidas = numLineasLeidas + resultadoZonas.Count
                            Else
                                resultadosOcr = FactoriaOcr.ProcesarOcrMultiple(CtrlEdImg.EditImageWpf.CurrentBitmap)
                                resultadoOcrMultiple.Add(resultadosOcr)
                            End If
                            pos = False
                            Dim obtDato As Boolean = False
                            Dim index As Integer = 0
                            Dim orden As Integer = 0
                            Dim paginaNum As Integer = 1
                            Dim numZonas As Integer = m_Zonas.Count
                            For index = 0 To numZonas - 1

                                Try
                                    ' Only zones on this page that have a zone file for the page
                                    ' are read.
                                    If m_Zonas(index).Pagina = zonaimg.Pagina Then
                                        paginaNum = -1
                                        For Each zonaPla As PlantillaXmlV4 In CtrlEdImg.LZonasPlaV4Pagina
                                            If zonaPla.PaginaZonas = zonaimg.Pagina Then
                                                paginaNum = zonaimg.Pagina
                                                Exit For
                                            End If
                                        Next
                                        If paginaNum = -1 Then
                                            Continue For
                                        End If
                                        ' ZONA_OCR
                                        orden = m_Zonas(index).OrdOCR
                                        ' orden indexes this page's OCR results; a blank or
                                        ' missing text leaves the zone untouched.
                                        If resultadoZonas.Count > orden AndAlso Not resultadoZonas(orden) = "" Then
                                            If m_Zonas(index).Dato.Tipo.Texto = "Nº Doc." Then
                                                Me.NumPaginaZonaNumero = zonaimg.Pagina
                                                Dim formatoFecha As String = ""
                                                Dim formatoNumero As String = ""
                                                ' The number format comes from the data, or else
                                                ' from the supplier.
                                                If Not m_Zonas(index).Dato.Formato = "" Then
                                                    formatoNumero = m_Zonas(index).Dato.Formato
                                                Else
                                                    If Me.Proveedor IsNot Nothing AndAlso Me.Proveedor.FactFormatoNumero IsNot Nothing Then
                                                        formatoNumero = Me.Proveedor.FactFormatoNumero
                                                    End If
                                                End If
                                                obtDato = ObtenerDatosOCR(resultadoZonas(orden), zonaimg.Pagina, formatoFecha, formatoNumero, m_Zonas(index).OrdOCR)
                                                ' A failed formatted read is retried with several
                                                ' filter sets unless cognitive OCR is on. A
                                                ' different filter set that worked replaces the
                                                ' stored one, and pos asks for a save at the end.
                                                If Not obtDato AndAlso (Not formatoNumero = "") AndAlso Not CUserFact.opcUsarOCRCognitivo Then
                                                    Try
                                                        Dim zonaActualNum As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar = CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden)
                                                        obtDato = ObtenerMejorResultado(Me, m_Zonas(index), CtrlEdImg.EditImageWpf.ListaZonasBitmap(orden), zonaimg.Pagina, formatoNumero, "", m_Zonas(index).OrdOCR, resultadoOcrMultiple(orden), zonaActualNum)
                                                        If Not zonaActualNum = CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden) Then
                                                            CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden) = zonaActualNum
                                                            pos = True
                                                        End If
                                                    Catch ex As Exception
                                                        M_Global.Log(ex.Message)
                                                    End Try
                                                End If
                                                ' The raw text is assigned and kept as the pending
                                                ' number in every case except a failed read on a
                                                ' matrix template.
                                                If (Not (m_Zonas(index).Dato.Valor IsNot Nothing AndAlso DatoNumero IsNot Nothing) OrElse Not obtDato) And Not m_OCRMatricial Then
                                                    m_Zonas(index).CambiarValor(resultadoZonas(orden))
                                                    NumeroFactLeidoOCR = resultadoZonas(orden)
                                                    DatoNumero = m_Zonas(index).Dato
                                                ElseIf obtDato Then
                                                    m_Zonas(index).CambiarValor(resultadoZonas(orden))
                                                    NumeroFactLeidoOCR = resultadoZonas(orden)
                                                    DatoNumero = m_Zonas(index).Dato
                                                End If
                                            ElseIf (m_Zonas(index).Dato.Tipo.Texto = "Fecha" OrElse (m_Zonas(index).Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha)) Then
                                                Dim formatoFecha As String = ""
                                                If Not m_Zonas(index).Dato.Formato = "" Then
                                                    formatoFecha = m_Zonas(index).Dato.Formato
                                                Else
                                                    If Me.Proveedor IsNot Nothing AndAlso Me.Proveedor.FactFormatoFecha IsNot Nothing AndAlso m_Zonas(index).Dato.Tipo.Texto = "Fecha" Then
                                                        formatoFecha = Me.Proveedor.FactFormatoFecha
                                                    End If
                                                End If
                                                Dim datoCambiado As Boolean = False
                                                ' A date is first tried through ObtenerFechas. Only
                                                ' if that fails does ObtenerDatosOCR run with the
                                                ' date format, then the filter retry, then
                                                ' ObtenerFechas again.
                                                Try
                                                    resultadoZonas(orden) = M_Utilidades.ObtenerFechas(resultadoZonas(orden))
                                                    If m_Zonas(index).Dato.cambiarValor(resultadoZonas(orden), CDatoFactura.ETipoIntroduccion.OCR) = 0 Then
                                                        DatoFecha = m_Zonas(index).Dato
                                                        DarFormato(False)
                                                        datoCambiado = True
                                                        DatoFecha = m_Zonas(index).Dato
                                                    End If
                                                Catch ex As Exception
                                                    M_Global.Log(ex)
                                                End Try
                                                If Not datoCambiado Then
                                                    obtDato = ObtenerDatosOCR(resultadoZonas(orden), zonaimg.Pagina, formatoFecha, "", m_Zonas(index).OrdOCR)
                                                    Dim paraDatoFecha As Boolean = False
                                                    If obtDato = False And Not formatoFecha = "" AndAlso Not CUserFact.opcUsarOCRCognitivo Then
                                                        Try
                                                            Dim zonaActualNum As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar = CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden)
                                                            paraDatoFecha = ObtenerMejorResultado(Me, m_Zonas(index), CtrlEdImg.EditImageWpf.ListaZonasBitmap(orden), zonaimg.Pagina, "", formatoFecha, m_Zonas(index).OrdOCR, resultadoOcrMultiple(orden), zonaActualNum)
                                                            If Not zonaActualNum = CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden) Then
                                                                CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden) = zonaActualNum
                                                                pos = True
                                                            End If
                                                        Catch ex As Exception
                                                            M_Global.Log(ex.Message)
                                                        End Try
                                                    End If
                                                    If paraDatoFecha = False And obtDato = False Then
                                                        Try
                                                            resultadoZonas(orden) = M_Utilidades.ObtenerFechas(resultadoZonas(orden))
                                                            If m_Zonas(index).Dato.cambiarValor(resultadoZonas(orden), CDatoFactura.ETipoIntroduccion.OCR) = 0 Then
                                                                DatoFecha = m_Zonas(index).Dato
                                                                DarFormato(False)
                                                            Else
                                                                DatoFecha = m_Zonas(index).Dato
                                                            End If
                                                        Catch ex As Exception
                                                            M_Global.Log(ex)
                                                        End Try
                                                    Else
                                                        DatoFecha = m_Zonas(index).Dato
                                                    End If
                                                End If
                                            ElseIf (m_Zonas(index).Dato.Tipo.Texto <> "Conceptos") Then
                                                obtDato = ObtenerDatosOCR(resultadoZonas(orden), zonaimg.Pagina, "", "", m_Zonas(index).OrdOCR)
                                                ' Total, money and percentage zones use the filter
                                                ' retry. If no filter works, the raw text fills the
                                                ' zone only when its value is empty or 0.
                                                If Not (m_Zonas(index).Dato.Tipo.Texto <> "Total" AndAlso m_Zonas(index).Dato.Tipo.tipoValor <> CTipoDato.ETipoValor.Moneda) OrElse m_Zonas(index).Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                                                    If obtDato = False AndAlso Not CUserFact.opcUsarOCRCognitivo Then
                                                        Try
                                                            Dim nuevoCamb As Boolean
                                                            Dim zonaActual As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar = CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden)
                                                            nuevoCamb = ObtenerMejorResultado(Me, m_Zonas(index), CtrlEdImg.EditImageWpf.ListaZonasBitmap(orden), zonaimg.Pagina, "", "", m_Zonas(index).OrdOCR, resultadoOcrMultiple(orden), zonaActual)
                                                            If nuevoCamb Then
                                                                If Not zonaActual = CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden) Then
                                                                    CtrlEdImg.LZonasPlaV4Pagina(paginaNum - 1).ZonasPuntoCorte(orden) = zonaActual
                                                                    pos = True
                                                                End If
                                                            Else
                                                                If Not m_Zonas(index).Dato.Valor Is Nothing Then
                                                                    If m_Zonas(index).Dato.Valor.ToString = "0" Then
                                                                        m_Zonas(index).Dato.cambiarValor(resultadoZonas(orden), CDatoFactura.ETipoIntroduccion.OCR)
                                                                    End If
                                                                Else
                                                                    m_Zonas(index).Dato.cambiarValor(resultadoZonas(orden), CDatoFactura.ETipoIntroduccion.OCR)
                                                                End If
                                                            End If
                                                        Catch ex As Exception
                                                            M_Global.Log(ex.Message)
                                                        End Try
                                                    End If
                                                ElseIf Not obtDato AndAlso m_Zonas(index).Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then
                                                    ' Other date-typed zones keep the ObtenerFechas
                                                    ' result only when it is a valid date.
                                                    resultadoZonas(orden) = M_Utilidades.ObtenerFechas(resultadoZonas(orden))
                                                    If IsDate(resultadoZonas(orden)) Then
                                                        m_Zonas(index).Dato.cambiarValor(resultadoZonas(orden), CDatoFactura.ETipoIntroduccion.OCR)
                                                    End If
                                                End If
                                            ElseIf m_Zonas(index).Dato.Tipo.Texto = "Conceptos" Then
                                                obtDato = ObtenerDatosOCR(resultadoZonas(orden), zonaimg.Pagina, "", "", m_Zonas(index).OrdOCR)
                                            End If
                                        End If
                                    End If

                                Catch ex As Exception
                                    M_Global.Log(ex)
                                End Try
                            Next index
                            ' After the loop, index equals the zone count, so index - 1 is the
                            ' last zone and orden is the OCR order of the last zone read on this
                            ' page. When that zone is Conceptos or automatic and concepts are
                            ' pending, the OCR results after it are also read as concept lines. On
                            ' later pages with order 0, every result from the second on, or the
                            ' only one, is read.
                            If resultadosOcr.Count > orden AndAlso orden > 0 AndAlso ((m_Zonas(index - 1).Dato.Tipo.Texto = "Conceptos") OrElse (m_Zonas(index - 1).Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Automatico)) AndAlso Not OrdenConceptos Is Nothing Then
                                For k As Integer = orden + 1 To resultadosOcr.Count - 1
                                    obtDato = ObtenerDatosOCR(resultadosOcr(k).Texto, zonaimg.Pagina, "", "", m_Zonas(index - 1).OrdOCR)
                                Next
                            ElseIf resultadosOcr.Count > 1 AndAlso orden = 0 AndAlso zonaimg.Pagina > 1 AndAlso ((m_Zonas(index - 1).Dato.Tipo.Texto = "Conceptos") OrElse (m_Zonas(index - 1).Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Automatico)) AndAlso Not OrdenConceptos Is Nothing Then
                                For k As Integer = 1 To resultadosOcr.Count - 1
                                    obtDato = ObtenerDatosOCR(resultadosOcr(k).Texto, zonaimg.Pagina, "", "", m_Zonas(index - 1).OrdOCR)
                                Next
                            ElseIf resultadosOcr.Count = 1 AndAlso orden = 0 AndAlso zonaimg.Pagina > 1 AndAlso ((m_Zonas(index - 1).Dato.Tipo.Texto = "Conceptos") OrElse (m_Zonas(index - 1).Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Automatico)) AndAlso Not OrdenConceptos Is Nothing Then
                                obtDato = ObtenerDatosOCR(resultadosOcr(0).Texto, zonaimg.Pagina, "", "", m_Zonas(index - 1).OrdOCR)
                            ElseIf resultadoZonas.Count > orden AndAlso orden > 0 AndAlso ((m_Zonas(index - 1).Dato.Tipo.Texto = "Conceptos") OrElse (m_Zonas(index - 1).Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Automatico)) AndAlso Not OrdenConceptos Is Nothing Then
                                For k As Integer = orden + 1 To resultadoZonas.Count - 1
                                    obtDato = ObtenerDatosOCR(resultadoZonas(k), zonaimg.Pagina, "", "", m_Zonas(index - 1).OrdOCR)
                                Next
                            End If
                            orden = 0
                        Next
                        ' Concepts from all pages are merged once every page has been read.
                        Me.CambiarConceptos()
                        If pos Then
                            Me.GuardarPlantillaSoloXML()
                        End If
                        ' More blank zones than 20% of the lines read fail the run: 12 lines give
                        ' a limit of 2.4, so 3 blank zones fail.
                        Dim porError As Double = Math.Round(numLineasLeidas * 0.2, 2)
                        If contErr > porError Then
                            If CUserFact.m_Configuracion.AdvertenciasOCR = 1 Then
                                CUserFact.MensajesError = "Se han dejado zonas OCR en blanco. " & ControlChars.NewLine & "Puede que los datos leídos por OCR sean incorrectos. " & ControlChars.NewLine & CUserFact.MensajesError ' Le concateno MensajesError para que me escriba, si los  hay, los errores del OCR.
                                M_Global.MostrarErrores()
                            End If
                            bLecturaFallida = True
                        ElseIf Not IsNothing(NumeroFactLeidoOCR) AndAlso Not String.IsNullOrEmpty(NumeroFactLeidoOCR) _
                            AndAlso Not IsNothing(Me.DatoFecha) AndAlso Not IsNothing(Me.DatoFecha.Valor) AndAlso Not String.IsNullOrEmpty(Me.DatoFecha.Valor.ToString) Then ' Si fecha Leido es correcta y Número Leido, también está correcta
                            ' bLecturaFallida ends as the result of ComprobarFactura(False, False): no errors
                            ' make the run good, whatever the date check just above decided.
                            If Not Me.DatoNumero Is Nothing Then
                                If Not Me.DatoNumero.Valor Is Nothing Then
                                    If IsNothing(DatoFecha) OrElse (DatoFecha.Tipo.Texto = "Fecha" AndAlso Not IsDate(DatoFecha.Valor)) Then
                                        bLecturaFallida = True
                                    End If
                                    Dim errNum As Integer = 0
                                    errNum = Me.ColDatos.ComprobarFactura(False, False)
                                    If errNum > 0 Then
                                        bLecturaFallida = True
                                    Else
                                        bLecturaFallida = False
                                    End If
                                End If
                            Else
                                bLecturaFallida = True
                            End If
                        ElseIf Not IsNothing(NumeroFactLeidoOCR) AndAlso Not String.IsNullOrEmpty(NumeroFactLeidoOCR) Then
                            ' A number read without a usable date is still enough for success.
                            bLecturaFallida = False
                        Else
                            bLecturaFallida = True
                        End If
                        ' The pending state is cleared so the next run starts clean.
                        Me.DatoNumero = Nothing
                        NumeroFactLeidoOCR = ""
                        Me.DatoFecha = Nothing
                        Dim advertencias As String = CUserFact.MensajesError ' Guardo mensajes de error antes en una variable a parte
                        Dim resul As Integer = ColDatos.ComprobarFactura()
                        ' With form recognition or cognitive OCR on a matrix template, any blank
                        ' zone fails the run.
                        If contErr > 0 AndAlso (CUserFact.opcUsarFormRecognition OrElse CUserFact.opcUsarOCRCognitivo) AndAlso m_OCRMatricial Then
                            bLecturaFallida = True
                        End If
                        If CUserFact.m_Configuracion.AdvertenciasOCR = 1 Then
                            ' Check results 1 to 4 and 6 are reported with their description from
                            ' ColDatos.CasoExcepcion, ahead of the earlier messages.
                            If Not (resul <= 0 OrElse resul >= 5) OrElse resul = 6 Then
                                CUserFact.MensajesError = "Salida Comprobar Factura: " & ControlChars.NewLine & ColDatos.CasoExcepcion(resul) & ControlChars.NewLine & CUserFact.MensajesError
                            End If
                            If Not String.IsNullOrEmpty(advertencias) Then
                                CUserFact.MensajesError &= ControlChars.NewLine & "Advertencias: " & ControlChars.NewLine & advertencias
                            End If
                        End If
                        ComprobacionesSAP()
                        If Me.bFalloOCRAutomatic Then
                            Me.bFalloOCRAutomatic = False
                        End If
                        If bLecturaFallida Then
                            Return resultado
                        End If
                        resultado = True
                        Return resultado
                    Catch ex As Exception
                        resultado = False
                    Finally
                        ' When warnings are enabled, collected messages are shown on every exit
                        ' from this block.
                        If CUserFact.m_Configuracion.AdvertenciasOCR = 1 Then
                            M_Global.MostrarErrores()
                        End If
                    End Try
                End If
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' Re-reads the concepts zone of every page. The editor's joined text is reset, and on each
    ''' page the first zone order without a non-Conceptos zone is selected and read again; the
    ''' SimularOCRCompleto re-read branch later writes CtrlEdImg.pUnirConceptos into the Conceptos
    ''' zone. Always returns True.
    ''' </summary>
    Public Function ReleerConceptos() As Boolean
        Dim result As Boolean = False
        CtrlEdImg.pUnirConceptos = String.Empty
        CtrlEdImg.pResultadoOCRConceptos = New ResultadoOcr
        For Each zonaimg As CAnotacion In Me.m_AnotacionesImagen
            CtrlEdImg.IrA(zonaimg.Pagina, True)
            Dim zonaConceptos As Integer = -1
            zonaConceptos = Me.zonaConceptospagina(zonaimg.Pagina)
            If zonaConceptos <> -1 Then
                CtrlEdImg.SeleccionarMarcaOCR(zonaConceptos)
                CtrlEdImg.IniciarOCRReleerConceptos()
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Returns the first zone order in a page's zone file that has no non-Conceptos zone, or -1.
    ''' With Numero at order 0, Fecha at 1 and the concepts zone at 2, it gives 2.
    ''' </summary>
    Private Function zonaConceptospagina(ByVal pag As Integer) As Integer
        For Each zonaPla As PlantillaXmlV4 In CtrlEdImg.LZonasPlaV4Pagina
            If zonaPla.PaginaZonas = pag Then
                For i = 0 To zonaPla.NumeroZonas - 1
                    Dim zonaOrden As CZona = obZona(i, pag)
                    If zonaOrden Is Nothing Then
                        Return i
                    End If
                Next
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Le pasamos los datos leidos por OCR al objeto nControlImporte
    ''' </summary>
    ''' <param name="objetoDatosFactura">Objeto de tipo clsDatosFacturas</param>
    ''' <param name="Prov">Objeto de tipo CProveedor</param>
    ''' <remarks></remarks>
    Private Sub LeerImportes(ByRef objetoDatosFactura As BelraFen.clsDatosFacturas, ByVal Prov As CProveedor)
        ' With a year set in the configuration, rates are taken on the first day of the configured
        ' month, or of January; otherwise the current rates are used. When the supplier marks none
        ' of the three rates, all are set; otherwise unmarked ones become 0, so only
        ' FactIvaGeneral = 1 leaves Reducido and SuperReducido at 0. Prov must not be Nothing.
        If CUserFact.m_Configuracion.AnyoCurso > 0 Then
            Dim FechaFactura As Date
            If CUserFact.m_Configuracion.MesCurso > 0 Then
                FechaFactura = New Date(CUserFact.m_Configuracion.AnyoCurso, CUserFact.m_Configuracion.MesCurso, 1)
            Else
                FechaFactura = New Date(CUserFact.m_Configuracion.AnyoCurso, 1, 1)
            End If
            For Each t As CTipoIva In CUserFact.m_Configuracion.TiposIVA
                If Prov.FactIvaGeneral = 0 AndAlso _
                    Prov.FactIvaReducido = 0 AndAlso _
                    Prov.FactIvaSuperReducido = 0 Then
                    If t.Tipo = "General" Then
                        objetoDatosFactura.cteTipoIVAGeneral = t.Valor(FechaFactura)
                    ElseIf t.Tipo = "Reducido" Then
                        objetoDatosFactura.cteTipoIVAReducido = t.Valor(FechaFactura)
                    ElseIf t.Tipo = "SuperReducido" Then
                        objetoDatosFactura.cteTipoIVASuperReducido = t.Valor(FechaFactura)
                    End If
                Else
                    If t.Tipo = "General" AndAlso Prov.FactIvaGeneral = 1 Then
                        objetoDatosFactura.cteTipoIVAGeneral = t.Valor(FechaFactura)
                    ElseIf t.Tipo = "Reducido" AndAlso Prov.FactIvaReducido = 1 Then
                        objetoDatosFactura.cteTipoIVAReducido = t.Valor(FechaFactura)
                    ElseIf t.Tipo = "SuperReducido" AndAlso Prov.FactIvaSuperReducido = 1 Then
                        objetoDatosFactura.cteTipoIVASuperReducido = t.Valor(FechaFactura)

                    Else
                        If t.Tipo = "General" Then
                            objetoDatosFactura.cteTipoIVAGeneral = 0
                        ElseIf t.Tipo = "Reducido" Then
                            objetoDatosFactura.cteTipoIVAReducido = 0
                        ElseIf t.Tipo = "SuperReducido" Then
                            objetoDatosFactura.cteTipoIVASuperReducido = 0
                        End If
                    End If
                End If
            Next
        Else
            If CUserFact.m_Configuracion.TiposIVA IsNot Nothing Then
                For Each t As CTipoIva In CUserFact.m_Configuracion.TiposIVA
                    If Prov.FactIvaGeneral = 0 AndAlso _
                        Prov.FactIvaReducido = 0 AndAlso _
                        Prov.FactIvaSuperReducido = 0 Then
                        If t.Tipo = "General" Then
                            objetoDatosFactura.cteTipoIVAGeneral = t.ValorActual
                        ElseIf t.Tipo = "Reducido" Then
                            objetoDatosFactura.cteTipoIVAReducido = t.ValorActual
                        ElseIf t.Tipo = "SuperReducido" Then
                            objetoDatosFactura.cteTipoIVASuperReducido = t.ValorActual
                        End If
                    Else
                        If t.Tipo = "General" AndAlso Prov.FactIvaGeneral = 1 Then
                            objetoDatosFactura.cteTipoIVAGeneral = t.ValorActual
                        ElseIf t.Tipo = "Reducido" AndAlso Prov.FactIvaReducido = 1 Then
                            objetoDatosFactura.cteTipoIVAReducido = t.ValorActual
                        ElseIf t.Tipo = "SuperReducido" AndAlso Prov.FactIvaSuperReducido = 1 Then
                            objetoDatosFactura.cteTipoIVASuperReducido = t.ValorActual

                        Else
                            If t.Tipo = "General" Then
                                objetoDatosFactura.cteTipoIVAGeneral = 0
                            ElseIf t.Tipo = "Reducido" Then
                                objetoDatosFactura.cteTipoIVAReducido = 0
                            ElseIf t.Tipo = "SuperReducido" Then
                                objetoDatosFactura.cteTipoIVASuperReducido = 0
                            End If
                        End If
                    End If
                Next
            End If
        End If

        objetoDatosFactura.ProcesarMonedas()
    End Sub

    ''' <summary>
    ''' Reads one field on the current page with the filter set stored for zone ordIndex, or with
    ''' the default when none is stored or clipboard OCR is on. If a filter set other than the
    ''' stored one and other than ImagenPequeña is left after the call, it is stored and the zone
    ''' files are saved. Returns an empty ResultadoOcr when no zone file matches the page.
    ''' </summary>
    Public Function StarOCRReleerCampo(eBMP As Bitmap, ordIndex As Integer) As ResultadoOcr
        Dim resultaCampo As New ResultadoOcr
        Try
            For Each c As PlantillaXmlV4 In CtrlEdImg.LZonasPlaV4Pagina
                If c.PaginaZonas = CtrlEdImg.PaginaActual Then
                    Dim currentZona As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar
                    If c.ZonasPuntoCorte Is Nothing OrElse OCRXPortapapeles Then
                        currentZona = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.Defecto
                    Else
                        If c.ZonasPuntoCorte.Count > ordIndex Then
                            currentZona = c.ZonasPuntoCorte(ordIndex)
                        Else
                            currentZona = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.Defecto
                            c.ZonasPuntoCorte.Add(currentZona)
                        End If
                    End If
                    resultaCampo = FactoriaOcr.ProcesarOcrConResultadoAlPortapapeles(eBMP, currentZona)

                    If Not c.ZonasPuntoCorte Is Nothing Then
                        If currentZona <> c.ZonasPuntoCorte(ordIndex) AndAlso currentZona <> TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.ImagenPequeña Then ' Aqui es cuando se detecta el cambio.
                            c.ZonasPuntoCorte(ordIndex) = currentZona
                            GuardarPlantillaSoloXML()
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            M_Global.Log(ex)
        End Try
        Return resultaCampo
    End Function

End Class
End Namespace
