Imports PriviTix.DLLCOM

Friend Class FrmSeleccionarArchivo
    ''' <summary>
    ''' Result read by the caller after DialogResult.OK. For PDF document types it holds the
    ''' converted TIFF path, never the PDF, which is why CmdAceptar only accepts TIF extensions.
    ''' </summary>
    Public rutaImagenTiff As String
    Public pcarpetaorigen As String
    Private strDirArchiSeleccionado As String
    Private bSeleccionRectangulo As Boolean
    Private bRecorteRectangulo As Boolean
    Dim _TipoDoc As CTipoDocumento
    ' Tamaños por defecto de los objetos en la ventana
    Const C_Tope_btnDesp1 As Integer = 157 'Tamaño por defecto del botón de separación con el panel de selección de archivo
    Const C_Tamaño_pnSelecArchivo As Integer = 156 'Tamaño por defecto del panel de selección de archivo
    Const C_MinimoTamañoImaging As Integer = 250
    Const C_Left_PN_Imaging As Integer = 162
#Region "Desplazamiento Leteral"
    Dim bYaDesplazado1 As Boolean
    Dim bDesplazarbarra1 As Boolean
#End Region
#Region "Desplazamiento Vertical"
    Const C_BtnDsp2 As Integer = 170 'Posicion Inicial en la que se ubica el botón de desplazamiento
    Const C_PosDirIni As Integer = 141 ' Posicion inicial del direcctorio
    Const C_PosFileIni As Integer = 178
    Const C_MinimPosFile As Integer = 100
    Dim bYaDesplazado2 As Boolean
    Dim bDesplazarbarra2 As Boolean
    Const C_BordeSuperior As Integer = 30 'Borde del form actual
