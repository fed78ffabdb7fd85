''' <summary>
''' Sends an invoice image to the configured AI form-recognition OCR service and returns its result
''' model. EnviarFactura reads the endpoint and key from the shared
''' DLLCOM.CUserFact.m_Configuracion. If either is empty, it shows a message box and returns
''' Nothing. Otherwise it decrypts the stored key with M_Encriptar.Decriptar, builds a
''' CymeRix.Communications client from the endpoint and that key, and returns what SendInvoice gives
''' for the image bytes and the optional page list. Any exception is shown in a message box and also
''' yields Nothing, so callers must check for Nothing.
''' </summary>
Module UseFormRecognize
    Public Function EnviarFactura(ByVal imageBytes As Byte(), Optional ByVal ListaNumPag As List(Of String) = Nothing) As ObmezaFormRecognizerModel
        Try
            If String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.OCRFormRecognizerExtremo) Then
                MessageBox.Show("No ha indicado la URL del servicio de OCR Inteligencia Artificial Facturas", "Error. DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return Nothing
            End If
            If String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.OCRFormRecognizerKey) Then
                MessageBox.Show("No ha indicado la clave del servicio de OCR Inteligencia Artificial Facturas", "Error. DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return Nothing
            End If
            Dim oOCRAi = New CymeRix.Communications(DLLCOM.CUserFact.m_Configuracion.OCRFormRecognizerExtremo, M_Encriptar.Decriptar(DLLCOM.CUserFact.m_Configuracion.OCRFormRecognizerKey, ""))
            If String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.OCRFormRecognizerExtremo) OrElse String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.OCRFormRecognizerKey) Then
                MessageBox.Show("Error OCR IA Form Recognition, sin configurar")
                Return Nothing
            End If
            Return oOCRAi.SendInvoice(imageBytes, ListaNumPag)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error OCR IA Form Recognition")
        End Try
        Return Nothing
    End Function
End Module
