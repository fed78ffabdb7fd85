Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PriviTix.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property aceptar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("aceptar", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AcuerdoUsarCertificado() As String
            Get
                Return ResourceManager.GetString("AcuerdoUsarCertificado", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AcuerdoUsarHoraSistema() As String
            Get
                Return ResourceManager.GetString("AcuerdoUsarHoraSistema", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property add_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("add_4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property add_4_azul() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("add_4_azul", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property add_4_azul16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("add_4_azul16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property add_4_circulo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("add_4_circulo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ajustes() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ajustes", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Anterior() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Anterior", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ArchivosConfiguracion() As String
            Get
                Return ResourceManager.GetString("ArchivosConfiguracion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ArchivosConfiguracion1() As String
            Get
                Return ResourceManager.GetString("ArchivosConfiguracion1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property asterisk_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("asterisk_blue", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property asterisk_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("asterisk_green", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property asterisk_green00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("asterisk_green00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property asterisk_green1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("asterisk_green1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property asterisk_orange() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("asterisk_orange", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aumentar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("aumentar", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ayuda() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ayuda", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ayudaN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ayudaN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bloc04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bloc04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property borrarZonaOCR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("borrarZonaOCR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property borrarZonaOCR2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("borrarZonaOCR2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bullet_arrow_down() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_arrow_down", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property buscar_azul_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("buscar_azul_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property buscar_azul_24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("buscar_azul_24", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property buscarDoc() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("buscarDoc", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BusquedaDocumentos() As String
            Get
                Return ResourceManager.GetString("BusquedaDocumentos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property C_APPLICATION_NAME() As String
            Get
                Return ResourceManager.GetString("C_APPLICATION_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property C_APPLICATION_NAME_CONFIG() As String
            Get
                Return ResourceManager.GetString("C_APPLICATION_NAME_CONFIG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cancelar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancelar", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancelar_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancelar_4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancelar_4_rojo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancelar_4_rojo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancelar_4_rojo_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancelar_4_rojo_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancelar_4_rojo_24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancelar_4_rojo_24", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancelarzoom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancelarzoom", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property carpbusq() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("carpbusq", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Carpeta() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Carpeta", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property carpfirm() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("carpfirm", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property carpfirm2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("carpfirm2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CCCS() As String
            Get
                Return ResourceManager.GetString("CCCS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Certificado() As String
            Get
                Return ResourceManager.GetString("Certificado", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CertificadoDemo() As String
            Get
                Return ResourceManager.GetString("CertificadoDemo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CertificadosValidos() As String
            Get
                Return ResourceManager.GetString("CertificadosValidos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property certificar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("certificar", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property certificar01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("certificar01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property check_syntax() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check_syntax", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property checkN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("checkN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property codigopaises() As String
            Get
                Return ResourceManager.GetString("codigopaises", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Colocar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Colocar", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property config_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("config_4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property config_4_negro() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("config_4_negro", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Configuracion() As String
            Get
                Return ResourceManager.GetString("Configuracion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property configuracionextendida() As String
            Get
                Return ResourceManager.GetString("configuracionextendida", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property configuracionMantenimiento() As String
            Get
                Return ResourceManager.GetString("configuracionMantenimiento", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property continuar_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("continuar_4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property continuar_4_verde() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("continuar_4_verde", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property copiarImagenes() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("copiarImagenes", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property copy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("copy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property copy1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("copy1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cuentasexplotacion() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("cuentasexplotacion", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property cursorlibre() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cursorlibre", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cursorlibre02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cursorlibre02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cursorlibre03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cursorlibre03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cut_0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cut_0", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property datafile() As String
            Get
                Return ResourceManager.GetString("datafile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("delete", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property diccionario() As String
            Get
                Return ResourceManager.GetString("diccionario", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property digifactin1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("digifactin1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property digifactin11() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("digifactin11", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DigiFactin16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DigiFactin16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property digifactin20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("digifactin20", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DigiFactIn40x256primerpanel000() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DigiFactIn40x256primerpanel000", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DigiFactInx256_primerpanel00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DigiFactInx256_primerpanel00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DigiFactInx256_primerpanel000() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DigiFactInx256_primerpanel000", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DigiFactInx256primerpanel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DigiFactInx256primerpanel", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property disminuir() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("disminuir", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property doc() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("doc", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property doc_delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("doc_delete", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property doc_minus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("doc_minus", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property doc_preview() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("doc_preview", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property doc_preview1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("doc_preview1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpplgui() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpplgui", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpplgui2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpplgui2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpprjui() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpprjui", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpprjui10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpprjui10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpprjui11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpprjui11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpprjui12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpprjui12", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpprjui13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpprjui13", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpprjui14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpprjui14", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dpprjui2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dpprjui2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EliminarZonasOCR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EliminarZonasOCR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Emails() As String
            Get
                Return ResourceManager.GetString("Emails", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ENI_Organos() As String
            Get
                Return ResourceManager.GetString("ENI_Organos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ENI_TipoDoc() As String
            Get
                Return ResourceManager.GetString("ENI_TipoDoc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property envdoc() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("envdoc", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0001() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0001", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0002() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0002", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0003() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0003", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0004() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0004", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0005() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0005", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0006() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0006", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0007() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0007", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0008() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0008", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0009() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0009", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0010() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0010", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0011() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0011", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0012() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0012", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0013() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0013", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0014() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0014", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0015() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0015", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0016() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0016", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0017() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0017", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property enviarplug0018() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enviarplug0018", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ErrorZonaNoEncontrada() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ErrorZonaNoEncontrada", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EsqConfiguracion() As String
            Get
                Return ResourceManager.GetString("EsqConfiguracion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EsqControlLite() As String
            Get
                Return ResourceManager.GetString("EsqControlLite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EsqControlPorPuesto() As String
            Get
                Return ResourceManager.GetString("EsqControlPorPuesto", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EsqFacturaE() As String
            Get
                Return ResourceManager.GetString("EsqFacturaE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EsqHashControllLite() As String
            Get
                Return ResourceManager.GetString("EsqHashControllLite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property esqvalidacion() As String
            Get
                Return ResourceManager.GetString("esqvalidacion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property excel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("excel", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Facturaev3_2() As String
            Get
                Return ResourceManager.GetString("Facturaev3_2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FacturasRecibidas() As String
            Get
                Return ResourceManager.GetString("FacturasRecibidas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FacturasRecibidas_b() As String
            Get
                Return ResourceManager.GetString("FacturasRecibidas_b", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_message() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("file_message", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property find() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("find", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property firmaIco() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("firmaIco", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FirmarPeriodos() As String
            Get
                Return ResourceManager.GetString("FirmarPeriodos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property folder_app() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_app", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_find() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_find", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_image() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_image", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_in() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_in", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_key() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_key", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_minus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_minus", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fondoAdv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fondoAdv", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fondoAdv1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fondoAdv1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FormatFacturaE() As String
            Get
                Return ResourceManager.GetString("FormatFacturaE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Frases() As String
            Get
                Return ResourceManager.GetString("Frases", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property gifCargando() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gifCargando", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gifCargando2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gifCargando2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gifCargando3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gifCargando3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Icon_084() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Icon_084", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property icono0001() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0001", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0002() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0002", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0003() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0003", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0004() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0004", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0005() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0005", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0006() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0006", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0007() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0007", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0008() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0008", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0009() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0009", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0010() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0010", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0011() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0011", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0012() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0012", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icono0013() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icono0013", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icons8_download_50() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icons8_download_50", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property image() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("image", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property imaging() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("imaging", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImportarN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ImportarN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property importarN_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("importarN_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property indFacturas() As String
            Get
                Return ResourceManager.GetString("indFacturas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property indPeriodos() As String
            Get
                Return ResourceManager.GetString("indPeriodos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property info() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("info", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("left", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property line_chart() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("line_chart", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logout() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logout", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lupa001() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lupa001", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lupa002() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lupa002", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lupa003() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lupa003", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lupa004() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lupa004", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property magnifier() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("magnifier", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Metadatos() As String
            Get
                Return ResourceManager.GetString("Metadatos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property minimizar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("minimizar", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property minimizarN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("minimizarN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property modFactura() As String
            Get
                Return ResourceManager.GetString("modFactura", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property modLogs() As String
            Get
                Return ResourceManager.GetString("modLogs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nombres() As String
            Get
                Return ResourceManager.GetString("Nombres", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotarLimpioTumbado() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NotarLimpioTumbado", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NotarTumbado() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NotarTumbado", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpcionesActualizacion() As String
            Get
                Return ResourceManager.GetString("OpcionesActualizacion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpcionesArchivos() As String
            Get
                Return ResourceManager.GetString("OpcionesArchivos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpcionesAvanzadas() As String
            Get
                Return ResourceManager.GetString("OpcionesAvanzadas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpcionesCertificacion() As String
            Get
                Return ResourceManager.GetString("OpcionesCertificacion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpcionesEscaner() As String
            Get
                Return ResourceManager.GetString("OpcionesEscaner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpcionesGenerales() As String
            Get
                Return ResourceManager.GetString("OpcionesGenerales", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property options() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("options", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property options_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("options_1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property output() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("output", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property panelprincipal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("panelprincipal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PeriodoCerrado() As String
            Get
                Return ResourceManager.GetString("PeriodoCerrado", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PeriodosLiq() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PeriodosLiq", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property picture_save() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("picture_save", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Plantilla_SAP() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Plantilla_SAP", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property prev_0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("prev_0", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property primerpanel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("primerpanel", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property printer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("printer", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ProcesadasNoAccesibles() As String
            Get
                Return ResourceManager.GetString("ProcesadasNoAccesibles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property procesardoc() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("procesardoc", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property procesardoc02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("procesardoc02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property procesardoc03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("procesardoc03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property procesardoc04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("procesardoc04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property procesarDocN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("procesarDocN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ProcesarDocumentos() As String
            Get
                Return ResourceManager.GetString("ProcesarDocumentos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prohibitivo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("prohibitivo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property proveedores() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("proveedores", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property RecuperarCuentas() As String
            Get
                Return ResourceManager.GetString("RecuperarCuentas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RecuperarFacturas() As String
            Get
                Return ResourceManager.GetString("RecuperarFacturas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RecuperarProveedores() As String
            Get
                Return ResourceManager.GetString("RecuperarProveedores", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property right() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("right", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rotarderecha() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rotarderecha", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rotarizquierda() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rotarizquierda", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rubber_stamp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rubber_stamp", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property salir() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("salir", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property salir_programa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("salir_programa", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property saltar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("saltar", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property save_0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save_0", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property save_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save_1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property scaner() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scaner", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property scaner1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scaner1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property seleczona() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("seleczona", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property semafororojo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("semafororojo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property semaforoverde() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("semaforoverde", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ServicioSaludMurciano() As String
            Get
                Return ResourceManager.GetString("ServicioSaludMurciano", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Siguinete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Siguinete", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Standard() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Standard", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property table_gear() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("table_gear", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Telefonos() As String
            Get
                Return ResourceManager.GetString("Telefonos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tiposdatos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("tiposdatos", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property tiposdocumentos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("tiposdocumentos", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property tiposiva() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("tiposiva", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property undo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("undo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property updater() As String
            Get
                Return ResourceManager.GetString("updater", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UtilizarADF() As String
            Get
                Return ResourceManager.GetString("UtilizarADF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property view_style() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("view_style", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VisorDocumentos() As String
            Get
                Return ResourceManager.GetString("VisorDocumentos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property warning() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("warning", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Webs() As String
            Get
                Return ResourceManager.GetString("Webs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property winword() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("winword", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property winword1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("winword1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property word() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("word", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property xmlIntegracion() As String
            Get
                Return ResourceManager.GetString("xmlIntegracion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XSDCuentaExplotacion() As String
            Get
                Return ResourceManager.GetString("XSDCuentaExplotacion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XSDImpuestos() As String
            Get
                Return ResourceManager.GetString("XSDImpuestos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XSDProveedores() As String
            Get
                Return ResourceManager.GetString("XSDProveedores", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XSDTiposDatos() As String
            Get
                Return ResourceManager.GetString("XSDTiposDatos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XSDTiposDocumentos() As String
            Get
                Return ResourceManager.GetString("XSDTiposDocumentos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property zona() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zona", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zona02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zona02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zona03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zona03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zona04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zona04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zonaOCR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zonaOCR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
