''' <summary>
''' Gives the installation a fresh upper-case, brace-wrapped GUID, logs the old and new values, then
''' disables itself; on failure it stays enabled, and Finally reschedules it either way.
''' </summary>
Public Class ChangeInstallationGuidTask : Inherits LorvivexTaskBase

    Protected Overrides Sub DoRealWork()
        Try
            Const USAR_NUEVO_GUID_EN_DEBUG As Boolean = True
            If USAR_NUEVO_GUID_EN_DEBUG Then
                Dim strNewGUID As String = "{" & Guid.NewGuid.ToString.ToUpper & "}"
                SimpleLog.Log(String.Format("Cambiando InstallationGUID: {0} => {1}", _confUtl.InstallationGUID, strNewGUID))
                _confUtl.InstallationGUID = strNewGUID
                SimpleLog.Log("InstallationGUID cambiado")
            End If
            Me.Enabled = False
        Catch ex As Exception
            SimpleLog.Log(ex.ToString)
        Finally
            Me.NextExecutionTime = Now.AddMinutes(Me.IntervalInMinutes)
        End Try
    End Sub
End Class
