''' <summary>
''' The background plug-in sender that DigiFactIn starts beside itself (M_Global.IniciarEnvioBG) as
''' -todos 0|1 -archivo "&lt;file&gt;": the file holds the order numbers of the invoices, each followed by a space.
''' The invoices that load go to the plug-ins (all of them, or only those not sent yet), then the file is deleted.
''' </summary>
Public Module EnvioEnSegundoPlano
    Public Sub Main(args As String())
        Dim bTodos As Boolean = (args(1) = "1")
        Dim archivo As String = args(3)
        Dim usuario As New CUserFact()
        Dim documentos As New ColResultados
        For Each numero As String In File.ReadAllText(archivo).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim resultado As New CResultado
            If resultado.Cargar(CInt(numero)) = 0 Then documentos.Add(resultado)
        Next
        usuario.EnviarDocumentosAPlugin(bTodos, documentos)
        File.Delete(archivo)
    End Sub
End Module
