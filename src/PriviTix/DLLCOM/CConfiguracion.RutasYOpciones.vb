' Holds part of the configuration object: folder and XML-file paths, integer option flags,
' appearance settings and an encoded timestamping password. Paths are exposed as read-only
' properties and changed through the Cambiar functions. These functions check the folder or file
' first and return 0 on success or a nonzero code when they reject the value. They return 500
' after logging an exception, and most leave a message in m_UltimaExcepcion. Integer options use
' setters that ignore out-of-range values instead of raising an error. Some changes reach further:
' the provider and account XML setters reload CUserFact's lists, the log-level setter rewrites the
' maintenance config file, and the icon and colour changes persist at once through GuardarCambios.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Schema
Imports ValneRo
Imports Newtonsoft.Json
Imports System.IO
Imports System.Security.Cryptography

Namespace DLLCOM

    Partial Public Class CConfiguracion

#Region "Variables Locales"

        '////DIGIfact Utils
        '//Memoria modelos


#End Region


        ''' <summary>
        ''' The password is kept only in shifted form in m_PasSelladoTiempo. Each character's code
        ''' is moved by an offset chosen by its position modulo ten. The setter adds the offset and
        ''' the getter subtracts the same one, so a value read back matches the value that was set.
        ''' </summary>
        Public Property PasSelladoTiempo() As String
            Get
                ' Starts as Nothing; VB string concatenation treats Nothing as empty, so the first
                ' append works, but an empty stored value makes the getter return Nothing.
                Dim descifrado As String
                Dim posicion As Integer
                posicion = 0
                For Each car As Char In m_PasSelladoTiempo
                    ' Resets the position every ten characters, so the eleventh character uses the
                    ' same offset as the first.
                    If posicion = 10 Then posicion = 0
                    Select Case posicion
                        Case 0
                            ' Trace of the first character: a stored code of 80 gives 80 - 15 =
                            ' 65.
                            descifrado = descifrado + Chr(Asc(car) - 15)
                        Case 1
                            descifrado = descifrado + Chr(Asc(car) - 1)
                        Case 2
                            descifrado = descifrado + Chr(Asc(car) - 17)
                        Case 3
                            descifrado = descifrado + Chr(Asc(car) - 6)
                        Case 4
                            descifrado = descifrado + Chr(Asc(car) - 3)
                        Case 5
                            descifrado = descifrado + Chr(Asc(car) - 7)
                        Case 6
                            descifrado = descifrado + Chr(Asc(car) - 10)
                        Case 7
                            descifrado = descifrado + Chr(Asc(car) - 11)
                        Case 8
                            descifrado = descifrado + Chr(Asc(car) - 9)
                        Case 9
                            descifrado = descifrado + Chr(Asc(car) - 14)
                    End Select
                    ' The counter advances once per character, which keeps the getter's offset
                    ' sequence aligned with the setter's.
                    posicion = posicion + 1
                Next
                Return descifrado
            End Get
            Set(ByVal textoClaro As String)
                Dim cifrado As String
                Dim posicion As Integer
                ' The setter starts at position 0, just as the getter does; if either start
                ' changed, every character would come back with the wrong offset.
                posicion = 0
                For Each car As Char In textoClaro
                    If posicion = 10 Then posicion = 0
                    Select Case posicion
                        Case 0
                            ' Trace of the first character: code 65 becomes 65 + 15 = 80, which
                            ' the getter's case 0 reverses.
                            cifrado = cifrado + Chr(Asc(car) + 15)
                        Case 1
                            cifrado = cifrado + Chr(Asc(car) + 1)
                        Case 2
                            cifrado = cifrado + Chr(Asc(car) + 17)
                        Case 3
                            cifrado = cifrado + Chr(Asc(car) + 6)
                        Case 4
                            cifrado = cifrado + Chr(Asc(car) + 3)
                        Case 5
                            cifrado = cifrado + Chr(Asc(car) + 7)
                        Case 6
                            cifrado = cifrado + Chr(Asc(car) + 10)
                        Case 7
                            cifrado = cifrado + Chr(Asc(car) + 11)
                        Case 8
                            cifrado = cifrado + Chr(Asc(car) + 9)
                        Case 9
                            cifrado = cifrado + Chr(Asc(car) + 14)
                    End Select
                    posicion = posicion + 1
                Next
                ' Replaces the whole stored value; nothing of the earlier password is kept.
                m_PasSelladoTiempo = cifrado
            End Set
        End Property



        Public ReadOnly Property RutaExportacionFacturaE() As String
            Get
                Return m_rutaExportacionFacturaE
            End Get
        End Property

        ''' <summary>
        ''' Accepts only a folder that already exists. On success no Return is reached, so the
        ''' function yields the Integer default 0. A missing folder gives 4 and leaves the old path
        ''' in place; an exception gives 500.
        ''' </summary>
        Public Function CambiarRutaExportacionFacturaE(ByVal Carpeta As String) As Integer

            Try


                ' Directory.Exists returns False for Nothing or an empty string, so those inputs
                ' end up here with code 4 rather than in the Catch.
                If IO.Directory.Exists(Carpeta) = False Then
                    m_UltimaExcepcion = Excepciones(4)
                    Return 4
                End If

                m_rutaExportacionFacturaE = Carpeta

            Catch ex As Exception
                Log(ex)
                m_UltimaExcepcion = ex.Message
                Return 500
            End Try
        End Function

        Public ReadOnly Property RutaExportacionCSV() As String
            Get
                Return m_rutaExportacionCSV
            End Get
        End Property

        ''' <summary>
        ''' Works like CambiarRutaExportacionFacturaE: 4 for a missing folder, 500 on exception, and
        ''' 0 by falling off the end when the path is stored.
        ''' </summary>
        Public Function CambiarRutaExportacionCSV(ByVal Carpeta As String) As Integer

            Try

                If IO.Directory.Exists(Carpeta) = False Then
                    m_UltimaExcepcion = Excepciones(4)
                    Return 4
                End If

                m_rutaExportacionCSV = Carpeta

            Catch ex As Exception
                Log(ex)
                m_UltimaExcepcion = ex.Message
                Return 500
            End Try
        End Function

        ''' <summary>
        ''' Takes three levels, 0 to 2; any other value is ignored and the previous setting stays.
        ''' </summary>
        Public Property OCRInteligente() As Integer
            Get
                Return m_OCRInteligente
            End Get
            Set(ByVal value As Integer)
                If value >= 0 AndAlso value <= 2 Then
                    m_OCRInteligente = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Has the same 0 to 2 range as OCRInteligente; out-of-range values are dropped silently.
        ''' </summary>
        Public Property AutoCorregir() As Integer
            Get
                Return m_AutoCorregir
            End Get
            Set(ByVal value As Integer)
                If value >= 0 AndAlso value <= 2 Then
                    m_AutoCorregir = value
                End If
            End Set
        End Property

        Public ReadOnly Property RutaGuardarPlantillas() As String
            Get
                Return m_RutaGuardarPlantillas
            End Get
        End Property
        ''' <summary>
        ''' Changes the single folder used to save templates. It needs an existing folder and
        ''' returns 4, 500 or an implicit 0, like the other folder setters.
        ''' </summary>
        Public Function CambiarRutaGuardarPlantillas(ByVal Carpeta As String) As Integer

            Try

                If IO.Directory.Exists(Carpeta) = False Then
                    m_UltimaExcepcion = Excepciones(4)
                    Return 4
                End If

                m_RutaGuardarPlantillas = Carpeta

            Catch ex As Exception
                Log(ex)
                m_UltimaExcepcion = ex.Message
                Return 500
            End Try
        End Function

        Public ReadOnly Property RutasPlantillas() As String
            Get
                Return m_RutasPlantillas
            End Get
        End Property
        ''' <summary>
        ''' Takes one folder or a semicolon-separated list. With a list, folders that don't exist
        ''' and empty entries are dropped, and the rest keep their order. For example, "A;;B;C" with
        ''' B missing is stored as "A;C". The call gives 5 only when no entry survives. A single
        ''' path must exist, or the call gives 4.
        ''' </summary>
        Public Function CambiarRutasPlantillas(ByVal RutasFormatoCSV As String) As Integer

            Try


                ' The presence of a semicolon alone picks the list branch, so "A;" is filtered as
                ' a list of one and not checked as a plain path.
                If RutasFormatoCSV.Contains(";") Then

                    Dim arrrutas() As String = RutasFormatoCSV.Split(";"c)
                    Dim rutaOk As String = ""

                    For Each ruta As String In arrrutas
                        If Not String.IsNullOrEmpty(ruta) Then
                            If IO.Directory.Exists(ruta) = True Then
                                ' Adds the separator only between surviving entries, so the result
                                ' never starts or ends with a semicolon.
                                If Not String.IsNullOrEmpty(rutaOk) Then rutaOk += ";"
                                rutaOk += ruta
                            End If
                        End If
                    Next

                    ' The old value is kept when every listed folder is missing.
                    If String.IsNullOrEmpty(rutaOk) Then
                        m_UltimaExcepcion = Excepciones(5)
                        Return 5
                    End If

                    m_RutasPlantillas = rutaOk

                Else

                    ' A Nothing argument already throws at Contains above, so it gets 500 from the
                    ' Catch rather than 4.
                    If IO.Directory.Exists(RutasFormatoCSV) = False Then
                        m_UltimaExcepcion = Excepciones(4)
                        Return 4
                    End If
                    m_RutasPlantillas = RutasFormatoCSV
                End If


            Catch ex As Exception
                Log(ex)
                m_UltimaExcepcion = ex.Message
                Return 500
            End Try
        End Function

        ''' <summary>
        ''' AndAlso binds tighter than OrElse. The test therefore accepts -1, 0, or a year from 1991
        ''' up to the current year on the system clock. For example, 1990 and next year are ignored.
        ''' </summary>
        Public Property AnyoCurso() As Integer
            Get
                Return m_AnyoCurso
            End Get
            Set(ByVal value As Integer)
                If value = -1 OrElse value = 0 OrElse value > 1990 AndAlso value <= Now.Year Then
                    m_AnyoCurso = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Accepts -1 through 12, which covers the months and the values 0 and -1.
        ''' </summary>
        Public Property MesCurso() As Integer
            Get
                Return m_MesCurso
            End Get
            Set(ByVal value As Integer)
                If value > -2 AndAlso value < 13 Then
                    m_MesCurso = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' This and the other setters with the test value &gt; -1 AndAlso value &lt; 2 accept only
        ''' 0 or 1 and silently ignore anything else.
        ''' </summary>
        Public Property ActualizacionAutomatica() As Integer
            Get
                Return m_ActualizacionAutomatica
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_ActualizacionAutomatica = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stores the updater object without any check; Friend keeps it out of reach of callers
        ''' outside the assembly.
        ''' </summary>
        Friend Property Actualizador() As CActualizador
            Get
                Return m_Actualizador
            End Get
            Set(ByVal value As CActualizador)
                m_Actualizador = value
            End Set
        End Property

        Public Property IntegracionSap() As Integer
            Get
                Return m_IntegracionSap
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_IntegracionSap = value
                End If
            End Set
        End Property

        Public Property LogMantenimiento() As Integer
            Get
                Return m_LogMantenimiento
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_LogMantenimiento = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only positive values are accepted. The in-memory field is updated before the Try, so it
        ''' keeps the new level even if writing the file fails.
        ''' </summary>
        Public Property NivelLogMantenimiento() As Integer
            Get
                Return m_NivelLogMantenimiento
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then
                    m_NivelLogMantenimiento = value
                    Try
                        Dim archivo As String
                        archivo = ObtenerArchivoConfiguraciontMantenimiento()
                        Dim xml As New System.Xml.XmlDocument
                        xml.Load(archivo)
                        ' The file and the live logger both get the level plus one. Setting 2, for
                        ' example, writes "3" to the nivelaregistrar attribute under the
                        ' C_OPCIONES element.
                        xml.DocumentElement.Item(C_OPCIONES).Attributes("nivelaregistrar").Value = CStr(m_NivelLogMantenimiento + 1)
                        xml.Save(archivo)

                        ' The running logger is updated only when RegMantenimiento exists;
                        ' otherwise only the file changes.
                        If RegMantenimiento IsNot Nothing Then
                            DalteRix.CSystemLog.Configuracion.NivelARegistrar = m_NivelLogMantenimiento + 1
                        End If


                    Catch ex As Exception
                        Log(ex)
                        m_UltimaExcepcion = ex.Message
                    End Try
                End If
            End Set
        End Property

        Public Property AutoDetectarProveedores() As Integer
            Get
                Return m_AutoDetectarProveedores
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_AutoDetectarProveedores = value
                End If
            End Set
        End Property

        Public Property MostrarSiempreAutoProv() As Integer
            Get
                Return m_MostrarSiempreAutoProv
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_MostrarSiempreAutoProv = value
                End If
            End Set
        End Property



        Public ReadOnly Property DirConfigAutoProveedores() As String
            Get
                Return m_DirConfigAutoProveedores
            End Get
        End Property

        ''' <summary>
        ''' Requires an existing folder and gives 4 otherwise. cambiarDicNifXDicXML runs first with
        ''' the new folder, and the folder is stored afterwards.
        ''' </summary>
        Public Function CambiarDirConfigAutoProveedores(ByVal DirConfigAutoProveedores As String) As Integer

            Try

                If IO.Directory.Exists(DirConfigAutoProveedores) = False Then
                    m_UltimaExcepcion = Excepciones(4)
                    Return 4
                Else
                    ' Errors from cambiarDicNifXDicXML are swallowed here, so the folder is still
                    ' stored and the call still returns 0.
                    Try
                        cambiarDicNifXDicXML(DirConfigAutoProveedores)
                    Catch ex As Exception
                    End Try
                    m_DirConfigAutoProveedores = DirConfigAutoProveedores
                End If

            Catch ex As Exception

                Log(ex)
                m_UltimaExcepcion = ex.Message
                Return 500

            End Try

        End Function


        Public Property LeerImporte() As Integer
            Get
                Return m_LeerImporte
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_LeerImporte = value
                End If
            End Set
        End Property

        Public ReadOnly Property XMLConfigProveedores() As String
            Get
                Return m_XMLConfigProveedores
            End Get
        End Property

        ''' <summary>
        ''' Returns 3 when the argument is empty, the file is missing or it fails validation against
        ''' the provider schema. OrElse ensures validation runs only on a file that exists. On
        ''' success the cached m_proveedores_real is cleared, the path is stored, and CUserFact's
        ''' provider list is rebuilt by ObtenerProveedores.
        ''' </summary>
        Public Function CambiarXMLConfigProveedores(ByVal ArchivoXML As String) As Integer
            If (String.IsNullOrEmpty(ArchivoXML) OrElse Not IO.File.Exists(ArchivoXML)) OrElse ValidarContraEsquema(ArchivoXML, My.Resources.XSDProveedores) = False Then
                Return 3
            Else
                ' The cache is emptied before ObtenerProveedores runs.
                If Not String.IsNullOrEmpty(m_proveedores_real) Then m_proveedores_real = ""
                m_XMLConfigProveedores = ArchivoXML
                CUserFact.m_Proveedores = ObtenerProveedores()
                Return 0
            End If
        End Function


        Public ReadOnly Property XMLConfigCuentasExplotacion() As String
            Get
                Return m_XMLConfigCuentasExplotacion
            End Get
        End Property

        ''' <summary>
        ''' Uses the same checks as the provider setter but with the account schema. Here the path
        ''' is stored before the cache is cleared, and both steps come before the account list in
        ''' CUserFact is rebuilt.
        ''' </summary>
        Public Function CambiarXMLConfigCuentasExplotacion(ByVal ArchivoXML As String) As Integer
            If (String.IsNullOrEmpty(ArchivoXML) OrElse Not IO.File.Exists(ArchivoXML)) OrElse ValidarContraEsquema(ArchivoXML, My.Resources.XSDCuentaExplotacion) = False Then
                Return 3
            Else
                m_XMLConfigCuentasExplotacion = ArchivoXML
                If Not String.IsNullOrEmpty(m_cuentas_real) Then m_cuentas_real = ""
                CUserFact.m_CuentasExplotacion = ObtenerCuentasExplotacion()
                Return 0
            End If
        End Function


        Public ReadOnly Property XMLConfigImpuestos() As String
            Get
                Return m_XMLConfigImpuestos
            End Get
        End Property

        ''' <summary>
        ''' Validates against the tax schema and, on success, clears m_impuestos_real and stores the
        ''' path. Unlike the provider and account setters, it rebuilds no list here.
        ''' </summary>
        Public Function CambiarXMLConfigImpuestos(ByVal ArchivoXML As String) As Integer
            If (String.IsNullOrEmpty(ArchivoXML) OrElse Not IO.File.Exists(ArchivoXML)) OrElse ValidarContraEsquema(ArchivoXML, My.Resources.XSDImpuestos) = False Then
                Return 3
            Else
                If Not String.IsNullOrEmpty(m_impuestos_real) Then m_impuestos_real = ""
                m_XMLConfigImpuestos = ArchivoXML
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Follows the tax-file pattern with the document-type schema and the
        ''' m_tiposdocumentos_real cache; it returns 3 on any failure and 0 otherwise.
        ''' </summary>
        Public Function CambiarXMLConfigTiposDocumentos(ByVal ArchivoXML As String) As Integer
            If (String.IsNullOrEmpty(ArchivoXML) OrElse Not IO.File.Exists(ArchivoXML)) OrElse ValidarContraEsquema(ArchivoXML, My.Resources.XSDTiposDocumentos) = False Then
                Return 3
            Else
                If Not String.IsNullOrEmpty(m_tiposdocumentos_real) Then m_tiposdocumentos_real = ""
                m_XMLConfigTiposDocumentos = ArchivoXML
                Return 0
            End If
        End Function

        Public ReadOnly Property XMLConfigTiposDocumentos As String
            Get
                Return m_XMLConfigTiposDocumentos
            End Get
        End Property

        ''' <summary>
        ''' Stored as given, with no check against the tax file.
        ''' </summary>
        Public Property SeleccionTipoImpuestos As String
            Get
                Return m_SeleccionTipoImpuestos
            End Get
            Set(value As String)
                m_SeleccionTipoImpuestos = value
            End Set
        End Property


        Public ReadOnly Property XMLConfigTiposDatos() As String
            Get
                Return m_XMLConfigTiposDatos
            End Get
        End Property

        ''' <summary>
        ''' Follows the same pattern with the data-type schema; failure gives 3 and leaves the
        ''' previous path and cache untouched.
        ''' </summary>
        Public Function CambiarXMLConfigTiposDatos(ByVal ArchivoXML As String) As Integer
            If (String.IsNullOrEmpty(ArchivoXML) OrElse Not IO.File.Exists(ArchivoXML)) OrElse ValidarContraEsquema(ArchivoXML, My.Resources.XSDTiposDatos) = False Then
                Return 3
            Else
                If Not String.IsNullOrEmpty(m_tiposdatos_real) Then m_tiposdatos_real = ""
                m_XMLConfigTiposDatos = ArchivoXML
                Return 0
            End If
        End Function


        Public Property MostrarPorNombre() As Integer
            Get
                Return m_MostrarPorNombre
            End Get
            Set(ByVal value As Integer)
                ' And evaluates both sides here, but the result is the same as AndAlso: only 0 and
                ' 1 are kept.
                If value >= 0 And value < 2 Then
                    m_MostrarPorNombre = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' Stored without any check.
        ''' </summary>
        Public Property CuentaPorDefecto() As String
            Get
                Return m_CuentaPorDefecto
            End Get
            Set(ByVal value As String)
                m_CuentaPorDefecto = value
            End Set
        End Property

        Public Property ExtenderPlugins() As Integer
            Get
                Return m_ExtenderPlugins
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_ExtenderPlugins = value
                End If
            End Set
        End Property

        Public Property EjecutarPluginsAlRegistrar() As Integer
            Get
                Return m_EjecutarPluginsAlRegistrar
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_EjecutarPluginsAlRegistrar = value
                End If
            End Set
        End Property

        Public Property OrdenZonasNoContablesContables() As Integer
            Get
                Return m_OrdenZonasNoContablesContables
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_OrdenZonasNoContablesContables = value
                End If
            End Set
        End Property


        Public ReadOnly Property Icono() As String
            Get
                Return m_Icono
            End Get
        End Property

        ''' <summary>
        ''' Needs a path ending exactly in ".ico"; the comparison is case-sensitive, so ".ICO" gives
        ''' 2. Only the file name is kept in m_Icono, because the icon is always taken from the
        ''' program folder. If the file is already there, it is used as it is. If another file with
        ''' that name is there, the call gives 3. Otherwise the file is copied in. Every accepted
        ''' change is saved through GuardarCambios.
        ''' </summary>
        Public Function CambiarIcono(ByVal archIcono As String) As Integer

            Dim carpetaPrograma As String
            carpetaPrograma = PathDigiFactIn()
            ' Trims a trailing backslash because GetDirectoryName returns folders without one;
            ' without the trim, the folder comparison below would never match.
            If carpetaPrograma(carpetaPrograma.Length - 1) = "\" Then carpetaPrograma = carpetaPrograma.Substring(0, carpetaPrograma.Length - 1)

            Try
                Dim archivo As String
                Dim directorio As String

                archivo = IO.Path.GetFileName(archIcono)
                directorio = IO.Path.GetDirectoryName(archIcono)

                If IO.Path.GetExtension(archIcono) <> ".ico" Then
                    Return 2 'extensión incorrecta
                End If

                ' The file is already in the program folder, so nothing is copied.
                If directorio = carpetaPrograma AndAlso IO.File.Exists(IO.Path.Combine(carpetaPrograma, archivo)) Then
                    m_Icono = archivo
                Else
                    ' Refuses to overwrite a different file that has the same name in the program
                    ' folder.
                    If IO.File.Exists(IO.Path.Combine(carpetaPrograma, archivo)) Then
                        Return 3 'archivo ya existe
                    Else
                        IO.File.Copy(archIcono, IO.Path.Combine(carpetaPrograma, archivo))
                        m_Icono = archivo
                    End If
                End If


                GuardarCambios()

                Return 0

            Catch ex As Exception

                Log(ex)
                m_UltimaExcepcion = ex.Message
                Return 500

            End Try

        End Function

        Public Property NombrePrograma() As String
            Get
                Return m_NombrePrograma
            End Get
            Set(ByVal value As String)
                m_NombrePrograma = value
            End Set
        End Property

        Public ReadOnly Property ColorDeFondo() As String
            Get
                Return m_ColorDeFondo
            End Get
        End Property

        ''' <summary>
        ''' ColorConverter is used only to prove the text parses as a colour, and the original text
        ''' is what gets stored. Any exception gives 2, including a failure inside GuardarCambios;
        ''' m_UltimaExcepcion is not set.
        ''' </summary>
        Public Function CambiarColorDeFondo(ByVal colorDeFondo As String) As Integer

            Try
                Dim objConvertidorColor As New ColorConverter()
                Dim objColor As Color = CType(objConvertidorColor.ConvertFromString(colorDeFondo), Color)


                m_ColorDeFondo = colorDeFondo

                GuardarCambios()

                Return 0

            Catch ex As Exception
                Return 2
            End Try


        End Function

        Private Function ObtenerVersion() As String
            Dim assemblyName As System.Reflection.AssemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName()
            Return assemblyName.Version.Major.ToString() & "." & assemblyName.Version.Minor.ToString() & "." & assemblyName.Version.Build.ToString()
        End Function

        ''' <summary>
        ''' Returns the stored field rather than calling ObtenerVersion.
        ''' </summary>
        Private ReadOnly Property Version() As String
            Get
                Return m_Version
            End Get
        End Property

        Public Property AdvertenciasOCR() As Integer
            Get
                Return m_AdvertenciasOCR
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_AdvertenciasOCR = value
                End If
            End Set
        End Property

        Public Property PaginaSeparadora() As Integer
            Get
                Return m_PaginaSeparadora
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_PaginaSeparadora = value
                End If
            End Set
        End Property

        Public Property RecargarBusqueda() As Integer
            Get
                Return m_RecargarBusqueda
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_RecargarBusqueda = value
                End If
            End Set
        End Property

        Public Property SeleccionarCertificadoAlEscanear() As Integer
            Get
                Return m_SeleccionarCertificadoAlEscanear
            End Get
            Set(ByVal value As Integer)
                If value > -1 AndAlso value < 2 Then
                    m_SeleccionarCertificadoAlEscanear = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Each configuration instance creates its own ControlCopiasSeguridad when it is
        ''' constructed.
        ''' </summary>
        Private Property BackupManager As New ControlCopiasSeguridad()

    End Class
End Namespace
