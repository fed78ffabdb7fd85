' Shows a single TIFF document in the imaging control, which is set to viewer mode. It also lets
' the user rename the document by its number. The constructor records the file path and a document
' number derived from the file name. The rename handler keeps these two fields in step with the
' file on disk. Escape ends the whole UI thread, and F1 opens the viewer manual.
Option Explicit On 
Imports Ntnwinet
Imports GartaRia


Friend Class FrmVisorFacturas
    ''' <summary>
    ''' Full path of the displayed file. It stays Nothing if the constructor's file did not exist,
    ''' and changes only after a successful move.
    ''' </summary>
    Dim strDirArchiSeleccionado As String
    ''' <summary>
    ''' Document number offered for editing. It is decoded from the file name without its extension
    ''' and replaced by the typed text after a rename.
    ''' </summary>
    Dim N_Doc As String


    Private Sub VisorFacturas_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Lets the control clean up and save before the form goes away.
            CntrlEditImaging1.LimpiarGuardarSalir()
        Catch ex As System.Exception
            M_Global.Log(ex)
        End Try
    End Sub

    Sub New(ByVal archivoTiff As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Viewer mode is set before any file is assigned to the control.
        CntrlEditImaging1.Tipo = CntrlEditImaging.TipoEntrada.Visor

        ' Add any initialization after the InitializeComponent() call.
        System.Windows.Forms.Application.EnableVisualStyles()

        If System.IO.File.Exists(archivoTiff) Then
            strDirArchiSeleccionado = archivoTiff
            N_Doc = M_Arrays.convNombreFicheroAStr(System.IO.Path.GetFileNameWithoutExtension(archivoTiff))
            CntrlEditImaging1.asignarArchivo(archivoTiff)
        End If


    End Sub
    Private Sub CntrlEditImaging1_CambiarNombre() Handles CntrlEditImaging1.CambiarNombre
        Try
            Dim frmCamNombre As New FrmCambiarValor("Numero Documento", N_Doc)
            If frmCamNombre.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The new name stays in the same folder and is built from the typed number,
                ' converted by adaptStrANombreFichero, with ".tif" appended.
                Dim nuevoPath As String = IO.Path.Combine(IO.Path.GetDirectoryName(strDirArchiSeleccionado), M_Arrays.adaptStrANombreFichero(frmCamNombre.TxtValorACambiar.Text) & ".tif")
                ' The control is cleared before the move.
                CntrlEditImaging1.LimpiarGuardarSalir()
                Try
                    ' If the move throws, both fields keep their old values, and the original file
                    ' is reloaded below.
                    System.IO.File.Move(strDirArchiSeleccionado, nuevoPath)
                    strDirArchiSeleccionado = nuevoPath
                    N_Doc = frmCamNombre.TxtValorACambiar.Text
                    CntrlEditImaging1.asignarArchivo(nuevoPath)
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try
                ' This always reloads whatever path is current: the new one after success, or the
                ' old one after a failed move.
                CntrlEditImaging1.asignarArchivo(strDirArchiSeleccionado)
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try


    End Sub
    Private Sub FrmVisorFacturas_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        M_Global.terminarEsperaPlain()
    End Sub

    Protected Overloads Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Manejar ESC para cerrar el formulario
        If keyData = Keys.Escape Then
            ' ExitThread stops the thread's message loop rather than just closing this form.
            System.Windows.Forms.Application.ExitThread()
            Return True
        ElseIf keyData = Keys.F1 Then
            ' After showing help, execution falls to Return False, so F1 is not reported as
            ' handled.
            CntrlEditImaging1_ClickAyuda()
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
        Return False
    End Function

    Private Sub CntrlEditImaging1_ClickAyuda() Handles CntrlEditImaging1.ClickAyuda
        M_Global.MostrarAyuda("Manuales\3.2.- Visor Documentos.pdf")
    End Sub

    Private Sub FrmVisorFacturas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The window title starts with the program name from the configuration.
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Visor Documentos"

        Dim strPathDigiFactIn = M_Utilidades.PathDigiFactIn()
        ' As in the metadata form, any failure here is logged, and the icon and colour are left
        ' unchanged from that point on.
        Try
            Dim fullPath As String = System.IO.Path.Combine(strPathDigiFactIn, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim NewIcon As Icon = New Icon(fullPath)
            Me.Icon = NewIcon
            Dim c As ColorConverter = New ColorConverter()
            Me.BackColor = c.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try

    End Sub
End Class
