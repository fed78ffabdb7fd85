' Maintains per-company lookup lists of telephones, CCC bank codes, names, emails, websites and
' phrases, kept as XML files in a configurable folder where each entry is an element carrying the
' value and the company's NIF. The constructors fill two combos that mirror each other: one holds
' the companies themselves, the other wraps each one in an ItemEmpresa whose Empresa points back
' to it. The companies are either exploitation accounts or suppliers, and when invoice OCR data is
' passed in, the "Add" combos are pre-filled with values not yet stored. Selecting a company in
' either combo syncs the other and calls cargarDiccionario, which rebuilds the "Alm" combos from
' the files, while the add and delete handlers edit those files directly. Editing a company opens
' FrmEdProveedores or FrmEdCuentasExplotacion on a background STA thread, and the result is
' marshalled back with Invoke to rebuild the lists.
Imports System.IO
Imports System.Xml
Imports LorroRa

Friend Class FrmConfigAutoProveedores

    ''' <summary>
    ''' Gates the TextChanged and SelectedIndexChanged handlers: False until a constructor has
    ''' filled the lists, and briefly False inside CambiaProveedor so a programmatic selection of
    ''' the partner combo does not re-enter the handler.
    ''' </summary>
    Dim bInicializado As Boolean
    Dim bProveedor As Boolean 'Indica si trabajamos con proveedores o cuentas de explotación.
    ''' <summary>
    ''' Set by PierdeFoco when the user agrees to create a company from typed text;
    ''' btnEdProveedor_Click then passes that text to the editor instead of the selected item and
    ''' clears the flag.
    ''' </summary>
    Private bNuevoProveedor As Boolean


    ''' <summary>
    ''' Exploitation account given to the OCR constructors; when set, the CEX buttons are shown and
    ''' btnTelefonosCEX_Click stores entries under this account's NIF rather than the selected
    ''' company's.
    ''' </summary>
    Dim m_CuentaEx As DLLCOM.CCuentaExplotacion
    ''' <summary>
    ''' True while the create prompt or a child editor thread is active, so PierdeFoco does not
    ''' prompt a second time when focus leaves the combos meanwhile.
    ''' </summary>
    Dim bBuscandoProveedor As Boolean
    ''' <summary>
    ''' Set by FormClosing when a close was cancelled because unmatched text remained in the name
    ''' combo; PierdeFoco completes the close if the user then declines to create the company.
    ''' </summary>
    Dim bIntentaCerrar As Boolean

    ''' <summary>
    ''' Clicking the rectangle or the label behaves like the button and opens the same menu.
    ''' </summary>
    Private Sub Nombre_Nif_click(sen As Object, e As EventArgs) Handles rctNombreNif.Click, lbNombreNif.Click
        Call Button1_Click(sen, e)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnNombreNif.Click
        ' Adds grpDatos.Top to the label's Top, treating the label position as relative to the
        ' group, so the menu opens just below the label.
        ctMenuXNif.Show(Me, New Point(lbNombreNif.Left, (grpDatos.Top + lbNombreNif.Top) + lbNombreNif.Height))
    End Sub

    ''' <summary>
    ''' Toggles between the NIF combo and the name combo, with the menu item always naming the other
    ''' mode. The choice (1 = by name, 0 = by NIF) is saved at once, and NombreONif, GotFocus and
    ''' Shown read it later.
    ''' </summary>
    Private Sub PorNombreToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles tsmnPorNombre.Click
        If cmbProveedores.Visible Then
            lbNombreNif.Text = "Por Nombre"
            tsmnPorNombre.Text = "Por Nif"
            cmbProveedores.Visible = False
            cmbProveedoresNombre.Visible = True
            cmbProveedoresNombre.Focus()
            DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1
            DLLCOM.CUserFact.m_Configuracion.GuardarCambios()
        Else
            cmbProveedores.Visible = True
            cmbProveedores.Focus()
            lbNombreNif.Text = "Por NIF"
            tsmnPorNombre.Text = "Por Nombre"
            cmbProveedoresNombre.Visible = False
            DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 0
            DLLCOM.CUserFact.m_Configuracion.GuardarCambios()

        End If

    End Sub

    ''' <summary>
    ''' Applies the saved display mode without saving it; the dispatch-notes license forces the name
    ''' view whatever the saved value is.
    ''' </summary>
    Public Sub NombreONif()
        If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 OrElse EstadoLicencia.VersionNotasDeDespacho Then
            lbNombreNif.Text = "Por Nombre"
            tsmnPorNombre.Text = "Por Nif"
            cmbProveedores.Visible = False
            cmbProveedoresNombre.Visible = True
        Else
            cmbProveedores.Visible = True
            lbNombreNif.Text = "Por NIF"
            tsmnPorNombre.Text = "Por Nombre"
            cmbProveedoresNombre.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Lists every exploitation account, fetching them into the shared cache first when the cache
    ''' is still Nothing.
    ''' </summary>
    Sub New()
        ' Llamada requerida por el diseñador.
        InitializeComponent()
        txtCarpetaConfiguracion.Text = DLLCOM.CUserFact.m_Configuracion.DirConfigAutoProveedores
        chkMostrarSiempre.Checked = DLLCOM.CUserFact.m_Configuracion.MostrarSiempreAutoProv = 1
        ' Each constructor makes this call with the configured folder before anything else reads
        ' the dictionaries.
        Call M_Utilidades.cambiarDicNifXDicXML(txtCarpetaConfiguracion.Text)
        lbTitulo.Text = "Seleccione Cuenta"
        If (DLLCOM.CUserFact.m_CuentasExplotacion Is Nothing) Then
            DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
        End If

        For Each p As DLLCOM.CCuentaExplotacion In DLLCOM.CUserFact.m_CuentasExplotacion
            cmbProveedores.Items.Add(p)
            cmbProveedoresNombre.Items.Add(New ItemEmpresa(p))
        Next
        bProveedor = False

        grpDatos.Text = "Seleccione Cuenta de Explotación"

        ' Set before selecting index 0 so CambiaProveedor runs and syncs the name combo; since
        ' that handler already loads the dictionary, the explicit call below loads it a second
        ' time.
        bInicializado = True
        ' With no accounts both combos stay empty and no dictionary is loaded, since
        ' cargarDiccionario needs a selected company.
        If cmbProveedores.Items.Count > 0 Then
            cmbProveedores.SelectedIndex = 0
            Call cargarDiccionario()
        End If
        Call NombreONif()

    End Sub

    ''' <summary>
    ''' Lists only the given account and disables both combos and the NIF edit button, so only that
    ''' account's lists can be maintained.
    ''' </summary>
    Sub New(cuentaEx As DLLCOM.CCuentaExplotacion)
        ' Llamada requerida por el diseñador.
        InitializeComponent()
        txtCarpetaConfiguracion.Text = DLLCOM.CUserFact.m_Configuracion.DirConfigAutoProveedores
        chkMostrarSiempre.Checked = DLLCOM.CUserFact.m_Configuracion.MostrarSiempreAutoProv = 1
        Call M_Utilidades.cambiarDicNifXDicXML(txtCarpetaConfiguracion.Text)
        lbTitulo.Text = "Seleccione Cuenta"

        cmbProveedores.Items.Add(cuentaEx)
        cmbProveedoresNombre.Items.Add(New ItemEmpresa(cuentaEx))

        cmbProveedores.SelectedIndex = 0
        cmbProveedoresNombre.SelectedIndex = 0
        cmbProveedores.Enabled = False
        cmbProveedoresNombre.Enabled = False
        btnEdProveedor.Enabled = False
        bProveedor = False
        grpDatos.Text = "Seleccione Cuenta de Explotación"
        ' Runs while bInicializado is still False, so the SelectedIndex assignments above did not
        ' trigger CambiaProveedor and the dictionary is loaded exactly once.
        Call cargarDiccionario()
        bInicializado = True
        Call NombreONif()
    End Sub

    ''' <summary>
    ''' Same as the single-account constructor, but for a supplier; bProveedor True makes the edit
    ''' actions open the supplier editor, and lbTitulo keeps its designer text.
    ''' </summary>
    Sub New(prove As DLLCOM.CProveedor)
        ' Llamada requerida por el diseñador.
        InitializeComponent()
        txtCarpetaConfiguracion.Text = DLLCOM.CUserFact.m_Configuracion.DirConfigAutoProveedores
        chkMostrarSiempre.Checked = DLLCOM.CUserFact.m_Configuracion.MostrarSiempreAutoProv = 1
        Call M_Utilidades.cambiarDicNifXDicXML(txtCarpetaConfiguracion.Text)
        cmbProveedores.Items.Add(prove)
        cmbProveedoresNombre.Items.Add(New ItemEmpresa(prove))
        cmbProveedores.SelectedIndex = 0
        cmbProveedoresNombre.SelectedIndex = 0
        cmbProveedores.Enabled = False
        cmbProveedoresNombre.Enabled = False
        btnEdProveedor.Enabled = False
        bProveedor = True
        Call cargarDiccionario()
        bInicializado = True
        Call NombreONif()

    End Sub

    ''' <summary>
    ''' Pre-fills the Add combos from invoice data, leaving out values already stored for the
    ''' account's NIF, and then lists suppliers with none selected. ProveedoresSesion takes
    ''' precedence over the cached m_Proveedores, which is fetched only when Nothing. No
    ''' cargarDiccionario call is made, so the Alm combos stay empty until a supplier is picked.
    ''' </summary>
    Sub New(datosFactura As Object, nifCuentaEx As DLLCOM.CCuentaExplotacion)


        ' Llamada requerida por el diseñador.
        InitializeComponent()
        txtCarpetaConfiguracion.Text = DLLCOM.CUserFact.m_Configuracion.DirConfigAutoProveedores
        chkMostrarSiempre.Checked = DLLCOM.CUserFact.m_Configuracion.MostrarSiempreAutoProv = 1
        Call M_Utilidades.cambiarDicNifXDicXML(txtCarpetaConfiguracion.Text)
        ' CargarDatosOCR sets bInicializado True at its own end, but only when all six
        ' dictionaries loaded; bInicializado is set again below either way.
        Call CargarDatosOCR(datosFactura, nifCuentaEx)
        m_CuentaEx = nifCuentaEx
        If m_CuentaEx IsNot Nothing Then
            Call MostrarBotonesCEX()
        End If


        If DLLCOM.CUserFact.ProveedoresSesion IsNot Nothing Then
            For Each p As DLLCOM.CProveedor In DLLCOM.CUserFact.ProveedoresSesion
                cmbProveedores.Items.Add(p)
                cmbProveedoresNombre.Items.Add(New ItemEmpresa(p))
            Next
        Else
            If (DLLCOM.CUserFact.m_Proveedores Is Nothing) Then
                DLLCOM.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
            End If

            For Each p As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores
                cmbProveedores.Items.Add(p)
                cmbProveedoresNombre.Items.Add(New ItemEmpresa(p))
            Next
        End If


        bProveedor = True
        bInicializado = True
        Call NombreONif()
        ' The edit handlers clear TopMost before opening an editor, and _reAsignarProv_ /
        ' _reAsignarCuenta_ set it again afterwards.
        Me.TopMost = True

    End Sub
    ''' <summary>
    ''' Like the previous OCR constructor, but also selects prove and loads its lists. The NIF edit
    ''' button is disabled here even when CargarDatosOCR enabled it for NIFs found on the invoice.
    ''' </summary>
    Sub New(datosFactura As Object, prove As DLLCOM.CProveedor, nifCuentaExplotacion As DLLCOM.CCuentaExplotacion)


        ' Llamada requerida por el diseñador.
        InitializeComponent()
        txtCarpetaConfiguracion.Text = DLLCOM.CUserFact.m_Configuracion.DirConfigAutoProveedores
        chkMostrarSiempre.Checked = DLLCOM.CUserFact.m_Configuracion.MostrarSiempreAutoProv = 1
        Call M_Utilidades.cambiarDicNifXDicXML(txtCarpetaConfiguracion.Text)
        Call CargarDatosOCR(datosFactura, nifCuentaExplotacion)
        m_CuentaEx = nifCuentaExplotacion

        If m_CuentaEx IsNot Nothing Then
            Call MostrarBotonesCEX()
        End If

        If DLLCOM.CUserFact.ProveedoresSesion IsNot Nothing Then
            For Each p As DLLCOM.CProveedor In DLLCOM.CUserFact.ProveedoresSesion
                cmbProveedores.Items.Add(p)
                cmbProveedoresNombre.Items.Add(New ItemEmpresa(p))
            Next
        Else
            If (DLLCOM.CUserFact.m_Proveedores Is Nothing) Then
                DLLCOM.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
            End If

            For Each p As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores
                cmbProveedores.Items.Add(p)
                cmbProveedoresNombre.Items.Add(New ItemEmpresa(p))
            Next
        End If
        btnEdProveedor.Enabled = False
        bProveedor = True
        bInicializado = True

        ' With bInicializado already True, this fires CambiaProveedor, which syncs the name combo.
        ' The match uses the list's own lookup, so if prove is not found the selection stays empty
        ' and cargarDiccionario only logs from its Try.
        cmbProveedores.SelectedItem = prove

        Call cargarDiccionario()
        Call NombreONif()

    End Sub

    ''' <summary>
    ''' Shows every control of grpDatos whose name contains "CEX"; it is called only when an
    ''' exploitation account was supplied.
    ''' </summary>
    Private Sub MostrarBotonesCEX()
        For Each bt As Control In grpDatos.Controls
            If bt.Name.Contains("CEX") Then
                bt.Visible = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills each Add combo with the OCR values not yet stored for nifCuenta's NIF and selects the
    ''' first one. If any dictionary fails to load the method returns at once, leaving every combo
    ''' empty and bInicializado unchanged.
    ''' </summary>
    Private Sub CargarDatosOCR(datosFactura As Object, nifCuenta As DLLCOM.CCuentaExplotacion)

        Dim xmlDicTelefonos As New XmlDocument
        Dim xmlDicNombres As New XmlDocument
        Dim xmlDicCCCS As New XmlDocument
        Dim xmlDicEmails As New XmlDocument
        Dim xmlDicFrases As New XmlDocument
        Dim xmlDicWebs As New XmlDocument
        Dim xmlDicNifs As New XmlDocument

        If Not M_Utilidades.CargarDicTelefonos(xmlDicTelefonos) Then Exit Sub
        If Not M_Utilidades.CargarDicNombres(xmlDicNombres) Then Exit Sub
        If Not M_Utilidades.CargarDicCCCS(xmlDicCCCS) Then Exit Sub
        If Not M_Utilidades.CargarDicFrases(xmlDicFrases) Then Exit Sub
        If Not M_Utilidades.CargarDicWebs(xmlDicWebs) Then Exit Sub
        If Not M_Utilidades.CargarDicEmails(xmlDicEmails) Then Exit Sub


        For Each ccc As String In datosFactura.colCCC
            ' The stored-value check is an exact, case-sensitive XPath match on both attributes: a
            ' node CCC ccc="123" nif="A1" hides "123" for NIF "A1" but not for "a1".
            If xmlDicCCCS.DocumentElement.SelectNodes("CCC[@ccc=""" + ccc + """ and @nif=""" + nifCuenta.NIF + """]").Count > 0 Then Continue For
            cmbAddCCCs.Items.Add(ccc)

        Next
        If cmbAddCCCs.Items.Count > 0 Then cmbAddCCCs.SelectedIndex = 0

        For Each nif As String In datosFactura.colCIF
            ' Drops the account's own NIF, ignoring case and surrounding spaces, so the list
            ' offers only other parties found on the invoice; finding any enables the button that
            ' opens the editor for the chosen NIF.
            If nif.ToLower.Trim = nifCuenta.NIF.ToLower.Trim Then Continue For
            cmbNifs.Items.Add(nif)
        Next

        If cmbNifs.Items.Count > 0 Then
            cmbNifs.SelectedIndex = 0
            btnEdProveedor.Enabled = True
        End If

        For Each frase As String In datosFactura.colFrasesDescriptivas
            If xmlDicFrases.DocumentElement.SelectNodes("FRASE[@frase=""" + frase + """ and @nif=""" + nifCuenta.NIF + """]").Count > 0 Then Continue For
            cmbAddFrases.Items.Add(frase)
        Next
        If cmbAddFrases.Items.Count > 0 Then cmbAddFrases.SelectedIndex = 0

        For Each email As String In datosFactura.colEmail
            If xmlDicEmails.DocumentElement.SelectNodes("EMAIL[@email=""" + email + """ and @nif=""" + nifCuenta.NIF + """]").Count > 0 Then Continue For
            cmbAddEmails.Items.Add(email)
        Next
        If cmbAddEmails.Items.Count > 0 Then cmbAddEmails.SelectedIndex = 0

        For Each nombre As String In datosFactura.colNombresProveed
            ' Names are filtered twice: against stored entries, and against the account's own name
            ' looked up by NIF in the cached accounts (trimmed, case-insensitive); the second
            ' check is skipped when that cache is Nothing.
            If xmlDicNombres.DocumentElement.SelectNodes("NOMBRE[@nombre=""" + nombre + """ and @nif=""" + nifCuenta.NIF + """]").Count > 0 Then Continue For
            Dim cuen As DLLCOM.CCuentaExplotacion
            If DLLCOM.CUserFact.m_CuentasExplotacion IsNot Nothing Then
                cuen = DLLCOM.CUserFact.m_CuentasExplotacion.Item(nifCuenta.NIF)
                If cuen IsNot Nothing AndAlso cuen.Nombre.ToLower.Trim = nombre.ToLower.Trim Then Continue For
            End If
            cmbAddNombres.Items.Add(nombre)
        Next
        If cmbAddNombres.Items.Count > 0 Then cmbAddNombres.SelectedIndex = 0

        For Each tel As String In datosFactura.colTelefonos
            If xmlDicTelefonos.DocumentElement.SelectNodes("TELEFONO[@telefono=""" + tel + """ and @nif=""" + nifCuenta.NIF + """]").Count > 0 Then Continue For
            cmbAddTelefonos.Items.Add(tel)
        Next

        If cmbAddTelefonos.Items.Count > 0 Then cmbAddTelefonos.SelectedIndex = 0

        For Each web As String In datosFactura.colWEB
            If xmlDicWebs.DocumentElement.SelectNodes("WEB[@web=""" + web + """ and @nif=""" + nifCuenta.NIF + """]").Count > 0 Then Continue For
            cmbAddWebs.Items.Add(web)
        Next

        If cmbAddWebs.Items.Count > 0 Then cmbAddWebs.SelectedIndex = 0


        ' Reached only after all six dictionaries loaded.
        bInicializado = True

    End Sub

    ''' <summary>
    ''' The picker starts in the current folder only when it exists; the chosen path goes into the
    ''' text box, whose TextChanged handler stores it in the configuration.
    ''' </summary>
    Private Sub btnConfiguracion_Click(sender As Object, e As EventArgs) Handles btnConfiguracion.Click
        Dim FolderBrowserDialog As New FolderBrowserDialog
        FolderBrowserDialog.ShowNewFolderButton = True
        FolderBrowserDialog.Description = "Seleccione Carpeta para guardar las Configuracion de AutoProveedores"

        If Not String.IsNullOrEmpty(txtCarpetaConfiguracion.Text) AndAlso Directory.Exists(txtCarpetaConfiguracion.Text) Then
            FolderBrowserDialog.SelectedPath = txtCarpetaConfiguracion.Text
        End If

        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then

            txtCarpetaConfiguracion.Text = FolderBrowserDialog.SelectedPath

        End If
    End Sub

    ''' <summary>
    ''' Only acts after construction and only for existing directories, so each intermediate text
    ''' that names one is stored: typing C:\Datos stores C:\ on the way. Every handler reads its
    ''' file path from this text box directly.
    ''' </summary>
    Private Sub txtCarpetaConfiguracion_TextChanged(sender As Object, e As EventArgs) Handles txtCarpetaConfiguracion.TextChanged
        If bInicializado Then
            If Directory.Exists(txtCarpetaConfiguracion.Text) Then
                DLLCOM.CUserFact.m_Configuracion.CambiarDirConfigAutoProveedores(txtCarpetaConfiguracion.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by the six Add buttons. The sender picks the element name, the Add combo that
    ''' supplies the value, the Alm combo to update and the file in the configured folder. The
    ''' attribute is the lowercase element name, e.g. TELEFONO elements with a telefono attribute in
    ''' Telefonos.xml, which is what cargarDiccionario reads.
    ''' </summary>
    Private Sub AnnadirClic(sender As Object, e As EventArgs) Handles btnAddNombres.Click, btnAddEmails.Click, btnAddCCCs.Click, btnAddTelefonos.Click, btnAddWebs.Click, btnAddFrases.Click
        Dim clave As String
        Dim cmbAnnadir As ComboBox
        Dim cmbAlm As ComboBox
        Dim archivo As String

        If cmbProveedores.SelectedItem IsNot Nothing Then

            If sender Is btnAddTelefonos Then
                clave = "TELEFONO"
                cmbAnnadir = cmbAddTelefonos
                cmbAlm = cmbAlmTelefonos
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Telefonos.xml")
            ElseIf sender Is btnAddCCCs Then
                clave = "CCC"
                cmbAnnadir = cmbAddCCCs
                cmbAlm = cmbAlmCCCs
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "CCCS.xml")
            ElseIf sender Is btnAddNombres Then
                clave = "NOMBRE"
                cmbAnnadir = cmbAddNombres
                cmbAlm = cmbAlmNombres
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Nombres.xml")
            ElseIf sender Is btnAddEmails Then
                clave = "EMAIL"
                cmbAnnadir = cmbAddEmails
                cmbAlm = cmbAlmEmails
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Emails.xml")
            ElseIf sender Is btnAddWebs Then
                clave = "WEB"
                cmbAnnadir = cmbAddWebs
                cmbAlm = cmbAlmWebs
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Webs.xml")

            ElseIf sender Is btnAddFrases Then
                clave = "FRASE"
                cmbAnnadir = cmbAddFrases
                cmbAlm = cmbAlmFrases
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Frases.xml")
            End If

            ' Uses the combo's Text, so a value typed by hand is stored just like one picked from
            ' the OCR list.
            If cmbAnnadir.Text.Length > 0 Then

                Dim cta As DLLCOM.CEmpresa = cmbProveedores.SelectedItem
                Dim xmlDic As New XmlDocument
                Try
                    ' The file must already exist with a root element; a load or save error goes
                    ' to the Catch and is only logged, with no message shown.
                    xmlDic.Load(archivo)

                    Dim nodo As XmlNode = xmlDic.DocumentElement.SelectSingleNode(clave + "[@" + clave.ToLower + "=""" + cmbAnnadir.Text + """ and @nif=""" + cta.NIF + """]")

                    If nodo Is Nothing Then
                        nodo = xmlDic.DocumentElement.AppendChild(xmlDic.CreateElement(clave))
                        nodo.Attributes.Append(xmlDic.CreateAttribute(clave.ToLower))
                        nodo.Attributes.Append(xmlDic.CreateAttribute("nif"))

                        nodo.Attributes(clave.ToLower).Value = cmbAnnadir.Text
                        ' GetFileNameWithoutExtension removes anything from the last dot onward,
                        ' e.g. "A1.b" is written as "A1", and leaves a NIF without a dot
                        ' unchanged.
                        nodo.Attributes("nif").Value = IO.Path.GetFileNameWithoutExtension(cta.NIF)

                        ' Updates the Alm combo in memory without reloading the files and selects
                        ' the new value there.
                        cmbAlm.Items.Add(cmbAnnadir.Text)
                        cmbAlm.SelectedItem = cmbAnnadir.Text

                        xmlDic.Save(archivo)
                    Else
                        ' An existing value/NIF pair is never added twice; the user is warned
                        ' instead.
                        MessageBox.Show("Este dato ya está almacenado", "DigiFactIn Auto Detectar Proveedores", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If


                Catch ex As Exception
                    Call M_Global.Log(ex)
                End Try

            End If
        End If
    End Sub


    ''' <summary>
    ''' Shared by the six delete buttons. Removes the entry shown in the matching Alm combo for the
    ''' selected company, then reloads every list. Unlike adding, it first checks that the file
    ''' exists and silently does nothing when it does not.
    ''' </summary>
    Private Sub EliminarClic(sender As Object, evt As EventArgs) Handles btnEliEmails.Click, btnEliNombres.Click, btnEliCCCs.Click, btnEliTelefonos.Click, btnEliWebs.Click, btnEliFrases.Click
        Dim clave As String
        Dim cmbEliminar As ComboBox
        Dim archivo As String

        Try

            If cmbProveedores.SelectedItem IsNot Nothing Then

                If sender Is btnEliTelefonos Then
                    clave = "TELEFONO"
                    cmbEliminar = cmbAlmTelefonos
                    archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Telefonos.xml")


                ElseIf sender Is btnEliCCCs Then
                    clave = "CCC"
                    cmbEliminar = cmbAlmCCCs
                    archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "CCCS.xml")


                ElseIf sender Is btnEliNombres Then
                    clave = "NOMBRE"
                    cmbEliminar = cmbAlmNombres
                    archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Nombres.xml")


                ElseIf sender Is btnEliEmails Then
                    clave = "EMAIL"
                    cmbEliminar = cmbAlmEmails
                    archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Emails.xml")

                ElseIf sender Is btnEliWebs Then
                    clave = "WEB"
                    cmbEliminar = cmbAlmWebs
                    archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Webs.xml")

                ElseIf sender Is btnEliFrases Then
                    clave = "FRASE"
                    cmbEliminar = cmbAlmFrases
                    archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Frases.xml")

                End If

                If cmbEliminar.Text.Length > 0 Then
                    Dim cta As DLLCOM.CEmpresa = cmbProveedores.SelectedItem
                    Dim xmlDic As New XmlDocument

                    If File.Exists(archivo) Then
                        xmlDic.Load(archivo)
                        ' Locates the node by exact value and the NIF as returned by cta.NIF.
                        Dim nodo As XmlNode = xmlDic.DocumentElement.SelectSingleNode(clave + "[@" + clave.ToLower + "=""" + cmbEliminar.Text + """ and @nif=""" + cta.NIF + """]")
                        xmlDic.DocumentElement.RemoveChild(nodo)
                        xmlDic.Save(archivo)
                        ' Reloading drops the removed value and makes each Alm combo select its
                        ' first remaining entry.
                        Call cargarDiccionario()
                    End If

                End If
            End If
        Catch ex As Exception
            Call M_Global.Log(ex)
        End Try


    End Sub

    ''' <summary>
    ''' When focus leaves a company combo, the edit button is enabled only if an item is selected.
    ''' If text was typed that matches no item, the user is asked whether to create the company:
    ''' declining clears both combos' text, and accepting sets bNuevoProveedor and opens the editor
    ''' with that text.
    ''' </summary>
    Private Sub PierdeFoco(sender As Object, e As EventArgs) Handles cmbProveedoresNombre.LostFocus, cmbProveedores.LostFocus
        If Not bBuscandoProveedor Then
            Try

                Dim bIntentaCrear As Boolean

                ' Only the visible combo is consulted, since NombreONif and the menu toggle show
                ' one at a time.
                If Not cmbProveedores.Visible Then
                    bIntentaCrear = cmbProveedoresNombre.SelectedItem Is Nothing AndAlso cmbProveedoresNombre.Text.Length > 0
                    btnEdProveedores.Enabled = cmbProveedoresNombre.SelectedItem IsNot Nothing
                Else
                    bIntentaCrear = cmbProveedores.SelectedItem Is Nothing AndAlso cmbProveedores.Text.Length > 0
                    btnEdProveedores.Enabled = cmbProveedores.SelectedItem IsNot Nothing
                End If

                If bIntentaCrear Then
                    ' Set before the prompt appears so focus moving to it does not re-enter. On
                    ' decline it is reset here; on accept it stays True until HEdProveedor or
                    ' HEdCuenta clears it in their Finally.
                    bBuscandoProveedor = True
                    Dim f As New FrmMensajeBox("No se ha registrado ninguna empresa con esos datos" + vbCrLf + "¿Desea darla de alta en la base de datos", "DigiFactIn")
                    f.TopMost = True

                    If f.ShowDialog <> DialogResult.OK Then
                        cmbProveedores.Text = ""
                        cmbProveedoresNombre.Text = ""
                        bBuscandoProveedor = False
                        ' When the prompt came from a close attempt, declining completes that
                        ' close; FormClosing lets it through because bIntentaCerrar is still True.
                        If bIntentaCerrar Then
                            Me.Close()
                        End If
                        Exit Sub
                    End If
                    bNuevoProveedor = True
                    Call btnEdProveedor_Click(sender, e)
                    ' Accepting abandons the pending close, so a later close is checked afresh.
                    bIntentaCerrar = False
                End If
            Finally
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Keeps both combos on the same company. A change in the NIF combo finds the ItemEmpresa
    ''' wrapping that same instance (reference compare) and selects it. A change in the name combo
    ''' selects that item's Empresa in the NIF combo. bInicializado is cleared around each
    ''' programmatic selection so the partner's event does not bounce back, and it is restored in
    ''' Finally even if loading throws.
    ''' </summary>
    Private Sub CambiaProveedor(sender As Object, e As EventArgs) Handles cmbProveedores.SelectedIndexChanged, cmbProveedoresNombre.SelectedIndexChanged
        If bInicializado Then
            If sender Is cmbProveedores Then
                btnEdProveedores.Enabled = (cmbProveedores.SelectedItem IsNot Nothing)
                For Each cta As ItemEmpresa In cmbProveedoresNombre.Items
                    If cta.Empresa Is cmbProveedores.SelectedItem Then
                        bInicializado = False
                        Try
                            cmbProveedoresNombre.SelectedItem = cta
                            Call cargarDiccionario()
                        Finally
                            bInicializado = True
                        End Try
                    End If
                Next
            Else
                bInicializado = False
                Try
                    ' The DirectCast relies on the name combo holding only ItemEmpresa items,
                    ' which holds for every place in this class that adds to it.
                    cmbProveedores.SelectedItem = DirectCast(cmbProveedoresNombre.SelectedItem, ItemEmpresa).Empresa
                    btnEdProveedores.Enabled = (cmbProveedores.SelectedItem IsNot Nothing)

                    Call cargarDiccionario()
                Finally
                    bInicializado = True
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the six Alm combos with all stored entries for the company selected in
    ''' cmbProveedores and selects the first entry of each. If any dictionary fails to load it
    ''' returns with the old lists untouched; other errors, including having no selected company,
    ''' are only logged.
    ''' </summary>
    Sub cargarDiccionario()
        Try
            Dim cta As DLLCOM.CEmpresa = cmbProveedores.SelectedItem
            Dim xmlDicTelefonos As New XmlDocument
            Dim xmlDicNombres As New XmlDocument
            Dim xmlDicCCCS As New XmlDocument
            Dim xmlDicEmails As New XmlDocument
            Dim xmlDicFrases As New XmlDocument
            Dim xmlDicWebs As New XmlDocument

            If Not M_Utilidades.CargarDicTelefonos(xmlDicTelefonos) Then Exit Sub
            If Not M_Utilidades.CargarDicNombres(xmlDicNombres) Then Exit Sub
            If Not M_Utilidades.CargarDicCCCS(xmlDicCCCS) Then Exit Sub
            If Not M_Utilidades.CargarDicFrases(xmlDicFrases) Then Exit Sub
            If Not M_Utilidades.CargarDicWebs(xmlDicWebs) Then Exit Sub
            If Not M_Utilidades.CargarDicEmails(xmlDicEmails) Then Exit Sub

            ' Lists are cleared only after all six loads succeed, so a failed load never leaves
            ' them half emptied.
            cmbAlmTelefonos.Items.Clear()
            cmbAlmTelefonos.Text = ""
            cmbAlmNombres.Items.Clear()
            cmbAlmNombres.Text = ""
            cmbAlmCCCs.Items.Clear()
            cmbAlmCCCs.Text = ""
            cmbAlmEmails.Items.Clear()
            cmbAlmEmails.Text = ""
            cmbAlmNifs.Items.Clear()
            cmbAlmNifs.Text = ""
            cmbAlmFrases.Items.Clear()
            cmbAlmFrases.Text = ""
            cmbAlmWebs.Items.Clear()
            cmbAlmWebs.Text = ""
            ' Each query matches nodes whose nif attribute equals cta.NIF exactly.
            For Each nodo As Xml.XmlNode In xmlDicTelefonos.DocumentElement.SelectNodes("TELEFONO[@nif=""" + cta.NIF + """]")
                cmbAlmTelefonos.Items.Add(nodo.Attributes("telefono").Value)
            Next

            If cmbAlmTelefonos.Items.Count > 0 Then
                cmbAlmTelefonos.SelectedIndex = 0
            End If

            For Each nodo As Xml.XmlNode In xmlDicCCCS.DocumentElement.SelectNodes("CCC[@nif=""" + cta.NIF + """]")
                cmbAlmCCCs.Items.Add(nodo.Attributes("ccc").Value)
            Next
            If cmbAlmCCCs.Items.Count > 0 Then cmbAlmCCCs.SelectedIndex = 0

            For Each nodo As Xml.XmlNode In xmlDicNombres.DocumentElement.SelectNodes("NOMBRE[@nif=""" + cta.NIF + """]")
                cmbAlmNombres.Items.Add(nodo.Attributes("nombre").Value)
            Next
            If cmbAlmNombres.Items.Count > 0 Then cmbAlmNombres.SelectedIndex = 0
            If cmbAlmNifs.Items.Count > 0 Then cmbAlmNifs.SelectedIndex = 0

            For Each nodo As Xml.XmlNode In xmlDicEmails.DocumentElement.SelectNodes("EMAIL[@nif=""" + cta.NIF + """]")
                cmbAlmEmails.Items.Add(nodo.Attributes("email").Value)
            Next
            If cmbAlmEmails.Items.Count > 0 Then cmbAlmEmails.SelectedIndex = 0

            For Each nodo As Xml.XmlNode In xmlDicFrases.DocumentElement.SelectNodes("FRASE[@nif=""" + cta.NIF + """]")
                cmbAlmFrases.Items.Add(nodo.Attributes("frase").Value)
            Next
            If cmbAlmFrases.Items.Count > 0 Then cmbAlmFrases.SelectedIndex = 0

            For Each nodo As Xml.XmlNode In xmlDicWebs.DocumentElement.SelectNodes("WEB[@nif=""" + cta.NIF + """]")
                cmbAlmWebs.Items.Add(nodo.Attributes("web").Value)
            Next
            If cmbAlmWebs.Items.Count > 0 Then cmbAlmWebs.SelectedIndex = 0

        Catch ex As Exception
            Call M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only changes the in-memory setting. GuardarCambios is called for it only from
    ''' btnAceptar_Click, whereas the display-mode toggle calls it at once.
    ''' </summary>
    Private Sub chkMostrarSiempre_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostrarSiempre.CheckedChanged
        If chkMostrarSiempre.Checked Then
            DLLCOM.CUserFact.m_Configuracion.MostrarSiempreAutoProv = 1
        Else
            DLLCOM.CUserFact.m_Configuracion.MostrarSiempreAutoProv = 0

        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        DLLCOM.CUserFact.m_Configuracion.GuardarCambios()
    End Sub
    ''' <summary>
    ''' Runs on the worker thread started by the edit handlers, and obj decides how the editor
    ''' opens. Nothing opens a blank editor. An Object() of {text, flag} opens it with that text,
    ''' the flag being True from the NIF combo or list and False from the name combo, and empty text
    ''' falls back to blank. An account opens the editor on it, and anything else opens blank. The
    ''' modal editor blocks only this thread, after which its selection is copied back.
    ''' </summary>
    Private Sub HEdCuenta(obj As Object)
        Try

            bBuscandoProveedor = True
            Dim fdlg As FrmEdCuentasExplotacion

            If obj Is Nothing Then
                fdlg = New FrmEdCuentasExplotacion(True)
            ElseIf TypeOf obj Is Array Then
                ' obj(0).Length is late-bound and relies on the caller putting a string in the
                ' first slot.
                If obj(0).Length > 0 Then
                    fdlg = New FrmEdCuentasExplotacion(CStr(obj(0)), CBool(obj(1)), True)
                Else
                    fdlg = New FrmEdCuentasExplotacion(True)
                End If
            ElseIf TypeOf obj Is DLLCOM.CCuentaExplotacion Then
                fdlg = New FrmEdCuentasExplotacion(DirectCast(obj, DLLCOM.CCuentaExplotacion), True)
            Else
                fdlg = New FrmEdCuentasExplotacion(True)
            End If

            fdlg.btnDatos.Visible = False
            fdlg.ShowDialog()
            Call _reAsignarCuenta_(fdlg)
        Finally
            ' Reset even if the editor throws, so PierdeFoco can prompt again afterwards.
            bBuscandoProveedor = False

        End Try
    End Sub

    ''' <summary>
    ''' Has the same signature as _reAsignarCuenta_ and _reAsignarProv_, letting them marshal
    ''' themselves onto the form's thread.
    ''' </summary>
    Private Delegate Sub _generico(obj As Object)
    ''' <summary>
    ''' Called from the worker thread, it re-invokes itself through Me.Invoke on the UI thread,
    ''' blocking the worker until done. Nothing changes when the editor's cmbCuentasExplotacion has
    ''' no selection or the same one as here. Otherwise both lists are rebuilt from the shared cache
    ''' and the editor's account is selected, which fires CambiaProveedor to sync the name combo and
    ''' reload the lists. The window is then restored and made topmost again.
    ''' </summary>
    Private Sub _reAsignarCuenta_(fdlg As Object)
        If cmbProveedores.InvokeRequired Then
            Dim c As New _generico(AddressOf _reAsignarCuenta_)
            Me.Invoke(c, New Object() {fdlg})
        Else
            If fdlg.Controls("cmbCuentasExplotacion").SelectedItem Is Nothing OrElse fdlg.Controls("cmbCuentasExplotacion").SelectedItem = cmbProveedores.SelectedItem Then Exit Sub

            cmbProveedores.Items.Clear()
            cmbProveedoresNombre.Items.Clear()
            For Each p As DLLCOM.CCuentaExplotacion In DLLCOM.CUserFact.m_CuentasExplotacion

                cmbProveedores.Items.Add(p)
                cmbProveedoresNombre.Items.Add(New ItemEmpresa(p))
            Next

            ' Selects the editor's account only if it is found in the rebuilt list; otherwise
            ' nothing is selected.
            cmbProveedores.SelectedItem = fdlg.Controls("cmbCuentasExplotacion").SelectedItem

            If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
            Me.BringToFront()
            Me.TopMost = True
        End If

    End Sub
    ''' <summary>
    ''' Supplier counterpart of HEdCuenta, with the same handling of obj and the same reset of
    ''' bBuscandoProveedor in Finally.
    ''' </summary>
    Private Sub HEdProveedor(obj As Object)
        Try

            bBuscandoProveedor = True
            Dim fdlg As FrmEdProveedores

            If obj Is Nothing Then
                fdlg = New FrmEdProveedores(True)
            ElseIf TypeOf obj Is Array Then
                If obj(0).Length > 0 Then
                    fdlg = New FrmEdProveedores(CStr(obj(0)), CBool(obj(1)), True)
                Else
                    fdlg = New FrmEdProveedores(True)
                End If
            ElseIf TypeOf obj Is DLLCOM.CProveedor Then
                fdlg = New FrmEdProveedores(DirectCast(obj, DLLCOM.CProveedor), True)
            Else
                fdlg = New FrmEdProveedores(True)
            End If

            fdlg.btnDatos.Visible = False
            fdlg.ShowDialog()
            Call _reAsignarProv_(fdlg)
        Finally
            bBuscandoProveedor = False

        End Try
    End Sub

    ''' <summary>
    ''' Supplier counterpart of _reAsignarCuenta_, comparing against the editor's cmbProveedores. It
    ''' rebuilds from ProveedoresSesion when present and otherwise from m_Proveedores, the same
    ''' precedence the constructors use.
    ''' </summary>
    Private Sub _reAsignarProv_(fdlg As Object)
        If cmbProveedores.InvokeRequired Then
            Dim c As New _generico(AddressOf _reAsignarProv_)
            Me.Invoke(c, New Object() {fdlg})
        Else
            If fdlg.Controls("cmbProveedores").SelectedItem Is Nothing OrElse fdlg.Controls("cmbProveedores").SelectedItem = cmbProveedores.SelectedItem Then Exit Sub
            cmbProveedores.Items.Clear()
            cmbProveedoresNombre.Items.Clear()
            If DLLCOM.CUserFact.ProveedoresSesion IsNot Nothing Then
                For Each p As DLLCOM.CProveedor In DLLCOM.CUserFact.ProveedoresSesion
                    cmbProveedores.Items.Add(p)
                    cmbProveedoresNombre.Items.Add(New ItemEmpresa(p))
                Next
            Else
                For Each p As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores
                    cmbProveedores.Items.Add(p)
                    cmbProveedoresNombre.Items.Add(New ItemEmpresa(p))
                Next
            End If

            cmbProveedores.SelectedItem = fdlg.Controls("cmbProveedores").SelectedItem

            If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
            Me.BringToFront()
            Me.TopMost = True


        End If
    End Sub
    ''' <summary>
    ''' Has no Handles clause; PierdeFoco calls it after the user accepts creating a company. The
    ''' editor runs on a background STA thread: STA so it can show WinForms dialogs, background so
    ''' it never keeps the process alive. TopMost is cleared first so this form does not cover the
    ''' editor.
    ''' </summary>
    Private Sub btnEdProveedor_Click(sender As Object, e As EventArgs)

        Try
            TopMost = False
            If bProveedor Then

                Try
                    Dim bh As Threading.Thread = New Threading.Thread(AddressOf HEdProveedor)
                    bh.IsBackground = True
                    bh.SetApartmentState(Threading.ApartmentState.STA)

                    If bNuevoProveedor Then
                        ' Typing "B123" in the visible NIF combo starts the editor with {"B123",
                        ' True}; text in the name combo is sent with False, and with neither the
                        ' editor opens blank.
                        If cmbProveedores.Visible AndAlso cmbProveedores.Text.Length > 0 Then
                            bh.Start(New Object() {cmbProveedores.Text, True})
                        ElseIf cmbProveedoresNombre.Text.Length > 0 Then
                            bh.Start(New Object() {cmbProveedoresNombre.Text, False})
                        Else
                            bh.Start(Nothing)
                        End If

                        bNuevoProveedor = False

                    Else
                        ' Without the new-company flag the selected item is passed, which may be
                        ' Nothing and then gives a blank editor.
                        bh.Start(cmbProveedores.SelectedItem)
                    End If

                Catch ex As Exception
                    Call M_Global.Log(ex)
                End Try

            Else
                Try
                    Dim bh As Threading.Thread = New Threading.Thread(AddressOf HEdCuenta)
                    bh.IsBackground = True
                    bh.SetApartmentState(Threading.ApartmentState.STA)
                    If bNuevoProveedor Then
                        If cmbProveedores.Visible AndAlso cmbProveedores.Text.Length > 0 Then
                            bh.Start(New Object() {cmbProveedores.Text, True})
                        ElseIf cmbProveedoresNombre.Text.Length > 0 Then
                            bh.Start(New Object() {cmbProveedoresNombre.Text, False})
                        Else
                            bh.Start(Nothing)
                        End If

                        bNuevoProveedor = False

                    Else
                        bh.Start(cmbProveedores.SelectedItem)
                    End If

                Catch ex As Exception
                    Call M_Global.Log(ex)
                End Try
            End If
        Catch ex As Exception
            Call M_Global.Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Focus goes to whichever combo matches the saved display mode.
    ''' </summary>
    Private Sub FrmConfigAutoProveedores_GotFocus(sender As Object, e As EventArgs) Handles MyBase.GotFocus
        If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            cmbProveedoresNombre.Focus()
        Else
            cmbProveedores.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same focus rule applied once when the form first appears.
    ''' </summary>
    Private Sub FrmConfigAutoProveedores_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            cmbProveedoresNombre.Focus()
        Else
            cmbProveedores.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Positions assume a design width of 672, and half of any extra width goes to each column. At
    ''' a width of 872 the extra is 100, so Add combos become 310 wide, Alm combos 310 wide at Left
    ''' 479, Add buttons move to 428 and the separator to 469. The Double results are rounded to
    ''' Integer on assignment.
    ''' </summary>
    Private Sub FrmConfigAutoProveedores_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        For Each cmb As Control In grpDatos.Controls
            If TypeOf cmb Is ComboBox Then
                If cmb.Name.Contains("Add") Then
                    cmb.Width = 210 + (Me.Width - 672) / 2
                ElseIf cmb.Name.Contains("Alm") Then
                    cmb.Width = 210 + (Me.Width - 672) / 2
                    cmb.Left = 379 + (Me.Width - 672) / 2
                End If
            ElseIf TypeOf cmb Is Button Then
                If cmb.Name.Contains("Add") Then
                    cmb.Left = 328 + (Me.Width - 672) / 2
                End If
            End If
        Next
        LineaSeparadora.X1 = 369 + (Me.Width - 672) / 2
        LineaSeparadora.X2 = 369 + (Me.Width - 672) / 2

        ' Centres each column heading over its column, using the CCC combos as the reference.
        lbAdd.Left = cmbAddCCCs.Left + cmbAddCCCs.Width / 2 - lbAdd.Width / 2
        lbAlm.Left = cmbAlmCCCs.Left + cmbAlmCCCs.Width / 2 - lbAlm.Width / 2


    End Sub

    ''' <summary>
    ''' Opens the editor for the NIF chosen in cmbNifs, always with flag True, choosing the supplier
    ''' or account editor by bProveedor. It does nothing when that combo's text is empty.
    ''' </summary>
    Private Sub btnEdProveedor_Click_1(sender As Object, e As EventArgs) Handles btnEdProveedor.Click
        Try
            TopMost = False
            If Not String.IsNullOrEmpty(cmbNifs.Text) Then
                If bProveedor Then

                    Try
                        Dim bh As Threading.Thread = New Threading.Thread(AddressOf HEdProveedor)
                        bh.IsBackground = True
                        bh.SetApartmentState(Threading.ApartmentState.STA)
                        If Not String.IsNullOrEmpty(cmbNifs.Text) Then
                            bh.Start(New Object() {cmbNifs.Text, True})
                        End If

                    Catch ex As Exception
                        Call M_Global.Log(ex)
                    End Try

                Else
                    Try
                        Dim bh As Threading.Thread = New Threading.Thread(AddressOf HEdCuenta)
                        bh.IsBackground = True
                        bh.SetApartmentState(Threading.ApartmentState.STA)
                        If Not String.IsNullOrEmpty(cmbNifs.Text) Then
                            bh.Start(New Object() {cmbNifs.Text, True})
                        End If

                    Catch ex As Exception
                        Call M_Global.Log(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            Call M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the Add combo's value under m_CuentaEx's NIF instead of the selected company's. It
    ''' uses the same element and attribute naming and the same NIF trimming as AnnadirClic, but
    ''' leaves the Alm combos alone and confirms with a message box.
    ''' </summary>
    Private Sub btnTelefonosCEX_Click(sender As Object, e As EventArgs) Handles btnNombresCEX.Click, btnEmailsCEX.Click, btnCCCCEX.Click, btnTelefonosCEX.Click, btnFrasesCEX.Click, btnWEBSCEX.Click
        Dim clave As String
        Dim cmbAnnadir As ComboBox

        Dim archivo As String

        If m_CuentaEx IsNot Nothing Then

            If sender Is btnTelefonosCEX Then
                clave = "TELEFONO"
                cmbAnnadir = cmbAddTelefonos
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Telefonos.xml")
            ElseIf sender Is btnCCCCEX Then
                clave = "CCC"
                cmbAnnadir = cmbAddCCCs
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "CCCS.xml")
            ElseIf sender Is btnNombresCEX Then
                clave = "NOMBRE"
                cmbAnnadir = cmbAddNombres
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Nombres.xml")
            ElseIf sender Is btnEmailsCEX Then
                clave = "EMAIL"
                cmbAnnadir = cmbAddEmails
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Emails.xml")
            ElseIf sender Is btnWEBSCEX Then
                clave = "WEB"
                cmbAnnadir = cmbAddWebs
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Webs.xml")

            ElseIf sender Is btnFrasesCEX Then
                clave = "FRASE"
                cmbAnnadir = cmbAddFrases
                archivo = IO.Path.Combine(txtCarpetaConfiguracion.Text, "Frases.xml")
            End If

            If cmbAnnadir.Text.Length > 0 Then

                Dim xmlDic As New XmlDocument
                Try
                    xmlDic.Load(archivo)

                    Dim nodo As XmlNode = xmlDic.DocumentElement.SelectSingleNode(clave + "[@" + clave.ToLower + "=""" + cmbAnnadir.Text + """ and @nif=""" + m_CuentaEx.NIF + """]")

                    If nodo Is Nothing Then
                        nodo = xmlDic.DocumentElement.AppendChild(xmlDic.CreateElement(clave))
                        nodo.Attributes.Append(xmlDic.CreateAttribute(clave.ToLower))
                        nodo.Attributes.Append(xmlDic.CreateAttribute("nif"))

                        nodo.Attributes(clave.ToLower).Value = cmbAnnadir.Text
                        nodo.Attributes("nif").Value = IO.Path.GetFileNameWithoutExtension(m_CuentaEx.NIF)

                        xmlDic.Save(archivo)
                        MessageBox.Show("Añadido a la Cuenta de Explotación", "DigiFactIn AutoDetectar Proveedores")
                    Else
                        MessageBox.Show("Este dato ya está almacenado", "DigiFactIn Auto Detectar Proveedores", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If


                Catch ex As Exception
                    Call M_Global.Log(ex)
                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens the editor for the current selection. CType of an empty selection gives Nothing, which
    ''' HEdProveedor and HEdCuenta treat as a blank editor; a wrong item type throws, and the
    ''' exception is logged.
    ''' </summary>
    Private Sub btnEdPlantillas_Click(sender As Object, e As EventArgs) Handles btnEdProveedores.Click
        If bProveedor Then

            Try
                Dim bh As Threading.Thread
                bh = New Threading.Thread(AddressOf HEdProveedor)
                bh.IsBackground = True
                bh.SetApartmentState(Threading.ApartmentState.STA)
                bh.Start(CType(cmbProveedores.SelectedItem, DLLCOM.CProveedor))

            Catch ex As Exception
                Call M_Global.Log(ex)
            End Try

        Else
            Try
                Dim bh As Threading.Thread
                bh = New Threading.Thread(AddressOf HEdCuenta)
                bh.IsBackground = True
                bh.SetApartmentState(Threading.ApartmentState.STA)
                bh.Start(CType(cmbProveedores.SelectedItem, DLLCOM.CCuentaExplotacion))
            Catch ex As Exception
                Call M_Global.Log(ex)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The first close attempt with unmatched text in the name combo is cancelled and remembered,
    ''' and any later close goes through. Only the name combo is checked, even when the NIF combo is
    ''' the visible one.
    ''' </summary>
    Private Sub FrmConfigAutoProveedores_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If cmbProveedoresNombre.SelectedItem Is Nothing AndAlso cmbProveedoresNombre.Text.Length > 0 AndAlso Not bIntentaCerrar Then
            e.Cancel = True
            bIntentaCerrar = True
        End If
    End Sub

    ''' <summary>
    ''' Under the dispatch-notes license, the NIF selection controls are hidden, the name combo
    ''' moves left by the rectangle's width and grows by the same amount, and the titles switch to
    ''' models. The icon file, taken relative to PathDigiFactIn, and the background colour string
    ''' come from the configuration. Any exception is logged and skips the steps after it.
    ''' </summary>
    Private Sub FrmConfigAutoProveedores_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim path As String = M_Utilidades.PathDigiFactIn()
        Try
            If EstadoLicencia.VersionNotasDeDespacho Then
                rctNombreNif.Visible = False
                lbNombreNif.Visible = False
                btnNombreNif.Visible = False
                cmbProveedoresNombre.Location = New Point(cmbProveedoresNombre.Location.X - rctNombreNif.Size.Width, cmbProveedoresNombre.Location.Y)
                cmbProveedoresNombre.Size = New Size(cmbProveedoresNombre.Size.Width + rctNombreNif.Size.Width, cmbProveedoresNombre.Size.Height)

                lbNifs.Visible = False
                cmbNifs.Visible = False
                btnEdProveedor.Visible = False
                Text = "Configuración Auto Detectar Modelos"
                lbTitulo.Text = "Seleccione Modelo"
                grpDatos.Text = "Colección de Datos de Modelos"
            End If

            Dim baseurl As String = IO.Path.Combine(path, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim fic As New Drawing.Icon(baseurl)
            Me.Icon = fic
            Dim cc As New System.Drawing.ColorConverter()

            Me.BackColor = cc.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Call M_Global.Log(ex)
        End Try
    End Sub
End Class
