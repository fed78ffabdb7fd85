Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Cadenas
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PriviTix.Cadenas", GetType(Cadenas).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Alta de nuevo cliente.
        '''</summary>
        Friend Shared ReadOnly Property AddCuenta() As String
            Get
                Return ResourceManager.GetString("AddCuenta", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Añadir.
        '''</summary>
        Friend Shared ReadOnly Property AddProveedor() As String
            Get
                Return ResourceManager.GetString("AddProveedor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Indique si quiere cambiar el guardado a colocar de la cuenta.
        '''</summary>
        Friend Shared ReadOnly Property CambiaGuardaAColocar() As String
            Get
                Return ResourceManager.GetString("CambiaGuardaAColocar", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reconocimiento de Texto incompleto y guardado cancelado.
        '''</summary>
        Friend Shared ReadOnly Property OCRCompleto() As String
            Get
                Return ResourceManager.GetString("OCRCompleto", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Registro existente para proveedor.
        '''</summary>
        Friend Shared ReadOnly Property RegProveedor() As String
            Get
                Return ResourceManager.GetString("RegProveedor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Seleccione un documento.
        '''</summary>
        Friend Shared ReadOnly Property SeleccOCR() As String
            Get
                Return ResourceManager.GetString("SeleccOCR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Seleccione un documento en el panel Explorador.
        '''</summary>
        Friend Shared ReadOnly Property SelectDocument() As String
            Get
                Return ResourceManager.GetString("SelectDocument", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Seleccione un proveedor.
        '''</summary>
        Friend Shared ReadOnly Property SelectProveedor() As String
            Get
                Return ResourceManager.GetString("SelectProveedor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Seleccione una zona de texto (Rectángulo) en la factura y asocie a un campo.
        '''</summary>
        Friend Shared ReadOnly Property SelecZona() As String
            Get
                Return ResourceManager.GetString("SelecZona", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No hay imagen.
        '''</summary>
        Friend Shared ReadOnly Property SinImagen() As String
            Get
                Return ResourceManager.GetString("SinImagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Indique si quiere cambiar las cadenas de búsqueda de la plantilla, teniendo en cuenta que se alteraría su capacidad para reconocer los documentos..
        '''</summary>
        Friend Shared ReadOnly Property TextoPlantillas() As String
            Get
                Return ResourceManager.GetString("TextoPlantillas", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Plantilla existente.
        '''</summary>
        Friend Shared ReadOnly Property TituloPlantilas() As String
            Get
                Return ResourceManager.GetString("TituloPlantilas", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Zona ya registrada.
        '''</summary>
        Friend Shared ReadOnly Property TitulosZonas() As String
            Get
                Return ResourceManager.GetString("TitulosZonas", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
