' Checks the program's licence at start-up through a licence object and reports the outcome as a
' GestionLicenciaResult. ValidarLicencia builds the control file if it is missing and configures
' the licence object with the control-file paths and the EstadoLicencia limits. When the licence
' object reports a block, it may show a notice, unblock the control files and configure again. It
' then runs the licence, registry-file, database and registry-data checks in that order. The first
' failure locks or flags and returns Validado False; full success stores the document counts in
' EstadoLicencia and runs the time and document-limit notices.
Imports PrisaRo
Imports System.Xml

Public Module GestionLicencia

#Region "ATRIBUTOS DE LA CLASE"

    Public ReadOnly Property textoCodifFicControlLiteBD() As String
        Get
            Return msTextoCodifFicControlLiteBD
        End Get
    End Property
    Private msTextoCodifFicControlLiteBD As String = ""



    ' rutas
    Private _procesadasPath As String
    Private _rutaBDXmlBD As String
    Private _rutaBDXmlLocal As String

#End Region

#Region "METODOS DE LA CLASE"

    ''' <summary>
    ''' Validado starts True and is set False only on the failing returns.
    ''' </summary>
    Public Function ValidarLicencia(datosLicencia As GestionLicencia.Datos) As GestionLicencia.GestionLicenciaResult

        Dim ResultadoValidacion As GestionLicenciaResult = New GestionLicenciaResult
        ResultadoValidacion.Validado = True
        Dim bMasCincoDiasDeEsperaAviso As Boolean
        Dim sMensajeAviso As String = ""
        Dim v_Licencia As New PrisaRo.Digifactin

        ' The control file is created only when its path does not exist yet, before the licence
        ' object is configured with it.
        If Not IO.File.Exists(pathFicheroControlLiteBD) Then
            'CREAMOS LA BASE DE DATOS DE CONTROL
            CrearArchivoControl(datosLicencia.RutaProcesadas)
        End If

        Dim resulConfig As Integer
        resulConfig = v_Licencia.ConfigServerLicense(pathFicheroControlLiteBD, pathFicheroControlLiteLocal, pathFicheroControlPorPuesto, datosLicencia.RutaProcesadas, EstadoLicencia.MaxDocumentos, EstadoLicencia.ListMaxNumeroDias, EstadoLicencia.FechaAltaServicio)

        ' VB Or evaluates all three properties rather than stopping at the first True.
        If v_Licencia.EstoyBloqueadoPorArchivosControl Or v_Licencia.EstoyBloqueadoPorMaximoDocumentos Or Not v_Licencia.ValidateLicense Then

            ' Only when comprobarActualizacionCondiciones returns True, with its notice text in
            ' sMensajeAviso, is that text shown and are the control files unblocked.
            If M_Global.ControlLicencia.comprobarActualizacionCondiciones(sMensajeAviso) Then
                'se ha entrado en dia de escritorio extendido
                bMasCincoDiasDeEsperaAviso = True
                Dim mensaje As New FrmLimiteDocumento
                ' Integer division places the notice at a third of the screen width and half its
                ' height, e.g. (640, 540) on a 1920×1080 screen.
                mensaje.Location = New Point(Screen.PrimaryScreen.Bounds.Width \ 3, Screen.PrimaryScreen.Bounds.Height \ 2)
                mensaje.TopMost = True
                mensaje.Label1.Text = sMensajeAviso
                mensaje.ShowDialog()

                ' SE DESBLOQUEAN LOS ARCHIVOS DE CONTROL
                DesbloquearTodoDigiFactIn()

                ' Configures again after unblocking, so the checks below see the unblocked state.
                resulConfig = v_Licencia.ConfigServerLicense(pathFicheroControlLiteBD, pathFicheroControlLiteLocal, pathFicheroControlPorPuesto, datosLicencia.RutaProcesadas, EstadoLicencia.MaxDocumentos, EstadoLicencia.ListMaxNumeroDias, EstadoLicencia.FechaAltaServicio)
            End If
        End If


        ' The licence check comes first; on failure it shows the time-limit message and sets the
        ' exit flag instead of locking the control files.
        If Not v_Licencia.ValidateLicense Then
            mostrarMensajeBloqueoPorPasarLimiteTiempo()
            SalirDeDigiFactIn = True
            ResultadoValidacion.Validado = False
            Return ResultadoValidacion

        Else

            ' Altered registry files and a failing database check both lock the control files and
            ' mark the workstation blocked; the database case also shows an error message.
            If Not v_Licencia.ValidateRegFiles Then
                bloqueoPorAlteracionArchivosControl(xmlFicControlLiteBD, textoCodifFicControlLiteBD, pathFicheroControlLiteLocal, pathFicheroControlLiteBD)

                ControlPorPuestoBloqueado = True
                ResultadoValidacion.Validado = False
                Return ResultadoValidacion

            Else

                If Not v_Licencia.ValidateDB Then
                    bloqueoPorAlteracionArchivosControl(xmlFicControlLiteBD, textoCodifFicControlLiteBD, pathFicheroControlLiteLocal, pathFicheroControlLiteBD)
                    mostrarMensajeErrorBaseDatos()

                    ControlPorPuestoBloqueado = True
                    ResultadoValidacion.Validado = False
                    Return ResultadoValidacion

                Else

                    ' Only codes 0 and 2 go on to counting: 0 unblocks everything, 2 only logs a
                    ' data inconsistency, and 99 or any other code blocks on document count.
                    Select Case v_Licencia.ValidateRegData

                        Case 0
                            DesbloquearTodoDigiFactIn()

                        Case 2
                            Log("INCONSISTENCIA DE DATOS. Se han cohesionado los archivos de registro.")

                        Case 99
                            bloqueoPornumeroDocumentosRegistDigitControlPorPuesto(xmlFicControlPorPuesto, msTextoCodifFicControlLiteBD, pathFicheroControlPorPuesto)
                            ControlPorPuestoBloqueado = True
                            ResultadoValidacion.Validado = False
                            Return ResultadoValidacion

                        Case Else
                            bloqueoPornumeroDocumentosRegistDigitControlPorPuesto(xmlFicControlPorPuesto, msTextoCodifFicControlLiteBD, pathFicheroControlPorPuesto)
                            ControlPorPuestoBloqueado = True
                            ResultadoValidacion.Validado = False
                            Return ResultadoValidacion

                    End Select

                    ' The counts stored here are passed to comprobarLimiteDocumentos below.
                    EstadoLicencia.DocsRegistrados = v_Licencia.GetDocsReg


                    EstadoLicencia.DocsDigitalizados = v_Licencia.GetDocsDig


                    comprobarAvisoLimiteTiempo(sMensajeAviso)

                    ' CALCULO DE DOCUMENTOS RESTANTES Y DISPLAY DE NOTIFICACIÓN SOBRE Nº DE DOCUMENTOS

                    comprobarLimiteDocumentos(EstadoLicencia.DocsDigitalizados, EstadoLicencia.DocsRegistrados)

                    Return ResultadoValidacion
                End If

            End If
        End If
    End Function

    Private Sub CrearArchivoControl(rutaProcesadas As String)

        ' Creates the control file's directory first. The XML comes from the EsqControlLite
        ' resource, with the BASEDATOS ruta attribute set to the ID returned for the
        ' processed-documents folder and the ANNO num attribute set to the current year.
        crearSubDirectoriosRuta(IO.Path.GetDirectoryName(pathFicheroControlLiteBD))

        Dim xmlEsquema As New XmlDocument
        xmlEsquema.LoadXml(My.Resources.EsqControlLite)

        ' 2. -- ESTABLECER CLAVE
        Dim nodo As XmlNode = Nothing
        nodo = xmlEsquema.DocumentElement.SelectSingleNode("BASEDATOS")
        nodo.Attributes("ruta").Value = ObtenerIDFicheroOCarpeta(rutaProcesadas)


        ' 7. -- ESTABLECER AÑO
        Dim nodoAño As XmlNode = xmlEsquema.DocumentElement.SelectSingleNode("ANNO")
        nodoAño.Attributes("num").Value = Today.Year.ToString
    End Sub


    ''' <summary>
    ''' Unblocks the per-workstation control file first, then the local and database control files.
    ''' </summary>
    Private Sub DesbloquearTodoDigiFactIn()

        'Disponibilidad del equipo
        desbloquearXmlControlPorPuesto(xmlFicControlPorPuesto, msTextoCodifFicControlLiteBD, pathFicheroControlPorPuesto)

        'Verificación de archivos de control
        desbloquearXmlControlLocal(xmlFicControlLiteLocal, msTextoCodifFicControlLiteBD, pathFicheroControlLiteLocal)
        desbloquearXmlControlLocal(xmlFicControlLiteLocal, msTextoCodifFicControlLiteBD, pathFicheroControlLiteBD)

    End Sub


#End Region

#Region "TIPOS DE CLASE"

    Public Class Datos

        ''' <summary>
        ''' Processed-documents folder, used for the control file and for configuring the licence
        ''' object.
        ''' </summary>
        Public Property RutaProcesadas As String

    End Class

    Public Class GestionLicenciaResult
        Public Property Validado As Boolean
        Public Property Codigo As PrisaRo.Digifactin.CodigoBloqueo

    End Class

#End Region


End Module
