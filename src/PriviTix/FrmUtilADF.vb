' A settings dialog edits the shared DLLCOM.CUserFact.m_Configuracion object directly: the
' numDApartirDe value goes into APartirDE, and ChkNoPreguntar sets NoMostrarForm. bInicializado is
' set last in the constructor, so the change handlers ignore events raised during setup.
' btnAceptar then persists the in-memory changes through GuardarCambios. Load takes the title,
' icon and background colour from the same configuration.
Imports System.Drawing.Drawing2D
Imports PriviTix.M_Lang
Friend Class FrmUtilADF
    Private bInicializado As Boolean
    Public Sub New()
        InitializeComponent()
        Application.EnableVisualStyles()
        ' Add any initialization after the InitializeComponent() call.

        If DLLCOM.CUserFact.m_Configuracion.utilizarADF = 1 Then
            Me.numDApartirDe.Value = DLLCOM.CUserFact.m_Configuracion.APartirDE
        Else
            Me.numDApartirDe.Enabled = False
        End If

        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(My.Resources.UtilizarADF)
        Dim stream As New System.IO.MemoryStream(byteArray)

        bInicializado = True
    End Sub

    Private Sub CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If bInicializado Then
        End If
    End Sub
    Private Sub numDApartirDe_ValueChanged(sender As Object, e As EventArgs) Handles numDApartirDe.ValueChanged
        If bInicializado Then
            ' Zero is never kept, and Tag holds the previous value: going down from 1 to 0 jumps
            ' to -1, and going up from -1 to 0 jumps to 1. Setting Value re-enters this handler
            ' with the non-zero value, which is then stored.
            If Me.numDApartirDe.Value = 0 Then
                If Me.numDApartirDe.Tag = 1 Then
                    Me.numDApartirDe.Value = -1
                Else
                    Me.numDApartirDe.Value = 1
                End If
            Else
                DLLCOM.CUserFact.m_Configuracion.APartirDE = Me.numDApartirDe.Value
            End If
        End If
        ' Tag is updated even before initialization, so the first real change still has a previous
        ' value to compare.
        Me.numDApartirDe.Tag = Me.numDApartirDe.Value
    End Sub

    Private Sub ChkNoPreguntar_CheckedChanged(sender As Object, e As EventArgs) Handles ChkNoPreguntar.CheckedChanged
        If bInicializado Then
            If ChkNoPreguntar.Checked Then
                DLLCOM.CUserFact.m_Configuracion.NoMostrarForm = 1
            Else
                DLLCOM.CUserFact.m_Configuracion.NoMostrarForm = 0
            End If
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        DLLCOM.CUserFact.m_Configuracion.GuardarCambios()
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean

        If keyData = Keys.Escape Then
            ' Escape closes without GuardarCambios, but values already assigned to m_Configuracion
            ' remain in memory.
            Me.Close()
            Return True
        End If

        Return MyBase.ProcessDialogKey(keyData)

    End Function

    Private Sub FrmUtilADF_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Páginas por Factura"
        Dim rutaIcono As String = M_Utilidades.PathDigiFactIn()
        ' If the icon fails to load, the background colour is skipped too. The error is only
        ' logged, and the form still opens.
        Try
            Dim vFichero As String = System.IO.Path.Combine(rutaIcono, DLLCOM.CUserFact.m_Configuracion.Icono)
            Me.Icon = New System.Drawing.Icon(vFichero)
            Dim cc As New ColorConverter
            Me.BackColor = CType(cc.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo), Color)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub
End Class
