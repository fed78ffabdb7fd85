' Simple modal dialogs are built here on one base form, FrmDialogo, which docks an
' Aceptar/Cancelar strip along the bottom and lets each subclass place one control above it
' through Contenido. Subclass constructors run after the base constructor, so they can hide or
' rename the buttons and resize the form. Results are not returned by the dialogs: the caller
' checks DialogResult after ShowDialog and then reads the exposed controls or properties.
' FrmSelladoTiempo is the only one that writes configuration, and FrmSelecDspUtilizar is the only
' one that queries TWAIN devices.
Imports System.IO
Imports PriviTix.DLLCOM

''' <summary>
''' Base de los diálogos sencillos: botones Aceptar y Cancelar abajo y el contenido encima.
''' </summary>
Friend Class FrmDialogo
    Inherits Form

    ''' <summary>
    ''' With RightToLeft flow the first control added sits at the right edge, so the buttons added
    ''' below end up with Cancelar rightmost and Aceptar to its left.
    ''' </summary>
    Protected ReadOnly pnlBotones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
    ''' <summary>
    ''' A button with a DialogResult closes a modal form with that result when clicked, so neither
    ''' button needs a Click handler to finish the dialog.
    ''' </summary>
    Protected ReadOnly btnAceptar As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK}
    Protected ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = My.Resources.C_APPLICATION_NAME
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(420, 160)
        pnlBotones.Controls.AddRange({btnCancelar, btnAceptar})
        Me.Controls.Add(pnlBotones)
        ' Enter clicks Aceptar and Escape clicks Cancelar; subclasses that hide Cancelar still
        ' keep this assignment.
        Me.AcceptButton = btnAceptar
        Me.CancelButton = btnCancelar
    End Sub

    ''' <summary>
    ''' Controls.Add puts the new control at the back of the z-order, and docking lays out from back
    ''' to front. Without BringToFront the Fill control would be laid out first, take the whole
    ''' client area and sit under pnlBotones; brought to the front it only fills what the bottom
    ''' strip leaves.
    ''' </summary>
    Protected Sub Contenido(c As Control)
        c.Dock = DockStyle.Fill
        Me.Controls.Add(c)
        c.BringToFront()
    End Sub
End Class

''' <summary>
''' Muestra un texto (acuerdo de uso del certificado o de la hora) y pide aceptarlo.
''' </summary>
Friend Class FrmAcuerdo
    Inherits FrmDialogo

    Friend TextBox1 As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}

    ''' <summary>
    ''' The whole stream is read as text from its current position, so the caller must pass it
    ''' positioned at the start of the agreement.
    ''' </summary>
    Public Sub New(texto As Stream)
        Me.ClientSize = New Size(520, 360)
        Me.Text = "Acuerdo de uso"
        TextBox1.Text = New StreamReader(texto).ReadToEnd()
        Contenido(TextBox1)
    End Sub
End Class

