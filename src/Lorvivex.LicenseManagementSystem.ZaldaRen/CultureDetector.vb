Imports System.Globalization
Imports System.Threading

''' <summary>
''' Shows the agent's dialogs and messages in the language of the system's culture.
''' </summary>
<Global.System.Runtime.InteropServices.ComVisible(False)>
Public Class CultureDetector

    Public Sub SetUICulture()
        Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentCulture
    End Sub

End Class

''' <summary>
''' The texts of the dialogs' messages, by key, in the current UI culture.
''' </summary>
<Global.System.Runtime.InteropServices.ComVisible(False)>
Public Class FormsLocalizatorHelper

    Public Function LocalizeMessage(Key As String) As String
        Return My.Resources.Resources.ResourceManager.GetString(Key)
    End Function

End Class
