Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports PriviTix.DLLCOM.DigiFactXml
Imports PriviTix.DLLCOM.DigiFactXmlLiquidaciones
Imports ObmezaDocDigitizer.Digitalizar
Imports PrileZo
Imports DigiFactIn.DatosAInterpretar
Imports PriviTix.DLLCOM.DigiFactXmlFacturas
Imports System.Xml
Namespace DLLCOM
Partial Public Class CUserFact

    Implements _CUserFact

    ''' <summary>
    ''' Nueva 20220609 Crear el método para mostrar la pantalla de procesar facturas
    ''' </summary>
    Public Function MostrarFormProcesarFacturas(CarpetaProcesar As String) As Boolean Implements _CUserFact.MostrarFormProcesarFacturas
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Return False
        End If

        'Nueva 20230402 Si ya se ha cerrado el programa
        If M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Return False
        End If

        Try
            m_UltimaExcepcion = ""
            ''-Licencia
            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If

            If NivelLicencia <= 8 Then
                m_UltimaExcepcion = Excepciones(14)
                Return True
            End If

            ' The array has three slots because HiloProcesarFactura reads Objeto(0) to Objeto(2);
            ' the two Nothing slots go to the form constructor as document types and suppliers.
            Dim argumentos(2)
            ''-Objeto param
            argumentos(0) = CarpetaProcesar
            argumentos(1) = Nothing
            argumentos(2) = Nothing
            ''-Llamada Modal
            Dim hilo As New Threading.Thread(AddressOf HiloProcesarFactura)
            ' As a background thread, it will not keep the process alive if the host exits while
            ' the form is open.
            hilo.IsBackground = True
            ' Windows Forms needs a single-threaded apartment, and the state has to be set before
            ' Start, because it cannot be changed once the thread runs.
            hilo.SetApartmentState(Threading.ApartmentState.STA)
            hilo.Start(argumentos)
            ' Join blocks the caller until Application.Run returns, which happens when the form
            ' closes, so the call behaves modally.
            hilo.Join()
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return False
        Finally
            ' This runs on every exit from the Try, including the early licence returns, so the
            ' session account is always cleared after this call.
            CuentaSesion = Nothing
        End Try

        Return True

    End Function

    Private Sub HiloProcesarFactura(ByVal Objeto As Object)
        'Nueva 20201209 Si la licencia no permite este proceso no se continua.
        If EstadoLicencia.DeboBloquearLaIUDeProcesadoDeDocumentos Then
            ' The message is shown on the worker thread and Application.Run is skipped, so Join
            ' returns at once and the caller still gets True.
            MessageBox.Show("Su licencia no permite abrir el formulario de procesado de documentos", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ComenzarEsperaPlain("Cargando contenido...")

        Dim formProcesarDocs As FrmControlFacturasPro
        If Not IsNothing(Objeto) Then
            Dim carpetaProcesar As String
            carpetaProcesar = Objeto(0)

            Dim tiposDocumentos As ColTiposDocumentos
            tiposDocumentos = Objeto(1)

            Dim proveedores As ColProveedores
            proveedores = Objeto(2)

            formProcesarDocs = New FrmControlFacturasPro(carpetaProcesar, tiposDocumentos, proveedores)
        Else
            formProcesarDocs = New FrmControlFacturasPro
        End If

        Application.Run(formProcesarDocs)

    End Sub

    Public Function ObtenerPeriodo(NifCuentaExplotacion As String,
                                   MesInicialPeriodo As String,
                                   AgnoPeriodo As String,
                                   ByRef Periodos As ColPeriodosLiquidacion
                                   ) As Integer

        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Return 14
        End If

        'Nueva 20230402 Si ya se ha cerrado el programa
        If M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Return 9
        End If

        Dim Periodo As CPeriodoLiquidacion
        Dim xdoc As New XmlDocument
        Dim FicherosPeriodos() As String
        Dim IntMes As Integer
        Dim i As Integer
        Dim NoEncontrado As Boolean = True

        Try
            m_UltimaExcepcion = ""

            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            End If

            If NivelLicencia <= 8 Then
                m_UltimaExcepcion = Excepciones(14)
                Return 14
            End If

            '-Control de cuenta de explotación
            If Not ChequearSiTieneCuentaExplotacion() Then
                m_UltimaExcepcion = Excepciones(1)
                Return 1
            End If

            '-Chequear si el mes es correcto
            If Not Integer.TryParse(MesInicialPeriodo, IntMes) Then
                m_UltimaExcepcion = Excepciones(3)
                Return 3
            End If

            '-Chequear si el año es correcto
            If Not Integer.TryParse(AgnoPeriodo, i) Then
                m_UltimaExcepcion = Excepciones(4)
                Return 4
            End If

            '-Obtener los ficheros de periodos con el nif de la cuenta de explotación como argumento
            FicherosPeriodos = obtenerIndPeriodos(NifCuentaExplotacion)

            '-Buscar en cada carpeta de cuenta de explotación si hay periodos declarados en el año con el mes del parámetro
            If FicherosPeriodos IsNot Nothing AndAlso FicherosPeriodos.Length > 0 Then
                For Each FicheroPeriodo As String In FicherosPeriodos
                    ' A listed file that does not exist is skipped without error; if none exist,
                    ' the result is code 5.
                    If File.Exists(FicheroPeriodo) Then
                        'Nueva 20230509 Cargar cada uno de los ficheros de configuración de cada cuenta de explotación
                        xdoc.Load(FicheroPeriodo)
                        '-Buscar si el periodo está en la lista con el año y el mes introducidos como parámetro
                        Dim _Periodo As XmlNode = xdoc.DocumentElement.SelectSingleNode("PERIODOS/PERIODO[contains(@fecha,'" & i & "-" & TratarMes(IntMes) & "')]")
                        If _Periodo IsNot Nothing Then
                            NoEncontrado = False
                            Periodo = New CPeriodoLiquidacion(_Periodo)

                            '----Nueva 20230509 Crear la colección de Periodos como New CPeriodosLiquidacion si es que no 
                            '----ha sido creado anteriormente, ya que este puede contener periodos de 
                            '----otras cuentas de explotación.

                            If Periodos Is Nothing Then
                                Periodos = New ColPeriodosLiquidacion
                            End If

                            '----Nueva 20230509 Añadir los nuevos periodos a la lista.

                            Periodos.Add(Periodo)
                        End If

                    End If
                Next
            End If

            If NoEncontrado Then
                m_UltimaExcepcion = Excepciones(5)
                Return 5
            End If
        Catch ex As Exception
            Log(ex)
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Obtener los periodos introduciendo solo el código de la cuenta de explotación
    ''' </summary>
    Public Function ObtenerColPeriodos(NifCuentaExplotacion As String,
                                       ByRef Periodos As ColPeriodosLiquidacion
                                       ) As Integer


        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Return 14
        End If

        'Nueva 20230402 Si ya se ha cerrado el programa
        If M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Return 9
        End If

        Dim xdoc As New XmlDocument
        Dim FicheroPeriodosArray() As String
        Dim MensajeVacio As Boolean = True

        m_UltimaExcepcion = ""

        If Not LicenciaCorrecta() Then
            m_UltimaExcepcion = Excepciones(8)
            Return 8
        End If

        If NivelLicencia <= 8 Then
            m_UltimaExcepcion = Excepciones(14)
            Return 14
        End If

        '-Control de cuenta de explotación
        If Not ChequearSiTieneCuentaExplotacion() Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        End If

        '-Buscar en cada carpeta de cuenta de explotación los periodos declarados
        FicheroPeriodosArray = obtenerIndPeriodos(NifCuentaExplotacion)

        If FicheroPeriodosArray IsNot Nothing AndAlso FicheroPeriodosArray.Length > 0 Then

            ' This method has no Try, so an exception from Load or from building a period reaches
            ' the caller.
            For Each ficheroPeriodo As String In FicheroPeriodosArray
                If File.Exists(ficheroPeriodo) Then
                    xdoc.Load(ficheroPeriodo)
                    Dim nodePeriodos As XmlNodeList = xdoc.DocumentElement.SelectNodes("PERIODOS/PERIODO")

                    If nodePeriodos IsNot Nothing AndAlso nodePeriodos.Count > 0 Then

                        MensajeVacio = False

                        For Each nodePeriodo As XmlNode In nodePeriodos

                            If Periodos Is Nothing Then
                                Periodos = New ColPeriodosLiquidacion
                            End If

                            Periodos.Add(New CPeriodoLiquidacion(nodePeriodo))

                        Next

                    End If
                End If
            Next

        End If

        ' Code 7 means no file held any PERIODO node; Periodos is then left as the caller passed
        ' it.
        If MensajeVacio Then
            m_UltimaExcepcion = Excepciones(7)
            Return 7
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Nueva 20230522 Obtener las rutas completas de los ficheros ind
    ''' de cada cuenta de explotación.
    ''' </summary>
    Private Function obtenerIndPeriodos(NifCuentaExplotacion As String) As String()
        Dim Resultado() As String

        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            ' The message set here is overwritten by the caller's code 5 or 7, because Nothing is
            ' treated as no periods.
            Return Nothing
        End If
        Dim FicheroIndPeriodos As String

        ' The value 1 selects the invoice index; any other value selects the notes index.
        If m_Configuracion.FacturasONotas = 1 Then
            FicheroIndPeriodos = "indPeriodos.xml"
        Else
            FicheroIndPeriodos = "indPeriodosNotas.xml"
        End If

        '----Si no se facilita el nif de una cuenta de explotación se buscan los periodos de todas las cuentas 
        '---de explotación.

        If String.IsNullOrEmpty(NifCuentaExplotacion) Then

            Dim i As Integer = 0

            For Each objCuentaExplotacion As CCuentaExplotacion In ObtenerCuentasExplotacion()

                ReDim Preserve Resultado(i)

                '----Obtener la ruta de carpeta de la cuenta de explotación.
                Resultado(i) = IO.Path.Combine(IO.Path.Combine(m_Configuracion.Procesadas, objCuentaExplotacion.NIF), FicheroIndPeriodos)

                i += 1

            Next

        Else

            '---- Si se facilita el nif de la cuenta de explotación se buscan los periodos solo de esa cuenta de explotación.
            '----Obtener la ruta de carpeta de la cuenta de explotación.
            ReDim Preserve Resultado(0)
            Resultado(0) = IO.Path.Combine(IO.Path.Combine(m_Configuracion.Procesadas, NifCuentaExplotacion), FicheroIndPeriodos)

        End If

        Return Resultado

    End Function

    ''' <summary>
    ''' Devuelve los periodos de la cuenta de explotación indicada como parámetro
    ''' </summary>
    Friend Shared Function ObtenerPeriodos(cuentaExplotacion As CCuentaExplotacion) As ColPeriodosLiquidacion

        If nombreProducto <> "DigiFactIn" Then
            Log("Licencia no adecuada para ejecutar esta función")
            Return Nothing
        End If

        Dim periodos As New ColPeriodosLiquidacion
        Dim xdoc As New XmlDocument
        Dim FicheroPeriodos As String = ""

        If m_Configuracion.FacturasONotas = 1 Then
            FicheroPeriodos = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion.NIF), "indPeriodos.xml")
        Else
            FicheroPeriodos = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion.NIF), "indPeriodosNotas.xml")
        End If

        ' A missing file yields an empty collection; Nothing is returned only when the product
        ' check fails.
        If File.Exists(FicheroPeriodos) Then

            xdoc.Load(FicheroPeriodos)

            For Each _Periodo As XmlNode In xdoc.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                periodos.Add(New CPeriodoLiquidacion(_Periodo))
            Next
        End If

        Return periodos

    End Function

    Friend Shared Function ObtenerPeriodosAbiertos(cuentaExplotacion As CCuentaExplotacion) As ColPeriodosLiquidacion

        If nombreProducto <> "DigiFactIn" Then
            Log("Licencia no adecuada para ejecutar esta función")
            Return Nothing
        End If

        Dim periodos As New ColPeriodosLiquidacion
        Dim xdoc As New XmlDocument
        Dim FicheroPeriodos As String = ""

        If m_Configuracion.FacturasONotas = 1 Then
            FicheroPeriodos = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion.NIF), "indPeriodos.xml")
        Else
            FicheroPeriodos = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion.NIF), "indPeriodosNotas.xml")
        End If

        If File.Exists(FicheroPeriodos) Then

            xdoc.Load(FicheroPeriodos)

            For Each _Periodo As XmlNode In xdoc.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                ' With Option Strict Off, the attribute text is converted to a number for the
                ' comparison. A PERIODO without estado throws NullReferenceException, and
                ' non-numeric text throws InvalidCastException. Open periods are marked 0.
                If _Periodo.Attributes("estado").Value = EstadoPeriodo.Abierto Then
                    periodos.Add(New CPeriodoLiquidacion(_Periodo))
                End If
            Next
        End If

        Return periodos

    End Function

    Friend Shared Function ObtenerPeriodosSemiCerrados(cuentaExplotacion As CCuentaExplotacion) As ColPeriodosLiquidacion

        If nombreProducto <> "DigiFactIn" Then
            Log("Licencia no adecuada para ejecutar esta función")
            Return Nothing
        End If

        Dim periodos As New ColPeriodosLiquidacion
        Dim xdoc As New XmlDocument
        Dim FicheroPeriodos As String = ""

        ' Like the other readers, this one reads the index selected by FacturasONotas.
        If m_Configuracion.FacturasONotas = 1 Then
            FicheroPeriodos = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion.NIF), "indPeriodos.xml")
        Else
            FicheroPeriodos = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion.NIF), "indPeriodosNotas.xml")
        End If

        If File.Exists(FicheroPeriodos) Then

            xdoc.Load(FicheroPeriodos)

            For Each _Periodo As XmlNode In xdoc.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                ' Semi-closed periods are marked -1, with the same conversion and
                ' missing-attribute behaviour as the open-period filter.
                If _Periodo.Attributes("estado").Value = EstadoPeriodo.Recerrar Then
                    periodos.Add(New CPeriodoLiquidacion(_Periodo))
                End If
            Next
        End If

        Return periodos

    End Function

End Class
End Namespace
