' Holds the host-environment flags reported by the information controller and works out from them
' whether the host needs attention.
Namespace Main
Public Class ServerInformationResponse
    Implements Interfaces.IServerInformationResponse

    Public ReadOnly Property AttentionRequired As Boolean Implements Interfaces.IServerInformationResponse.AttentionRequired
        Get
            ' By De Morgan this is True when any Running flag is set or OtherData is non-empty.
            ' For example, all flags False with OtherData as Nothing or "" gives False, while
            ' RunningInIIS alone being True gives True.
            Return Not ((Not Me.RunningInApache) And (Not Me.RunningInApache) And (Not Me.RunningInAServerOS) And (Not Me.RunningInCitrix) And (Not Me.RunningInIIS) And (Not Me.RunningInRDP) And (Not Me.RunningInTerminalServer)) OrElse
                Not String.IsNullOrEmpty(Me.OtherData)
        End Get
    End Property

    Public Property RunningInApache As Boolean Implements Interfaces.IServerInformationResponse.RunningInApache

    Public Property RunningInAServerOS As Boolean Implements Interfaces.IServerInformationResponse.RunningInAServerOS

    Public Property RunningInCitrix As Boolean Implements Interfaces.IServerInformationResponse.RunningInCitrix

    Public Property RunningInIIS As Boolean Implements Interfaces.IServerInformationResponse.RunningInIIS

    Public Property RunningInRDP As Boolean Implements Interfaces.IServerInformationResponse.RunningInRDP

    Public Property RunningInTerminalServer As Boolean Implements Interfaces.IServerInformationResponse.RunningInTerminalServer

    Public Property OtherData As String Implements Interfaces.IServerInformationResponse.OtherData
End Class
End Namespace
