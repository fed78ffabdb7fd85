' Calls the licence agent's functions by name through Agent.InvokeFunction and checks the
' IResponse each one returns, while the licence service on this machine refuses every request.
' Checks that would show the client dialog or the untrusted-client dialog run inside RunDialog,
' which drives those modal forms from a WinForms timer. On each tick, the timer either closes a
' message box and records its text, or hands the next scripted step to the topmost dialog. Both
' dialogs are also opened directly, without the agent, to read their validation messages. The
' module at the end sets up the folders and the service once per process for this file and for the
' console tests.
Imports System.IO
Imports System.Reflection
Imports Lorvivex.LicenseManagementSystem.ZaldaRen
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main
Imports Xunit

' The licence agent (056) against the licence service stand-in, which refuses every call. No licence
' file exists: the jobs run up to the refusal, and the dialogs are tried from behind the check.
<Collection("Licence agent")>
Public Class LorvivexLicenseManagementSystemZaldaRenTests

    ''' <summary>
    ''' This is the same setup the console tests trigger; only the first call does any work.
    ''' </summary>
    Shared Sub New()
        LicenceAgentEnvironment.Prepare()
    End Sub

    ''' <summary>
    ''' Each call builds a new Agent and passes every argument as a string, numbers included.
    ''' </summary>
    Private Shared Function Invoke(name As String, ParamArray args() As String) As IResponse
        Return New Agent().InvokeFunction(name, args)
    End Function

    ' Shows the dialog; each timer tick closes an open message box (keeping its text), else runs the next step.
    Private Shared Function RunDialog(show As Action, ParamArray steps() As Action(Of Form)) As List(Of String)
        ' Holds the texts of the message boxes that were closed, in the order they appeared;
        ' callers index them by step.
        Dim texts As New List(Of String)
        ' Holds the index of the next step. A step is taken only while no message box is open, so
        ' at most one step runs per tick.
        Dim i = 0
        ' The Tick event fires on the thread's message loop, which the modal dialog opened by show
        ' keeps running. The 300 ms interval gives a step time to open its message box before the
        ' next tick.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               Dim forms = FormulariosAbiertos().ToList()
                               ' A message box is any open form whose type name contains
                               ' MessageBox. It takes priority over steps, so a validation message
                               ' raised by a step is read and closed before the next step runs.
                               Dim box = forms.FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox"))
                               If box IsNot Nothing Then
                                   ' The text is recovered by reflection: the values of every
                                   ' private instance string field, joined with |. This is why the
                                   ' tests check the result with Contains.
                                   texts.Add(String.Join("|", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(box)))))
                                   box.Close()
                               ElseIf i < steps.Length AndAlso forms.Any(Function(f) TypeOf f Is frmClient OrElse TypeOf f Is frmUntrustedClientData) Then
                                   ' Run outside the tick: a message box the step opens must not block the timer.
                                   Dim dialog = forms.Last(Function(f) TypeOf f Is frmClient OrElse TypeOf f Is frmUntrustedClientData)
                                   ' The step is taken and the index advanced inside the tick, so
                                   ' a later tick cannot start the same step again while this one
                                   ' is still queued.
                                   Dim [step] = steps(i)
                                   i += 1
                                   dialog.BeginInvoke(New Action(Sub() [step](dialog)))
                               End If
                           End Sub
        t.Start()
        ' Show returns only after the invoked function or ShowDialog has returned. Stopping the
        ' timer afterwards keeps it from acting on the dialogs of later tests.
        show()
        t.Stop()
        Return texts
    End Function

    <Fact>
    Public Sub CanIRun_NoLicenceFile_ClientDialogCancelled()
        Dim r As IResponse = Nothing
        ' With no licence file, the agent shows the client dialog. Closing it without accepting
        ' yields CancelledByUser and a negative response.
        RunDialog(Sub() r = Invoke("CanIRun", "DigiFactIn", "83", "1", "4"), Sub(f) f.Close())
        Assert.False(r.Response)
        Assert.Equal(EnumResponseCode.CancelledByUser, r.Code)
    End Sub

    <Fact>
    Public Sub CanIRun_SeveralChecksInOneProcess_EachRefusedAtOnce()
        ' Every check asks the service for the licence file again; none waits for the send timeout (a minute).
        For i = 1 To 3
            Dim r As IResponse = Nothing
            ' Each check is timed separately; a 20-second bound per check would fail if any check
            ' waited for the one-minute timeout.
            Dim reloj = Stopwatch.StartNew()
            RunDialog(Sub() r = Invoke("CanIRun", "DigiFactIn", "83", "1", "4"), Sub(f) f.Close())
            Assert.Equal(EnumResponseCode.CancelledByUser, r.Code)
            Assert.InRange(reloj.Elapsed.TotalSeconds, 0, 20)
        Next
    End Sub

    <Fact>
    Public Sub CanIRun_NoLicenceFile_ServerRefusesLogin()
        Dim r As IResponse = Nothing
        RunDialog(Sub() r = Invoke("CanIRun", "DigiFactIn", "83", "1", "4"),
                  Sub(f)
                      ' Filling in a user and password and pressing OK sends a login, which the
                      ' service refuses: code 7, with Login Failed as additional data.
                      Dim c = DirectCast(f, frmClient)
                      c.TxtUserName.Text = "cliente"
                      c.TxtPassword.Text = "clave"
                      c.CmdOk.PerformClick()
                  End Sub)
        Assert.False(r.Response)
        Assert.Equal(7, CInt(r.Code))
        Assert.Equal("Login Failed", r.AdditionalData)
    End Sub

    <Fact>
    Public Sub CanIRun_PreactivatedKey_RejectedByServer()
        Dim r As IResponse = Nothing
        RunDialog(Sub() r = Invoke("CanIRun", "DigiFactIn", "83", "1", "4"),
                  Sub(f)
                      Dim c = DirectCast(f, frmClient)
                      ' Ticking the key box switches the dialog to a pre-activated key. Accepting
                      ' it opens the untrusted-client form, which the second step handles.
                      c.ChkAuthKey.Checked = True
                      c.txtProductKey.Text = "AAAA-BBBB"
                      c.CmdOk.PerformClick()
                  End Sub,
                  Sub(f)
                      Dim u = DirectCast(f, frmUntrustedClientData)
                      ' Each field gets a value that passes the form's checks, such as a
                      ' nine-digit phone and a mail address whose domain has a dot, as the
                      ' untrusted-client dialog test shows.
                      u.TxtCif.Text = "B12345678"
                      u.TxtName.Text = "Empresa"
                      u.TxtCity.Text = "Madrid"
                      u.TxtAddress.Text = "Calle 1"
                      u.TxtPhone.Text = "912345678"
                      u.TxtMail.Text = "correo@empresa.es"
                      u.CmdAccept.PerformClick()
                  End Sub)
        Assert.False(r.Response)
        ' Code 12 is FileCheckFailAccessDenied in the enum, with the service's refusal text as
        ' Reason: the key request reached the service and was rejected there.
        Assert.Equal(12, CInt(r.Code))
        Assert.Equal(LicenseServer.RefusingLicenseService.Refusal, r.Reason)
    End Sub

    <Fact>
    Public Sub CanIRunBackwardCompatibility_AsksTheServerThenTheClient()
        Dim r As IResponse = Nothing
        ' The backward-compatible check takes one extra trailing argument. Closing the client
        ' dialog here ends in OperationCanceled rather than CancelledByUser.
        RunDialog(Sub() r = Invoke("CanIRunBackwardCompatibility", "DigiFactIn", "83", "1", "4", "912345678"), Sub(f) f.Close())
        Assert.Equal(EnumResponseCode.OperationCanceled, r.Code)
    End Sub

    <Fact>
    Public Sub CanIRunWithoutUI_ServerRefusesLogin()
        ' No dialog is shown: the user and password come as arguments, and the refused login comes
        ' back as LoginFailed.
        Dim r = Invoke("CanIRunWithoutUI", "DigiFactIn", "83", "1", "4", "cliente", "clave")
        Assert.False(r.Response)
        Assert.Equal(EnumResponseCode.LoginFailed, r.Code)
        Assert.Equal("Login Failed", r.AdditionalData)
    End Sub

    <Fact>
    Public Sub CanIUpdate_NoLicenceFileFromTheServer_Throws()
        ' When no licence file can be loaded, CanIUpdate throws instead of returning a response.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() Invoke("CanIUpdate", "DigiFactIn", "1", "4"))
        Assert.Equal("No se pudo cargar ningún archivo de licencias", ex.Message)
    End Sub

    <Fact>
    Public Sub HaveIRight_NoLicenceFile_LicenceFileNotFound()
        ' The call is not wrapped in RunDialog, so it must answer LicenseFileNotFound without
        ' opening a modal dialog.
        Dim r = Invoke("HaveIRight", "DigiFactIn", "1")
        Assert.False(r.Response)
        Assert.Equal(EnumResponseCode.LicenseFileNotFound, r.Code)
    End Sub

    <Fact>
    Public Sub GiveMeMyIdComputer_IsTheMachinesUniqueId()
        Dim r = Invoke("GiveMeMyIdComputer")
        Assert.True(r.Response)
        Assert.Equal(128, r.Message.Length)
        ' The agent's answer equals the id from a fresh SysInfoExtractor, so both sources give the
        ' same 128-character id.
        Assert.Equal(New Lorvivex.LicenseManagementSystem.Misc.Main.SysInfoExtractor().IdUniqueComputer(), r.Message)
    End Sub

    <Fact>
    Public Sub ShowIDUnique_ShowsNameAndId()
        ' The form fills both text boxes when it is constructed, and its id equals the one the
        ' agent reports.
        Using f As New ShowIDUnique("https://licenses.example/ayuda")
            Assert.Equal(Environment.MachineName, f.txtComputerName.Text)
            Assert.Equal(Invoke("GiveMeMyIdComputer").Message, f.txtIdUnique.Text)
        End Using
    End Sub

    <Fact>
    Public Sub GetServerInformation_ListsTheHostFlags()
        Dim r = Invoke("GetServerInformation")
        Assert.Equal(EnumResponseCode.OK, r.Code)
        ' The response holds eight name/value pairs, and pair 6 is named RunningInApache. Response
        ' is the negation of pair 0's boolean value: if pair 0 holds True, Response is False.
        Assert.Equal(8, r.DataValuesCount)
        Assert.Equal("RunningInApache", r.GetDataValue(6)(0))
        Assert.Equal(Not Boolean.Parse(r.GetDataValue(0)(1)), r.Response)
    End Sub

    <Fact>
    Public Sub UnknownFunction_FunctionDoesNotExist()
        ' An unknown name does not throw. It returns NotImplementedRequest, with the name in
        ' Reason.
        Dim r = Invoke("Solicitud")
        Assert.Equal(EnumResponseCode.NotImplementedRequest, r.Code)
        Assert.Equal("Operation Solicitud Not Implemented", r.Reason)
        Assert.Contains("CanIRun", New Agent().ImplementedFunctions())
    End Sub

    <Fact>
    Public Sub ResponseCodes_EveryAgentCodeHasItsResponseAndKeepsItsNumber()
        ' Every enum value except NothingValue maps to a response carrying its own code, and only
        ' OperationGranted gives Response True.
        For Each code As EnumResponseCode In [Enum].GetValues(GetType(EnumResponseCode))
            If code = EnumResponseCode.NothingValue Then Continue For
            Dim r = ResponseStore.CreateIResponse(code, "x")
            Assert.Equal(code, r.Code)
            Assert.Equal(code = EnumResponseCode.OperationGranted, r.Response)
        Next
        ' The numbers are fixed because the tests above compare codes as integers, such as 7 and
        ' 12.
        Assert.Equal(6, CInt(EnumResponseCode.FileIsNoForMe))
        Assert.Equal(12, CInt(EnumResponseCode.FileCheckFailAccessDenied))
        Assert.Equal(10, CInt(EnumResponseCode.CantExecuteAndUserNeedToDecide))
    End Sub

    <Fact>
    Public Sub GrantedResponse_ReadsTypeModeAndPairs()
        ' Additional data items are Name#Value strings, and only the first two parts are kept, so
        ' Bloquear#1#extra becomes {Bloquear, 1}.
        Dim info As New Lorvivex.LicenseManagementSystem.Misc.LicenseCheckExecuteVersionInfo With {
            .ExpireDate = "31/12/2030", .LicenseType = "Demo Cliente", .ProductMode = "Full",
            .AdditionalData = New List(Of String) From {"MaxDocumentos#100", "Bloquear#1#extra"}}
        Dim r = ResponseStore.CreateIResponseGranted(info)
        ' Demo Cliente maps to Demo_Client, but the lower-case form maps to NoDefined, so the
        ' conversion is case-sensitive.
        Assert.Equal(EnumlicenseType.Demo_Client, r.LicenseType)
        Assert.Equal(EnumProductMode.Full, r.ProductMode)
        Assert.Equal({"MaxDocumentos", "100"}, r.GetDataValue(0))
        Assert.Equal({"Bloquear", "1"}, r.GetDataValue(1))
        Assert.Equal(EnumlicenseType.NoDefined, ResponseStore.TransformStringToLicenseTypeEnum("demo cliente"))
    End Sub

    <Fact>
    Public Sub ClientDialog_EmptyFields_ShowsItsMessages()
        ' The dialog is opened alone on the product name; its title becomes that name with -
        ' Licencia appended.
        Dim f As New frmClient("DigiFactIn")
        ' The three clicks are empty credentials, then key mode with an empty key, then a key with
        ' dashes. The first two each raise a message box, and the third closes the dialog with OK.
        Dim texts = RunDialog(Sub() f.ShowDialog(),
                              Sub(d) f.CmdOk.PerformClick(),
                              Sub(d)
                                  f.ChkAuthKey.Checked = True
                                  f.CmdOk.PerformClick()
                              End Sub,
                              Sub(d)
                                  f.txtProductKey.Text = "AB-CD-EF"
                                  f.CmdOk.PerformClick()
                              End Sub)
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Contains("Debe indicar el usuario y la contraseña.", texts(0))
        Assert.Contains("Debe indicar la clave preactivada.", texts(1))
        Assert.True(f.HaveAnAuthKey)
        ' Dashes are stripped from the key, so AB-CD-EF becomes ABCDEF.
        Assert.Equal("ABCDEF", f.AuthKey)
        Assert.Equal("DigiFactIn - Licencia", f.Text)
    End Sub

    <Fact>
    Public Sub UntrustedClientDialog_ChecksEveryField()
        ' The first attempt leaves every field empty. The second fills every field but uses an
        ' eight-digit phone and a mail address with no dot in its domain. The third corrects both.
        Dim f As New frmUntrustedClientData
        Dim texts = RunDialog(Sub() f.ShowDialog(),
                              Sub(d) f.CmdAccept.PerformClick(),
                              Sub(d)
                                  f.TxtCif.Text = "B12345678"
                                  f.TxtName.Text = "Empresa"
                                  f.TxtCity.Text = "Madrid"
                                  f.TxtAddress.Text = "Calle 1"
                                  f.TxtPhone.Text = "91234567"
                                  f.TxtMail.Text = "correo@empresa"
                                  f.CmdAccept.PerformClick()
                              End Sub,
                              Sub(d)
                                  f.TxtPhone.Text = "912345678"
                                  f.TxtMail.Text = "correo@empresa.es"
                                  f.CmdAccept.PerformClick()
                              End Sub)
        ' A single message box lists every failing field at once, so texts(0) holds all six
        ' messages.
        For Each msg In {"El CIF es obligatorio.", "al menos 9 cifras", "El nombre es obligatorio.", "La población es obligatoria.", "La dirección es obligatoria.", "El correo electrónico no es válido."}
            Assert.Contains(msg, texts(0))
        Next
        ' The second attempt reports only the phone and mail problems.
        Assert.Contains("al menos 9 cifras", texts(1))
        Assert.Contains("El correo electrónico no es válido.", texts(1))
        Assert.DoesNotContain("El CIF", texts(1))
        Assert.Equal(DialogResult.OK, f.DialogResult)
        ' CurrentItem is filled from the accepted values.
        Assert.Equal("B12345678", f.CurrentItem.CIF)
        Assert.Equal("912345678", f.CurrentItem.Phone)
    End Sub

