''' <summary>
''' A dialog that collects how the user wants to license the named program: with a user name and
''' password, with a product key, or as a non-client asking for a demo. The key and non-client
''' checkboxes each clear and lock the credential fields and disable each other, so the UI allows at
''' most one of those modes at a time. On OK, the inputs are checked for the chosen mode and copied
''' into the public properties. DialogResult is then set to OK, so callers read the properties after
''' ShowDialog returns. The constructor sets the UI culture before building the controls and then
''' prefills any stored credentials.
''' </summary>
Public Class frmClient
    Public Property HaveAnAuthKey As Boolean
    Public Property ClientUserName As String
    Public Property ClientPassword As String
    Public Property AuthKey As String
    Public Property NotClientButWantADemo As Boolean
    Public Property AllowDemo As Boolean
    Public Property ProgramName As String
    Private Property LocalizatorHelper As New FormsLocalizatorHelper
    Public Sub New(NameOfTheProgram As String)

        Dim LocalizationHelper As New CultureDetector
        LocalizationHelper.SetUICulture()

        InitializeComponent()

        Me.ProgramName = NameOfTheProgram
        Me.Text = Me.ProgramName & " - " & Me.Text
        lblProgramName.Text = NameOfTheProgram
        tryLoadClientData()
    End Sub

    Private Sub ChkImNotAnUser_CheckedChanged(sender As Object, e As EventArgs) Handles ChkImNotAnUser.CheckedChanged
        If ChkImNotAnUser.Checked = True Then
            TxtUserName.Text = String.Empty
            TxtPassword.Text = String.Empty
            ' Picking the non-client mode always turns the demo request on, and leaving it turns
            ' it off.
            chkAllowDemo.Checked = True
        Else
            chkAllowDemo.Checked = False
        End If

        TxtUserName.Enabled = Not ChkImNotAnUser.Checked
        TxtPassword.Enabled = Not ChkImNotAnUser.Checked
        chkAllowDemo.Enabled = Not ChkImNotAnUser.Checked

        ChkAuthKey.Enabled = Not ChkImNotAnUser.Checked
    End Sub

    Private Sub ChkAuthKey_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAuthKey.CheckedChanged
        txtProductKey.Enabled = ChkAuthKey.Checked
        If ChkAuthKey.Checked Then
            TxtUserName.Text = String.Empty
            TxtPassword.Text = String.Empty
        End If

        ' A key login never asks for a demo, and turning key mode off leaves the demo box checked
        ' again.
        chkAllowDemo.Checked = Not (ChkAuthKey.Checked)
        TxtUserName.Enabled = Not ChkAuthKey.Checked
        TxtPassword.Enabled = Not ChkAuthKey.Checked
        chkAllowDemo.Enabled = Not ChkAuthKey.Checked

        ChkImNotAnUser.Enabled = Not ChkAuthKey.Checked
    End Sub

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        ' A user name and password are needed only when neither key nor non-client mode is chosen.
        If ChkImNotAnUser.Checked = False And ChkAuthKey.Checked = False Then

            If String.IsNullOrEmpty(TxtUserName.Text) Or String.IsNullOrEmpty(TxtPassword.Text) Then
                Dim MsgText = LocalizatorHelper.LocalizeMessage("frmClient_USERPASSREQUIRED")
                MessageBox.Show(MsgText)
                Exit Sub
            End If
        End If

        If ChkAuthKey.Checked = True Then
            If String.IsNullOrEmpty(txtProductKey.Text) Then
                Dim MsgText = LocalizatorHelper.LocalizeMessage("frmClient_EMPTYSERIAL")
                MessageBox.Show(MsgText)
                Exit Sub
            End If
        End If


        HaveAnAuthKey = ChkAuthKey.Checked
        ClientUserName = TxtUserName.Text.Trim()
        ' Trimming stores " bob " as "bob".
        ClientPassword = TxtPassword.Text.Trim()
        AllowDemo = chkAllowDemo.Checked
        ' Dashes are removed, so "ABCD-EFGH" becomes "ABCDEFGH". The key text is copied even when
        ' key mode is off.
        AuthKey = txtProductKey.Text.Replace("-", "")
        NotClientButWantADemo = ChkImNotAnUser.Checked

        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub tryLoadClientData()
        Dim ClientData = Main.AgentConfig.Instance.GetClientData()
        ' With no stored data the fields stay as they are. Otherwise the saved credentials are
        ' filled in and the demo request is cleared.
        If IsNothing(ClientData) Then Exit Sub
        TxtUserName.Text = ClientData.UserName
        TxtPassword.Text = ClientData.Password
        chkAllowDemo.Checked = False
    End Sub

    Private Sub CmdHelp_Click(sender As Object, e As EventArgs) Handles CmdHelp.Click
        ' The help page path is joined straight onto the configured base path with no separator
        ' added.
        Dim HelpUrlFile As String = Main.AgentConfig.Instance.InternetApplicationPath & "GeneralHelp/Question?SectionName=Preguntas%20Frecuentes&QuestionPath=HowToUseALicense"
        Dim f As New ShowIDUnique(HelpUrlFile)
        f.ShowDialog()
    End Sub
End Class
