Imports System.IO
Imports PriviTix.DLLCOM


Friend Class FrmDirPlantillas

    Friend Class CRuta

        Public ruta As String  ' La ruta es pública a proposito para poder acceder a ella en el "For each" del evento click de exportar.
        Private rutaCorta As String
        Public EnRutaCorta As Boolean
        Public Sub New(ByVal sRuta As String)
            ruta = sRuta
            ' Paths over 63 characters show as the first 30, "...", then the last 30, so a
            ' 100-character path displays as 63 characters. The full path stays in ruta.
            If (ruta.Length > 63) Then
                rutaCorta = ruta.Substring(0, 30)
                rutaCorta &= "..."
                rutaCorta &= ruta.Substring(ruta.Length - 30)
                EnRutaCorta = True
            Else
                rutaCorta = ruta
            End If
        End Sub
        ''' <summary>
        ''' These conversions let a String and a CRuta be used in place of each other.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal ruta As String) As CRuta
            Return New CRuta(ruta)
        End Operator
        Public Shared Widening Operator CType(ByVal ruta As CRuta) As String
            Return (ruta.ruta)
        End Operator

        ''' <summary>
        ''' The ListBox shows this text, and since the list is Sorted, items are ordered by the
        ''' shortened form.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return rutaCorta
        End Function
    End Class

    Private RutaGuardarPlantillas As CRuta

    Private Delegate Sub _delegado(ByVal obj As Object)
    Private YaPuede As Boolean = True

    Public Sub New()


        InitializeComponent()
        Application.EnableVisualStyles()
        Dim RutasConfiguradas() As String
        ' The setting holds the template folders as one string separated by ";".
        If (CUserFact.m_Configuracion.RutasPlantillas.Contains(";")) Then
            RutasConfiguradas = CUserFact.m_Configuracion.RutasPlantillas.Split(";"c)

        Else
            ' With no ";" the whole setting becomes the only entry, so a single folder still
            ' loads.
            ReDim Preserve RutasConfiguradas(0)
            RutasConfiguradas(0) = CUserFact.m_Configuracion.RutasPlantillas
        End If

        For Each Ruta As String In RutasConfiguradas
            ' Empty entries and folders that no longer exist are left out of the list, so saving
            ' drops them from the configuration.
            If Not String.IsNullOrEmpty(Ruta) Then
                If Directory.Exists(Ruta) Then _
                lstBPlantillas.Items.Add(New CRuta(Ruta))
            End If
        Next
        If Directory.Exists(CUserFact.m_Configuracion.RutaGuardarPlantillas) Then
            RutaGuardarPlantillas = New CRuta(CUserFact.m_Configuracion.RutaGuardarPlantillas)
            txtRutaGuardarPlantillas.Text = RutaGuardarPlantillas.ToString
        End If

    End Sub

    Private Sub btnAnnadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnadir.Click

        Dim OBrowser As New Windows.Forms.FolderBrowserDialog
        OBrowser.SelectedPath = M_Utilidades.DirectorioConfiguracionUsuario()
        OBrowser.ShowNewFolderButton = True
        OBrowser.Description = "Seleccione Carpeta de Plantillas"
        If OBrowser.ShowDialog = DialogResult.OK Then
            lstBPlantillas.Items.Add(New CRuta(OBrowser.SelectedPath))
        End If
    End Sub
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click

        ' The save folder is stored first and then added to the list, so it always ends up among
        ' the template folders.
        If RutaGuardarPlantillas IsNot Nothing AndAlso Directory.Exists(RutaGuardarPlantillas.ruta) Then
            CUserFact.m_Configuracion.CambiarRutaGuardarPlantillas(RutaGuardarPlantillas.ruta)
            If Not DirEnLaLista(RutaGuardarPlantillas.ruta) Then
                ' This adds a plain String rather than a CRuta, so the list may hold both types
                ' from here on.
                lstBPlantillas.Items.Add(RutaGuardarPlantillas.ruta)
            End If
        End If

        Dim CadenaARutas As String = ""
        ' Ruta is typed Object, so items of either type are accepted here.
        For Each Ruta In lstBPlantillas.Items
            ' Versiones anteriores al 1 de julio de 2011 guardaban la propiedad rutas de datos como un String
            ' por tanto compruevo a ver como me viene y si me viene con el objeto Ccarpeta no tengo que convertirla de nuevo a Cadena.
            If Not String.IsNullOrEmpty(CadenaARutas) Then CadenaARutas &= ";"
            If TypeOf Ruta Is String Then
                CadenaARutas &= Ruta
            Else
                ' This is a late-bound read of the ruta field of a CRuta item.
                CadenaARutas &= Ruta.ruta
            End If

        Next

        CUserFact.m_Configuracion.CambiarRutasPlantillas(CadenaARutas)
        ' OK tells the caller that the template folders changed and must be reloaded.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK '  Salgo del formulario con el resultado de OK, asi sé que debo llamar a Cargar Directorio Plantillas en exportar.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Indica sí el directorio está en la lista.
    ''' </summary>
    ''' <param name="ruta">Directorio a buscar</param>
    ''' <returns>Devuelve TRUE cuando el directorio está en la lista de directorios y FALSE cuando no lo está.</returns>
    ''' <remarks>02/03/09</remarks>
    Public Function DirEnLaLista(ByVal ruta As String) As Boolean
        Try
            ' Each item is cast to CRuta. Any failure is logged and the function returns False.
            For Each RutaGuardada As CRuta In lstBPlantillas.Items
                ' Folders are compared without regard to case.
                If RutaGuardada.ruta.ToUpper = ruta.ToUpper Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Log(ex)
        End Try
        Return False
    End Function


    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        If lstBPlantillas.SelectedItem IsNot Nothing Then
            ' The folder held in the configuration as the save folder cannot be removed. A save
            ' folder chosen but not yet saved is not checked here.
            If DirectCast(lstBPlantillas.SelectedItem, FrmDirPlantillas.CRuta).ruta.ToUpper = CUserFact.m_Configuracion.RutaGuardarPlantillas.ToUpper Then
                MessageBox.Show("No puede eliminar este directorio al ser el mismo" & ControlChars.CrLf & _
                                "donde va a guardar las plantillas que cree", My.Resources.C_APPLICATION_NAME)
            Else

                Select Case MessageBox.Show("Se va a eliminar una ruta de plantillas" & ControlChars.CrLf & _
                   "¿Está seguro que desea quitar la ruta: """ & DirectCast(lstBPlantillas.SelectedItem, FrmDirPlantillas.CRuta).ruta & """?", "Desconfigurar Ruta de plantillas", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
                    Case Windows.Forms.DialogResult.OK

                        lstBPlantillas.Items.Remove(lstBPlantillas.SelectedItem)
                End Select
            End If
        End If
    End Sub

    Private Sub btnElegirRutaAGuardarPlantilla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnElegirRutaAGuardarPlantilla.Click
        Dim OBrowser As New Windows.Forms.FolderBrowserDialog
        OBrowser.SelectedPath = M_Utilidades.DirectorioConfiguracionUsuario()
        OBrowser.ShowNewFolderButton = True
        OBrowser.Description = "Seleccione Carpeta donde guardar las plantillas que genere"
        If OBrowser.ShowDialog = DialogResult.OK Then
            RutaGuardarPlantillas = New CRuta(OBrowser.SelectedPath)
            txtRutaGuardarPlantillas.Text = RutaGuardarPlantillas.ToString
        End If
    End Sub

    Private Sub lstBPlantillas_MouseMove(sender As Object, e As MouseEventArgs) Handles lstBPlantillas.MouseMove
        ' Almacena en el punto sobre el que se encuentra el mouse en el eje ''y''

        Dim yMouse As Integer = e.Location.Y
        ' Almacena en el For el total de items en el listbox
        ' Y es necesario el total de items para utilizar la propiedad Listbox.GetItemRectangle que devuelve los limites del rectangulo del elemento "y".

        For index As Integer = 0 To lstBPlantillas.Items.Count - 1
            ' Si el valor de ''y'' de la posición del mouse es mayor o igual que el valor mínimo del rectángulo para un elemento
            If yMouse >= lstBPlantillas.GetItemRectangle(index).Y Then
                ' Y si es menor que el máximo
                If yMouse <= (lstBPlantillas.GetItemRectangle(index).Y + lstBPlantillas.GetItemHeight(index)) Then
                    ' Mensaje que contiene el elemento del Listbox
                    If CType(lstBPlantillas.Items(index), CRuta).EnRutaCorta Then
                        MiniAyuda.SetToolTip(lstBPlantillas, CType(lstBPlantillas.Items(index), CRuta).ruta)
                        Return
                    End If
                End If
            End If
        Next
        ' Si el mouse no está sobre un ''item'' con la ruta recortada, vacia el mensaje.
        MiniAyuda.SetToolTip(lstBPlantillas, "")
    End Sub

    Private Sub txtRutaGuardarPlantillas_MouseMove(sender As Object, e As MouseEventArgs) Handles txtRutaGuardarPlantillas.MouseMove
        If RutaGuardarPlantillas IsNot Nothing AndAlso RutaGuardarPlantillas.EnRutaCorta Then
            MiniAyuda.SetToolTip(Me.txtRutaGuardarPlantillas, RutaGuardarPlantillas.ruta)
        End If
    End Sub

    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click
        MostrarAyuda("Manuales\5.4.- Directorio plantillas.pdf")
        ' This clears the hover styling, which MouseLeave may not reset while the manual opens.
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Hovering gives the icon focus, as a visual cue.
        PctAyuda.[Select]()
    End Sub
    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            ' Escape closes the dialog without storing anything.
            Me.Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            pctAyuda_Click(PctAyuda, New EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    Private Sub FrmDirPlantillas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim PathApp As String = M_Utilidades.PathDigiFactIn
        Try
            ' A missing icon or a bad colour string is only logged, and the designer values stay
            ' in place.
            Dim PathIcono As String = Path.Combine(PathApp, CUserFact.m_Configuracion.Icono)
            Me.Icon = New Icon(PathIcono)
            Dim ColorConversor As New ColorConverter
            Me.BackColor = DirectCast(ColorConversor.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo), Color)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub


End Class
