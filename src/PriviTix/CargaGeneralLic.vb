' Checks the application's licence through a late-bound COM licensing object and adds helpers
' around it: a one-time flag in an INI file in the Windows folder, the licence key file in that
' folder, file counting and an uninstaller path lookup. The CLNotLicencia property creates and
' caches the COM object on first use. validaversion reads that object, narrows the application
' class through three names, then applies the date, version, integrator and customer checks. It
' stores the licence type and class in public fields and offers to request a new key file on each
' failure. Descargar drops the cached object, and the class at the end keeps a document-separator
' counter in an XML file that the user can edit in a dialog.
Imports System.IO
Imports System.Xml
Imports PriviTix.DLLCOM

Module CargaGeneralLic
    ''' <summary>
    ''' The Windows folder holds both the INI file used by the Sección General.ini region and the
    ''' licence key file named by NombreArchivoClaves.
    ''' </summary>
    Dim rutaWin As String = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
    Dim NotarINI As String = Path.Combine(rutaWin, "Lorvivex.ini")

    Private Const cteNumeroVersion = "V2.1"
    ''' <summary>
    ''' Declared without a type, so it is an Object used late-bound; it stays Nothing until
    ''' CLNotLicencia creates it successfully, and Descargar resets it.
    ''' </summary>
    Private cCLNotLicencia
    Private Const cteNumeroIteraciones = 300
    Private Const cteprogllamante = "DigiFactIn"

    ''' <summary>
    ''' Filled by validaversion only after the application class has been accepted by the licence
    ''' object; strTipoLicencia is stored upper-cased.
    ''' </summary>
    Public strclaselicencia As String
    Public strTipoLicencia As String
    ''' <summary>
    ''' Holds the update-limit date text as read from the licence object, before FechaADate parses
    ''' it.
    ''' </summary>
    Public VFECHACADUCIDAD
    Private Const NombreArchivoClaves = "InfoLicFact.xml"

    Private Const ctentnContador = 33358&
    Private Const cteLimitentnContadortramo = 240&  'ROMPE Tnt PARA REFRESCAR
    Private Const cteLimiteContadorEjecuciones = 190&

    ''' <summary>
    ''' Lazily creates the COM object, sets its mTipoProgramaLlamante to cteprogllamante, and caches
    ''' it. If creation fails, the handler shows a message for every error except 91 and resumes at
    ''' ErrorCarga without assigning the result. The property then returns Nothing and the cache
    ''' stays empty, so the next access retries the creation.
    ''' </summary>
    Public ReadOnly Property CLNotLicencia()
        Get
            On Error GoTo FallaCLNotLicencia
            If cCLNotLicencia Is Nothing Then
                cCLNotLicencia = CreateObject("NotarLicenciaVb.ClsLicenciavb")
                cCLNotLicencia.mTipoProgramaLlamante = cteprogllamante
            End If
            CLNotLicencia = cCLNotLicencia
ErrorCarga:
            On Error Resume Next
            Exit Property
