Imports System.IO
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' Editors of document types, suppliers, accounts and VAT types, driven through their buttons
''' under Xvfb; a modal dialog they open is answered by a timer, as a user would.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixMaestrosTests

    <Fact>
    Public Sub FrmEdTiposDocumentos_AnnadeYGuardaUnTipo()
        PriviTixProcesoTests.PrepararSesion()
        Dim tipo = "Ticket " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Using f As New FrmEdTiposDocumentos()
            f.Show()
            PriviTixProcesoTests.Responder(Of TormeNia.FrmInputBox)(Sub(d)
                                                   d.txtEntrada.Text = tipo
                                                   d.DialogResult = DialogResult.OK
                                               End Sub)
            f.btnAnnadir.PerformClick()
            f.btnGuardar.PerformClick()
        End Using
        Assert.Contains(tipo, M_Utilidades.ObtenerTiposDocumentos(False).Cast(Of CTipoDocumento).Select(Function(t) t.Tipo))
    End Sub

    <Fact>
    Public Sub FrmEdProveedores_RegistraDosProveedoresYLosGuarda()
        PriviTixProcesoTests.PrepararSesion()
        M_Utilidades.GuardarProveedores(New ColProveedores)
        Using f As New FrmEdProveedores()
            f.Show()
            ' With no suppliers stored the form opens in add mode.
            f.txtNif.Text = PriviTixProcesoTests.NifProveedor
            f.txtNombre.Text = "SUMINISTROS NORTE SL"
            f.btnAnnadir.PerformClick()
            f.btnAnnadir.PerformClick()
            f.txtNif.Text = "A87654323"
            f.txtNombre.Text = "PAPELERIA SUR SA"
            f.btnAnnadir.PerformClick()
            f.btnGuardar.PerformClick()
        End Using
        Assert.Equal("PAPELERIA SUR SA", M_Utilidades.ProveedorPorNif("A87654323").Nombre)
        Assert.Equal("SUMINISTROS NORTE SL", M_Utilidades.ProveedorPorNif(PriviTixProcesoTests.NifProveedor).Nombre)
    End Sub

    <Fact>
    Public Sub ChequearSiTieneCuentaExplotacion_PideLaPrimeraCuentaConFrmInicio()
        PriviTixProcesoTests.PrepararSesion()
        M_Utilidades.GuardarCuentasExplotacion(New ColCuentasExplotacion)
        PriviTixProcesoTests.Responder(Of FrmInicio)(Sub(d)
                                    d.txtNombreEmpresa.Text = "EMPRESA PRUEBA SL"
                                    d.txtNifEmpresa.Text = "B11111119"
                                    d.Button1.PerformClick()
                                End Sub)
        Assert.True(M_Utilidades.ChequearSiTieneCuentaExplotacion())
        Assert.Equal("EMPRESA PRUEBA SL", M_Utilidades.CuentaExplotacionPorNif("B11111119", True).Nombre)
    End Sub

End Class
