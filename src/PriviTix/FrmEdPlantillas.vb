' Lists the OCR templates (.pla4 files) for one supplier and document type and lets the user add,
' rename and delete them. The constructor collects template roots from the configuration and scans
' each for a folder matching the supplier's NIF, then a subfolder for the document type. Each
' template becomes a CPlantillaOCR sharing the form's imaging control. The four-argument overload
' can require a selection before the dialog returns OK. Deleting removes the template file,
' retrying while it is locked, and then its companion folder; errors are logged and mostly shown
' in a message box.
Imports PriviTix.DLLCOM

Friend Class FrmEdPlantillas
    ''' <summary>
    ''' Declared without a type, so it is Object and stays Nothing unless the four-argument
    ''' constructor sets it; CBool(Nothing) is False, so by default saving does not require a
    ''' selection.
    ''' </summary>
    Private ForzarSeleccion
    Private Proveedor As CProveedor
    Private TipoDoc As CTipoDocumento
    Private ReadOnly CntrlEdImg As CntrlEditImaging
    Public Sub New(CntrlEdImg As CntrlEditImaging, proveedor As CProveedor, tipodoc As CTipoDocumento)

        ' This call is required by the designer.
        InitializeComponent()

        Try
            Me.CntrlEdImg = CntrlEdImg
            Application.EnableVisualStyles()

            Me.Proveedor = proveedor
            Me.TipoDoc = tipodoc
            ' With either argument missing the list stays empty, and the four-argument overload
            ' then opens the add dialog straight away.
            If Proveedor Is Nothing OrElse TipoDoc Is Nothing Then Return

            Dim UserPlantillas() As String
            ' RutasPlantillas holds roots separated by ';', so "C:\A;D:\B" gives two roots;
            ' without a ';' the whole value becomes one root.
            If CUserFact.m_Configuracion.RutasPlantillas.Contains(";") Then
                UserPlantillas = CUserFact.m_Configuracion.RutasPlantillas.Split(";")
            Else
                ReDim UserPlantillas(0)
                UserPlantillas(0) = CUserFact.m_Configuracion.RutasPlantillas
            End If

            Try
                ' This is a case-insensitive entry-by-entry match against the root list.
                If Not Array.Exists(UserPlantillas, Function(r As String) String.Equals(r, CUserFact.m_Configuracion.RutaGuardarPlantillas, StringComparison.OrdinalIgnoreCase)) Then
                    ' The save root is appended only when it is not already listed, so it is
                    ' scanned once; ReDim Preserve grows the array by one, e.g. two roots become
                    ' indices 0 to 2.
                    Dim lByReUserPlantillas As Integer = UserPlantillas.Length
                    ReDim Preserve UserPlantillas(lByReUserPlantillas)
                    UserPlantillas(lByReUserPlantillas) = CUserFact.m_Configuracion.RutaGuardarPlantillas
                End If
            Catch ex As Exception
                M_Global.Log(ex)
            End Try

            For Each lUserPlantillas As String In UserPlantillas
                Try
                    Dim pos As Integer = 0
                    ' Only the first matching folder is used; if none matches, indexing (0)
                    ' throws, and the per-root catch logs it and moves on to the next root.
                    Dim DirProveedor As String = System.IO.Directory.GetDirectories(lUserPlantillas, Proveedor.NIF)(0)
                    Dim DirTipoDoc As String = System.IO.Directory.GetDirectories(DirProveedor, TipoDoc.Tipo)(0)
                    Dim ListaPlas() As String = System.IO.Directory.GetFiles(DirTipoDoc, "*.pla4")
                    ' pos restarts at 0 for each root. A template whose Nombre equals an item
                    ' already listed (case-sensitive here) gets AgnadirNumeroPla(pos). For
                    ' example, "Factura" found in a second root is given number 0, and only the
                    ' first clash is checked.
                    For Each PathPlantilla As String In ListaPlas
                        Dim plantilla As New CPlantillaOCR(CntrlEdImg, PathPlantilla, TipoDoc, Proveedor)
                        For Each lpla As Object In lstBPlantillas.Items
                            If TypeOf lpla Is CPlantillaOCR Then
                                If (CType(lpla, CPlantillaOCR).Nombre = plantilla.Nombre) Then
                                    plantilla.AgnadirNumeroPla(pos)
                                    pos = pos + 1
                                    Exit For
                                End If
                            End If
                        Next
                        lstBPlantillas.Items.Add(plantilla)
                    Next
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try
            Next
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Public Sub New(cnttlEdImg As CntrlEditImaging, Proveedor As CProveedor, TipoDoc As CTipoDocumento, Seleccionar As Boolean)
        Me.New(cnttlEdImg, Proveedor, TipoDoc)
        Me.ForzarSeleccion = Seleccionar
        ' Preselects the first template so the caller has a selection if the user accepts at once.
        If lstBPlantillas.Items.Count > 0 Then
            lstBPlantillas.SelectedIndex = 0
        Else
            ' No template was found, so the user is asked to create one immediately.
            btnAnnadir_Click(Me, New EventArgs)
        End If

        ' In this mode the save button is relabelled and given a new image to act as the place
        ' action.
        btnGuardar.Image = My.Resources.Colocar
        btnGuardar.TextImageRelation = TextImageRelation.TextBeforeImage
        btnGuardar.Text = My.Resources.Cadenas.CambiaGuardaAColocar
    End Sub

#Region "Eventos"
    Private Sub btnAnnadir_Click(sender As Object, e As EventArgs) Handles btnAnnadir.Click
        Try
            Dim f As New FrmInputBox("Introduzca Nombre de la Plantilla a Crear", "Añadir Plantillas")
            If f.ShowDialog() = DialogResult.OK Then
                ' The template is saved to disk before it is listed, so a failed save throws and
                ' it never appears in the list.
                Dim Plantilla As New CPlantillaOCR(CntrlEdImg, f.txtEntrada.Text, TipoDoc, Proveedor)
                Plantilla.GuardarPlantilla()
                lstBPlantillas.Items.Add(Plantilla)
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Sub btnCambiar_Click(sender As Object, e As EventArgs) Handles btnCambiar.Click
        Try
            If lstBPlantillas.SelectedItem Is Nothing Then Exit Sub
            Dim f As New FrmInputBox("Cambie el nombre de la plantilla", "Cambiar Nombre Plantillas")
            f.txtEntrada.Text = lstBPlantillas.SelectedItem.ToString
            If f.ShowDialog() = DialogResult.OK Then
                Try
                    ' isInList compares without case, so renaming to the current name, or to the
                    ' same name with different case, is refused.
                    If isInList(f.txtEntrada.Text) Then
                        MessageBox.Show("El nombre introducido ya está en la lista", "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    Else
                        Dim plantilla As CPlantillaOCR = lstBPlantillas.SelectedItem
                        plantilla.CambiarNombre(f.txtEntrada.Text)
                        ' Reassigning the same object at its index makes the ListBox redraw it
                        ' with the new name.
                        lstBPlantillas.Items.Item(lstBPlantillas.SelectedIndex) = plantilla
                    End If

                Catch ex As Exception
                    M_Global.Log(ex)
                End Try

            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Function isInList(nombre As String) As Boolean
        ' The loop casts every item to CPlantillaOCR, so any item of another type would throw.
        For Each pla As CPlantillaOCR In lstBPlantillas.Items
            If pla.Nombre.ToLower = nombre.ToLower() Then Return True
        Next
        Return False
    End Function
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' A selection is demanded only when the four-argument constructor passed True.
        If CBool(ForzarSeleccion) Then
            If lstBPlantillas.SelectedItem Is Nothing Then
                MessageBox.Show("Debe seleccionar una plantilla", "Selección de Tipo de Documento")
                Exit Sub
            End If
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        Try
            If lstBPlantillas.SelectedItem Is Nothing Then Exit Sub
            If MessageBox.Show("Se va a eliminar una Plantilla" & vbCrLf & "¿Está seguro que desea eliminar """ & lstBPlantillas.SelectedItem.ToString & """?", "Eliminar Plantilla", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.OK Then
                Dim plantilla As CPlantillaOCR = CType(lstBPlantillas.SelectedItem, CPlantillaOCR)

                ' Archivo de la Plantilla
                Dim WaitingDeleteFP As Boolean = False
                Try
                    'Si existe el archivo borramos
                    If System.IO.File.Exists(plantilla.DireccionEnDisco) Then

                        ' At most 5 attempts are made, sleeping 500 ms before each retry (about 2
                        ' s in all). Only IOException is retried; any other exception leaves
                        ' WaitingDeleteFP False and is caught below, so the folder step still
                        ' runs.
                        Dim i As Integer = 0
                        Do
                            Try
                                If i > 0 Then System.Threading.Thread.Sleep(500)
                                i += 1
                                System.IO.File.Delete(plantilla.DireccionEnDisco)
                                WaitingDeleteFP = False
                            Catch ex As System.IO.IOException
                                WaitingDeleteFP = True
                            End Try
                        Loop While If(i >= 5, False, WaitingDeleteFP)
                    End If
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try

                ' Directorio con los archivos de la Plantilla
                If Not WaitingDeleteFP Then
                    ' The companion folder has the file's name without its extension, e.g.
                    ' C:\P\Factura.pla4 gives C:\P\Factura.
                    Dim PathDirDesc As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(plantilla.DireccionEnDisco), System.IO.Path.GetFileNameWithoutExtension(plantilla.DireccionEnDisco))
                    Dim DirInfo As New System.IO.DirectoryInfo(PathDirDesc)
                    ' If that folder does not exist, there is nothing more to delete.
                    If DirInfo.Exists Then
                        For Each DirFile In DirInfo.GetFiles("*.*")
                            ' Files go to the recycle bin and only error dialogs are shown.
                            ' DirInfo.Delete() without recursion throws if subfolders remain, and
                            ' the outer handler then leaves the item listed.
                            My.Computer.FileSystem.DeleteFile(DirFile.FullName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                        Next
                        DirInfo.Delete()
                    End If

                    ' The item is removed from the list only after the file and folder steps have
                    ' run.
                    lstBPlantillas.Items.Remove(lstBPlantillas.SelectedItem)
                Else
                    ' Reached when all 5 attempts hit an IOException; the folder and the list
                    ' entry are kept.
                    MsgBox("No se ha podido borrar la plantilla porque el archivo está bloqueado por otro proceso." & vbCrLf & "Archivo: " & plantilla.DireccionEnDisco, MsgBoxStyle.Exclamation, "Error al borrar la plantilla")
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click
        MostrarAyuda("Manuales\2.2.- Plantillas.pdf")
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Gives focus to the help icon while the pointer is over it.
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub
    ''' <summary>
    ''' Escape closes the dialog without setting DialogResult, so a modal caller sees Cancel. F1
    ''' opens the help and returns False, marking the key as not handled.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            pctAyuda_Click(Me.PctAyuda, New EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
        Return False
    End Function

#End Region

    Private Sub FrmEdPlantillas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The icon path from the configuration is resolved against the application folder.
        ' ColorDeFondo may be any string ColorConverter accepts, such as a colour name. A failure
        ' here is shown to the user, but the form still opens.
        Dim DirectorioPath As String = M_Utilidades.PathDigiFactIn()
        Try
            ' Establecemos el icono del formulario
            Dim rutaIcono As String = System.IO.Path.Combine(DirectorioPath, CUserFact.m_Configuracion.Icono)
            Dim Icono As New Icon(rutaIcono)
            Me.Icon = Icono

            Dim convertidor As New ColorConverter()
            Me.BackColor = convertidor.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