FallaCLNotLicencia:
            Select Case Err.Number
                Case -2147221231
                    MsgBox("Error " & Err.Number & ": " & Err.Description & vbCr & vbCr & "NO HA REGISTRADO EL SISTEMA DE CLAVES LORVIVEX", vbCritical, "LORVIVEX. ERROR DE REGISTRO LICENCIA")
                Case -2147024770
                    MsgBox("No se encuentra la librería del Módulo de Seguridad de LorviVex", vbCritical, "PONGASE EN CONTACTO CON LORVIVEX")
                Case 91 'Objeto no establecido
                Case Else
                    MsgBox("Error " & Err.Number & ": " & Err.Description, vbCritical, "CargaGeneralLic.CLNotLicencia")
            End Select
            ' Jumps to ErrorCarga so the property exits with whatever value was assigned before
            ' the failure, which is Nothing when creation failed.
            Resume ErrorCarga
        End Get
    End Property

    Public Sub Descargar()
        On Error Resume Next
        ' The next read of CLNotLicencia builds a fresh COM object and sets its caller type again.
        cCLNotLicencia = Nothing
    End Sub

    ''' <summary>
    ''' The result is an Integer. Success assigns True, which converts to -1, while failures assign
    ''' False or 0. The value is 1 when no application class is accepted, and 2 when error 91
    ''' occurs, for example when CLNotLicencia returned Nothing and a member is called on it. Only
    ''' the accepted path fills strTipoLicencia, strclaselicencia and, outside the Desarrollador and
    ''' Sin Actualizaciones classes, VFECHACADUCIDAD.
    ''' </summary>
    Public Function validaversion() As Integer
        Dim ABuscado As String = 0
        Dim vclaseaplicacion As String = "DigiFact-In"

        'Ahora hay que eliminar el caso de la aplicacion editor de multipagina "Editor"
        NivelLicencia = vclaseaplicacion.Length  'ClsLicenciavb
        On Error GoTo FINVAL
        validaversion = False
        ' If the key itself does not validate, the user is asked for a key and the function
        ' returns 0 without trying any application class.
        If CLNotLicencia.validarContraClave <> True Then
            CLNotLicencia.SolicitarClave()
            Exit Function
        End If
        ' Tries the class names from longest to shortest: "DigiFact-In", then "DigiFact-", then
        ' "DigiFact". When a name already validates, each later check passes again and the name is
        ' kept.
        If CLNotLicencia.ValidarClaveAplicacion(vclaseaplicacion) = False Then
            'Habría que eliminar el " "'DigiFact" que aunque sea el mas restrictivo, no está protegido para uso con multipaginas.
            '((No es mas deseado que cualquier otro pues no está asignado como no deseado, y en futuros usos no se sabe si tendrá
            'el mismo nivel que el resto de aplicaciones con el que habría que compartir licencia))
            vclaseaplicacion = "DigiFact-"
        End If
        If CLNotLicencia.ValidarClaveAplicacion(vclaseaplicacion) = False Then
            vclaseaplicacion = "DigiFact"
        End If
        If CLNotLicencia.ValidarClaveAplicacion(vclaseaplicacion) = True Then
            ' NivelLicencia takes the length of the accepted name: 11 for "DigiFact-In", 9 for
            ' "DigiFact-" and 8 for "DigiFact".
            NivelLicencia = vclaseaplicacion.Length  'ClsLicenciavb
            validaversion = True
            strTipoLicencia = UCase(CLNotLicencia.TipoLicencia)
            strclaselicencia = CLNotLicencia.ClaseLicencia

            ' This check applies to every licence class, so a listed integrator blocks even
            ' Desarrollador licences.
            If Not ValidarIntegradorNoDeseado(CLNotLicencia.PrivadoAp) Then  'Licencia generada por un integrador no deseado
                validaversion = 0
                If MsgBox("Su archivo de Licencia ha sido generado por un integrador no deseado. Póngase en contacto con su distribuidor." & vbCr & vbCr & "¿Desea adquirir un archivo de Licencia?", vbCritical + vbYesNo, "LORVIVEX. APLICACIÓN CON VERSION INCORRECTA") = vbYes Then
                    CLNotLicencia.SolicitarClave()
                End If
                Exit Function
            End If

            If strclaselicencia = "Desarrollador" Then
                validaversion = True
            ElseIf strclaselicencia = "Sin Actualizaciones" Then
                'ACTUALMENTE NO SE ESTA USANDO POR CONSIDERAR QUE SIN ACTUALIZACION NO ES LEGAL
                CUserFact.m_Configuracion.ActualizacionAutomatica = 0
                ' ABuscado is a String, and the version text read from the licence is compared
                ' with cteNumeroVersion after upper-casing. For example, "v2.1" is accepted.
                ABuscado = CLNotLicencia.NumeroNotarios
                If Not ValidarNúmeroVersion(ABuscado) Then
                    'Nadie reconoce este archivo para renovación de licencia.
                    validaversion = False
                    If MsgBox("Su archivo de Licencia no es válido para la versión actual. Póngase en contacto con su distribuidor." & vbCr & vbCr & "¿Desea adquirir un archivo de Licencia?.", vbCritical + vbYesNo, "LORVIVEX. APLICACIÓN CON VERSION INCORRECTA") = vbYes Then
                        CLNotLicencia.SolicitarClave()
                    End If
                    Exit Function
                End If
                If Not ValidarClienteNoDeseado(CLNotLicencia.NombreCliente) Then
                    'Licencia cancelada (Sin actualizaciones)
                    validaversion = 0
                    If MsgBox("Su archivo de Licencia ha sido Cancelado. Póngase en contacto con  su distribuidor." & vbCr & vbCr & "¿Desea adquirir un archivo de Licencia?.", vbCritical + vbYesNo, "LORVIVEX. APLICACIÓN CON VERSION CANCELADA") = vbYes Then
                        CLNotLicencia.SolicitarClave()
                    End If
                    Exit Function
                End If
                validaversion = True
            Else
                VFECHACADUCIDAD = CLNotLicencia.FechaLimiteActualizacion
                ' The parsed date is at midnight and TimeSpan.Days truncates toward zero. At 10:00
                ' on the limit day the difference is -10 hours and Days is 0, so the licence is
                ' still in date. At 10:00 the next day it is -34 hours, Days is -1, and the
                ' version check runs. An unparsable date makes FechaADate return Now, so Days is 0
                ' and the licence counts as in date.
                If ((FechaADate(VFECHACADUCIDAD)).Subtract(Now).Days) < 0 Then
                    'FINAL DE PAQUETE
                    'SIN ACTUALIZACIÓN AUTOMATICA
                    CUserFact.m_Configuracion.ActualizacionAutomatica = 0
                    ABuscado = CLNotLicencia.NumeroNotarios
                    If Not ValidarNúmeroVersion(ABuscado) Then
                        'Nadie reconoce este archivo para renovación de licencia.
                        validaversion = 0
                        If MsgBox("Su archivo de Licencia no es válido para la versión actual. Caducó su fecha de actualizaciones. Póngase en contacto con su distribuidor." & vbCr & vbCr & "¿Desea adquirir un archivo de Licencia?", vbCritical + vbYesNo, "LORVIVEX. APLICACIÓN CON VERSION INCORRECTA") = vbYes Then
                            CLNotLicencia.SolicitarClave()
                        End If
                        Exit Function
                    End If
                End If

                ' Runs for every licence in this branch, whether or not the update date has
                ' passed.
                If Not ValidarClienteNoDeseado(CLNotLicencia.NombreCliente) Then
                    'Licencia cancelada (control de licencias en Ini.)
                    validaversion = 0
                    If MsgBox("Su archivo de Licencia ha sido Cancelado. Póngase en contacto con su distribuidor." & vbCr & vbCr & "¿Desea adquirir un archivo de Licencia?", vbCritical + vbYesNo, "LORVIVEX. APLICACIÓN CON VERSION CANCELADA") = vbYes Then
                        CLNotLicencia.SolicitarClave()
                    End If
                    Exit Function
                End If
                validaversion = True
            End If
        Else
            validaversion = 1
            If MsgBox("El archivo de Licencia no es válido para esta aplicación" & vbCr & vbCr & "¿Desea solicitar un archivo de claves?", vbCritical + vbYesNo, "LORVIVEX. SIN LICENCIA PARA ESTA APLICACIÓN") = vbYes Then
                CLNotLicencia.SolicitarClave()
            End If
        End If
' Reached after the main If block finishes and after the error handler resumes. The early Exit
' Function paths skip the GC.Collect call.
ErrorVal:
        On Error Resume Next
        GC.Collect()
        Exit Function
FINVAL:
        ' On any other error the message is shown and the result keeps the value it had when the
        ' error was raised.
        If Err.Number = 91 Then
            validaversion = 2
        Else
            MsgBox("Error " & Err.Number & ": " & Err.Description, vbCritical, "DocUni.validaversion")
        End If
        Resume ErrorVal
    End Function

    ''' <summary>
    ''' Keeps only the digits of the text and reads them as day, month and year. For input shaped
    ''' like dd/mm/yyyy the digits become ddmmyyyy, with positions 0–1 as the day, 2–3 as the month
    ''' and 4–7 as the year. Fewer than 8 digits, Nothing as input, or an impossible date all raise
    ''' an exception, and Now is returned instead.
    ''' </summary>
    Public Function FechaADate(ByVal fecha As String) As Date
        Dim fechaenviada As String
        Try
            For Each cara As Char In fecha
                If Char.IsNumber(cara) Then
                    fechaenviada = fechaenviada & cara
                End If
            Next
            Dim ResultadoFecha = New Date(Integer.Parse(fechaenviada.Substring(4, 4)), Integer.Parse(fechaenviada.Substring(2, 2)), Integer.Parse(fechaenviada.Substring(0, 2)))
            Return ResultadoFecha
        Catch ex As Exception
            Return Now
        End Try
    End Function

#Region "Sección General.ini"
    ''' <summary>
    ''' Returns False only when key RutaFinalDigiGen in section Otros of the Windows-folder INI
    ''' reads "1". EscribeSecciónEnIni writes that value, so the pair works as a flag that stays set
    ''' once written. If the read fails, the message is shown and the initial True is returned.
    ''' </summary>
    Public Function ValidarVersionIni() As Boolean
        On Error GoTo fallaValidarVersionIni
        ValidarVersionIni = True
        If (GartaRia.CIniArray.ObtenerValor(NotarINI, "Otros", "RutaFinalDigiGen", "")) = "1" Then
            ValidarVersionIni = False
        End If
