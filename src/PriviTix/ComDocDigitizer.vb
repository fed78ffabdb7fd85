' Sends each existing TIFF image to a remote document service, waits for the processing task to
' finish and stores the resulting document id in a local database. EnvioDocDigitizer drives the
' loop. For each file it configures the database, posts the bytes with one retry, then uses
' ObtenerDocDigitizerDocumentID to poll the task. It then fetches the document from the result
' link and saves the image path, task id and document id. The module-level database object is
' shared across all calls.
Imports System.Threading
Imports melleTia.NtnResults.RHIP
Imports GartaRia.JSon.JSonOCR
Imports CalteNix.TaskResponse
Imports DalleNo
Imports CalteNix
Public Module ComDocDigitizer
    ''' <summary>
    ''' Shared by every call in the module; it is reconfigured with pathBD for each image before
    ''' anything is saved.
    ''' </summary>
    Dim _localDbSqlite As New LocalDatabase

    Public Async Function EnvioDocDigitizer(imagenesTiff() As String, urlDocDigitizer As String, keyDocDigitizer As String, pathBD As String) As Task(Of EnvioDocdDigitizerResult)

        Dim _result As New EnvioDocdDigitizerResult

        ' Paths that do not exist are skipped without notice, so they neither change Estado nor
        ' reach the database.
        For Each imagen As Object In imagenesTiff
            If IO.File.Exists(imagen) Then
                Dim numRadicado As String = ""
                Dim idResult As String = ""

                _localDbSqlite.ConfigDatabase(pathBD)

                ComenzarEsperaPlain("Enviando el archivo a PowerCapture")

                Dim _communications As New Communications(keyDocDigitizer, urlDocDigitizer)
                Dim response As Object = Await _communications.SendInvoice(System.IO.File.ReadAllBytes(imagen))
                ' Any status other than 202 gets exactly one retry after a one-second pause; a
                ' second failure is only recorded in Estado.
                If response.status <> 202 Then
                    System.Threading.Thread.Sleep(1000)
                    response = Await _communications.SendInvoice(System.IO.File.ReadAllBytes(imagen))
                End If
                ' Overwritten for each image, so after the loop Estado holds the status of the
                ' last existing file.
                _result.Estado = response.status

                If response.status = 202 Then
                    Dim rtaId As Object = Await ObtenerDocDigitizerDocumentID(response.task.id, urlDocDigitizer, keyDocDigitizer)
                    ' Only 303 leads to fetching and saving the document; any other status left
                    ' after polling leaves the image unsaved.
                    If rtaId.Status = 303 Then

                    Dim response1 As New DocDigitizerDocument
                    response1 = Await _communications.GetDocument(rtaId.task.links.Result)

                    _localDbSqlite.SaveDocumentDocDigitizer(imagen, response.task.id, response1.Document.Id)
                    End If
                End If

                terminarEsperaPlain()

            End If
        Next
        Return _result
    End Function

    Public Async Function ObtenerDocDigitizerDocumentID(taskId As String, urlDocDigitizer As String, keyDocDigitizer As String) As Task(Of TaskResponse.Result)

        Dim GetRespuesta As New Communications(keyDocDigitizer, urlDocDigitizer)

        Dim rta As Object = Await GetRespuesta.GetTask(taskId)

        Dim i As Object = 0

        ' Makes at most three more GetTask calls after the first, four in all, with a four-second
        ' pause after each one. For example, if 303 arrives on the second call, the loop runs
        ' once, sleeps, then exits.
        Do While (rta.Status <> 303 _
          And i < 3)


            rta = Await GetRespuesta.GetTask(taskId)

            Thread.Sleep(4000)
            i += 1
        Loop

        Return rta
    End Function

End Module


Public Class EnvioDocdDigitizerResult
    Public Property Estado As Int32

    Public Documento As Document
End Class