#End Region
    Public Sub New(directorioInicial As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        CntrlEditImaging1.Tipo = CntrlEditImaging.TipoEntrada.SelecArchivo
        ' Ayuda a tomar los botones de modo visual en Windows.
        Call Application.EnableVisualStyles()

        ' Inicializa el formulario estableciendo el dispositivo, Archivos de imagen para que se trate
        ' y el directorio con el archivo por defecto.
        ' Si no existe el directorio se mira en la configuracion de los planificados
        If String.IsNullOrEmpty(directorioInicial) OrElse Not System.IO.Directory.Exists(directorioInicial) Then
            ' An empty or missing folder falls back to the configured NoProcesadas folder.
            directorioInicial = CUserFact.m_Configuracion.NoProcesadas
        End If

        ' GetPathRoot returns the drive part, e.g. "D:\" for "D:\Facturas".
        cmbDiscos.Drive = System.IO.Path.GetPathRoot(directorioInicial)
        twDirectorios.Path = directorioInicial
        lstbArchivos.Path = twDirectorios.Path

    End Sub
    Public Sub New(TipoDoc As CTipoDocumento)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        CntrlEditImaging1.Tipo = CntrlEditImaging.TipoEntrada.SelecArchivo
        ' Ayuda a tomar los botones de modo visual en Windows.
        Call Application.EnableVisualStyles()
        _TipoDoc = TipoDoc
        ' Inicializa el formulario estableciendo el dispositivo, Archivos de imagen para que se trate
        ' y el directorio con el archivo por defecto.
        Dim pdir As String
        pdir = CUserFact.m_Configuracion.NoProcesadas

        cmbDiscos.Drive = System.IO.Path.GetPathRoot(pdir)
        twDirectorios.Path = pdir
        lstbArchivos.Path = twDirectorios.Path
        ' These three strings must match the Case labels in ActualizarVisor exactly, or PDFs are
        ' listed but never accepted.
        If TipoDoc.Tipo = "Factura Electrónica" OrElse TipoDoc.Tipo = "Nota de Gasto Certificada" OrElse TipoDoc.Tipo = "Factura Certificada" Then
            lstbArchivos.Pattern = "*.PDF"

        End If

    End Sub
    Private Sub CmdAceptar_Click(eventSender As Object, eventArgs As EventArgs) Handles CmdAceptar.Click

        Try
            'Comprueba que se haya seleccionado un archivo
            Dim archivo = If(rutaImagenTiff, "").ToUpper
            If archivo = "" Then
                MsgBox("No ha seleccionado ningún Archivo válido", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "No ha seleccionado ningún archivo.")
                Exit Sub
            End If 'If

            ' Contains("TIF") accepts both .TIF and .TIFF. The value was upper-cased above, so
            ' lower-case extensions also pass.
            If Not System.IO.Path.GetExtension(archivo).Contains("TIF") Then
                MsgBox("No ha seleccionado un archivo de Documento válido", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Debe seleccionar un Archivo de tipo TIF.")
                Exit Sub
            End If


            ' Setting OK before closing is what lets the caller tell acceptance from CmdSalir or
            ' Escape. Closing a modal form otherwise leaves Cancel.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Log(ex)
        End Try 'Try

    End Sub

    Private Sub twDirectorios_Change(eventSender As Object, eventArgs As EventArgs) Handles twDirectorios.Change

        Try
            lstbArchivos.Path = twDirectorios.Path 'Actualizalos archivos que muestra el visor de archivos
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub cmbDiscos_SelectedIndexChanged(eventSender As Object, eventArgs As EventArgs) Handles cmbDiscos.SelectedIndexChanged

        Try
            ' Setting the directory list to the drive root raises its Change event, which in turn
            ' refreshes the file list.
            twDirectorios.Path = cmbDiscos.Drive
        Catch ex As Exception
            Log(ex)
        End Try 'Try
    End Sub

    Private Sub lstbArchivos_SelectedIndexChanged(eventSender As Object, eventArgs As EventArgs) Handles lstbArchivos.SelectedIndexChanged

        Try

            ' Drive roots such as "C:\" already end in a backslash, while other folders do not.
            If lstbArchivos.Path.EndsWith("\") Then
                strDirArchiSeleccionado = lstbArchivos.Path & lstbArchivos.FileName 'Toma el directorio y añade el nombre del archivo
            Else
                strDirArchiSeleccionado = lstbArchivos.Path & "\" & lstbArchivos.FileName
            End If
            ActualizarVisor(strDirArchiSeleccionado.ToUpper) 'Actualiza el visor con el nuevo archivo
        Catch ex As Exception
            Log(ex)
        End Try 'Try


    End Sub

    Private Sub lstbArchivos_DoubleClick(eventSender As Object, eventArgs As EventArgs) Handles lstbArchivos.DoubleClick

        Try
            ' Double-click goes through the same checks as the accept button.
            CmdAceptar_Click(CmdAceptar, New System.EventArgs()) 'Seleccion Una imagen y selecciona aceptar
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub lstbArchivos_PathChange(eventSender As Object, eventArgs As EventArgs) Handles lstbArchivos.PathChange

        Try
            ' Setting SelectedIndex raises SelectedIndexChanged, which previews the first file. An
            ' empty folder clears the preview through ActualizarVisor instead.
            If lstbArchivos.Items.Count <> 0 Then 'Cuando no hay elementos genera un error, para corregirlo se indica un valor por defecto
                lstbArchivos.SelectedIndex = 0
            Else
                strDirArchiSeleccionado = twDirectorios.Path
                ActualizarVisor(strDirArchiSeleccionado.ToUpper)
            End If
        Catch ex As Exception
            Log(ex)
        End Try 'Try
    End Sub

    Private Sub ActualizarVisor(ByRef archivo As String)

        Try

            ' Solo hace algo si el archivo es de los admitidos
            Dim extension As String = System.IO.Path.GetExtension(archivo).ToUpper
            ' A directory path normally has no extension, so this exits without touching
            ' rutaImagenTiff or the viewer, and the previous selection stays in place.
            If String.IsNullOrEmpty(extension) Then
                Exit Sub
            End If

            Dim Esvalido As Boolean = False
            ' When the form is built with a directory instead of a CTipoDocumento, _TipoDoc is
            ' Nothing and only TIFF files are accepted (Case Else).
            Select Case If(_TipoDoc IsNot Nothing, _TipoDoc.Tipo, "")
                Case "Factura Electrónica"
                    If extension.Contains(".PDF") Then
                        Esvalido = True
                    End If
                Case "Factura Certificada", "Nota de Gasto Certificada"
                    If extension.Contains(".PDF") Then
                        If ControlArchivoOrigenPorTipoDocumento.DocumentoConMetadatos(archivo) OrElse ControlArchivoOrigenPorTipoDocumento.DocumentoConTokenSeguro(archivo) Then
                            Esvalido = True
                        Else
                            ' MensajesError is filled by the failed checks above. It is cleared
                            ' after showing so the next rejection does not repeat an old message.
                            MessageBox.Show(CUserFact.MensajesError, "Archivo Incorrecto para " & _TipoDoc.Tipo, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            CUserFact.MensajesError = ""
                            Esvalido = False
                        End If

                    End If
                Case Else
                    If extension.Contains(".TIF") Then
                        Esvalido = True
                    End If


            End Select

            If Esvalido Then
                If extension.Contains(".PDF") Then
                    ' Conversion runs only when no TIFF exists yet for this PDF. An existing TIFF
                    ' is reused as it is, and GetRutaTIFdesdePDF must give the same path both
                    ' times.
                    If ControlArchivoOrigenPorTipoDocumento.ExisteTIFFdelPDF(archivo) = False Then
                        Dim user As New CUserFact
                        user.CrearTifDesdePdf(archivo, ControlArchivoOrigenPorTipoDocumento.GetRutaTIFdesdePDF(archivo), "")
                    End If
                    ' archivo is ByRef, so the caller's variable now holds the TIFF path. Callers
                    ' pass strDirArchiSeleccionado.ToUpper, a new string, so
                    ' strDirArchiSeleccionado itself keeps the PDF path.
                    archivo = ControlArchivoOrigenPorTipoDocumento.GetRutaTIFdesdePDF(archivo)
                End If
                rutaImagenTiff = archivo
                CntrlEditImaging1.asignarArchivo(archivo)

            Else
                rutaImagenTiff = ""
                CntrlEditImaging1.LimpiarImagen()
            End If


        Catch ex As Exception
            Log(ex.Message)
        End Try
    End Sub

    Private Sub CmdSalir_Click(eventSender As Object, eventArgs As EventArgs) Handles CmdSalir.Click
        Try
            ' Cleared so a caller reading rutaImagenTiff after cancel gets an empty path.
            rutaImagenTiff = ""
            Me.Close()
        Catch ex As Exception
            Log(ex)
        End Try 'Try
    End Sub

    Private Sub SeleccionarArchivoObmezaDI_Resize(eventSender As Object, eventArgs As EventArgs) Handles Me.Resize

        Try
            'Se comprueba que la barra este dentro del formulario, si no lo esta se mueve hacia dentro
            If btnDesplazamiento1.Left > pnDisplay.Width Then
                btnDesplazamiento1.Left = C_Tope_btnDesp1
                pnSelecArchivo.Width = C_Tamaño_pnSelecArchivo
                pnImaging.Left = btnDesplazamiento1.Left + btnDesplazamiento1.Width 'Movemelo el panel de visionado a la derecha
                pnImaging.Width = pnDisplay.Width - (pnSelecArchivo.Width + btnDesplazamiento1.Width)
                pnImaging.Height = pnDisplay.Height - (pnImaging.Top + 3)
            End If

            'Análogo para el vertical
            If btnDesplazamiento2.Top > pnDisplay.Height Then
                ' Reiniciamos la posición de la barra y cambiamos los valores
                twDirectorios.Height = C_PosDirIni
                btnDesplazamiento2.Top = C_BtnDsp2
                ' The list fills from under the splitter to the viewer's bottom. For pnImaging.Top
                ' 0, Height 500 and a splitter 6 high, the height is 500 - 176 = 324.
                Dim tamcuadr As Integer = pnImaging.Top + pnImaging.Height - (C_BtnDsp2 + btnDesplazamiento2.Height)
                lstbArchivos.Top = C_BtnDsp2 + btnDesplazamiento2.Height
                lstbArchivos.Height = tamcuadr
            End If
        Catch ex As Exception
            Log(ex)
        End Try 'Try
    End Sub

    Private Sub SeleccionarArchivoObmezaDI_FormClosed(eventSender As Object, eventArgs As FormClosedEventArgs) Handles Me.FormClosed

        Try
            ' Liberamos la imagen cargada
            CntrlEditImaging1.LimpiarGuardarSalir()
        Catch ex As Exception
            Log(ex)
        End Try 'Try
    End Sub

    Private Sub CntrlEditImaging1_ClickAyuda() Handles CntrlEditImaging1.ClickAyuda
        Call M_Global.MostrarAyuda("Manuales\2.1.- Seleccionar Documento.pdf")

    End Sub

    Private Sub CntrlEditImaging1_EliminadoDocumento() Handles CntrlEditImaging1.EliminadoDocumento
        Try

            lstbArchivos.Refresh()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub btnDesplazamiento1_MouseClick(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento1.MouseClick
        ' The order is MouseDown, MouseMove, MouseUp, MouseClick. A drag sets bYaDesplazado1 in
        ' MouseMove, so the click that ends a drag does not also toggle the layout.
        If bYaDesplazado1 = False Then 'Solo desplaza una vez
            ' A click toggles between two layouts. With the viewer at Left 162 and Width 600, the
            ' else branch moves it to Left 512 with Width 250 and puts the splitter at 505.
            If pnImaging.Width <= C_MinimoTamañoImaging Then 'Si el display es muy pequeño porque no hay sitio para mostrar el documento, reduce el panel de archivos
                btnDesplazamiento1.Left = C_Tope_btnDesp1
                pnSelecArchivo.Width = C_Tamaño_pnSelecArchivo
                pnImaging.Width += pnImaging.Left - C_Left_PN_Imaging 'Añadimos al ancho del panel de visionado lo que han reducido al panel de archivos
                pnImaging.Left = C_Left_PN_Imaging
            Else 'si no, desplaza a la derecha el display
                pnImaging.Left += pnImaging.Width - C_MinimoTamañoImaging
                pnImaging.Width = C_MinimoTamañoImaging 'Añadimos al ancho del panel de visionado lo que han reducido al panel de archivos

                Dim desplazamiento As Integer = btnDesplazamiento1.Left
                btnDesplazamiento1.Left = pnImaging.Left - 7
                pnSelecArchivo.Width += btnDesplazamiento1.Left - desplazamiento
            End If
        End If


    End Sub

    Private Sub btnDesplazamiento1_MouseMove(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento1.MouseMove
        If bDesplazarbarra1 Then 'No todos los uses pueden desplazarse
            Dim desplazamiento As Integer = Cursor.Position.X
            ' dif is how far the viewer's left edge moves. A positive value means the splitter
            ' went left and the viewer widens.
            Dim dif As Integer = pnImaging.Left - (desplazamiento - (Me.Location.X + pnDisplay.Location.X) + btnDesplazamiento1.Width)

            ' Determina si se han desplazados todos los pixels que ha movido el raton con el fin de evitar
            ' atranques.
            If desplazamiento - (Me.Location.X + pnDisplay.Location.X) > C_Tope_btnDesp1 AndAlso (pnImaging.Width + dif >= C_MinimoTamañoImaging OrElse dif > 0) Then
                btnDesplazamiento1.Left = desplazamiento - (Me.Location.X + pnDisplay.Location.X)
                Dim dif2 As Integer = C_Tope_btnDesp1 - btnDesplazamiento1.Left
                ' The file panel tracks the splitter. With the splitter at Left 300, dif2 = -143
                ' and the width becomes 156 + 143 = 299.
                pnSelecArchivo.Width = C_Tamaño_pnSelecArchivo - dif2

                pnImaging.Left = btnDesplazamiento1.Left + btnDesplazamiento1.Width

                pnImaging.Width += dif
                bYaDesplazado1 = True
            End If
        End If
    End Sub

    Private Sub btnDesplazamiento1_MouseDown(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento1.MouseDown
        bYaDesplazado1 = False
        bDesplazarbarra1 = True
    End Sub

    Private Sub btnDesplazamiento1_MouseUp(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento1.MouseUp
        bDesplazarbarra1 = False
    End Sub

    Private Sub btnDesplazamiento2_MouseClick(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento2.MouseClick
        If bYaDesplazado2 = False Then 'Solo desplaza una vez
            If lstbArchivos.Height <= C_MinimPosFile Then
                'Siempre que el panel de archivos sea menor que el tamaño mínimo hay que reducir panel de directorios
                ' Reiniciamos la posición de la barra y cambiamos los valores
                twDirectorios.Height = C_PosDirIni
                btnDesplazamiento2.Top = C_BtnDsp2
                Dim tamcuadr As Integer = pnImaging.Top + pnImaging.Height - (C_BtnDsp2 + btnDesplazamiento2.Height)
                lstbArchivos.Top = C_BtnDsp2 + btnDesplazamiento2.Height
                lstbArchivos.Height = tamcuadr
            Else
                'Siempre que el panel de archivos sea mayor que el tamaño mínimo hay que reducir panel de archivos
                Dim desplazamiento As Integer = lstbArchivos.Height - C_MinimPosFile
                lstbArchivos.Height = C_MinimPosFile
                lstbArchivos.Top += desplazamiento
                btnDesplazamiento2.Top += desplazamiento
                twDirectorios.Height += desplazamiento

            End If
        End If


    End Sub

    Private Sub btnDesplazamiento2_MouseMove(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento2.MouseMove
        If bDesplazarbarra2 Then 'No todos los uses pueden desplazarse
            Dim desplazamiento As Integer = Cursor.Position.Y
            ' Screen Y is turned into pnDisplay coordinates. C_BordeSuperior (30) covers the
            ' form's top border. difTamp is how far the splitter moves, and the directory list
            ' grows by that same amount.
            Dim difTamp As Integer = desplazamiento - (Me.Location.Y + pnDisplay.Location.Y + C_BordeSuperior) - btnDesplazamiento2.Top

            ' Determina si se han desplazados todos los pixels que ha movido el raton con el fin de evitar
            ' atranques.
            If desplazamiento - (Me.Location.Y + pnDisplay.Location.Y + C_BordeSuperior) > C_BtnDsp2 AndAlso
                (pnImaging.Top + pnImaging.Height - (desplazamiento - (Me.Location.Y + pnDisplay.Location.Y + C_BordeSuperior) + btnDesplazamiento2.Height) >= C_MinimPosFile OrElse difTamp < 0) Then
                'Comprobamos que el cuerpo del panel de archivos este a un tamaño mínimo por encima del panel de imagenes
                'y que subir la barra implique que esté por debajo de la parte superior del panel de cuerpo de archivos
                'o bien que se desplaze a la parte inferior
                btnDesplazamiento2.Top = desplazamiento - (Me.Location.Y + pnDisplay.Location.Y + C_BordeSuperior)
                twDirectorios.Height += difTamp

                ' The file list always ends at the bottom edge of the viewer panel, below the
                ' splitter.
                lstbArchivos.Height = pnImaging.Top + pnImaging.Height - (btnDesplazamiento2.Top + btnDesplazamiento2.Height)
                lstbArchivos.Top = btnDesplazamiento2.Top + btnDesplazamiento2.Height
                bYaDesplazado2 = True
            End If


        End If
    End Sub

    Private Sub btnDesplazamiento2_MouseDown(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento2.MouseDown
        bYaDesplazado2 = False
        bDesplazarbarra2 = True
    End Sub

    Private Sub btnDesplazamiento2_MouseUp(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento2.MouseUp
        bDesplazarbarra2 = False
    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean

        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            ' This branch returns no value, so the function returns False and F1 continues normal
            ' key processing.
            CntrlEditImaging1_ClickAyuda()
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If

    End Function

    Private Sub FrmSeleccionarArchivo_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = CUserFact.m_Configuracion.NombrePrograma & " Seleccionar Documento"

        Dim rutaEjecucion = M_Utilidades.PathDigiFactIn

        ' If the icon or colour from the configuration cannot be loaded, the error is logged and
        ' the designer defaults remain.
        Try

            Dim rutaIcono = System.IO.Path.Combine(rutaEjecucion, CUserFact.m_Configuracion.Icono)
            Dim icono = New Icon(rutaIcono)
            Me.Icon = icono

            Dim convert = New System.Drawing.ColorConverter()
            Me.BackColor = convert.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
End Class
