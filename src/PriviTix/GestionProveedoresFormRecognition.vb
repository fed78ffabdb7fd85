''' <summary>
''' Works out the supplier of a recognized invoice from the form-recognizer result, on the rule that
''' the supplier is whichever party is not the account's own company. The constructor stores the
''' result and the account. GetDatosProveedor then fills the public ResProveedor, which callers
''' read.
''' </summary>
Public Class GestionProveedoresFormRecognition
    Public ResProveedor As New DLLCOM.CProveedor
    Private _CuentaExplotacion As DLLCOM.CCuentaExplotacion

    Private _ResultadoDatos As ObmezaFormRecognizerModel
    Public Property ResultadoDatos As ObmezaFormRecognizerModel
        Get
            Return _ResultadoDatos
        End Get
        Set(value As ObmezaFormRecognizerModel)

        End Set
    End Property

    Sub New(ByVal ResulOcrJsonActual As ObmezaFormRecognizerModel, ByVal CuentaExplotacion As DLLCOM.CCuentaExplotacion)

        _ResultadoDatos = ResulOcrJsonActual
        _CuentaExplotacion = CuentaExplotacion
    End Sub
    Private Sub RellenarDatosProveedorConDatosClienteVendedor()
       
        ' The customer side is tried first, and tax IDs are cleaned with LimpiarCaracteresCIF
        ' before being compared with the account NIF. Example: if the customer ID equals the
        ' account NIF, the vendor ID and address are used instead.
        If Not IsNothing(_ResultadoDatos.CustomerTaxId) AndAlso _CuentaExplotacion.NIF <> M_Utilidades.LimpiarCaracteresCIF(_ResultadoDatos.CustomerTaxId) Then
            'Actualizo datos del Proveedor
            ResProveedor.NIF =  M_Utilidades.LimpiarCaracteresCIF(_ResultadoDatos.CustomerTaxId)
            ResProveedor.Direccion = _ResultadoDatos.CustomerAddress

        ElseIf Not IsNothing(_ResultadoDatos.VendorTaxId) AndAlso _CuentaExplotacion.NIF <> M_Utilidades.LimpiarCaracteresCIF(_ResultadoDatos.VendorTaxId) Then
            ResProveedor.NIF = M_Utilidades.LimpiarCaracteresCIF(_ResultadoDatos.VendorTaxId)
            ResProveedor.Direccion = _ResultadoDatos.VendorAddress
        End If

        ' Names are chosen separately from the tax ID and compared uncleaned, so the name and the
        ' NIF may come from different parties.
        If Not IsNothing(_ResultadoDatos.CustomerName) AndAlso _CuentaExplotacion.Nombre <> _ResultadoDatos.CustomerName Then
            ResProveedor.Nombre = _ResultadoDatos.CustomerName
        ElseIf Not IsNothing(_ResultadoDatos.VendorName) AndAlso _CuentaExplotacion.Nombre <> _ResultadoDatos.VendorName Then
            ResProveedor.Nombre = _ResultadoDatos.VendorName

        End If
        ' Recipient names are a fallback, used only when neither party name was taken.
        If String.IsNullOrEmpty(ResProveedor.Nombre) Then


            If Not IsNothing(_ResultadoDatos.CustomerAddressRecipient) AndAlso _CuentaExplotacion.Nombre <> _ResultadoDatos.CustomerAddressRecipient Then
                ResProveedor.Nombre = _ResultadoDatos.CustomerAddressRecipient
            ElseIf Not IsNothing(_ResultadoDatos.VendorAddressRecipient) AndAlso _CuentaExplotacion.Nombre <> _ResultadoDatos.VendorAddressRecipient Then
                ResProveedor.Nombre = _ResultadoDatos.VendorAddressRecipient


            End If
        End If


    End Sub
    
    Public Sub GetDatosProveedor()

        RellenarDatosProveedorConDatosClienteVendedor()

    End Sub
   
End Class
