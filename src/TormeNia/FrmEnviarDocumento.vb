' Lets a consumer choose a document, attachments, target users and connector plugins, then sends
' the document to each chosen user through one shared CGestPlug instance. Either constructor gets
' that instance: one loads its configuration, the other accepts a caller's instance that is
' already loaded. Both then fill the plugin and user lists through ReCargarPlugins. If setup
' fails, a flag is set and the Shown handler closes the form. Every CGestPlug call returns an
' integer read the same way: above zero is an error, below zero a warning and zero success, with
' the text taken from UltimaExcepcion.
Imports PririLia, FenbeNia
Imports System.IO

Public Class FrmEnviarDocumento
 ''' <summary>
 ''' Set by either constructor when setup fails; the close is left to the Shown handler, which reads
 ''' this flag once the form is displayed.
 ''' </summary>
 Private bCerrarAplicacion         As Boolean
 ''' <summary>
 ''' Used by every handler; it is either created by the first constructor or supplied by the caller,
 ''' and all connector, user, login and send operations go through it.
 ''' </summary>
 Private ObjGestPlug               As CGestPlug

#Region "Creación"
 ''' <summary>
 ''' Constructor Desde un usuario para enviar un documento
 ''' </summary>
 ''' <param name="CodUso"></param>
 ''' <param name="Consumidor"></param>
 Public Sub New(ByVal CodUso As String, ByVal Consumidor As String)

  ' Llamada necesaria para el diseñador.
  InitializeComponent()

  ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
  ObjGestPlug = New CGestPlug

  ' A positive result means the configuration failed, so the lists are left empty and the form
  ' will close; a negative result only warns and loading continues.
  Dim iRet As Integer = ObjGestPlug.CargarConfiguracion(CodUso, Consumidor)

  If iRet > 0 Then
   MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
   bCerrarAplicacion = True
  Else
   If iRet < 0 Then MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
   'Cargamos los Plugins disponibles para el Consumidor
   ReCargarPlugins()

   ' The consumer name shown comes from the manager after loading, not from the Consumidor
   ' argument.
   txtConsumidor.Text = ObjGestPlug.Consumidor
  End If

 End Sub

 ''' <summary>
 ''' Constructor Desde un Consumidor autentificado para enviar un documento
 ''' </summary>
 Public Sub New(ByVal obGestion As CGestPlug)

  ' Llamada necesaria para el diseñador.
  InitializeComponent()

  ' A caller-supplied manager must already have its configuration loaded; otherwise nothing is
  ' filled and the form closes when shown.
  If Not obGestion.ConfiguracionCargada Then
   bCerrarAplicacion = True
   MessageBox.Show("Excepción: Gestor de Plugins no Cargado", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
  Else
   ObjGestPlug = obGestion

   'Cargamos los Plugins disponibles para el Consumidor
   ReCargarPlugins()

   txtConsumidor.Text = ObjGestPlug.Consumidor
  End If

 End Sub
#End Region 'Creación Finalizada

#Region "Privados"

 ''' <summary>
 ''' Rebuilds both list boxes from the manager, clearing them first so repeated calls after adding
 ''' or removing connectors or users do not duplicate entries. A Nothing or empty collection leaves
 ''' its list empty, and an exception while filling a list is swallowed, which can leave that list
 ''' partly filled.
 ''' </summary>
 Private Sub ReCargarPlugins()
  '1º. Lista de Plugsn cargados 
  Dim ColPlugin As ColItem
  Dim ColUsuarios As ColItem
  lstPlugins.Items.Clear()
  lstUsuarios.Items.Clear()
  ObjGestPlug.ConectoresAsociados(ColPlugin)
  Try
   ' ColPlugin stays Nothing unless the manager call supplies a collection, and this check then
   ' skips the loop.
   If Not ColPlugin Is Nothing AndAlso ColPlugin.Count > 0 Then
    For Each ItePlugin As CItem In ColPlugin
     lstPlugins.Items.Add(ItePlugin)
    Next
   End If
  Catch ex As Exception
  End Try

  '2º. Lista de Usuarios cargados 
  ObjGestPlug.UsuariosAsociados(ColUsuarios)
  Try
   If Not ColUsuarios Is Nothing AndAlso ColUsuarios.Count > 0 Then
    For Each Itext As CItem In ColUsuarios
     lstUsuarios.Items.Add(Itext)
    Next
   End If
  Catch ex As Exception
  End Try

 End Sub

#End Region 'Privados Finalizados

#Region "Eventos"

 ''' <summary>
 ''' Opens the user management dialog modally on the same manager, with this form's colour and
 ''' TopMost setting, then reloads both lists so user changes appear.
 ''' </summary>
 Private Sub BtnAddUsuarios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddUsuarios.Click

  Dim FrmNuevoUsuario As New FrmGestUsuarios(ObjGestPlug)
  FrmNuevoUsuario.BackColor = Me.BackColor
  FrmNuevoUsuario.TopMost = TopMost
  FrmNuevoUsuario.ShowDialog()
  ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
  FrmNuevoUsuario.Dispose()

  'Cargamos los Plugins disponibles para el Consumidor
  ReCargarPlugins()
 End Sub

 ''' <summary>
 ''' Connectors are DLL files, and the chosen path is passed to AddConector; the lists are reloaded
 ''' even when the dialog is cancelled.
 ''' </summary>
 Private Sub btnAddPlugins_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPlugins.Click
  Dim ObjFrmAddPlug As OpenFileDialog = New OpenFileDialog
  ObjFrmAddPlug.Filter = "Librerías Dinámicas (*.dll)|*.dll"
  ObjFrmAddPlug.Title = "Seleccione la librería dinámica que va a conectar"
  If ObjFrmAddPlug.ShowDialog = Windows.Forms.DialogResult.OK Then
   Dim iRes As Integer = ObjGestPlug.AddConector(ObjFrmAddPlug.FileName)
   If iRes > 0 Then
    MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
   ElseIf iRes < 0 Then
    MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
   End If
  End If

  'Cargamos los Plugins disponibles para el Consumidor
  ReCargarPlugins()
 End Sub

 Private Sub FrmEnviarDocumento_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
  If bCerrarAplicacion Then Me.Close()
 End Sub

 ''' <summary>
 ''' Checks for an existing document, at least one user and at least one connector, each failure
 ''' warning and returning before anything is sent. Then, for every selected user, it logs in
 ''' through the chosen connectors, loads the document with its type and attachments, and logs out.
 ''' Per-user errors only show a message, and the form still closes with OK after the loop.
 ''' </summary>
 Private Sub btnEnviar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnviar.Click
  Try
   If String.IsNullOrEmpty(txtDocumento.Text) OrElse Not File.Exists(txtDocumento.Text) Then
    MessageBox.Show("Advertencia: " & " debe introducir un documento accesible", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    Exit Sub
   End If

   If lstUsuarios.SelectedItems().Count = 0 Then
    MessageBox.Show("Advertencia: " & " No se han seleccionado usuarios", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    Exit Sub
   End If

   If lstPlugins.SelectedItems().Count = 0 Then
    MessageBox.Show("Advertencia: " & " No se han seleccionado ningún conector", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    Exit Sub
   End If

   Dim arrUsuarios   As CUsuario()
   Dim Iusu          As Integer = 0
   For Each objito As CItem In lstUsuarios.SelectedItems()
    ' The array grows by one slot per selected user; three users give upper bounds 0, 1 and 2 in
    ' turn, and the earlier count check guarantees at least one.
    ReDim Preserve arrUsuarios(Iusu)
    ' Valor of each user item is taken as the CUsuario to log in.
    arrUsuarios(Iusu) = objito.Valor
    Iusu += 1
   Next

   ' Los Plugin seleccionados
   Dim ColPlugin As ColItem
   ColPlugin = New ColItem
   For Each objit As CItem In lstPlugins.SelectedItems
    ColPlugin.Add(objit)
   Next

   ' Adjuntos de la lista
   Dim ColAdjuntos As ColItem
   ColAdjuntos = New ColItem
   ' Every attachment in the list is sent, not only the selected ones.
   For Each objitem As CItem In lstAdjuntos.Items
    ColAdjuntos.Add(objitem)
   Next

   'Tipo de Documento
   Dim TipoDoc As CGestPlug.ETipoDocumento
   TipoDoc = 0
   ' The combo's SelectedIndex is used directly as the ETipoDocumento value, so combo order must
   ' match the enum order; with no text the type stays 0.
   If Not String.IsNullOrEmpty(cmbTipoDocumento.Text) Then TipoDoc = cmbTipoDocumento.SelectedIndex

   For Each objusuario As CUsuario In arrUsuarios
    ' When the login reports an error, this user gets no document load and the loop moves to the
    ' next user.
    Dim iRes As Integer = ObjGestPlug.LoginUsuario(ColPlugin, objusuario.CodUusuario)
    If iRes > 0 Then
     MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Else
     If iRes < 0 Then MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
     ' The document path, type and attachment collection are the same for every user; only the
     ' logged-in user changes.
     iRes = ObjGestPlug.CargarDocumento(txtDocumento.Text, TipoDoc, ColAdjuntos)
     If iRes > 0 Then
      MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
     ElseIf iRes < 0 Then
      MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
     End If
     ' Logout follows each successful login, whether or not the load reported a problem.
     ObjGestPlug.LogOut()
    End If
   Next

   DialogResult = DialogResult.OK
   Close()

  Catch ex As Exception
   ' An unexpected exception leaves the form open with no DialogResult set.
   MessageBox.Show("Excepción: " & ex.Message, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
  End Try
 End Sub

 ''' <summary>
 ''' Picks the file filter from the selected document type, so the type should be chosen before
 ''' browsing; the five listed types get a specific filter plus an all-files fallback, and any other
 ''' type keeps all files.
 ''' </summary>
 Private Sub btnDocumento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDocumento.Click
  Try
   Dim VarOFD As OpenFileDialog = New OpenFileDialog
   VarOFD.Filter = "Cualquier tipo (*.*)|*.*"

   If Not String.IsNullOrEmpty(cmbTipoDocumento.Text) Then
    Select Case cmbTipoDocumento.SelectedIndex
     Case CGestPlug.ETipoDocumento.FacturaE : VarOFD.Filter = "Archivos XML (*.xml)|*.xml|Cualquier tipo (*.*)|*.* "
     Case CGestPlug.ETipoDocumento.XML_DigiFactIn : VarOFD.Filter = "Archivos XML (*.xml)|*.xml|Cualquier tipo (*.*)|*.* "
     Case CGestPlug.ETipoDocumento.PDF : VarOFD.Filter = "Archivos PDF (*.pdf)|*.pdf|Cualquier tipo (*.*)|*.* "
     Case CGestPlug.ETipoDocumento.PDF_Firmado : VarOFD.Filter = "Archivos PDF (*.pdf)|*.pdf|Cualquier tipo (*.*)|*.* "
     Case CGestPlug.ETipoDocumento.ZIP_PDF_XML : VarOFD.Filter = "Archivos ZIP (*.zip)|*.zip|Cualquier tipo (*.*)|*.* "
    End Select
   End If

   VarOFD.CheckFileExists = True
   VarOFD.Multiselect = False
   VarOFD.Title = "Seleccione documento a enviar"
   If VarOFD.ShowDialog = Windows.Forms.DialogResult.OK Then
    txtDocumento.Text = VarOFD.FileName
   End If
  Catch ex As Exception
  End Try
 End Sub

 ''' <summary>
 ''' Each chosen file becomes a CItem holding its file name and full path; the same file picked
 ''' twice is added twice.
 ''' </summary>
 Private Sub btnAddAdjuntos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddAdjuntos.Click
  Try
   Dim VarOFD As OpenFileDialog = New OpenFileDialog
   VarOFD.Filter = "Cualquier tipo (*.*)|*.*"
   VarOFD.CheckFileExists = True
   VarOFD.Multiselect = True
   VarOFD.Title = "Seleccione archivos para adjuntar"
   If VarOFD.ShowDialog = Windows.Forms.DialogResult.OK Then
    For Each ListadoAdjuntos As String In VarOFD.FileNames
     lstAdjuntos.Items.Add(New CItem(Path.GetFileName(ListadoAdjuntos), ListadoAdjuntos))
    Next
   End If
  Catch ex As Exception
  End Try
 End Sub

 ''' <summary>
 ''' Only the single SelectedItem is passed to EliminarConector, and the lists are reloaded whatever
 ''' the result.
 ''' </summary>
 Private Sub btnQuitarPlug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitarPlugins.Click
  If lstPlugins.SelectedItem Is Nothing Then
   MessageBox.Show("Debe seleccionar el conector a eliminar", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
   Exit Sub
  End If
  Dim iRes As Integer

  iRes = ObjGestPlug.EliminarConector(lstPlugins.SelectedItem)
  If iRes > 0 Then
   MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
  ElseIf iRes < 0 Then
   MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
  End If

  ReCargarPlugins()
 End Sub

 Private Sub btnQuitarAdjuntos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitarAdjuntos.Click
  Try
   If lstAdjuntos.SelectedItem Is Nothing Then
    MessageBox.Show("Debe seleccionar el archvio a quitar", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Exit Sub
   End If
   ' Removes only the selected attachment, then sets SelectedIndex to -1 so nothing stays
   ' selected.
   lstAdjuntos.Items.RemoveAt(lstAdjuntos.SelectedIndex)
   lstAdjuntos.SelectedIndex = -1
  Catch ex As Exception
  End Try
 End Sub

#End Region 'Eventos Finalizados

#Region "Funciones"

  Private Sub btnAyuda_Click(sender As Object, e As EventArgs) Handles btnAyuda.Click
    Try
      ' The help page is named after the form's Name under a fixed folder in Common Program Files;
      ' for this form that gives Ayuda/FrmEnviarDocumento.htm.
      Dim sDocumentoAyuda As String = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Lorvivex/Bin/Ayuda/" & Name & ".htm")
      If Not File.Exists(sDocumentoAyuda) Then
        MessageBox.Show("No se ha podido localizar el archivo de ayuda asociado a este formulario", "Lorvivex Gestión de Plugins", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Exit Sub
      End If
      ' Opens the page with whatever program is associated with .htm files.
      Process.Start(sDocumentoAyuda)
    Catch ex As Exception
      MessageBox.Show(ex.Message, "Excepcion " & Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Try
  End Sub

#End Region 'Funciones Finalizadas

#Region "Teclas"

 ''' <summary>
 ''' Gestiona las teclas Escape (cerrar) y F1 (ayuda)
 ''' </summary>
 Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
  ' Escape closes the form, and F1 runs the help handler directly; every other key goes to the
  ' base class so normal dialog keys keep working.
  Select Case keyData
   Case Keys.Escape
    Me.Close()
   Case Keys.F1
    btnAyuda_Click(Me.btnAyuda, New EventArgs)
   Case Else
    Return MyBase.ProcessDialogKey(keyData)
  End Select
 End Function


#End Region 'Teclas Finalizadas

End Class