End Class

' The agent's folders (licence files, IoC config) under a folder of the tests', and the licence
' service stand-in on this machine; shared by the tests of the agent and of its console (001).
Friend Module LicenceAgentEnvironment
    ''' <summary>
    ''' This flag stops repeated setup, since both test classes call Prepare from their shared
    ''' constructors in the same process.
    ''' </summary>
    Private _Ready As Boolean

    Sub Prepare()
        If _Ready Then Exit Sub
        _Ready = True
        ' Each run uses a new random folder, so files from earlier runs cannot clash with this
        ' one.
        Dim root = Path.Combine(Path.GetTempPath(), "agent_" & Guid.NewGuid().ToString("N"))
        ' Both variables point at the root, so folders derived from either one land under it.
        Environment.SetEnvironmentVariable("ALLUSERSPROFILE", root)
        Environment.SetEnvironmentVariable("APPDATA", root)
        Dim ioc = Directory.CreateDirectory(Path.Combine(root, "Lorvivex", "licenses", "IoC")).FullName
        ' The agent's IoC configuration is copied from the test output folder into the IoC folder
        ' under the root.
        File.Copy(Path.Combine(AppContext.BaseDirectory, "IoC", "AgentUnity.Config"), Path.Combine(ioc, "AgentUnity.Config"))
        Try
            LicenseServer.RefusingLicenseService.Start(LicenseServer.RefusingLicenseService.DefaultAddress)
        Catch ex As Exception
            ' Already listening (started by the CI or another run).
        End Try
    End Sub
End Module
