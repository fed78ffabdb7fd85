' Finishes editing the OCR template passed to the constructor. Save fills in any blank supplier
' date or number format from the template's zones, then saves in place. Save As prompts for a new
' name and repeats the prompt while comprobarNombreArchivo rejects it. Cancel reports a user
' cancellation and closes. Every handler reads Plantilla, so the form must be built with a
' template, and errors are logged and shown in a message box instead of propagating.
Imports PriviTix.DLLCOM
Friend Class FrmPlantillaMod

    ''' <summary>
    ''' Set only in the constructor and shared by all three button handlers.
    ''' </summary>
    Private Plantilla As DLLCOM.CPlantillaOCR
    Public Sub New(ByVal pat As DLLCOM.CPlantillaOCR)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Plantilla = pat

    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Try
            ' Only an empty format is filled. The first zone whose data type text is "Fecha"
            ' supplies it, and if no zone matches it stays empty.
            If Plantilla.Proveedor.FactFormatoFecha = "" Then
                For Each zona As CZona In Plantilla.Zonas

                    If zona.Dato.Tipo.Texto = "Fecha" Then
                        Plantilla.Proveedor.FactFormatoFecha = zona.Dato.Formato
                        Exit For
                    End If
                Next
            End If

            ' Same rule for the document-number format, taken from the first zone typed "Nº Doc.".
            If Plantilla.Proveedor.FactFormatoNumero = "" Then
                For Each zona As CZona In Plantilla.Zonas
                    If zona.Dato.Tipo.Texto = "Nº Doc." Then
                        Plantilla.Proveedor.FactFormatoNumero = zona.Dato.Formato
                        Exit For
                    End If
                Next

            End If

            ' The formats are filled before saving so they are stored with the template. The form
            ' closes only if the save does not throw.
            Plantilla.GuardarPlantilla()
            Me.Close()

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnGuardaComo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardaComo.Click
        Try
            Dim Nombre As String
            ' The proposed name starts from the document type, "_" and the current year, and
            ' ComprobarNombrePlantilla turns that base into the suggested name.
            Dim FechaBase As String = Plantilla.TipoDocumento.Tipo & "_" & Now.Year
            Nombre = ComprobarNombrePlantilla(Plantilla, FechaBase)
            Dim f As FrmInputBox
            f = New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
            f.txtEntrada.Text = Nombre
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Nombre = f.txtEntrada.Text
                f.Dispose()
                ' Each retry pre-fills the rejected name so the user can edit it instead of
                ' retyping it.
                Do While comprobarNombreArchivo(Nombre) = False
                    MsgBox("El nombre de la plantilla no es válido, porque es igual al nombre de un dispositivo de Windows" & vbCrLf & vbCrLf & "Introduzca otro nombre para la plantilla", MsgBoxStyle.Exclamation, "Nombre de plantilla no válido")
                    f = New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
                    f.txtEntrada.Text = Nombre
                    ' Cancelling a retry reports the cancellation and leaves without saving, and
                    ' the form stays open.
                    If f.ShowDialog <> Windows.Forms.DialogResult.OK Then
                        f.Dispose()
                        CUserFact.MensajesError = "Cancelado por el usuario"
                        MostrarErrores()
                        Exit Sub
                    End If
                    Nombre = f.txtEntrada.Text
                    f.Dispose()
                Loop
                Plantilla.GuardarPlantillaComo(Nombre)
                Me.Close()
            Else
                ' Cancelling the first prompt takes the same path, and unlike btnCancelar it does
                ' not close the form.
                f.Dispose()
                CUserFact.MensajesError = "Cancelado por usuario"
                MostrarErrores()
                Exit Sub
            End If

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub FrmPlantillaMod_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Mpath As String
        Dim IconoPath As String

        Me.Text = CUserFact.m_Configuracion.NombrePrograma & " Plantilla Modificada"
        Mpath = PathDigiFactIn()
        Try
            '16/12/2009
            'cambiar el icono 
            IconoPath = System.IO.Path.Combine(Mpath, CUserFact.m_Configuracion.Icono)
            Dim MIocono As System.Drawing.Icon
            ' A missing or invalid icon file throws here, and the background colour below is then
            ' skipped because it shares this Try.
            MIocono = New Drawing.Icon(IconoPath)
            Me.Icon = MIocono
            '13/12/2012
            ' Cambiar el color del fondo
            Dim MiColor As Drawing.ColorConverter = New Drawing.ColorConverter
            ' ColorConverter accepts colour names or numeric colour strings, and an unparseable
            ' value throws into the same handler.
            Me.BackColor = MiColor.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Unlike the Save As cancellations, this path closes the form after reporting.
        CUserFact.MensajesError = "Cancelado por el usuario"
        MostrarErrores()
        Me.Close()
    End Sub
End Class
