''' <summary>
''' Start of the program: Lorvivex.DigiFactIn.HotFolder.Certificar "pdf" ["config"] "token" ("Vacio.pdf" = no file).
''' Reads the arguments and the hot folder's configuration, then opens the tray window, which certifies the PDF.
''' </summary>
Module Inicio
    Sub Main(Args As String())
        Try
            Para.ProcesarParametros.ProcesarArgumentos(Args)
            Dim Resultado As String = ConfHot.ConfigHotFolder.LoadConfiguration(Para.ProcesarParametros.RutaArchivoConfiguracion)
            If Resultado <> "Ok" Then Throw New Exception(Resultado)
            UseLibrerias.UsePdfSing = New ntnUsePdfSing
            UsepriviTix.UseUserfact = New ntnUsepriviTix
        Catch ex As Exception
            LogearApp.AñadirLog("Error Inicio: " & ex.Message, Para.ProcesarParametros.RutaPdfOrigen)
            Return
        End Try
        Application.EnableVisualStyles()
        Application.Run(New FormCertificar)
    End Sub
End Module