''' <summary>
''' Advertencia con el texto dado (un mensaje o una excepción).
''' </summary>
Friend Class FrmAdvertencia
    Inherits FrmDialogo

    Friend TextBox1 As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}

    ''' <summary>
    ''' An Exception shows only its Message. Any other object goes through CStr, which handles
    ''' strings and primitive values.
    ''' </summary>
    Public Sub New(obj As Object)
        Me.Text = "Advertencia"
        ' Only Aceptar is left, so the dialog can only end as OK or by closing the window.
        btnCancelar.Visible = False
        TextBox1.Text = If(TypeOf obj Is Exception, CType(obj, Exception).Message, CStr(obj))
        Contenido(TextBox1)
    End Sub
End Class

''' <summary>
''' Pregunta Sí/No con el mensaje y el título dados.
''' </summary>
Friend Class FrmMensajeBox
    Inherits FrmDialogo

    ''' <summary>
    ''' A yes answer comes back as DialogResult.OK and a no answer as DialogResult.Cancel, because
    ''' only the button captions change.
    ''' </summary>
    Public Sub New(mensaje As String, titulo As String)
        Me.Text = titulo
        btnAceptar.Text = "Sí"
        btnCancelar.Text = "No"
        Contenido(New Label With {.Text = mensaje, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub
End Class

''' <summary>
''' Aviso del límite de documentos o del período de gracia de la licencia.
''' </summary>
Friend Class FrmLimiteDocumento
    Inherits FrmDialogo

    Friend Label1 As New Label With {.TextAlign = ContentAlignment.MiddleCenter}
    Friend CheckBox1 As New CheckBox With {.Text = "No volver a mostrar este aviso", .Dock = DockStyle.Bottom}

    ''' <summary>
    ''' With Manual placement the form opens at whatever Location the caller sets before showing it.
    ''' </summary>
    Public Sub New()
        Me.Text = "Límite de documentos"
        Me.StartPosition = FormStartPosition.Manual
        btnCancelar.Visible = False
        Contenido(Label1)
        ' The caller reads CheckBox1.Checked after the dialog closes to decide whether to show the
        ' notice again.
        Me.Controls.Add(CheckBox1)
        CheckBox1.BringToFront()
    End Sub
End Class

''' <summary>
''' Texto ampliado de un campo, que se puede corregir.
''' </summary>
Friend Class FrmAmpliacion
    Inherits FrmDialogo

    Friend TextBox1 As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both}

    Public Sub New(texto As String)
        Me.ClientSize = New Size(520, 300)
        TextBox1.Text = texto
        Contenido(TextBox1)
    End Sub

    ''' <summary>
    ''' The property reads the live text box, so it holds the edited text whether the user chose
    ''' Aceptar or Cancelar. The caller must check DialogResult first.
    ''' </summary>
    Public ReadOnly Property Texto As String
        Get
            Return TextBox1.Text
        End Get
    End Property
End Class

''' <summary>
''' Líneas de detalle de la factura en una rejilla editable.
''' </summary>
Friend Class FrmAmpliacionLineasDetalle
    Inherits FrmDialogo

    Friend DataGridView1 As New DataGridView With {.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

    ''' <summary>
    ''' The grid binds directly to the given object, so any edits the source allows are made on that
    ''' object itself, even if the dialog is then cancelled.
    ''' </summary>
    Public Sub New(lineas As Object)
        Me.ClientSize = New Size(720, 360)
        Me.Text = "Líneas de detalle"
        ConDataSource = lineas
        Contenido(DataGridView1)
    End Sub

    Public Property ConDataSource As Object
        Get
            Return DataGridView1.DataSource
        End Get
        Set(value As Object)
            DataGridView1.DataSource = value
        End Set
    End Property
End Class

''' <summary>
''' Cambia un valor de un documento (por ejemplo su número).
''' </summary>
Friend Class FrmCambiarValor
    Inherits FrmDialogo

    Friend TxtValorACambiar As New TextBox

    Public Sub New(nombreValor As String, valor As String)
        Me.Text = "Cambiar " & nombreValor
        TxtValorACambiar.Text = valor
        Contenido(TxtValorACambiar)
    End Sub
End Class

''' <summary>
''' Pide cuántas veces repetir el carácter de formato.
''' </summary>
Friend Class FrmCantidad
    Inherits FrmDialogo

    ''' <summary>
    ''' Limiting the value to 1 through 50 keeps Cantidad within Integer range.
    ''' </summary>
    Private ReadOnly nudCantidad As New NumericUpDown With {.Minimum = 1, .Maximum = 50, .Value = 1}

    Public Sub New()
        Me.Text = "Cantidad"
        Me.ClientSize = New Size(240, 80)
        Contenido(nudCantidad)
    End Sub

    Public ReadOnly Property Cantidad As Integer
        Get
            Return CInt(nudCantidad.Value)
        End Get
    End Property

    ''' <summary>
    ''' Carácter del mapa de caracteres elegido junto a la cantidad, si lo hay.
    ''' </summary>
    Public Property CaracterSeleccionado As String = ""
End Class

''' <summary>
''' Valor inicial del contador de documentos separados.
''' </summary>
Friend Class FrmContadorSeparador
    Inherits FrmDialogo

    ''' <summary>
    ''' The upper limit is Decimal.MaxValue, but ContadorIncial converts with CInt. Reading it with
    ''' a value above 2147483647 therefore throws OverflowException.
    ''' </summary>
    Friend NumericUpDown1 As New NumericUpDown With {.Minimum = 0, .Maximum = Decimal.MaxValue}

    Public Sub New()
        Me.Text = "Contador inicial"
        Me.ClientSize = New Size(260, 80)
        Contenido(NumericUpDown1)
    End Sub

    Public ReadOnly Property ContadorIncial As Integer
        Get
            Return CInt(NumericUpDown1.Value)
        End Get
    End Property
End Class

''' <summary>
''' Confirma el cambio de período tributario de una cuenta que ya tiene documentos.
''' </summary>
Friend Class FrmAdvCambioTipoPeriodo
    Inherits FrmDialogo

    ''' <summary>
    ''' ToString on the enum shows the member name of the new period in the question. The caller
    ''' treats Aceptar (OK) as confirmation.
    ''' </summary>
    Public Sub New(cuenta As CCuentaExplotacion, nuevoPeriodo As CCuentaExplotacion.EPeriodoTributario)
        Me.Text = "Cambio de período tributario"
        Contenido(New Label With {.TextAlign = ContentAlignment.MiddleCenter, .Text = "La cuenta " & cuenta.Nombre & " ya tiene documentos registrados." & vbCrLf &
                  "¿Desea cambiar su período tributario a " & nuevoPeriodo.ToString & "?"})
    End Sub
End Class

''' <summary>
''' Datos de la autoridad de sellado de tiempo (dirección, usuario y contraseña).
''' </summary>
Friend Class FrmSelladoTiempo
    Inherits FrmDialogo

    Private ReadOnly txtWeb As New TextBox With {.Width = 300}
    Private ReadOnly txtUsuario As New TextBox With {.Width = 300}
    Private ReadOnly txtPassword As New TextBox With {.Width = 300, .UseSystemPasswordChar = True}

    Public Sub New()
        Me.Text = "Sellado de tiempo"
        Dim tabla As New TableLayoutPanel With {.ColumnCount = 2}
        tabla.Controls.AddRange({New Label With {.Text = "Dirección TSA"}, txtWeb, New Label With {.Text = "Usuario"}, txtUsuario, New Label With {.Text = "Contraseña"}, txtPassword})
        Contenido(tabla)
        ' The fields are filled from the current configuration. It is changed only when Guardar
        ' runs on Aceptar.
        txtWeb.Text = CUserFact.m_Configuracion.WebSelladoTiempo
        txtUsuario.Text = CUserFact.m_Configuracion.UserSelladoTiempo
        txtPassword.Text = CUserFact.m_Configuracion.PasSelladoTiempo
        AddHandler btnAceptar.Click, AddressOf Guardar
    End Sub

    ''' <summary>
    ''' The button's DialogResult is copied to the form before Click is raised, so setting None here
    ''' keeps the form open. With an empty address nothing is saved, while an empty user or password
    ''' is saved as it is.
    ''' </summary>
    Private Sub Guardar(sender As Object, e As EventArgs)
        If String.IsNullOrEmpty(txtWeb.Text) Then
            Me.DialogResult = DialogResult.None
            MessageBox.Show("Indique la dirección de la autoridad de sellado de tiempo", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        CUserFact.m_Configuracion.WebSelladoTiempo = txtWeb.Text
        CUserFact.m_Configuracion.UserSelladoTiempo = txtUsuario.Text
        CUserFact.m_Configuracion.PasSelladoTiempo = txtPassword.Text
    End Sub
End Class

''' <summary>
''' Elige, de los que lista el escáner TWAIN, el dispositivo con el que digitalizar.
''' </summary>
Friend Class FrmSelecDspUtilizar
    Inherits FrmDialogo

    Private ReadOnly cmbDispositivos As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown}

    Public Sub New()
        Me.Text = "Seleccione el dispositivo a utilizar"
        Me.ClientSize = New Size(360, 80)
        ' Any failure while licensing the scanner component or listing devices is only logged, and
        ' the dialog still opens with whatever entries were added.
        Try
            Dim scan As New Quabetra.ScanDoc()
            scan.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
            ' Any nonzero configuration value selects the 32-bit TWAIN mode.
            scan.UsarTwain32 = (CUserFact.m_Configuracion.USarTwain32 <> 0)
            Dim dispositivos() As TWAINWorkingGroup.TWAIN.TW_IDENTITY = Nothing
            scan.ObtenerDispositivos(dispositivos)
            If dispositivos IsNot Nothing Then
                For Each d As TWAINWorkingGroup.TWAIN.TW_IDENTITY In dispositivos
                    cmbDispositivos.Items.Add(d.ProductName.Get())
                Next
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        ' The combo box allows free text, so the configured scanner is shown even when it is not
        ' among the listed devices, and the user may type any name.
        cmbDispositivos.Text = CUserFact.m_Configuracion.EscanerAsociado
        Contenido(cmbDispositivos)
    End Sub

    Public ReadOnly Property DispositivoAUtilizar As String
        Get
            Return cmbDispositivos.Text
        End Get
    End Property
End Class

''' <summary>
''' Elige una plantilla del proveedor y tipo de documento, o el nombre de una nueva.
''' </summary>
Friend Class FrmSelecPlantilla
    Inherits FrmDialogo

    Friend lstBPlantillas As New ListBox With {.Dock = DockStyle.Fill}
    Friend TxtNuevaPla As New TextBox With {.Dock = DockStyle.Bottom}

    ''' <summary>
    ''' Every .xml file in the templates folder is a candidate. With no tipoDoc all are listed;
    ''' otherwise a file is listed when its name starts with tipoDoc.Tipo or its full path contains
    ''' the supplier's NIF. For example, with Tipo "FAC" the file FAC_1.xml is listed. With no
    ''' supplier, or a missing folder, the list stays empty.
    ''' </summary>
    Public Sub New(cntrlEdImg As CntrlEditImaging, proveedor As CProveedor, tipoDoc As CTipoDocumento)
        Me.Text = "Plantillas de " & If(proveedor Is Nothing, "", proveedor.Nombre)
        Me.ClientSize = New Size(360, 300)
        Dim carpeta As String = CUserFact.m_Configuracion.RutaGuardarPlantillas
        If proveedor IsNot Nothing AndAlso Not String.IsNullOrEmpty(carpeta) AndAlso Directory.Exists(carpeta) Then
            For Each archivo As String In Directory.GetFiles(carpeta, "*.xml")
                Dim nombre As String = Path.GetFileNameWithoutExtension(archivo)
                If tipoDoc Is Nothing OrElse nombre.StartsWith(tipoDoc.Tipo) OrElse archivo.Contains(proveedor.NIF) Then lstBPlantillas.Items.Add(nombre)
            Next
        End If
        ' lstBPlantillas, added first, sits at the front of the panel's z-order and is docked
        ' last, so it fills the space the two bottom-docked controls leave.
        Dim panel As New Panel
        panel.Controls.Add(lstBPlantillas)
        panel.Controls.Add(TxtNuevaPla)
        panel.Controls.Add(New Label With {.Text = "Nueva plantilla:", .Dock = DockStyle.Bottom})
        Contenido(panel)
    End Sub
End Class

''' <summary>
''' Acerca de: producto, versión y homologación.
''' </summary>
Friend NotInheritable Class FrmAbout
    Inherits FrmDialogo

    Public Sub New()
        Me.Text = "Acerca de " & My.Resources.C_APPLICATION_NAME
        Me.ClientSize = New Size(460, 220)
        btnCancelar.Visible = False
        ' The version shown is the one in this assembly's metadata, and the approval reference
        ' comes from CConfiguracion.C_refHomologacion.
        Contenido(New TextBox With {.Multiline = True, .ReadOnly = True, .Text = My.Resources.C_APPLICATION_NAME & " " &
                  GetType(FrmAbout).Assembly.GetName().Version.ToString() & vbCrLf & vbCrLf &
                  "Digitalización Certificada de Facturas recibidas, Notas, Albaranes y Otros." & vbCrLf & vbCrLf &
                  "Homologado por la AEAT con la referencia número: " & CConfiguracion.C_refHomologacion & "."})
    End Sub
End Class