ErrorValidarVersionIni:
        On Error Resume Next
        Exit Function
fallaValidarVersionIni:
        MsgBox("Error " & Err.Number & ": " & Err.Description, vbCritical, "CargaGeneralLic.ValidarVersionIni")
        Resume ErrorValidarVersionIni
    End Function

    Public Sub EscribeSecciónEnIni()
        ' Write failures are ignored, so the flag may remain unset without any notice.
        On Error Resume Next
        GartaRia.CIniArray.EscribirValor(NotarINI, "Otros", "RutaFinalDigiGen", "1")
    End Sub
#End Region

    ''' <summary>
    ''' Adds to NumArchivos rather than resetting it, so the caller must start it at 0. For example,
    ''' 3 files plus a subfolder holding 2 add 5 when recursive and 3 otherwise. It returns False
    ''' only when the top folder cannot be opened. Recursive calls ignore that result, so an
    ''' unopenable subfolder is skipped, while errors during enumeration propagate because error
    ''' trapping is switched off after the open.
    ''' </summary>
    Public Function NumeroArchivosEnCarpeta(strPath As String, ByRef NumArchivos As Long, Optional blnRecursive As Boolean = False) As Boolean
        Dim objFS As Object = CreateObject("Scripting.FileSystemObject")
        Dim objFolder As Object
        Dim colfolders As Object, objFiles As Object
        On Error Resume Next
        colfolders = objFS.GetFolder(strPath)
        If Err.Number <> 0 Then Return False
        On Error GoTo 0
        'Recorrido de los archivos de la carpeta principal
        For Each objFiles In colfolders.Files
            NumArchivos += 1
        Next
        If blnRecursive Then
            'Recorrido recursivo de las Subcarpetas
            For Each objFolder In colfolders.SubFolders
                Call NumeroArchivosEnCarpeta(objFolder.Path, NumArchivos, True)
            Next
        End If
        Return True
    End Function

    Sub EliminarArchivoLicencia()
        ' Errors such as a missing file are ignored, so calling this when no key file exists does
        ' nothing.
        On Error Resume Next
        Dim strRutaXML As String
        strRutaXML = rutaWin
        strRutaXML = Path.Combine(strRutaXML, NombreArchivoClaves)
        Kill(strRutaXML)
    End Sub

    Function ExisteArchivoLicencia() As Boolean
        On Error Resume Next
        Dim strRutaXML As String
        Dim r As Boolean = False
        strRutaXML = rutaWin
        strRutaXML = Path.Combine(strRutaXML, NombreArchivoClaves)
        ' Dir returns the file name when the key file is found in the Windows folder and an empty
        ' string otherwise; any error leaves the result False.
        If Dir(strRutaXML, FileAttribute.Archive) <> "" Then
            r = True
        End If
        Return r
    End Function

    Public Function ValidarNúmeroVersion(mnumeroversion As String) As Boolean
        On Error GoTo FallaValidarNúmeroVersion
        Dim fboProgramaEsUnaLicenciaValidoAntiguo As Boolean
        fboProgramaEsUnaLicenciaValidoAntiguo = False
        If UCase(mnumeroversion) = cteNumeroVersion Then
            fboProgramaEsUnaLicenciaValidoAntiguo = True
        End If
ErrorFallaValidarNúmeroVersion:
        On Error Resume Next
        ' Runs on both the normal and the error path, so an error yields False because the flag
        ' started False.
        ValidarNúmeroVersion = fboProgramaEsUnaLicenciaValidoAntiguo
        Exit Function
FallaValidarNúmeroVersion:
        MsgBox("Error " & Err.Number & " (" & Err.Description & ") " & "en procedimiento ValidarNúmeroVersion de Módulo CargaGeneralLic", vbOKOnly)
        Resume ErrorFallaValidarNúmeroVersion
    End Function

    ''' <summary>
    ''' Returns False only when the name exactly equals the single listed entry, and True for every
    ''' other name, including an empty one. The array is sized 0 to 1, but the loop reads only index
    ''' 1.
    ''' </summary>
    Public Function ValidarIntegradorNoDeseado(strintegrador As String) As Boolean
        Dim a(1) As String, i As Integer
        On Error GoTo Falla_ValidarIntegradorNoDeseado
        Dim bln As Boolean = True
        a(1) = "xxxLorvivexprueba"
        For i = 1 To 1
            If a(i) = strintegrador Then
                bln = False
                Exit For
            End If
        Next
