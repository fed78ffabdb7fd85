' Dispatches licensing calls by name. InvokeFunction sets the UI culture, logs the call, parses
' the string parameters into the types each function expects and forwards them to an
' IImplementedFunctions resolved from AgentIoC.Container when the Agent is built. Names it does
' not route return a FunctionDoesNotExist response. ImplementedFunctions lists the interface's
' method names by reflection.
Imports System.Runtime.InteropServices
Imports Microsoft.Practices.Unity

Namespace Main
    <Guid("1A425ACB-1D90-4E91-BB8B-02CCF4477641")>
    Public Class Agent : Implements Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces.IAgent

        ''' <summary>
        ''' Field initializers run before the constructor body, so the implementation is resolved
        ''' before InitializeSystem runs, and each Agent gets its own resolution.
        ''' </summary>
        Private ReadOnly _ImplementedFunctions As Interfaces.IImplementedFunctions = AgentIoC.Container.Resolve(Of Interfaces.IImplementedFunctions)()

        ''' <summary>
        ''' Crea un agente de licencias
        ''' </summary>
        Public Sub New()
            InitializeSystem()
        End Sub

        Private Sub InitializeSystem()
            ' Affects only Windows Forms controls created after this call.
            System.Windows.Forms.Application.EnableVisualStyles()
            Dim x As Interfaces.EnumResponseCode = Interfaces.EnumResponseCode.ReplyToCaller
        End Sub

        Public Function InvokeFunction(FunctionName As String, ByRef params() As String) As Interfaces.IResponse Implements Interfaces.IAgent.InvokeFunction
            Dim cd As New CultureDetector
            cd.SetUICulture()

            LogModule.LogToFile("----------------------------")
            LogModule.LogToFile("Función Invoke: Llamando " & FunctionName)


            Select Case FunctionName
                Case "CanIRun"
                    ' With four elements the first is the string argument and the rest are
                    ' numeric; with three, all are numeric and the string is fixed. For example,
                    ' {"5","1","2"} calls CanIRun("DigiIdentidad", 5, 1, 2).
                    If params.Count = 4 Then
                        Return _ImplementedFunctions.CanIRun(params(0).ToString, Integer.Parse(params(1)), Integer.Parse(params(2)), Integer.Parse(params(3)))
                    ElseIf params.Count = 3 Then
                        Return _ImplementedFunctions.CanIRun("DigiIdentidad", Integer.Parse(params(0)), Integer.Parse(params(1)), Integer.Parse(params(2)))
                    Else
                        Throw New Exception("Número de parámetros incorrecto para la función CanIRun, Debe suministrar 4 parámetros")
                    End If
                ' The cases below do not check the element count. Callers must pass at least as
                ' many elements as a case reads, and numeric ones must parse as Integer, or an
                ' exception escapes instead of a response being returned.
                Case "CanIUpdate"
                    Return _ImplementedFunctions.CanIUpdate(params(0).ToString, Integer.Parse(params(1)), Integer.Parse(params(2)))
                Case "GiveMeMyIdComputer"
                    Return _ImplementedFunctions.GiveMeMyIdComputer()
                Case "HaveIRight"
                    Return _ImplementedFunctions.HaveIRight(params(0).ToString, Integer.Parse(params(1)))
                Case "CanIRunBackwardCompatibility"
                    Return _ImplementedFunctions.CanIRunBackwardCompatibility(params(0).ToString, Integer.Parse(params(1)), Integer.Parse(params(2)), Integer.Parse(params(3)), params(4))
                Case "CanIRunWithoutUI"
                    Return _ImplementedFunctions.CanIRunWithoutUI(params(0).ToString, Integer.Parse(params(1)), Integer.Parse(params(2)), Integer.Parse(params(3)), params(4).ToString, params(5).ToString)
                Case "GetServerInformation"
                    Return _ImplementedFunctions.GetServerInformation
                Case Else
                    Return ResponseStore.CreateIResponse(Interfaces.EnumResponseCode.FunctionDoesNotExist, FunctionName)
            End Select
        End Function

        ''' <summary>
        ''' Built from the interface rather than from InvokeFunction's Select Case, so a name listed
        ''' here is not proof that InvokeFunction routes it.
        ''' </summary>
        Public Function ImplementedFunctions() As String() Implements Interfaces.IAgent.ImplementedFunctions
            Dim Methods = GetType(Interfaces.IImplementedFunctions).GetMethods()
            Return Methods.Select(Function(f) f.Name).ToArray
        End Function

    End Class
End Namespace
