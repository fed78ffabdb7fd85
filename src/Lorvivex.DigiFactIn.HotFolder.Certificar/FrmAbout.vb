''' <summary>
''' About window. All its text comes from the assembly information and a fixed description, so it
''' keeps no state of its own.
''' </summary>
Friend NotInheritable Class FrmAbout

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Establecer el título del formulario
        Dim ApplicationTitle As String
        ' This is the full assembly version of the executing assembly, shown as it stands.
        Dim StrVersionApl As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        ' An empty Title falls back to the assembly name without its extension, so the caption
        ' never shows just "Acerca de ".
        If My.Application.Info.Title <> "" Then
            ApplicationTitle = My.Application.Info.Title
        Else
            ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("Acerca de {0}", ApplicationTitle)
        LabelProductName.Text = My.Application.Info.ProductName
        LabelVersion.Text = StrVersionApl
        LabelCopyright.Text = My.Application.Info.Copyright
        LabelCompanyName.Text = My.Application.Info.CompanyName
        TextBoxDescription.Text = "Digitalización Certificada de Facturas recibidas, Notas, Albaranes y Otros." & vbCrLf & vbCrLf &
            "Permite realizar la Copia Auténtica del documento en papel." & vbCrLf & vbCrLf &
             "Componente de DigiFactIn para la certificación de documentos PDF provenientes de DigiFactIn.HotFolder." & vbCrLf & vbCrLf &
             "Solución completa para la Digitalización Certificada." & vbCrLf & vbCrLf &
             "Homologado por la AEAT con la referencia número: 0520A319F218D85C." & vbCrLf & vbCrLf &
            "Advertencia: Este programa esta protegido por las leyes de derecho de autor. La reproducción o distribución no autorizadas  de este programa o parte del mismo puede dar lugar a responsabilidades civiles y penales y serán perseguidas." & vbCrLf & vbCrLf &
             "Pdf-Extract https://github.com/poulfoged/pdf-extract/blob/master/LICENSE" & vbCrLf & vbCrLf &
             "Iconos: https://icons8.com/"

    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The form has no border and therefore no close box. Escape closes it here, and every other
    ''' key keeps the normal dialog handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Application.EnableVisualStyles()

    End Sub

    Private Sub TableLayoutPanel_Paint(sender As Object, e As PaintEventArgs) Handles TableLayoutPanel.Paint

    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

    End Sub
End Class
