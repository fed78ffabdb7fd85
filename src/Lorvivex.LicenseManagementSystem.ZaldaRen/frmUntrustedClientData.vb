' Dialog that collects an untrusted client's CIF, name, address, city, phone and e-mail into
' CurrentItem. Accepting runs every field check and lists all failures in one message box. Only
' when all checks pass does it copy the trimmed text into CurrentItem and close with OK for the
' caller to read.
Imports System.Text.RegularExpressions
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

<Global.System.Runtime.InteropServices.ComVisible(False)>
Public Class frmUntrustedClientData
#Region "Declarations"
    Implements IfrmUntrustedClientData
    Public Property CurrentItem() As POCOUntrustedclients Implements IfrmUntrustedClientData.CurrentItem
    Private Const MAILREGEX = "^[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
    Private Property LocalizatorHelper As New FormsLocalizatorHelper
#End Region

#Region "Public Subs"

    ''Constructors
    Public Sub New()
        MyBase.New()
        ' Runs before InitializeComponent so whatever UI culture it sets is in place when the
        ' controls are built.
        Dim detector As New CultureDetector
        detector.SetUICulture()
        InitializeComponent()
        CurrentItem = New POCOUntrustedclients
    End Sub


#End Region

#Region "Events"
    Private Sub CmdAccept_Click(sender As Object, e As EventArgs) Handles CmdAccept.Click
        If ValidateFields() Then
            RecollectData()
            DialogResult = DialogResult.OK
        End If
    End Sub
#End Region

#Region "ValidateFields"
    Private Function ValidateFields() As Boolean
        Dim MessageString As String = LocalizatorHelper.LocalizeMessage("frmUntrustedClientData_PROBLEMLIST") & Environment.NewLine
        Dim fieldCorrectFlag = True

        TestField(String.IsNullOrEmpty(TxtCif.Text), "frmUntrustedClientData_BADCIF", MessageString, fieldCorrectFlag)
        ' Counts the untrimmed text, so any nine characters pass while eight fail.
        TestField(TxtPhone.Text.Length < 9, "frmUntrustedClientData_BADPHONE", MessageString, fieldCorrectFlag)
        TestField(String.IsNullOrEmpty(TxtName.Text.Trim), "frmUntrustedClientData_BADNAME", MessageString, fieldCorrectFlag)
        TestField(String.IsNullOrEmpty(TxtCity.Text.Trim), "frmUntrustedClientData_BADCITY", MessageString, fieldCorrectFlag)
        TestField(String.IsNullOrEmpty(TxtAddress.Text.Trim), "frmUntrustedClientData_BADADDRESS", MessageString, fieldCorrectFlag)
        TestField(Not Regex.Match(TxtMail.Text, MAILREGEX).Success OrElse String.IsNullOrEmpty(TxtMail.Text), "frmUntrustedClientData_BADMAIL", MessageString, fieldCorrectFlag)

        If Not fieldCorrectFlag Then
            MessageBox.Show(MessageString)
        End If
        Return fieldCorrectFlag
    End Function

    ''' <summary>
    ''' A true Test appends the localized message for KeyOfError, indented by a tab, to the caller's
    ''' string and clears the ByRef flag. A false Test changes nothing, so a single failure keeps
    ''' the flag False.
    ''' </summary>
    Private Sub TestField(Test As Boolean, KeyOfError As String, ByRef appendToString As String, ByRef FailFlag As Boolean)
        If Test Then
            appendToString &= vbTab & LocalizatorHelper.LocalizeMessage(KeyOfError) & Environment.NewLine
            FailFlag = False
        End If
    End Sub
#End Region


#Region "Private Subs"
    Private Sub RecollectData()
        CurrentItem.Address = TxtAddress.Text.Trim
        CurrentItem.CIF = TxtCif.Text.Trim
        CurrentItem.City = TxtCity.Text.Trim
        CurrentItem.Mail = TxtMail.Text.Trim
        CurrentItem.Name = TxtName.Text.Trim
        CurrentItem.Phone = TxtPhone.Text.Trim
    End Sub
#End Region


End Class
