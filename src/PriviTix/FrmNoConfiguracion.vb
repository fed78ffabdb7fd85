' A dialog shown when a configuration file cannot be used offers three choices: close, recover
' from a backup, or continue with another XML file. The constructor picks the message text, checks
' whether a backup exists for the kind given by ETipo, and disables the recover option if none
' does. The browse button validates the chosen file against the schema for that same kind. The
' accept button requires an existing file path only when the continue option is checked.
Imports System.IO
Imports System.Text

Friend Class FrmNoConfiguracion

    Public Enum ETipo
        Proveedor = 0
        CuentaExplotacion
        Impuestos
        TiposDocumentos
        TiposDatos
    End Enum

    ''' <summary>
    ''' Set once in the constructor; it selects both the backup kind checked there and the schema
    ''' used when browsing.
    ''' </summary>
    Private m_Tipo As ETipo

    WithEvents _BackUpManager As New ControlCopiasSeguridad()

    Public Sub New(ruta As String, unidadNoAccesible As Boolean, tipo As ETipo)
        InitializeComponent()

        Dim textoInicial As String
        ' An inaccessible drive gets a different message resource.
        If unidadNoAccesible Then
            textoInicial = My.Resources.ArchivosConfiguracion1
        Else
            textoInicial = My.Resources.ArchivosConfiguracion
        End If

        Me.m_Tipo = tipo

        Dim existeBackup = False

        ' Each ETipo value maps to one backup kind.
        Select Case m_Tipo
            Case ETipo.Proveedor
                existeBackup = _BackUpManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES)
            Case ETipo.CuentaExplotacion
                existeBackup = _BackUpManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.CUENTAS_EXPLOTACION)
            Case ETipo.Impuestos
                existeBackup = _BackUpManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.IMPUESTOS)
            Case ETipo.TiposDocumentos
                existeBackup = _BackUpManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DOCUMENTOS)
            Case ETipo.TiposDatos
                existeBackup = _BackUpManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DATOS)
        End Select

        ' Without a backup, the recover option cannot be chosen, and a tooltip explains why.
        If Not existeBackup Then
            rbContinuarRecuperar.Enabled = False
            ttAyuda.SetToolTip(rbContinuarRecuperar, "No se ha generado copia de seguridad de este archivo de configuracion")
        End If

        Application.EnableVisualStyles()

        ' The text is RTF, where a backslash starts a control word, so path backslashes are
        ' doubled before filling %ruta%. For example, C:\Datos becomes C:\\Datos, which displays
        ' as C:\Datos.
        Dim byteArray = Encoding.UTF8.GetBytes(textoInicial.Replace("%ruta%", ruta.Replace("\", "\\")))
        Dim memoryStream As New MemoryStream(byteArray)
        rtbTextoInfo.LoadFile(memoryStream, RichTextBoxStreamType.RichText)
    End Sub

    Private Sub rbContinuarConDigiFactIn_CheckedChanged(sender As Object, e As EventArgs) Handles rbContinuarConDigiFactIn.CheckedChanged
        ' The path box and browse button are usable only while the continue option is checked.
        txtNuevaRuta.Enabled = rbContinuarConDigiFactIn.Checked
        btnSelCarpetaProcesadas.Enabled = rbContinuarConDigiFactIn.Checked
    End Sub

    Private Sub btnSelCarpetaProcesadas_Click(sender As Object, e As EventArgs) Handles btnSelCarpetaProcesadas.Click
        Dim abrirDlg As New OpenFileDialog()
        abrirDlg.Title = "Seleccione un archivo de configuración de DigiFactIn"
        abrirDlg.Filter = "Archivos XML (*.xml)|*.xml"

        If abrirDlg.ShowDialog() = DialogResult.OK Then

            Dim schemaAValidar As String

            ' Mirrors the constructor's mapping, so the file is checked against the schema for the
            ' same kind.
            Select Case m_Tipo
                Case ETipo.Proveedor
                    schemaAValidar = My.Resources.XSDProveedores
                Case ETipo.CuentaExplotacion
                    schemaAValidar = My.Resources.XSDCuentaExplotacion
                Case ETipo.Impuestos
                    schemaAValidar = My.Resources.XSDImpuestos
                Case ETipo.TiposDocumentos
                    schemaAValidar = My.Resources.XSDTiposDocumentos
                Case ETipo.TiposDatos
                    schemaAValidar = My.Resources.XSDTiposDatos
            End Select

            ' A file that fails validation is rejected: the selection switches to the close option
            ' and the path box keeps its previous text.
            If Not M_Utilidades.ValidarContraEsquema(abrirDlg.FileName, schemaAValidar) Then
                M_Global.Advertencia("Este archivo no tiene el formato adecuado, o está corrompido")
                rbContinuarConDigiFactIn.Checked = False
                rbCerrarDigiFactIn.Checked = True
                Return
            End If
            txtNuevaRuta.Text = abrirDlg.FileName
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If rbContinuarConDigiFactIn.Checked Then
            Try
                ' An empty or missing path keeps the dialog open.
                If txtNuevaRuta.Text.Length = 0 OrElse Not File.Exists(txtNuevaRuta.Text) Then
                    MessageBox.Show("Para continuar debe indicar un nuevo archivo de configuración", "DigiFactIn", MessageBoxButtons.OK)
                    Return
                End If
            Catch
                MessageBox.Show("Para continuar debe indicar un nuevo archivo de configuración", "DigiFactIn", MessageBoxButtons.OK)
                Return
            End Try
        End If
        ' Every other path closes with OK; the checked radio button carries the user's choice.
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
