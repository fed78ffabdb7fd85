''' <summary>
''' A form that shows this computer's NetBIOS name and unique id, loaded once in the constructor
''' after the UI culture is set, with buttons that copy either value to the clipboard.
''' </summary>
Public Class ShowIDUnique
    Public Property urlHelp As String = String.Empty

    Public Sub New(url As String)

        Dim c As New CultureDetector
        c.SetUICulture()

        urlHelp = url
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        GetComputerData()

    End Sub

    Private Sub cmdClipId_Click(sender As Object, e As EventArgs) Handles cmdClipId.Click
        Clipboard.SetText(txtIdUnique.Text)
    End Sub

    Private Sub cmdClipName_Click(sender As Object, e As EventArgs) Handles cmdClipName.Click
        Clipboard.SetText(txtComputerName.Text)
    End Sub

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        ' The OK button opens the help URL passed to the constructor rather than closing the form.
        Process.Start(urlHelp)
    End Sub

    Private Sub GetComputerData()
        Dim sm = New Misc.Main.SysInfoExtractor()
        txtComputerName.Text = sm.NetBIOSName()
        txtIdUnique.Text = sm.IdUniqueComputer()
    End Sub

End Class
