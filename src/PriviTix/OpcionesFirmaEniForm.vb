' Dialog that lets the user pick an ENI organ unit and a document type from lists supplied by
' CUserFact, preselecting the values stored in the configuration object. On accept it writes the
' choices back to that object and saves them. Any list with exactly one entry is selected and
' locked. When both lists have one entry and the constructor flag is False, the form accepts
' itself during Load, so it closes without user input.
Imports System.Windows.Forms
Public Class OpcionesFirmaEniForm

    Private _currentConfigurationClass As PriviTix.DLLCOM.CConfiguracion
    Private _mostrarFormulario As Boolean

    Public Sub New(CurrentConfigurationClass As DLLCOM.CConfiguracion, Optional MostrarFormularioSiSoloUno As Boolean = True)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me._currentConfigurationClass = CurrentConfigurationClass
        Me._mostrarFormulario = MostrarFormularioSiSoloUno

    End Sub

    Private Sub OpcionesFirmaEniForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        For Each x In DLLCOM.CUserFact.ENI_ObtenerOrganos
            Me.cbOrganos.Items.Add(x.Unidad)
            If (x.Unidad.Equals(_currentConfigurationClass.ENI_Organo)) Then
                ' Selects the item just added, whose index is Count - 1; if several entries match
                ' the stored value, the last one wins.
                Me.cbOrganos.SelectedIndex = Me.cbOrganos.Items.Count - 1
            End If
        Next

        For Each x In DLLCOM.CUserFact.ENI_TiposDocumentales
            Me.cbTiposDoc.Items.Add(x.Descripcion)
            If (x.Descripcion.Equals(_currentConfigurationClass.ENI_TipoDocumental)) Then
                Me.cbTiposDoc.SelectedIndex = Me.cbTiposDoc.Items.Count - 1
            End If
        Next

        If Me.cbOrganos.Items.Count = 1 Then
            Me.cbOrganos.SelectedIndex = Me.cbOrganos.Items.Count - 1
            Me.cbOrganos.Enabled = False
        End If
        If Me.cbTiposDoc.Items.Count = 1 Then
            Me.cbTiposDoc.SelectedIndex = Me.cbTiposDoc.Items.Count - 1
            Me.cbTiposDoc.Enabled = False
        End If
        ' With a single choice in each list there is nothing to ask, so the accept handler runs
        ' directly.
        If Me.cbTiposDoc.Items.Count = 1 And Me.cbOrganos.Items.Count = 1 And _mostrarFormulario = False Then
            Button1_Click(sender, e)
        End If


    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' SelectedIndex is -1 when nothing matched the stored value and the list has several
        ' entries; the stored value then stays unchanged.
        If Me.cbOrganos.SelectedIndex >= 0 Then
            Me._currentConfigurationClass.ENI_Organo = cbOrganos.Items(Me.cbOrganos.SelectedIndex).ToString
        End If
        If Me.cbTiposDoc.SelectedIndex >= 0 Then
            Me._currentConfigurationClass.ENI_TipoDocumental = cbTiposDoc.Items(Me.cbTiposDoc.SelectedIndex).ToString
        End If
        Me._currentConfigurationClass.GuardarCambios()
        ' OK is set only after the configuration has been saved.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancelarButton_Click(sender As Object, e As EventArgs) Handles cancelarButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