ErrorFallaValidarIntegradorNoDeseado:
        On Error Resume Next
        ValidarIntegradorNoDeseado = bln
        Exit Function
Falla_ValidarIntegradorNoDeseado:
        MsgBox("Error " & Err.Number & " (" & Err.Description & ") " & "en procedimiento ValidarIntegradorNoDeseado de Módulo CargaGeneralLic", vbOKOnly)
        Resume ErrorFallaValidarIntegradorNoDeseado
    End Function

    ''' <summary>
    ''' Follows the same rule as ValidarIntegradorNoDeseado: False only for an exact match with the
    ''' single listed customer, and True otherwise or on error.
    ''' </summary>
    Public Function ValidarClienteNoDeseado(strCliente As String) As Boolean
        Dim UandisAsignados(1) As String, i As Integer
        On Error GoTo FallaValidarClienteNoDeseado
        Dim blnValidarNumero As Boolean = True
        UandisAsignados(1) = "xxxLorvivexprueba"
        For i = 1 To 1
            If UandisAsignados(i) = strCliente Then
                blnValidarNumero = False
                Exit For
            End If
        Next
ErrorValidarClienteNoDeseado:
        On Error Resume Next
        ValidarClienteNoDeseado = blnValidarNumero
        Exit Function
FallaValidarClienteNoDeseado:
        MsgBox("Error " & Err.Number & " (" & Err.Description & ") " & "en procedimiento ValidarClienteNoDeseado de Módulo CargaGeneralLic", vbOKOnly)
        Resume ErrorValidarClienteNoDeseado
    End Function

    ''' <summary>
    ''' Returns the full path of instalacion\DesintalarDigigen.exe under the application's directory
    ''' when that file exists, and an empty string when the file is missing, the directory is empty
    ''' or an error occurs.
    ''' </summary>
    Public Function RutaContador() As String
        On Error GoTo ErrorPergunta
        Dim strRuta As String = ""
        Dim strDirec As String
        strDirec = My.Application.Info.DirectoryPath
        If strDirec <> "" Then
            strDirec = Path.Combine(strDirec, "instalacion\DesintalarDigigen.exe")
            If Dir(strDirec, FileAttribute.Archive) <> "" Then
                strRuta = strDirec
            End If
        End If
ErrorErrorPergunta:
        On Error Resume Next
        RutaContador = strRuta
        Exit Function
ErrorPergunta:
        MsgBox("Error " & Err.Number & " (" & Err.Description & ") " & "en procedimiento RutaContador de Módulo CargaGeneralLic", vbOKOnly)
        Resume ErrorErrorPergunta
    End Function

End Module

''' <summary>
''' Holds one counter that persists to an XML file in the common configuration directory.
''' ObtenerContador loads it or falls back to 1, and GuardarContador writes it back.
''' SolicitarContador changes only the in-memory value, so GuardarContador must be called afterwards
''' to keep the change.
''' </summary>
<Serializable>
Public Class CContadorSeparadorDocumentos
    Implements ICloneable

    Const C_ArchivoContadorDigitalizacion = "ContadorDigitalizacion.xml"

    Public Contador As Integer

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy, which here duplicates the single Integer field.
    ''' </summary>
    Friend Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

    Sub GuardarContador()
        Dim ss As ISerializer = New PriviTix.Utilidades.Serializer
        ss.XMLSerialize(RutaArchivo, Me)
    End Sub

    Private Sub DeserializarDesdeXML()
        Dim ssr As ISerializer = New PriviTix.Utilidades.Serializer
        ' The deserialized instance cannot replace Me, so only its Contador value is copied
        ' across; any other state in the file would be dropped.
        Dim config_en_cola As CContadorSeparadorDocumentos = ssr.XMLDeSerialize(Of CContadorSeparadorDocumentos)(RutaArchivo)
        Me.Contador = config_en_cola.Contador
    End Sub

    Function RutaArchivo() As String
        Return Path.Combine(M_Utilidades.DirectorioConfiguracionComun, C_ArchivoContadorDigitalizacion)
    End Function

    Function SolicitarContador() As Boolean
        Using frmcont As New FrmContadorSeparador
        ObtenerContador()
        ' NumericUpDown raises ArgumentOutOfRangeException when the stored counter lies outside
        ' the control's Minimum–Maximum range.
        frmcont.NumericUpDown1.Value = Me.Contador
        If frmcont.ShowDialog = DialogResult.OK Then
            ' The new value is taken from the form's ContadorIncial member, not directly from the
            ' spin control. Returning inside Using still disposes the form.
            Me.Contador = frmcont.ContadorIncial
            Return True
        End If
        Return False
        End Using
    End Function

    Sub ObtenerContador()
        If File.Exists(RutaArchivo) Then
            DeserializarDesdeXML()
        Else
            ' With no saved file yet, counting starts at 1.
            Me.Contador = 1
        End If
    End Sub

End Class
