' Shows the error or warning text gathered in DLLCOM.CUserFact.MensajesError and reports the
' user's choice through DialogResult and DatosValidados. The constructor takes that shared text
' and empties it, so a batch of messages is shown once. When soloAdvertencias is true, the
' continue and validate buttons appear; both return OK, and only validate sets DatosValidados.
Imports System.ComponentModel
Friend Class FrmMensajesError

    ''' <summary>
    ''' When true, continuing asks a second yes/no confirmation.
    ''' </summary>
    Dim bDobleComprobacion As Boolean
    Private m_DatosValidados As Boolean = False
    Public ReadOnly Property DatosValidados As Boolean
        Get
            Return m_DatosValidados
        End Get
    End Property


    Public Sub New(ByVal soloAdvertencias As Boolean, ByVal dobleComprobacion As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Application.EnableVisualStyles()

        Me.TextBox1.Text = (DLLCOM.CUserFact.MensajesError)
        ' Emptying the shared text keeps a later form from showing these messages again.
        DLLCOM.CUserFact.MensajesError = ("")
        bDobleComprobacion = dobleComprobacion
        If soloAdvertencias Then
            Me.lbinfo.Visible = True
            Me.btnContinuar.Visible = True
            Me.btnRevisar.Visible = True
            Me.btnValidar.Visible = True
        End If
    End Sub

    Private Sub btnContinuar_Click(sender As Object, e As EventArgs) Handles btnContinuar.Click
        If bDobleComprobacion Then
            If MessageBox.Show("   Está seguro de registrar el documento pese a las advertencias   ", "Advertencias", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                Me.DialogResult = DialogResult.OK
            Else
                ' Answering No returns Cancel, so the caller treats it as not continuing.
                Me.DialogResult = DialogResult.Cancel
            End If
        Else
            Me.DialogResult = DialogResult.OK
        End If

        Me.Close()

    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Escape closes without setting DialogResult, so a modal caller gets Cancel.
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Private Sub FrmMensajesError_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim pathDIgiFact As String = PathDigiFactIn()
        Try
            Dim NomIcono As String = IO.Path.Combine(pathDIgiFact, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim IconoVentana As New Icon(NomIcono)
            Icon = IconoVentana
            Dim cc As ColorConverter = New ColorConverter()
            Me.BackColor = CType(cc.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo), Color)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub btnValidar_Click(sender As Object, e As EventArgs) Handles btnValidar.Click
        ' Tells the caller that the user chose to validate rather than just continue.
        m_DatosValidados = True
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
