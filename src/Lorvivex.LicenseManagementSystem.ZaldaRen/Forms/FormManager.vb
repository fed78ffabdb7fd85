' Resolves IfrmUntrustedClientData from the shared AgentIoC container and returns it as a Form;
' CType throws InvalidCastException if the registered implementation does not derive from Form.
Imports System.Runtime.InteropServices
Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces


Namespace Forms
    <ComVisible(False)>
    Public Class FormManager
        Implements IFormManager

        Public Function GetUntrustedClientDataForm() As Form Implements IFormManager.GetUntrustedClientDataForm
            Dim f = AgentIoC.Container.Resolve(Of IfrmUntrustedClientData)()
            Dim result As Form = CType(f, Form)
            Return result

        End Function

    End Class
End Namespace
