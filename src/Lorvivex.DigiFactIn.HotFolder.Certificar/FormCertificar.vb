Imports Lorvivex.DigiFactIn.HotFolder.Config
Imports UsepriviTix
Imports System.IO
Imports System.Threading
Imports Lorvivex.DigiFactIn.HotFolder.Certificar.LogearApp
Public Class FormCertificar

    ''' <summary>
    ''' The four lists run parallel to the four list boxes, so the index of an entry in a box is the
    ''' index of its message in the matching list. Every add and clear touches both together, and
    ''' the SelectedIndexChanged handlers depend on this to look up the selected message.
    ''' </summary>
    Private ListMensajesNoProcesado As New List(Of GestionMensajesProcesamiento)
    Private ListMensajesProcesado As New List(Of GestionMensajesProcesamiento)
    Private ListMensajesNoSubido As New List(Of GestionMensajesProcesamiento)
    Private ListMensajesSubido As New List(Of GestionMensajesProcesamiento)
    ''' <summary>
    ''' The initial empty instance has TipoMensaje = 0, and the buttons read that as no document
    ''' selected. This relies on every TipoMensajeEnum member assigned in the Mostrar methods being
    ''' nonzero.
    ''' </summary>
    Private UltimoElementoSeleccionado As New GestionMensajesProcesamiento
    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        ' The tray icon is created here rather than in the designer. Passing components makes
        ' Dispose release it along with the form.
        Me.NtfIcono = New System.Windows.Forms.NotifyIcon(Me.components)

        Me.NtfIcono.ContextMenuStrip = Me.cntMenu
        Me.NtfIcono.Icon = My.Resources.digifactin_ib2_icon
        Me.NtfIcono.Text = "DigiFactIn.Hotfolder.Certificar"
        Me.NtfIcono.Visible = True
        Visible = True
        Me.WindowState = FormWindowState.Normal
        'Tengo que asignar este form a un usercontrol para poder enviar notificaciones
        FormCert.UseFormCer = Me
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Try

            ' Si hay un archivo de entrada, entonces dispara el proceso
            If Not Para.ProcesarParametros.RutaPdfOrigen = "Vacio.pdf" Then

                ' Processing runs synchronously inside the constructor before Load. Any exception
                ' is only logged, so the form still opens. "Vacio.pdf" is the value meaning no
                ' input file.
                Dim CertificarDocumento As New CertificarPdf

                CertificarDocumento.ProcesarArchivoHotFolder(Para.ProcesarParametros.strToken, Para.ProcesarParametros.RutaPdfOrigen, ConfHot.ConfigHotFolder.MeConf)
            End If

        Catch ex As Exception
            ' Logged twice against the source PDF: first the short message, then the full
            ' exception with stack trace.
            AñadirLog("Error New: " & ex.Message & vbCrLf, Para.ProcesarParametros.RutaPdfOrigen)
            AñadirLog("Error new: " & ex.ToString, Para.ProcesarParametros.RutaPdfOrigen)

        End Try


    End Sub


    ''' <summary>
    ''' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Procedimientos para gestionar la interfaz grafica del aplicativo
    ''' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormCertificar_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try


            'Cargo el estado de las carcas de mensajes
            chkMostrarListaDocProcesados.Checked = My.Settings.Procesados
            ' Each assignment that changes a box raises its CheckedChanged handler, which writes
            ' the same value back and saves the settings again.
            chkMostrarError.Checked = My.Settings.NoProcesados
            chkNotificaciones.Checked = My.Settings.NotificacionesProcesados
            chkNotificacionesNoProcesados.Checked = My.Settings.NotificacionesNoProcesados
            ChkNotificacionesNoSubidos.Checked = My.Settings.NotificacionesNoSubidos
            chkMostrarListaNoSubidos.Checked = My.Settings.NoSubidos
            chkNotificacionesSubidos.Checked = My.Settings.NotificacionesSubidos
            chkMostrarListaSubidos.Checked = My.Settings.Subidos
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            ' 02/04/2019 : Ocultamos la interfaz gráfica de las API para el caso que no utilicen la WebApi.
            ' 28/05/2019 : Añadida verificación de firmado local con WebApi.

            If UseUserfact.CUSerF.OpcionesSubirWebApi.FirmarWebApi OrElse UseUserfact.CUSerF.OpcionesSubirWebApi.SubirWebApiFirmado Then

                GroupBoxListasSubirWebApi.Visible = True
                GroupBoxSubidos.Enabled = True
                tbInformacion.Visible = False

                ' With the upload lists visible, the information box is moved to the lower half of
                ' their column so the lists stay partly readable when it is shown. For example,
                ' height 528 at Y 42 gives PosInit = 264 + 42 = 306 and a new height of 264.
                Dim PosInit As Double = tbInformacion.Height / 2 + tbInformacion.Location.Y
                tbInformacion.Height = tbInformacion.Height / 2
                tbInformacion.Location = New Point(tbInformacion.Location.X, PosInit)

            Else

                GroupBoxListasSubirWebApi.Visible = False
                GroupBoxSubidos.Enabled = False

            End If


        Catch ex As Exception
            AñadirLog("Error Load: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Muestra la ventana de Acerca de.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdAcercade_Click(sender As Object, e As EventArgs) Handles CmdAcercade.Click
        Dim Acerca As New FrmAbout
        Acerca.ShowDialog()

    End Sub
    ''' <summary>
    ''' Cerra la aplicación con el botón cerrar.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdCerrarAplicación_Click(sender As Object, e As EventArgs) Handles cmdCerrarAplicación.Click
        Dim Respuesta As MsgBoxResult
        Respuesta = MessageBox.Show("¿Esta seguro de cerrar la Aplicación?", "Cerrar Aplicación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' MessageBox returns a DialogResult. It is compared with vbNo because both enumerations
        ' give No the same value.
        If (Respuesta = vbNo) Then
            Exit Sub
        Else
            ' Application.Exit also ends the message loop for any other open form, such as a
            ' dialog.
            Me.Close()
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Muestra la aplicación haci el menu contextual.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AbrirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AbrirToolStripMenuItem.Click
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub CerrarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CerrarToolStripMenuItem.Click
        Me.Close()
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Oculta la aplicación con el botón Ocultar Aplicación.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Once hidden, the form returns only through the tray menu or a balloon click.
        Me.Visible = False

    End Sub

    ''' <summary>
    ''' Muestra un documento no procesado en la lista de no procesados y en mensajes.
    ''' en vez de mostraer la excepción no procesada se muestra el mesaje.
    ''' </summary>
    ''' <param name="mensaje"></param>
    ''' <remarks> Muestra la noficación de el documento no procesados</remarks>

    Public Sub MostrarDocNoProcesados(mensaje As GestionMensajesProcesamiento)
        ' Called from outside the form. The notification is independent of the list option, and
        ' the message is kept only when the list is shown, which keeps both indices aligned.
        Try
            'Enviamos mensaje a la barra de notificacion
            If chkNotificacionesNoProcesados.Checked Then
                MostrarNotificacion(mensaje.MensajeMostrar)
            End If
            'Muestra la lista con el documento no procesado
            If chkMostrarError.Checked Then
                ListBoxErroes.Items.Add(mensaje.NomPdfOrigen)
                ' The type is stamped on the caller's object before storing, because the buttons
                ' choose source or certified path from it.
                mensaje.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocNoProcesado
                ListMensajesNoProcesado.Add(mensaje)
                lbContadorNoProcesados.Text = ListMensajesNoProcesado.Count
            End If
        Catch ex As Exception
            LogearApp.AñadirLog("Error MostrarDocNoProcesados: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Muestra Documento procesado en la lista de procesados y en la barra de notificación
    ''' </summary>
    ''' <param name="mensaje"></param>
    ''' <remarks></remarks>
    Public Sub MostrarDocProcesados(mensaje As GestionMensajesProcesamiento)
        Try
            ' Mesaje en la barra de notificación
            If chkNotificaciones.Checked Then
                MostrarNotificacion(mensaje.MensajeMostrar)
            End If

            'Muestra la lista con el documento procesado
            If chkMostrarListaDocProcesados.Checked Then
                ListBoxCorrectos.Items.Add(mensaje.NomPdfCertificado)
                mensaje.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocProcesado
                ListMensajesProcesado.Add(mensaje)
                lbContadorProcesados.Text = ListMensajesProcesado.Count
            End If

        Catch ex As Exception

            AñadirLog("Error MostrarDocProcesados: " & ex.Message, "")

        End Try
    End Sub

    ''' <summary>
    ''' Muestra documento no subido en la lista de documentos que no han sido subidos a la WebApi.
    ''' </summary>
    ''' <param name="mensaje"></param>
    Public Sub MostrarDocNoSubido(mensaje As GestionMensajesProcesamiento)
        Try
            ' Called from the processing thread. The list and its box are changed on the form's
            ' thread only, where the retry of the uploads also changes them.
            If InvokeRequired Then
                Invoke(Sub() MostrarDocNoSubido(mensaje))
                Exit Sub
            End If
            'Mostramos el mensaje en la barra de notificación 
            If ChkNotificacionesNoSubidos.Checked Then
                MostrarNotificacion(mensaje.MensajeMostrar)
            End If

            'Muestra en el listBox como elemento no subido al webApi
            If chkMostrarListaNoSubidos.Checked Then

                ' The box shows the certified file name, while the message keeps the full paths.
                ListBoxNoSubidos.Items.Add(mensaje.NomPdfCertificado)
                mensaje.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocNoSubido 'Marcamos el tipo de mensaje
                ListMensajesNoSubido.Add(mensaje)
                lbContadorNoSubidos.Text = ListMensajesNoSubido.Count

            End If

        Catch ex As Exception
            LogearApp.AñadirLog("Error MostrarDocNoSubido: " & ex.Message, "")
        End Try
    End Sub


    ''' <summary>
    ''' Muestra documento subido en la lista de documentos blanco que han sido subidos a la WebApi.
    ''' </summary>
    ''' <param name="mensaje"></param>
    Public Sub MostrarDocSubido(mensaje As GestionMensajesProcesamiento)
        Try
            If InvokeRequired Then
                Invoke(Sub() MostrarDocSubido(mensaje))
                Exit Sub
            End If
            If chkNotificacionesSubidos.Checked Then
                MostrarNotificacion(mensaje.MensajeMostrar)
            End If
            If chkMostrarListaSubidos.Checked Then
                ListBoxSubidos.Items.Add(mensaje.NomPdfCertificado)
                mensaje.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocSubido
                ListMensajesSubido.Add(mensaje)
                lbContadorSubidos.Text = ListMensajesSubido.Count
            End If
        Catch ex As Exception
            LogearApp.AñadirLog("Error MostrarDocSubido: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Muesta mensaje de notificación en la barra de notificación
    ''' </summary>
    ''' <param name="strmensaje"></param>
    ''' <remarks></remarks>
    Private Sub MostrarNotificacion(strmensaje As String)
        Try
            ' The title carries the current time so repeated balloons can be told apart.
            NtfIcono.BalloonTipText = strmensaje
            NtfIcono.BalloonTipTitle = "DigiFactIn.HotFolder - " & Now.ToString
            NtfIcono.BalloonTipIcon = ToolTipIcon.None
            NtfIcono.ShowBalloonTip(500)
            NtfIcono.Visible = True
        Catch ex As Exception
            AñadirLog("MostrarNotificacion: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Abrimos archivo Log de un documento seleccionado
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAnrirLog_Click(sender As Object, e As EventArgs) Handles btnAnrirLog.Click
        Try
            If UltimoElementoSeleccionado.TipoMensaje = 0 Then
                MostrarAviso("No se ha seleccionado ningún documento.", True)
                Exit Sub
            End If

            ' Only unprocessed and not-uploaded documents have a log, which is located from the
            ' source PDF path.
            If UltimoElementoSeleccionado.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocProcesado OrElse
                UltimoElementoSeleccionado.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocSubido Then
                MostrarAviso("El último documento selecccionado se procesó con éxito y no generan archivo Log. Seleccione un documento no procesado o no subido antes de pulsar este botón.", True)
                Exit Sub
            End If

            ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim strpdf As String = UltimoElementoSeleccionado.PdfOrigen
            If Not String.IsNullOrEmpty(strpdf) Then
                LogearApp.AbrirArchivolog(strpdf)
            Else
                MostrarAviso("Seleccione un documento.", True)
            End If  ' Fin si seleccionado algo

        Catch ex As Exception
            AñadirLog("Error AbrirLog: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Abre la carpeta del último documento procesador, subido, etc
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BtnAbrirCarpeta_Click(sender As Object, e As EventArgs) Handles BtnAbrirCarpeta.Click
        Try

            If UltimoElementoSeleccionado.TipoMensaje = 0 Then
                MostrarAviso("No se ha seleccionado ningún documento.", True)
                Exit Sub
            End If

            ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim strpdf As String

            ' Processed and uploaded entries point at the certified PDF; failed ones at the source
            ' PDF.
            If UltimoElementoSeleccionado.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocProcesado OrElse
                UltimoElementoSeleccionado.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocSubido Then

                ' 28/08/2020: Corregido caso archivos procesados que no abre la carpada
                strpdf = UltimoElementoSeleccionado.PdfCertificado

            Else

                strpdf = UltimoElementoSeleccionado.PdfOrigen

            End If

            If Not String.IsNullOrEmpty(strpdf) Then

                ' GetDirectoryName returns Nothing for a root path, and Directory.Exists then
                ' returns False, so the user gets the not-found notice instead of an error.
                strpdf = IO.Path.GetDirectoryName(strpdf)

                If IO.Directory.Exists(strpdf) Then
                    ' Starting a folder path opens it in the shell's file browser.
                    Process.Start(strpdf)
                Else
                    MostrarAviso("No se encuentra o no existe la carpeta del documento seleccionado.", True)
                End If

            Else
                MostrarAviso("Seleccione un documento.", True)
            End If

        Catch ex As Exception
            AñadirLog("Error BtnAbrirCarpeta: " & ex.Message, "")
            MostrarAviso(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Abre el mensage que se ha clic
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NtfIcono_BalloonTipClicked(sender As Object, e As EventArgs) Handles NtfIcono.BalloonTipClicked

        Me.Visible = True
        Me.WindowState = FormWindowState.Normal

    End Sub

    Private Sub OcultarCertificarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OcultarCertificarToolStripMenuItem.Click
        Me.Visible = False
        NtfIcono.Visible = True
    End Sub

    ''' <summary>
    ''' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Procedimientos  para customizar la interfaz del form
    ''' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ChkNotificacionesNoSubidos_CheckedChanged(sender As Object, e As EventArgs) Handles ChkNotificacionesNoSubidos.CheckedChanged
        ' Each option is saved as soon as it changes and is read back in Load on the next start.
        My.Settings.NotificacionesNoSubidos = ChkNotificacionesNoSubidos.Checked
        My.Settings.Save()
    End Sub


    Private Sub chkMostrarListaNoSubidos_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostrarListaNoSubidos.CheckedChanged
        My.Settings.NoSubidos = chkMostrarListaNoSubidos.Checked
        My.Settings.Save()
    End Sub


    Private Sub chkNotificacionesSubidos_CheckedChanged(sender As Object, e As EventArgs) Handles chkNotificacionesSubidos.CheckedChanged
        My.Settings.NotificacionesSubidos = chkNotificacionesSubidos.Checked
        My.Settings.Save()
    End Sub

    Private Sub chkMostrarListaSubidos_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostrarListaSubidos.CheckedChanged
        My.Settings.Subidos = chkMostrarListaSubidos.Checked
        My.Settings.Save()
    End Sub


    Private Sub chkMostrarListaDocProcesados_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostrarListaDocProcesados.CheckedChanged
        My.Settings.Procesados = chkMostrarListaDocProcesados.Checked
        My.Settings.Save()

    End Sub

    Private Sub chkMostrarError_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostrarError.CheckedChanged
        My.Settings.NoProcesados = chkMostrarError.Checked
        My.Settings.Save()
    End Sub

    Private Sub chkNotificaciones_CheckedChanged(sender As Object, e As EventArgs) Handles chkNotificaciones.CheckedChanged
        My.Settings.NotificacionesProcesados = chkNotificaciones.Checked
        My.Settings.Save()
    End Sub

    Private Sub chkNotificacionesNoProcesados_CheckedChanged(sender As Object, e As EventArgs) Handles chkNotificacionesNoProcesados.CheckedChanged
        My.Settings.NotificacionesNoProcesados = chkNotificacionesNoProcesados.Checked
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Clears the box and its message list together, so indices stay aligned.
    ''' </summary>
    Private Sub btnLimpiarListaNoSubidos_Click(sender As Object, e As EventArgs) Handles btnLimpiarListaNoSubidos.Click
        Try
            ListBoxNoSubidos.Items.Clear()
            ListMensajesNoSubido.Clear()
            lbContadorNoSubidos.Text = 0
        Catch ex As Exception
            AñadirLog("Error btnLimpiarListaNoSubidos_Click: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try

    End Sub

    Private Sub btnLimpiarListaSubidos_Click(sender As Object, e As EventArgs) Handles btnLimpiarListaSubidos.Click
        Try
            ListBoxSubidos.Items.Clear()
            ListMensajesSubido.Clear()
            lbContadorSubidos.Text = 0
        Catch ex As Exception
            AñadirLog("Error btnLimpiarListaSubidos_Click: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try

    End Sub

    Private Sub btnLimpiarListaProcesados_Click(sender As Object, e As EventArgs) Handles btnLimpiarListaProcesados.Click
        Try
            ListBoxCorrectos.Items.Clear()
            ListMensajesProcesado.Clear()
            lbContadorProcesados.Text = 0
        Catch ex As Exception
            AñadirLog("Error btnLimpiarListaProcesados_Click: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try

    End Sub

    Private Sub BtnLimpiarListaNoProcesados_Click(sender As Object, e As EventArgs) Handles BtnLimpiarListaNoProcesados.Click
        Try
            ListBoxErroes.Items.Clear()
            ListMensajesNoProcesado.Clear()
            lbContadorNoProcesados.Text = 0
        Catch ex As Exception
            AñadirLog("Error BtnLimpiarListaNoProcesados_Click: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try
    End Sub

    Private Sub ListBoxErroes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxErroes.SelectedIndexChanged
        Try
            ' Clearing a box raises this event with index -1, which is ignored. Any lookup failure
            ' is swallowed, and the previous selection is kept.
            If ListBoxErroes.SelectedIndex <> -1 Then
                UltimoElementoSeleccionado = ListMensajesNoProcesado(ListBoxErroes.SelectedIndex)
                ActualizarInformacion()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ListBoxCorrectos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxCorrectos.SelectedIndexChanged
        Try
            If ListBoxCorrectos.SelectedIndex <> -1 Then
                UltimoElementoSeleccionado = ListMensajesProcesado(ListBoxCorrectos.SelectedIndex)
                ActualizarInformacion()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ListBoxNoSubidos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxNoSubidos.SelectedIndexChanged
        Try
            If ListBoxNoSubidos.SelectedIndex <> -1 Then
                UltimoElementoSeleccionado = ListMensajesNoSubido(ListBoxNoSubidos.SelectedIndex)
                ActualizarInformacion()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ListBoxSubidos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxSubidos.SelectedIndexChanged
        Try
            If ListBoxSubidos.SelectedIndex <> -1 Then
                UltimoElementoSeleccionado = ListMensajesSubido(ListBoxSubidos.SelectedIndex)
                ActualizarInformacion()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Torna a reintentar la subida de la lista de documentos no subidos.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' 
    Private Sub btnSubirListaNoSubidos_Click(sender As Object, e As EventArgs) Handles btnSubirListaNoSubidos.Click
        Try

            ' Counted from the list box, which is kept in step with ListMensajesNoSubido.
            If ListBoxNoSubidos.Items.Count = 0 Then
                MostrarAviso("No quedan documentos sin subir a la WebApi.", True)
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            ' Shown without the close button, so the panel stays until a later notice replaces it.
            MostrarAviso("Reintentado subida de documentos a la WebApi.", False)

            ' 18/09/2020: Pasado a segundo plano
            Dim TCert As New Threading.Thread(AddressOf ReSubir)
            ' The retry runs on its own thread, and its Boolean result is never read. The button
            ' stays disabled until it ends, so a second press cannot upload the same documents again.
            btnSubirListaNoSubidos.Enabled = False
            TCert.Start()

        Catch ex As Exception
            AñadirLog("Error btnSubirListaNoSubidos_Click: " & ex.Message, "")
            AñadirLog("Error btnSubirListaNoSubidos_Click: " & ex.ToString, "")
        End Try

    End Sub

    Private Function ReSubir() As Boolean
        Try
            'Reintento de subida 

            Dim ListaDevueltaSubidos As New List(Of String)
            ' Snapshot the pending uploads first, because successful ones are removed from
            ' ListMensajesNoSubido inside the loop. Enumerating that list directly while removing
            ' would throw InvalidOperationException. Messages added by other processes during the
            ' retry are not in the snapshot and stay pending, which the closing message at the end
            ' reports.
            Dim ListMensajesNoSubidosTemp As New List(Of GestionMensajesProcesamiento)
            ' The lists and boxes are read and changed on the form's thread, as the notices of the
            ' processing thread are; only the uploads run on this one.
            Invoke(Sub()
                       For Each miMensaje As GestionMensajesProcesamiento In ListMensajesNoSubido
                           ListMensajesNoSubidosTemp.Add(miMensaje)

                       Next

                       'Limpiamos la selección de la lista
                       ListBoxNoSubidos.ClearSelected()
                   End Sub)
            Dim numDocNoSubidos As Integer = 0
            For Each miMensaje As GestionMensajesProcesamiento In ListMensajesNoSubidosTemp
                ' Keep the displayed name, because the list box entry is removed by its text, not
                ' by its index.
                Dim strDevuelto As String = miMensaje.NomPdfCertificado

                If (Not UseUserfact.SubirUnDocumentoPDf(miMensaje.PdfCertificado, "", "")) Then
                    'Hubo error en el reintendo de subida
                    numDocNoSubidos = numDocNoSubidos + 1
                    AñadirLog("Error Reintendo subida documento: " & UseUserfact.CUSerF.UltimaExcepcion & ":" & miMensaje.PdfCertificado, "")
                    MostrarAviso("Error Reintendo subida documento: " & UseUserfact.CUSerF.UltimaExcepcion & ":" & miMensaje.PdfCertificado, False)
                Else
                    'Lo hemos reintentado subir con éxito
                    Invoke(Sub()
                               If My.Settings.NotificacionesSubidos OrElse My.Settings.Subidos Then
                                   Dim MensajeModificado As New GestionMensajesProcesamiento
                                   ' GestionMensajesProcesamiento is a reference type, since it is tested
                                   ' with IsNot Nothing. This assignment therefore discards the new instance
                                   ' and points at miMensaje itself. The text changes below, and the
                                   ' TipoMensaje that MostrarDocSubido sets, alter the same object that is
                                   ' removed from the pending list further down.
                                   MensajeModificado = miMensaje
                                   MensajeModificado.MensajeMostrar = "Se ha reintentado la subida a DigiFactIn.webApi correctamente."
                                   MensajeModificado.MensajeResultadoProceso = "Se ha reintentado la subida a DigiFactIn.webApi correctamente."

                                   MostrarAviso("Subida documento correcta: " & miMensaje.PdfCertificado, False)

                                   ' 13/02/2020: He correguido el método antiguo de mostrar el documento para que sea compatible con los sistemas operativos de servidor.  Esta variable la tengo que modificar. Desde el form principal.
                                   FormCert.UseFormCer.MostrarDocSubido(MensajeModificado)

                               End If

                               ' The counter is decremented by one per successful upload rather than
                               ' recounted. Double-clicking it elsewhere resynchronises it with the box.
                               lbContadorNoSubidos.Text = CInt(lbContadorNoSubidos.Text) - 1
                               ListBoxNoSubidos.Items.Remove(strDevuelto)
                               ListMensajesNoSubido.Remove(miMensaje)
                               ListBoxNoSubidos.Update()
                               ListBoxNoSubidos.Refresh()
                           End Sub)

                End If

            Next

            If numDocNoSubidos > 0 Then
                MostrarAviso("Proceso de reintento de subida Finalizado. " & numDocNoSubidos.ToString & " documentos no subidos. Recuerde que es más óptimo ejecutar esta función, cuando no quedan documentos procesados por subir.", True)
            Else
                ' All retried documents went up, but the list holds messages added while the retry
                ' ran.
                If ListMensajesNoSubido.Count > 0 Then
                    MostrarAviso("Proceso de reintento de subida Finalizado Correctamente. Otros procesos han dejado nuevos documentos sin subir a DigiFactIn.WebApi. Recuerde que es más óptimo ejecutar esta función, cuando no quedan documentos procesados por subir.", True)
                Else
                    MostrarAviso("Proceso de reintento de subida Finalizado Correctamente.", True)
                End If

            End If

        Catch ex As Exception
            AñadirLog("Error ReSubir: " & ex.Message, "")
            AñadirLog("Error ReSubir: " & ex.ToString, "")
            MostrarAviso(ex.Message)
        End Try

        ' Reached on both success and failure, since the catch does not rethrow, so the wait
        ' cursor set by the button is always restored and the button enabled again.
        Invoke(Sub()
                   Me.Cursor = Cursors.Arrow
                   btnSubirListaNoSubidos.Enabled = True
               End Sub)

        Return True

    End Function

    ''' <summary>
    ''' Actualiza el control informacion del ultimo elemento seleccionado
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ActualizarInformacion()
        Try
            ' The text only refreshes while the panel is open. When the panel is opened,
            ' btninformacion loads the current selection.
            If tbInformacion.Visible AndAlso UltimoElementoSeleccionado IsNot Nothing Then
                tbInformacion.Text = UltimoElementoSeleccionado.Informacion
            End If
        Catch ex As Exception
            AñadirLog("Error ActualizarInformacion: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try
    End Sub

    Private Sub btninformacion_Click(sender As Object, e As EventArgs) Handles btninformacion.Click
        Try
            ' The button toggles the panel, and hiding it also empties its text.
            If tbInformacion.Visible Then
                tbInformacion.Text = ""
                tbInformacion.Visible = False
            Else

                If UltimoElementoSeleccionado.TipoMensaje = 0 Then
                    MostrarAviso("No se ha seleccionado ningún documento.", True)
                    Exit Sub
                End If

                tbInformacion.Text = UltimoElementoSeleccionado.Informacion
                tbInformacion.Visible = True

            End If
        Catch ex As Exception
            AñadirLog("Error btninformacion_Click: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try
    End Sub

    Private Sub btnAbrirDocumento_Click(sender As Object, e As EventArgs) Handles btnAbrirDocumento.Click

        Try

            If UltimoElementoSeleccionado.TipoMensaje = 0 Then
                MostrarAviso("No se ha seleccionado ningún documento.", True)
                Exit Sub
            End If

            ' Uploaded documents live in the WebApi and cannot be opened from here.
            If UltimoElementoSeleccionado.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocSubido Then
                MostrarAviso("El documento se encuentra en DigiFactIn.WebApi.", True)
                Exit Sub
            End If

            'DigiFactIn.WebApi NO ACCEDE A LAS CARPETAS, POR ESTO NO PERMITO ABIR EL DOCUMENTO TAMBIEN ME GUARDO EL CASO QUE ESTÉ  EN LA LISTA DE DOCUMENTOS PROCESADOS 
            ' 02/09/2019 : He añadido condición "Or SubirWebApiFirmado" para cuando se subirá el progreso local firmado con WebApi tampoco permita abrir el documento si está en proceso de subida.

            If UltimoElementoSeleccionado.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocProcesado AndAlso (UseUserfact.CUSerF.OpcionesSubirWebApi.SubirWebApiFirmado Or UseUserfact.CUSerF.OpcionesSubirWebApi.FirmarWebApi) Then
                MostrarAviso("El documento puede encontrarse en proceso de subida a DigiFactIn.WebApi.", True)
                Exit Sub
            End If


            Dim strPdf As String
            ' Unprocessed documents only exist as the source file; all other types open the
            ' certified file.
            If UltimoElementoSeleccionado.TipoMensaje = GestionMensajesProcesamiento.TipoMensajeEnum.DocNoProcesado Then
                strPdf = UltimoElementoSeleccionado.PdfOrigen
            Else
                strPdf = UltimoElementoSeleccionado.PdfCertificado
            End If


            ' File.Exists is False for an empty path or one the user cannot reach, so both cases
            ' end in the notice.
            If Not File.Exists(strPdf) Then
                MostrarAviso("No se tiene acceso al documento: " & vbCr & strPdf, True)
            Else
                System.Diagnostics.Process.Start(strPdf)
            End If

        Catch ex As Exception
            AñadirLog("Error btnAbrirDocumento_Click: " & ex.Message, "")
            MostrarAviso(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Activa el Control de Aviso y muestra el mensaje con o sin botón de cerrar 
    ''' y indica la información que se quiere mostrar en ambos cotroles.
    ''' </summary>
    Private Sub MostrarAviso(sText As String, Optional MostrarBoton As Boolean = True)

        Try

            If InvokeRequired Then
                Invoke(Sub() MostrarAviso(sText, MostrarBoton))
                Exit Sub
            End If
            ' The notice panel is shared, so a new message replaces any previous one.
            GroupBoxAvisos.Visible = True
            tbaviso.Text = sText

            If MostrarBoton Then
                btnOkAviso.Visible = True
            Else
                btnOkAviso.Visible = False
            End If


        Catch ex As Exception
            AñadirLog("Error MostrarAviso: " & ex.Message, "")
            AñadirLog("Error MostrarAviso: " & ex.ToString, "")
        End Try

    End Sub

    Private Sub btnOkAviso_Click(sender As Object, e As EventArgs) Handles btnOkAviso.Click
        tbaviso.Text = ""
        GroupBoxAvisos.Visible = False
    End Sub

    ''' <summary>
    ''' Double-clicking a counter recounts it from its list box.
    ''' </summary>
    Private Sub lbContadorProcesados_DoubleClick(sender As Object, e As EventArgs) Handles lbContadorProcesados.DoubleClick
        Try
            lbContadorProcesados.Text = ListBoxCorrectos.Items.Count
        Catch ex As Exception
            AñadirLog("Error lbContadorProcesados_DoubleClick: " & ex.Message, "")
        End Try
    End Sub


    Private Sub lbContadorNoProcesados_DoubleClick(sender As Object, e As EventArgs) Handles lbContadorNoProcesados.DoubleClick
        Try
            lbContadorNoProcesados.Text = ListBoxErroes.Items.Count
        Catch ex As Exception
            AñadirLog("Error lbContadorNoProcesados_DoubleClick: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other counters, this one resynchronises on a single click.
    ''' </summary>
    Private Sub lbContadorNoSubidos_Click(sender As Object, e As EventArgs) Handles lbContadorNoSubidos.Click
        Try
            lbContadorNoSubidos.Text = ListBoxNoSubidos.Items.Count
        Catch ex As Exception
            AñadirLog("Error lbContadorNoSubidos_Click: " & ex.Message, "")
        End Try
    End Sub

    Private Sub lbContadorSubidos_DoubleClick(sender As Object, e As EventArgs) Handles lbContadorSubidos.DoubleClick
        Try
            lbContadorSubidos.Text = ListBoxSubidos.Items.Count
        Catch ex As Exception
            AñadirLog("Error lbContadorSubidos_DoubleClick: " & ex.Message, "")
        End Try
    End Sub

End Class
