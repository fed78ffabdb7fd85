' Shows each entry of a hashtable as an editable key/value pair of text boxes, one row per entry,
' stacked inside Panel1. The text box arrays stay public, so the form's caller can read the edited
' values. On load, the form takes its icon and background colour from the shared user
' configuration. Escape closes the form.
Imports Ntnwinet

Imports ObmezaFrormRecognitionNETF
Imports prideRix
Imports ObmezaDocDigitizerNetF
Imports melleTia
Imports System.IO
Imports System.Drawing
Imports BelraFen

Friend Class FrmMetadatos
    Public tbKey() As TextBox
    Public tbDescription() As TextBox
    Sub New(metadatos As Hashtable)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        System.Windows.Forms.Application.EnableVisualStyles()

        ' i starts at 0 and counts rows. Each ReDim Preserve grows both arrays by one slot, so
        ' index i always exists. An empty hashtable leaves both arrays Nothing. Rows follow the
        ' Hashtable's enumeration order.
        Dim i As Integer
        Dim LItem As DictionaryEntry
        For Each LItem In metadatos
            ReDim Preserve tbKey(i)
            ReDim Preserve tbDescription(i)

            tbKey(i) = New TextBox()
            tbKey(i).BackColor = SystemColors.ControlLight
            ' Rows are 28 px apart for 22 px high boxes, so the third entry (i = 2) sits at y =
            ' 68. The key column ends at x = 173, just before the description column at 179.
            tbKey(i).Location = New Point(6, ((i * 28) + 12))
            tbKey(i).Size = New Size(167, 22)
            tbKey(i).Text = LItem.Key

            tbDescription(i) = New TextBox()
            tbDescription(i).BackColor = SystemColors.ControlLight
            tbDescription(i).Location = New Point(179, ((i * 28) + 12))
            tbDescription(i).Size = New Size(230, 22)
            tbDescription(i).Text = LItem.Value

            Panel1.Controls.AddRange(New Control() {tbKey(i), tbDescription(i)})

            i += 1
        Next

    End Sub

    Protected Overloads Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Manejar ESC para cerrar el formulario
        If keyData = Keys.Escape Then
            Me.Close()
            ' Returning True marks Escape as handled, so it is not processed further.
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function


    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub FrmMetadatos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strPathDigiFactIn = M_Utilidades.PathDigiFactIn()
        Try
            ' The icon and colour share one Try, so a missing icon file also leaves the default
            ' background.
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
