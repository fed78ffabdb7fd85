Imports System.Runtime.Serialization

''' <summary>
''' What an agent sends with its ping: its computer and the information its profile asked for.
''' </summary>
<DataContract()>
Public Class Ping
    <DataMember()>
    Public Property IdUnique As String
    <DataMember()>
    Public Property InformationTypes As List(Of Misc.SysInfoEnum)
    <DataMember()>
    Public Property Values As List(Of String)
End Class

''' <summary>
''' A command a ping profile tells the agent's service to run.
''' </summary>
<Serializable()>
Public Class AgentServiceAction
    Public Property ActionCommand As String
    Public Property Arguments As List(Of String)
    Public Property Description As String
End Class

''' <summary>
''' The kind of action a user-track entry records.
''' </summary>
<DataContract()>
Public Class POCOActiontrack
    <DataMember()>
    Public Property Id As Int32
    <DataMember()>
    Public Property Name As String
End Class
