' Collects acronym and description for a tax type, appends a new ColTiposIVA built from them to
' the shared CUserFact.ColTiposIVA array, saves the whole array and closes with OK. On load it
' takes title, icon and background colour from CUserFact.m_Configuracion.
Imports System.IO
Imports PriviTix.DLLCOM

Friend Class FrmColTipoIVA
    ''' <summary>
    ''' Set only after both fields pass validation, so the caller can read the created item.
    ''' </summary>
    Friend TiposIVACreado As DLLCOM.ColTiposIVA

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        If String.IsNullOrEmpty(txtSiglas.Text) Then

            M_Global.Advertencia("Debe introducir unas Siglas para el Tipo de Impuesto")

            txtSiglas.Focus()
            Exit Sub
        End If

        If String.IsNullOrEmpty(txtDescripcion.Text) Then

            M_Global.Advertencia("Debe introducir una descripción para el Tipo de Impuesto")

            txtDescripcion.Focus()
            Exit Sub
        End If

        TiposIVACreado = New DLLCOM.ColTiposIVA(txtSiglas.Text, txtDescripcion.Text)

        Dim VL_NumeroTIposIVA As Integer = 0

        ' When the array is Nothing the count stays 0, so the ReDim below creates a one-element
        ' array.
        If CUserFact.ColTiposIVA IsNot Nothing Then

            VL_NumeroTIposIVA = CUserFact.ColTiposIVA.Length

        End If

        ' Upper bound equals the old length, so three items become indices 0 to 3 and slot 3 takes
        ' the new entry.
        ReDim Preserve CUserFact.ColTiposIVA(VL_NumeroTIposIVA)


            CUserFact.ColTiposIVA(VL_NumeroTIposIVA) = TiposIVACreado

        M_Utilidades.GuardarTiposIva(CUserFact.ColTiposIVA)

        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()


    End Sub

    Private Sub FrmColTipoIVA_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = CUserFact.m_Configuracion.NombrePrograma + " Tipo de Impuestos"

        Dim VL_PathDigiFactIn = PathDigiFactIn()

        ' Errors are only logged; a failed icon load also skips the background colour.
        Try
            Dim VL_rutaCompleta As String = Path.Combine(VL_PathDigiFactIn, CUserFact.m_Configuracion.Icono)
            ' Cargar el icono desde el archivo ICO
            Dim MyFormIcon As New System.Drawing.Icon(VL_rutaCompleta)

            ' Asignar el icono cargado al formulario
            Me.Icon = MyFormIcon

            Dim converter As ColorConverter = New ColorConverter()

            Me.BackColor = DirectCast(converter.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo), Color)

        Catch ex As Exception

            M_Global.Log(ex)

        End Try
    End Sub
End Class
