' Manages the settlement periods of one operating account at a time. It lists the PERIODO entries
' in the account's period index XML under the Procesadas folder, shows the invoices of the
' selected period, and imports, signs, exports to CSV and deletes periods. The shared
' FacturasONotas setting is changed by the document-type combo and by an import, and it decides
' between the invoice and expense-note file names, so it must be set before index or period files
' are touched. An import runs ImportarFacturas, then nuevosProveedoresCuentas, Importar,
' actualizarPeriodo and incluirIndicePeriodos. Most actions end in cargarPeriodos, which rebuilds
' the period grid and reloads the selected period's invoices.
Imports System.Xml
Imports PriviTix.DLLCOM
Imports GartaRia

Public Class FrmGestionPeriodosCerrados
    ''' <summary>
    ''' Periods of the selected account as last loaded by cargarPeriodos. The grid is rebuilt from
    ''' this collection, which is not reloaded while bEnReApertura is True.
    ''' </summary>
    Private Periodos As DLLCOM.ColPeriodosLiquidacion

    ''' <summary>
    ''' Pixel constants for the splitter between the info text and the display panel. C_Tope_Info is
    ''' the button's left edge with the info panel fully open and also the right limit when dragging
    ''' it. The two Tamaño values are the widths of the text box and of its border at that position.
    ''' </summary>
    Const C_Tope_Info As Integer = 170
    Const C_Tamaño_Info As Integer = 158
    Const C_Tamaño_BordeInfo As Integer = 161
    ''' <summary>
    ''' C_BtnDsp2 is the smallest allowed top for the second splitter button. C_PosDirIni is the
    ''' periods panel height restored together with it in FrmPeriodosLiquidacion_Resize.
    ''' </summary>
    Const C_BtnDsp2 As Integer = 307
    Const C_PosDirIni As Integer = 255
    Const C_PosFileIni As Integer = 178
    Const C_MinimPosFile As Integer = 217
    Const C_BordeSuperior As Integer = 30
    Dim bYaDesplazado As Boolean  'Control de eventos MouseMove y MouseClick
    Dim bDesplazarbarra As Boolean  'Control de eventos MouseMove y MouseDown/MouseUp
    Dim bAlternadoFacturasAbiertas As Boolean
    Dim seguir As Boolean = True  ' Este valor solo se desactiva si el usuario no desea reemplazar el último registro con número duplicado en un XML añadido al periodo
    ''' <summary>
    ''' Used for account lookups, period lists and the configuration that drives file naming.
    ''' Methods filter its CuentasExplotacion by NIF with FirstOrDefault, which yields Nothing for
    ''' an absent NIF, and the following .NIF access then throws.
    ''' </summary>
    Dim FuncionesDigiFactIn As New CUserFact
    Public NoPuedeCerrar As Boolean  'Controla si se puede cerrar o no
    Dim bEnReApertura As Boolean  'Para distinguir si queremos o no volver a mostrar mensaje de espere cuando enviemos el mensaje para cargar el periodos liquidacion
    Dim iniciado As Boolean  'Nos pone a true después del shown
    Dim bEnAnteProceso As Boolean
    Dim EnProceso As Boolean  'True cuando estamos en proceso de cerrar PDF
    Dim bPararProceso As Boolean  'Cuando es cierto se para el proceso de búsqueda de facturas
    ''' <summary>
    ''' Period whose invoices HiloCargarFacturas is loading. A new load request sets its
    ''' DetenBusqueda flag while EnProceso is still True.
    ''' </summary>
    Dim PeriodoEnProgreso As CPeriodoLiquidacion
    Dim MarquesinaEnviarAPlugins As FrmEsperaEnviarAPlugins

    Sub New()
        InitializeComponent()
        Try
            Application.EnableVisualStyles()

            ' The provider and account lists are static on CUserFact and are loaded only while
            ' still Nothing. Opening the form again reuses what an earlier instance or import left
            ' in memory.
            If CUserFact.m_Proveedores Is Nothing Then
                CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
            End If

            If CUserFact.m_CuentasExplotacion Is Nothing Then
                CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
            End If

            ' Filling the combo selects an item, which raises SelectedIndexChanged and already
            ' loads the periods once. The explicit cargarPeriodos call below loads them again
            ' after the document type is set.
            recargarComboCuentasExplotacion()
            ' The info text is an RTF resource held as a string. It is turned into UTF-8 bytes so
            ' that LoadFile can read it from a stream.
            Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(My.Resources.FirmarPeriodos)
            Dim ms As New System.IO.MemoryStream(byteArray)
            rtBInfo.LoadFile(ms, RichTextBoxStreamType.RichText)


            ' Calling the click handler directly toggles the info panel. bYaDesplazado is still
            ' False here, so the toggle runs, and it closes the panel when the panel starts open.
            If CUserFact.m_Configuracion.MostrarInfo = M_Constantes.e_Ninguna Then
                btnDesplazamiento_MouseClick(Me, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            End If

            cmbCuentasExplotacion.SelectionLength = 0
            ' Index 0 means invoices. Assigning it raises cmbTipoDocumento_SelectedIndexChanged
            ' when the index was not already 0, which sets FacturasONotas to 1 and reloads the
            ' periods.
            cmbTipoDocumento.SelectedIndex = 0
            cargarPeriodos()

        Catch ex As Exception
            ' A failure while building the form is logged, and the form still opens with whatever
            ' was loaded up to that point.
            M_Global.Log(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Sets the estado of the index entries for one period date, then rebuilds the index header
    ''' totals. Only entries whose estado is 0 or 1 change. So calling it with 98, 99 or -99 moves
    ''' an open or closed period out of those states, and a second call for the same date finds
    ''' nothing to change. Returns 0. An unknown NIF leaves cuentaEx as Nothing and throws when the
    ''' path is built.
    ''' </summary>
    Public Function actualizarPeriodo(ByVal periodo As String, ByVal nifExplotacion As String, ByVal value As Integer, Optional nuevaRutaXML As String = "")
        Dim cuentaEx = FuncionesDigiFactIn.CuentasExplotacion.Where(Function(m) m.NIF = nifExplotacion).FirstOrDefault
        Dim nombreDOC As String = "indPeriodos.xml"
        ' FacturasONotas = 0 selects the expense-note index and any other value the invoice index.
        ' reabrirPeriodo, Importar and incluirIndicePeriodos repeat the same rule.
        If FuncionesDigiFactIn.Configuracion.FacturasONotas = 0 Then nombreDOC = "indPeriodosNotas.xml"

        Dim indPeriodos = IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, nombreDOC)
        Dim xmlIndPeriodo As New XmlDocument
        xmlIndPeriodo.Load(indPeriodos)

        ' Every PERIODO with this fecha is selected wherever PERIODOS sits in the document, so
        ' duplicate entries for one date are all examined.
        Dim MESES = xmlIndPeriodo.DocumentElement.SelectNodes($"//PERIODOS/PERIODO[@fecha='{periodo}']")

        For Each xNode As XmlNode In MESES
            ' The attribute text is compared with numbers by late binding. An estado that is not
            ' numeric throws an InvalidCastException out to the caller.
            If xNode.Attributes("estado").Value = 1 Or xNode.Attributes("estado").Value = 0 Then
                xNode.Attributes("estado").Value = value.ToString
                Try
                    ' A missing rutaxml attribute makes this assignment throw. The empty Catch
                    ' lets the estado change stand without a new path.
                    If Not String.IsNullOrEmpty(nuevaRutaXML) Then xNode.Attributes("rutaxml").Value = nuevaRutaXML
                Catch ex As Exception

                End Try
            End If
        Next
        ' The header counts only closed entries (estado 1), and their totalfacturas attributes are
        ' summed as integers. For two closed entries with totalfacturas 12 and 30 the result is
        ' TOTALPERIODOS 2 and TOTALFACTURAS 42.
        If xmlIndPeriodo.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]").Count > 0 Then
            xmlIndPeriodo.DocumentElement("CABECERA").Item("TOTALPERIODOS").InnerText = xmlIndPeriodo.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]").Count
            Dim totalfacturas = 0
            For Each xnode As XmlNode In xmlIndPeriodo.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]")
                totalfacturas += xnode.Attributes("totalfacturas").Value
            Next
            xmlIndPeriodo.DocumentElement("CABECERA").Item("TOTALFACTURAS").InnerText = totalfacturas
        Else
            ' With no closed entries left, the header keeps its old totals. The file is deleted
            ' here, and the Save below writes the in-memory document back under the same name.
            IO.File.Delete(indPeriodos)
        End If
        xmlIndPeriodo.Save(indPeriodos)
        Return 0
    End Function

    ''' <summary>
    ''' Moves the last entry, in document order, with estado 99 and a matching fecha back to estado
    ''' 0. It then recomputes the header totals as actualizarPeriodo does and returns that entry's
    ''' fecha, which equals the periodo passed in.
    ''' </summary>
    Public Function reabrirPeriodo(ByVal periodo As String, ByVal nifExplotacion As String)
        Dim cuentaEx = FuncionesDigiFactIn.CuentasExplotacion.Where(Function(m) m.NIF = nifExplotacion).FirstOrDefault
        Dim nombreDOC As String = "indPeriodos.xml"
        If FuncionesDigiFactIn.Configuracion.FacturasONotas = 0 Then nombreDOC = "indPeriodosNotas.xml"

        Dim indPeriodos = IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, nombreDOC)
        Dim xmlIndPeriodo As New XmlDocument
        xmlIndPeriodo.Load(indPeriodos)

        Dim MESES As XmlNodeList = xmlIndPeriodo.DocumentElement.SelectNodes($"//PERIODOS/PERIODO[@estado=99 and @fecha='{periodo}']")
        ' When no entry matches, Item(-1) returns Nothing and this line throws a
        ' NullReferenceException. The caller must therefore know that a 99 entry exists for the
        ' date.
        MESES.Item(MESES.Count - 1).Attributes("estado").Value = 0
        If xmlIndPeriodo.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]").Count > 0 Then
            xmlIndPeriodo.DocumentElement("CABECERA").Item("TOTALPERIODOS").InnerText = xmlIndPeriodo.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]").Count
            Dim totalfacturas = 0
            For Each xnode As XmlNode In xmlIndPeriodo.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]")
                totalfacturas += xnode.Attributes("totalfacturas").Value
            Next
            xmlIndPeriodo.DocumentElement("CABECERA").Item("TOTALFACTURAS").InnerText = totalfacturas
        Else
            IO.File.Delete(indPeriodos)
        End If
        xmlIndPeriodo.Save(indPeriodos)

        Return MESES.Item(MESES.Count - 1).Attributes("fecha").Value

    End Function
    ''' <summary>
    ''' The chosen file goes straight to ImportarFacturas; a cancelled dialog does nothing.
    ''' </summary>
    Private Sub btnRecuperarFacturasERP_Click(sender As Object, e As EventArgs) Handles btnRecuperarFacturasERP.Click
        Dim ofd As New OpenFileDialog

        ofd.Filter = "Archivos XML (*.xml)|*.xml|Todos los archivos (*.*)|*.*"
        ofd.Title = "Seleccionar archivo para importar "
        If ofd.ShowDialog = DialogResult.OK Then
            ImportarFacturas(ofd.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Imports the invoices listed in an external XML into a period folder of the account. The
    ''' period comes from the first FACTURA's periodo attribute, and the branch depends on whether
    ''' that period is already closed, already open or new. Returns False on the early exits: failed
    ''' validation, empty period, bad path, cancel or No. Otherwise it returns True, also after an
    ''' exception, whose message is appended to MensajesError and shown at the end.
    ''' </summary>
    Public Function ImportarFacturas(fileName As String) As Boolean
        ' Taken before nuevosProveedoresCuentas runs, so the method can tell afterwards whether
        ' accounts were added and the combo must be rebuilt.
        Dim numCuentasIniciales As Integer = CUserFact.m_CuentasExplotacion.Count
        Dim indFacturas As New XmlDocument
        Dim cuentaEx As CCuentaExplotacion
        Dim periodo As String

        Try
            indFacturas.Load(fileName)

            'Validar xml de entrada
            If Not M_Utilidades.ValidarContraEsquema(fileName, My.Resources.RecuperarFacturas) Then
                ' The file passes if either helper accepts it against the RecuperarFacturas schema
                ' resource. The import is rejected only when both fail.
                If Not M_Utilidades.ValidarContraEsquema_String(fileName, My.Resources.RecuperarFacturas) Then
                    CUserFact.MensajesError &= $"  El XML no ha pasado la validación."
                    Return False
                End If
            End If

            'Detectar cuenta de explotación.
            Dim cuentaactual As ItemEmpresa = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa)
            ' The account starts as the one selected in the combo. nuevosProveedoresCuentas
            ' receives it ByRef and may replace it.
            cuentaEx = FuncionesDigiFactIn.CuentasExplotacion.Where(Function(m) m.NIF = cuentaactual.Empresa.NIF).FirstOrDefault

            'Obtener y validar periodo del xml -> periodo.
            periodo = indFacturas.SelectSingleNode("FACTURAS").Item("FACTURA").Attributes.GetNamedItem("periodo").Value
            ' Only the first FACTURA supplies the period. If it has no periodo attribute,
            ' GetNamedItem returns Nothing and the .Value read above throws, which lands in the
            ' final Catch rather than in this check.
            If String.IsNullOrEmpty(periodo) Then
                CUserFact.MensajesError &= $"  El campo periodo esta vacio o nulo."
                Return False
            End If
            ' The period text is year, '-', month. For 'AAAA-05', Split gives month 5 and the
            ' year, which reach PeriodoACarpeta as '5,' followed by the year to obtain the folder
            ' name. A part that is not a whole number throws InvalidCastException.
            Dim mesxml As Integer = periodo.Split("-")(1)
            Dim agnoxml As Integer = periodo.Split("-")(0)
            Dim FechaCarpeta As String = M_Utilidades.PeriodoACarpeta(cuentaEx, $"{mesxml},{agnoxml}")

            ' ChildNodes counts every child of FACTURAS, so a TIPODOCUMENTO element is included in
            ' the total shown.
            M_Global.ComenzarEsperaPlain($"Total facturas a importar: {indFacturas.SelectSingleNode("FACTURAS").ChildNodes.Count.ToString()}")
            ' From here on periodo holds the folder name. The period lists, the index and the date
            ' checks all compare against that name.
            periodo = FechaCarpeta
            'Comprobar si hay datos de proveedores o cuentas de explotación nuevos.
            nuevosProveedoresCuentas(cuentaEx, indFacturas, periodo)

            ' The folder name derives from the input file through PeriodoACarpeta, so the combined
            ' path is checked to resolve inside Procesadas before anything is written. The call
            ' just above may have replaced cuentaEx with the account of the last FACTURA. It also
            ' throws when an invoice date falls outside the period, which ends the import before
            ' this point.
            If Not RutaDentroDe(FuncionesDigiFactIn.Configuracion.Procesadas, IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, periodo)) Then
                M_Global.terminarEsperaPlain()
                CUserFact.MensajesError &= $"  La ruta del periodo no es válida."
                Return False
            End If

            ' The confirmation shows the account that nuevosProveedoresCuentas left in cuentaEx,
            ' which is the account the import writes to.
            If MessageBox.Show($"Periodo {periodo}" & vbNewLine & " Cuenta de explotacion: " & cuentaEx.Nombre, "DigiFactIn Recuperación de Datos", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Cancel Then
                Return False
            End If
            'mirar si las facturas son notas o facturas
            FuncionesDigiFactIn.Configuracion.FacturasONotas = 1
            ' FacturasONotas is reset to 1 just above and takes the tipo attribute of
            ' TIPODOCUMENTO when that is present. Importar, actualizarPeriodo, reabrirPeriodo and
            ' incluirIndicePeriodos read it later to choose their file names.
            If Not IsNothing(indFacturas.SelectSingleNode("FACTURAS").Item("TIPODOCUMENTO")) Then
                If Not IsNothing(indFacturas.SelectSingleNode("FACTURAS").Item("TIPODOCUMENTO").Attributes.GetNamedItem("tipo")) Then
                    FuncionesDigiFactIn.Configuracion.FacturasONotas = indFacturas.SelectSingleNode("FACTURAS").Item("TIPODOCUMENTO").Attributes.GetNamedItem("tipo").Value
                End If
            End If

            ' Both lists are scanned to the end with a culture-sensitive String.Compare, where 0
            ' means the folder names are equal. For open periods, the last match supplies
            ' rutaPerAbierto.
            Dim PeriodosCerrados As ColPeriodosLiquidacion = CUserFact.ObtenerPeriodosCerrados(cuentaEx)
            Dim PeriodosAbiertos As ColPeriodosLiquidacion = CUserFact.ObtenerPeriodosAbiertos(cuentaEx)
            Dim isPeriodoCerrado As Boolean = False
            For Each PeriodoCerrado As CPeriodoLiquidacion In PeriodosCerrados
                Dim periodoC = PeriodoCerrado.Fecha
                Dim comparacion = String.Compare(periodoC, periodo)
                If comparacion = 0 Then
                    isPeriodoCerrado = True
                End If
            Next

            Dim isPeriodoAbierto As Boolean = False
            Dim rutaPerAbierto As String = ""
            For Each PeriodoAbierto As CPeriodoLiquidacion In PeriodosAbiertos
                Dim periodoA = PeriodoAbierto.Fecha
                Dim comparacion = String.Compare(periodoA, periodo)
                If comparacion = 0 Then
                    isPeriodoAbierto = True
                    rutaPerAbierto = PeriodoAbierto.RutaXML
                End If
            Next

            ' Closed period: the closed entry is set to 98, then reabrirPeriodo sets the last 99
            ' entry with the same date back to 0, and the open list is reread to find its file.
            ' After a successful import, actualizarPeriodo(…, 99) moves that reopened entry from 0
            ' to 99, and incluirIndicePeriodos records the new file.
            If isPeriodoCerrado Then
                M_Global.terminarEsperaPlain()
                If MessageBox.Show($"   Este periodo está cerrado. ¿Abrir el periodo y añadir facturas?    ", "DigiFactIn Recuperación de Datos", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Return False
                End If


                ' Setting 98 first keeps the closed entry out of the later actualizarPeriodo(…,
                ' 99), which changes only entries at 0 or 1. reabrirPeriodo throws into the outer
                ' Catch when no 99 entry exists for the date.
                actualizarPeriodo(periodo, cuentaEx.NIF, 98)
                Dim rutaPerReabierto As String = ""
                periodo = reabrirPeriodo(periodo, cuentaEx.NIF)
                PeriodosAbiertos = CUserFact.ObtenerPeriodosAbiertos(cuentaEx)

                For Each PeriodoAbierto As CPeriodoLiquidacion In PeriodosAbiertos
                    Dim periodoA = PeriodoAbierto.Fecha
                    Dim comparacion = String.Compare(periodoA, periodo)
                    If comparacion = 0 Then
                        isPeriodoAbierto = True
                        rutaPerReabierto = PeriodoAbierto.RutaXML
                    End If
                Next


                ' If the reopened entry is not found among the open periods, isPeriodoAbierto
                ' keeps its earlier value and rutaPerReabierto stays empty.
                Dim rutaPeriodo As String = Importar(periodo, rutaPerReabierto, isPeriodoAbierto, indFacturas, cuentaEx)

                If Not String.IsNullOrEmpty(rutaPeriodo) Then
                    actualizarPeriodo(periodo, cuentaEx.NIF, 99)
                    incluirIndicePeriodos(cuentaEx, periodo, rutaPeriodo, indFacturas)
                End If
                cargarPeriodos()
                M_Global.terminarEsperaPlain()
                M_Global.MostrarErrores()
                Return True
            ElseIf isPeriodoAbierto Then

                ' Open period: after confirmation, Importar merges the incoming invoices with the
                ' open period's file. The open entry then moves to 99 and the new file is added to
                ' the index.
                M_Global.terminarEsperaPlain()
                If MessageBox.Show($"   Este periodo ya está importado. ¿Añadir facturas a periodo?    ", "DigiFactIn Recuperación de Datos", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Return False
                End If

                M_Global.ComenzarEsperaPlain($"Cargando contenido...")
                Dim rutaPeriodo As String = Importar(periodo, rutaPerAbierto, isPeriodoAbierto, indFacturas, cuentaEx)

                If Not String.IsNullOrEmpty(rutaPeriodo) Then
                    actualizarPeriodo(periodo, cuentaEx.NIF, 99)
                    incluirIndicePeriodos(cuentaEx, periodo, rutaPeriodo, indFacturas)
                End If
                M_Global.terminarEsperaPlain()
                ' When nuevosProveedoresCuentas added accounts, the combo is rebuilt and its
                ' reselection raises SelectedIndexChanged, which reloads the periods. Otherwise
                ' the periods are reloaded directly.
                If CUserFact.m_CuentasExplotacion.Count > numCuentasIniciales Then
                    recargarComboCuentasExplotacion()
                Else
                    If Not (cmbCuentasExplotacion.SelectedItem Is Nothing) Then
                        cargarPeriodos()
                    End If
                End If
            End If

            ' New period: there is nothing to merge or re-mark, so the file is written and added
            ' to the index without calling actualizarPeriodo. The closed branch returns before
            ' this test, and the open branch leaves isPeriodoAbierto True, so this block runs only
            ' for a period found in neither list.
            If Not isPeriodoAbierto And Not isPeriodoCerrado Then
                M_Global.ComenzarEsperaPlain($"Cargando contenido...")
                Dim rutaPeriodo As String = Importar(periodo, rutaPerAbierto, isPeriodoAbierto, indFacturas, cuentaEx)
                If Not String.IsNullOrEmpty(rutaPeriodo) Then incluirIndicePeriodos(cuentaEx, periodo, rutaPeriodo, indFacturas)
                If CUserFact.m_CuentasExplotacion.Count > numCuentasIniciales Then
                    recargarComboCuentasExplotacion()
                Else
                    If Not (cmbCuentasExplotacion.SelectedItem Is Nothing) Then
                        cargarPeriodos()
                    End If
                End If
            End If
            M_Global.terminarEsperaPlain()

        Catch ex As Exception
            ' Errors are collected in CUserFact.MensajesError and shown by MostrarErrores below,
            ' so one import can report several problems together.
            CUserFact.MensajesError &= $" {ex.Message}"
        End Try
        M_Global.MostrarErrores()
        Return True
    End Function

    ''' <summary>
    ''' Returns True when ruta, made absolute, lies under carpetaBase. The base gets exactly one
    ''' trailing separator, so for base C:\Proc the path C:\Proc\X\AAAA-05 passes while C:\Proc2\X
    ''' does not. GetFullPath resolves segments such as '..' before the case-insensitive prefix
    ''' test, and an empty base means the current directory.
    ''' </summary>
    Private Shared Function RutaDentroDe(carpetaBase As String, ruta As String) As Boolean
        Dim baseCompleta As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(carpetaBase), ".", carpetaBase)).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim rutaCompleta As String = IO.Path.GetFullPath(ruta)
        Return rutaCompleta.StartsWith(baseCompleta, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Writes the import document into the period folder and returns its path, merging it first
    ''' with the open period's file when esAbierto. Returns String.Empty when a signed PDF is
    ''' missing or saving fails. ImportarFacturas skips the index updates on an empty result.
    ''' </summary>
    Private Function Importar(periodo As String, rutaPerAbierto As String, esAbierto As Boolean, indFacturas As XmlDocument, cuentaEx As CCuentaExplotacion) As String
        Dim nombreDocumentos As String
        Dim directorioCertificar As String
        If FuncionesDigiFactIn.Configuracion.FacturasONotas = 0 Then
            nombreDocumentos = "PeriodoCerradoNotas"
            directorioCertificar = "Nota de Gasto Certificada"
        Else
            nombreDocumentos = "indFacturas.xml"
            directorioCertificar = "Factura Certificada"
        End If
        ' The document is named indFacturas.xml for invoices or PeriodoCerradoNotas for notes.
        Dim rutaPeriodo As String = IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, periodo, nombreDocumentos)
        '' Si el indice de facturas a añadir no existe, crearlo a partir de nuevo
        If IO.File.Exists(rutaPeriodo) Then
            ' An existing file of that name gets a time-stamped sibling instead, so the earlier
            ' file in the folder is not overwritten.
            rutaPeriodo = IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, periodo, nombreDocumentos & Now.ToString("yyyymmddHHmmssff") & ".xml")
        End If

        ' Comprobar que los documentos a importar existen y son accesibles.
        For Each nodo As XmlNode In indFacturas.Item("FACTURAS")
            ' Comprobar que los ficheros a importar están disponibles antes de nada.
            If nodo.Name = "FACTURA" Then
                ' Every FACTURA must name, in pdffirmado, a file in the certified-documents folder
                ' under NoProcesadas for the current document type. A FACTURA without pdffirmado
                ' throws here, outside the Try below, so the exception reaches ImportarFacturas.
                If Not IO.File.Exists(IO.Path.Combine(CUserFact.m_Configuracion.NoProcesadas, directorioCertificar, nodo.Attributes("pdffirmado").Value)) Then
                    ' This message replaces any earlier text in MensajesError instead of
                    ' appending, and the import stops before anything is written.
                    CUserFact.MensajesError = $"El archivo {nodo.Attributes("pdffirmado").Value} no existe o no se tiene acceso a su ubicación."
                    Return String.Empty
                End If
            End If
        Next

        Try
            Try
                ' Merge rule for each invoice already in the open period. If the import file has
                ' the same numerofactura, the user chooses which copy stays. No removes the
                ' incoming copy and keeps the existing one. Yes keeps the incoming copy and sets
                ' seguir to False, after which later duplicates keep the incoming copy without
                ' asking. seguir is not set back to True in this file.
                If esAbierto Then
                    Dim xmlAbierto As New XmlDocument
                    xmlAbierto.Load(rutaPerAbierto)
                    Dim nodosFacturas As XmlNodeList = xmlAbierto.SelectNodes("FACTURAS/FACTURA")
                    For Each nodoFact As XmlNode In nodosFacturas

                        Dim ExisteFactura As XmlNodeList = indFacturas.SelectNodes($"FACTURAS/FACTURA[@numerofactura='{nodoFact.Attributes("numerofactura").Value}']")

                        If ExisteFactura.Count > 0 Then
                            If seguir = False Then
                                Continue For
                            End If
                            If (MessageBox.Show($"El número de la factura {nodoFact.Attributes("numerofactura").Value.ToString()} ya existe en la base de datos. ¿Reemplazar este y todos los datos existentes en esta importación?", "DigiFactIn Recuperación de Datos", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No) Then
                                Dim nodo As XmlNode = ExisteFactura(0)
                                indFacturas("FACTURAS").RemoveChild(nodo)
                            Else
                                seguir = False
                                Continue For
                            End If
                        End If
                        ' The box only offers OK, so the comparison with No never holds and the
                        ' Else runs. A number that appears more than once in the open period's
                        ' file is therefore left out of the merge, with one message per copy.
                        ExisteFactura = xmlAbierto.SelectNodes($"FACTURAS/FACTURA[@numerofactura='{nodoFact.Attributes("numerofactura").Value}']")
                        If ExisteFactura.Count > 1 Then
                            If (MessageBox.Show($"El número de la factura {nodoFact.Attributes("numerofactura").Value.ToString()} ya existe varias veces en el xml de importación.", "DigiFactIn Recuperación de Datos", MessageBoxButtons.OK, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No) Then
                            Else
                                Continue For
                            End If
                        End If
                        ' Existing invoices dated outside the period are dropped with a message.
                        ' The others are deep-copied with ImportNode, because a node from another
                        ' XmlDocument cannot be appended directly, and they are added after the
                        ' incoming invoices.
                        If Not fechaEnPeriodo(nodoFact, cuentaEx, periodo) Then
                            CUserFact.MensajesError &= $" La fecha de la factura {nodoFact.Attributes("numerofactura").Value.ToString()} no es correcta. No se importará." & vbNewLine
                        Else
                            indFacturas.Item("FACTURAS").AppendChild(indFacturas.ImportNode(nodoFact, True))
                        End If
                    Next
                End If
                ' CreateDirectory also creates the NIF folder when needed, and does nothing when
                ' the folder already exists.
                If Not IO.File.Exists(rutaPeriodo) Then
                    IO.Directory.CreateDirectory(IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, periodo))
                End If

                indFacturas.Save(rutaPeriodo)

            Catch ex As Exception
                CUserFact.MensajesError &= $" {ex.Message}"
                Return String.Empty

            End Try
        Finally
            ' The Finally covers only the merge and save. The return for a missing signed PDF
            ' happens before it.
            M_Global.terminarEsperaPlain()
        End Try
        Return rutaPeriodo
    End Function

    ''' <summary>
    ''' Copies the account into the structure that SignPdf.CrearIndPeriodos takes. It then loads the
    ''' account's period index, or starts one from the indPeriodos resource when the file is absent,
    ''' and passes it with the period, the saved document path and the imported document. The import
    ''' path passes True as the last argument, while firmarXmlPeriodo passes False.
    ''' </summary>
    Public Function incluirIndicePeriodos(ByVal cuentaEx As CCuentaExplotacion, ByVal periodo As String, ByVal sXMLFirmado As String, ByVal indFacturas As XmlDocument)
        Dim signPDF As New GalreTec.SignPdf
        ' The licence check runs before any SignPdf method is called, as in the other methods here
        ' that call SignPdf methods.
        signPDF.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)
        'estructura necesaria para una cuenta de explotación segun necesita la dll de firma
        Dim cuentaExSignPdf As New GalreTec.CCuentaExplotacionSignPDF
        cuentaExSignPdf.NIF = cuentaEx.NIF
        cuentaExSignPdf.Nombre = cuentaEx.Nombre
        cuentaExSignPdf.Direccion = cuentaEx.Direccion
        cuentaExSignPdf.Tipo = cuentaEx.Tipo
        cuentaExSignPdf.CodPostal = cuentaEx.codPostal
        cuentaExSignPdf.Ciudad = cuentaEx.Ciudad
        cuentaExSignPdf.Provincia = cuentaEx.Provincia
        cuentaExSignPdf.periodoTributario = cuentaEx.PeriodoTributario

        Dim nombreDOC As String
        If FuncionesDigiFactIn.Configuracion.FacturasONotas = 0 Then
            nombreDOC = "indPeriodosNotas.xml"
        Else
            nombreDOC = "indPeriodos.xml"
        End If
        Dim indPeriodos As String = IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, nombreDOC)

        'Si no existe el indice de periodos, se crea
        Dim xmlIndPeriodo As New XmlDocument
        ' When the index file is absent, the period folder and its NIF parent are created, and the
        ' index starts from the indPeriodos resource template.
        If Not IO.File.Exists(indPeriodos) Then
            IO.Directory.CreateDirectory(IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, periodo))
            xmlIndPeriodo.LoadXml(My.Resources.ResourceManager.GetString("indPeriodos"))
        Else
            xmlIndPeriodo.Load(indPeriodos)
        End If

        signPDF.CrearIndPeriodos(xmlIndPeriodo, cuentaExSignPdf, periodo, sXMLFirmado, indPeriodos, indFacturas, True)

    End Function

    ''' <summary>
    ''' Returns True when the FACTURA's fecha attribute, converted by CargaGeneralLic.FechaADate,
    ''' lies between day 1 of the period's first month and the last day of its final month, both
    ''' ends included. A missing fecha attribute throws.
    ''' </summary>
    Private Function fechaEnPeriodo(nodo As XmlNode, cuentaEx As CCuentaExplotacion, periodo As String) As Boolean
        'Comprobar si el documento a importar tiene fecha dentro del periodo.
        Dim fechafactura As String = nodo.Attributes("fecha").Value
        Dim fechaFactura_Date = CargaGeneralLic.FechaADate(fechafactura)
        Dim agnoPeriodo = periodo.Split("-")(0)
        ' Period folder names are year, "-", month for a monthly account, or year, "-", start
        ' month, "--", end month for a quarterly one. For example, "AAAA-01--03" gives the range
        ' from day 1 of month 01 to the last day of month 03, and "AAAA-05" the whole of month 05:
        ' the start month follows the first "-" and the end month the last one.
        Dim mesPeriodo = periodo.Split("-")(1)
        ' Split('-') on 'AAAA-01--03' yields AAAA, 01, an empty string and 03, so index 1 is still
        ' the start month. For 'AAAA-05', LastIndexOf finds the only dash, and the start and end
        ' months are both 05.
        Dim mesFinalPeriodo = periodo.Substring(periodo.LastIndexOf("-") + 1)
        ' DaysInMonth gives the end day, for example 31 for month 03 and 28 or 29 for month 02
        ' depending on the year. D2 pads it to two digits for the date text.
        Dim ultimoDiaMes = Date.DaysInMonth(agnoPeriodo, mesFinalPeriodo).ToString("D2")
        Dim fechaInicialPeriodo As Date = Date.Parse($"{agnoPeriodo}-{mesPeriodo}-01")
        Dim fechaFinalPeriodo As Date = Date.Parse($"{agnoPeriodo}-{mesFinalPeriodo}-{ultimoDiaMes}")

        If CDate(fechaFactura_Date) >= fechaInicialPeriodo And CDate(fechaFactura_Date) <= fechaFinalPeriodo Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Walks the FACTURA nodes of the import document. It adds unknown accounts and providers to
    ''' the shared CUserFact lists, fills blank address fields of known ones, then saves whichever
    ''' list changed. cuentaEx is ByRef, so after the loop the caller holds the account of the last
    ''' FACTURA. Returns True, or throws 'Fecha fuera de periodo' at the first invoice dated outside
    ''' periodo. Because the saves come after the loop, changes made before that throw stay only in
    ''' memory.
    ''' </summary>
    Private Function nuevosProveedoresCuentas(ByRef cuentaEx As CCuentaExplotacion, indFacturas As XmlDocument, ByVal periodo As String) As Boolean
        Dim nuevoProveedor As Boolean = False
        Dim nuevaCuentaExplotacion As Boolean = False
        For Each nodo As XmlNode In indFacturas.SelectSingleNode("//FACTURAS")

            If nodo.Name = "FACTURA" Then
                Dim nif As String = ""
                Try
                    ' A FACTURA without CUENTAEXPLOTACION, or without its nif, leaves nif empty
                    ' and appends the error message. Processing continues with that empty value.
                    nif = nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("nif").Value
                Catch ex As Exception
                    CUserFact.MensajesError &= $" {ex.Message}"
                End Try

                If CUserFact.m_CuentasExplotacion.Contains(nif) Then
                    cuentaEx = CUserFact.m_CuentasExplotacion.Item(nif)

                    ' Known account: only blank fields are filled, and only from non-empty
                    ' attributes, so existing values are never overwritten.
                    If String.IsNullOrEmpty(cuentaEx.Direccion) Then
                        If Not (nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes.GetNamedItem("direccion") Is Nothing) Then
                            If Not (String.IsNullOrEmpty(nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("direccion").Value)) Then
                                cuentaEx.Direccion = nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("direccion").Value
                                nuevaCuentaExplotacion = True
                            End If
                        End If
                    End If
                    If String.IsNullOrEmpty(cuentaEx.codPostal) Then
                        If Not (nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes.GetNamedItem("codpostal") Is Nothing) Then
                            If Not (String.IsNullOrEmpty(nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("codpostal").Value)) Then
                                cuentaEx.codPostal = nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("codpostal").Value
                                nuevaCuentaExplotacion = True
                            End If
                        End If
                    End If
                    If String.IsNullOrEmpty(cuentaEx.Provincia) Then
                        If Not (nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes.GetNamedItem("provincia") Is Nothing) Then
                            If Not (String.IsNullOrEmpty(nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("provincia").Value)) Then
                                cuentaEx.Provincia = nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("provincia").Value
                                nuevaCuentaExplotacion = True
                            End If
                        End If
                    End If
                    If String.IsNullOrEmpty(cuentaEx.Ciudad) Then
                        If Not (nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes.GetNamedItem("ciudad") Is Nothing) Then
                            If Not (String.IsNullOrEmpty(nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("ciudad").Value)) Then
                                cuentaEx.Ciudad = nodo.SelectSingleNode("CUENTAEXPLOTACION").Attributes("ciudad").Value
                                nuevaCuentaExplotacion = True
                            End If
                        End If
                    End If
                Else
                    ' Unknown account: it is built from the CUENTAEXPLOTACION node. Its tax period
                    ' is quarterly when the folder name contains '--', as in AAAA-01--03, and
                    ' monthly otherwise.
                    cuentaEx = New CCuentaExplotacion(nodo.SelectSingleNode("CUENTAEXPLOTACION"))
                    If periodo.Contains("--") Then
                        cuentaEx.PeriodoTributario = CCuentaExplotacion.EPeriodoTributario.Trismestral
                    Else
                        cuentaEx.PeriodoTributario = CCuentaExplotacion.EPeriodoTributario.Mensual
                    End If

                    CUserFact.m_CuentasExplotacion.Add(cuentaEx)
                    nuevaCuentaExplotacion = True
                End If
                Try
                    ' If reading the provider nif fails, nif keeps the account NIF read above, and
                    ' the provider lookup below uses that value.
                    nif = nodo.SelectSingleNode("PROVEEDOR").Attributes("nif").Value
                Catch ex As Exception
                    CUserFact.MensajesError &= $" {ex.Message}"
                End Try

                Dim p As CProveedor
                ' Providers follow the same rule as accounts. Blank fields of a known provider are
                ' filled from non-empty attributes, and an unknown provider is built from the
                ' PROVEEDOR node and added.
                If CUserFact.m_Proveedores.Contains(nif) Then
                    p = CUserFact.m_Proveedores.Item(nif)

                    If String.IsNullOrEmpty(p.Direccion) Then
                        If Not (nodo.SelectSingleNode("PROVEEDOR").Attributes.GetNamedItem("direccion") Is Nothing) Then
                            If Not (String.IsNullOrEmpty(nodo.SelectSingleNode("PROVEEDOR").Attributes("direccion").Value)) Then
                                p.Direccion = nodo.SelectSingleNode("PROVEEDOR").Attributes("direccion").Value
                                nuevoProveedor = True
                            End If
                        End If
                    End If
                    If String.IsNullOrEmpty(p.codPostal) Then
                        If Not (nodo.SelectSingleNode("PROVEEDOR").Attributes.GetNamedItem("codpostal") Is Nothing) Then
                            If Not (String.IsNullOrEmpty(nodo.SelectSingleNode("PROVEEDOR").Attributes("codpostal").Value)) Then
                                p.codPostal = nodo.SelectSingleNode("PROVEEDOR").Attributes("codpostal").Value
                                nuevoProveedor = True
                            End If
                        End If
                    End If
                    If String.IsNullOrEmpty(p.Provincia) Then
                        If Not (nodo.SelectSingleNode("PROVEEDOR").Attributes.GetNamedItem("provincia") Is Nothing) Then
                            If Not (String.IsNullOrEmpty(nodo.SelectSingleNode("PROVEEDOR").Attributes("provincia").Value)) Then
                                p.Provincia = nodo.SelectSingleNode("PROVEEDOR").Attributes("provincia").Value
                                nuevoProveedor = True
                            End If
                        End If
                    End If
                    If String.IsNullOrEmpty(p.Ciudad) Then
                        If Not (nodo.SelectSingleNode("PROVEEDOR").Attributes.GetNamedItem("ciudad") Is Nothing) Then
                            If Not (String.IsNullOrEmpty(nodo.SelectSingleNode("PROVEEDOR").Attributes("ciudad").Value)) Then
                                p.Ciudad = nodo.SelectSingleNode("PROVEEDOR").Attributes("ciudad").Value
                                nuevoProveedor = True
                            End If
                        End If
                    End If
                Else
                    p = New CProveedor(nodo.SelectSingleNode("PROVEEDOR"))
                    CUserFact.m_Proveedores.Add(p)
                    nuevoProveedor = True
                End If

                ' The date is checked against the account now held in cuentaEx. The first invoice
                ' out of range ends the loop with an exception.
                Dim fechaDentroPeriodo = fechaEnPeriodo(nodo, cuentaEx, periodo)

                If Not fechaDentroPeriodo Then
                    Throw New Exception("Fecha fuera de periodo")
                End If
            End If
        Next

        ' Each list is written only if something in it was added or filled.
        If nuevaCuentaExplotacion Then
            If Not CUserFact.m_CuentasExplotacion Is Nothing Then M_Utilidades.GuardarCuentasExplotacion(CUserFact.m_CuentasExplotacion)
        End If
        If nuevoProveedor Then
            If Not CUserFact.m_Proveedores Is Nothing Then M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Skipped while minimized. Otherwise the border follows the invoices panel, 2 pixels narrower
    ''' and 10 shorter.
    ''' </summary>
    Private Sub pnFacturas_Resize(sender As Object, e As EventArgs) Handles pnFacturas.Resize
        If Not Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            bordeFactNoVer.Size = New Size(pnFacturas.Width - 2, pnFacturas.Height - 10)
        End If
    End Sub

    ''' <summary>
    ''' Closes the wait window opened by the loading done in the constructor once the form is first
    ''' displayed.
    ''' </summary>
    Private Sub FrmGestionPeriodosCerrados_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        M_Global.terminarEsperaPlain()
    End Sub

    ''' <summary>
    ''' Toggles the info panel between fully open (widths C_Tamaño_Info and C_Tamaño_BordeInfo,
    ''' button at C_Tope_Info) and closed (width 0, button at the text box's left edge). The display
    ''' panel is then moved to start right after the button and widened by the distance it moved, so
    ''' its right edge stays put. For example, with the panel at 200 and a 10-pixel button moved to
    ''' 170, the new left is 180 and the width grows by 20.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseClick
        Dim PosPanel As Integer

        If Not bYaDesplazado Then  'Para que sólo se ejecute un Click ó Movimiento de ratón, pero no ambos a la vez
            If rtBInfo.Width = 0 Then
                btnDesplazamiento.Left = C_Tope_Info
                rtBInfo.Width = C_Tamaño_Info
                bordeInfo.Width = C_Tamaño_BordeInfo
            Else
                rtBInfo.Width = 0
                bordeInfo.Width = 0
                btnDesplazamiento.Left = rtBInfo.Left
            End If
            PosPanel = pnDisplay.Left
            pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width
            PosPanel -= pnDisplay.Left
            pnDisplay.Width += PosPanel
        End If
    End Sub

    ''' <summary>
    ''' While the button is held, the cursor's screen X minus the form's left edge gives a position
    ''' within the form, which is used only between rtBInfo.Left and C_Tope_Info. Both widths shrink
    ''' by the distance from C_Tope_Info: at 150 the offset is 20, so the text box becomes 138 and
    ''' its border 141. Setting bYaDesplazado stops the click that follows the drag from also
    ''' toggling the panel.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseMove
        Dim PosPanel As Integer
        Dim X As Integer

        If bDesplazarbarra Then
            X = Windows.Forms.Cursor.Position.X
            If (X - Me.Location.X) < C_Tope_Info Then
                If (X - Me.Location.X) >= rtBInfo.Left Then
                    btnDesplazamiento.Left = (X - Me.Location.X)

                    PosPanel = C_Tope_Info - btnDesplazamiento.Left
                    rtBInfo.Width = C_Tamaño_Info - PosPanel
                    bordeInfo.Width = C_Tamaño_BordeInfo - PosPanel
                    PosPanel = pnDisplay.Left
                    pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width
                    PosPanel -= pnDisplay.Left
                    pnDisplay.Width += PosPanel
                    bYaDesplazado = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each press clears bYaDesplazado, so a plain click without a drag still toggles the panel.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseDown
        bYaDesplazado = False
        bDesplazarbarra = True
    End Sub

    Private Sub btnDesplazamiento_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseUp
        bDesplazarbarra = False
    End Sub

    ''' <summary>
    ''' When the second splitter button sits above C_BtnDsp2 or below the display panel's height,
    ''' the layout is reset. The periods panel returns to C_PosDirIni high and the button to
    ''' C_BtnDsp2. The invoices panel then starts just under the button, with its height changed so
    ''' its bottom edge stays where it was.
    ''' </summary>
    Private Sub FrmPeriodosLiquidacion_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Dim Tamaño As Integer

        If Not Me.WindowState = FormWindowState.Minimized Then


            If btnDesplazamiento2.Top < C_BtnDsp2 OrElse btnDesplazamiento2.Top > pnDisplay.Height Then
                'Para que no se pasen de los valores mínimo y máximo
                pnPeriodos.Height = C_PosDirIni
                btnDesplazamiento2.Top = C_BtnDsp2
                ' For a 10-pixel button and an invoices panel spanning 400 to 700, the new top is
                ' 317 and the height 383.
                Tamaño = pnFacturas.Top + pnFacturas.Height - (C_BtnDsp2 + btnDesplazamiento2.Height)
                pnFacturas.Top = C_BtnDsp2 + btnDesplazamiento2.Height
                pnFacturas.Height = Tamaño
            End If
        End If
    End Sub

    'Eventos que tratan la selección de marcas en la rejilla dónde se están mostrando las facturas encontradas
    Private Sub ClicEnCeldaFactura(sender As Object, e As DataGridViewCellEventArgs) Handles dgvFactAbiertas.CellContentClick
        ' Only column 4 holds the check mark. An empty cell becomes True and a filled one is
        ' inverted.
        If dgvFactAbiertas.SelectedCells(0).ColumnIndex = 4 Then
            If DirectCast(sender, DataGridView).SelectedCells(0).Value IsNot Nothing Then
                DirectCast(sender, DataGridView).SelectedCells(0).Value = Not DirectCast(sender, DataGridView).SelectedCells(0).Value
            Else
                DirectCast(sender, DataGridView).SelectedCells(0).Value = True
            End If
        End If

    End Sub


    ''' <summary>
    ''' Deletes the checked invoices (last column True) of the selected open period. For each one,
    ''' the row's CResultado first deletes its document, and a result above 1 is shown as an error.
    ''' The invoice node found by number is then removed from the period's XML, which is rewritten.
    ''' Failures in the XML step are swallowed and the loop goes on, and the grid is reloaded at the
    ''' end.
    ''' </summary>
    Private Sub ClicEnbtnEliminar(sender As Object, e As EventArgs) Handles btnEliminar.Click

        Dim dgv As DataGridView
        If bAlternadoFacturasAbiertas Then
            dgv = dgvFactAbiertas
        Else
            dgv = dgvFactAbiertas
        End If
        For Each row As DataGridViewRow In dgv.Rows
            If row.Cells(row.Cells.Count - 1).Value = True Then
                Dim resultado As CResultado = row.Tag

                If resultado.EliminarDocumento > 1 Then
                    CUserFact.MensajesError = resultado.UltimaExcepcion
                    M_Global.MostrarErrores()
                End If

                Try
                    Dim fechatag As String
                    ' The period date is taken from the first selected cell of the periods grid,
                    ' so it matches a period only when that cell is in the date column.
                    If dgvPeriodos.SelectedCells(0).Value IsNot Nothing Then
                        fechatag = dgvPeriodos.SelectedCells(0).Value.ToString()
                    End If
                    Dim cuentaactual As ItemEmpresa = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa)
                    Dim cuentaEx As CCuentaExplotacion = FuncionesDigiFactIn.CuentasExplotacion.Where(Function(m) m.NIF = cuentaactual.Empresa.NIF).FirstOrDefault

                    ' Choosing notes in the type combo forces FacturasONotas to 0 before the
                    ' period list is read.
                    If cmbTipoDocumento.Items(cmbTipoDocumento.SelectedIndex) = "Nota de Gasto Certificada" Then
                        FuncionesDigiFactIn.Configuracion.FacturasONotas = 0
                    End If


                    ' Only an open period (Estado 0) is searched. For any other state Periodo is
                    ' Nothing, and the Load below throws into the empty Catch.
                    Dim Periodo As CPeriodoLiquidacion = FuncionesDigiFactIn.ObtenerPeriodos(cuentaEx).Where(Function(f) f.Fecha = fechatag And f.Estado = 0).FirstOrDefault


                    Dim IndFacturas As New XmlDocument

                    IndFacturas.Load(Periodo.RutaXML)


                    Dim numero As String = resultado.NumeroDocumento


                    Dim signPDF As New GalreTec.SignPdf
                    signPDF.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

                    Dim nodeProveedor As XmlNode = IndFacturas.DocumentElement.SelectSingleNode("//RECEPTOR")
                    Dim nodoEliminado As XmlNode = signPDF.searchInvoicePeriodoAbierto(IndFacturas, numero)
                    IndFacturas("FACTURAS").RemoveChild(nodoEliminado)
                    ' The old file is deleted before the edited document is saved under the same
                    ' path.
                    IO.File.Delete(Periodo.RutaXML)
                    IndFacturas.Save(Periodo.RutaXML)
                Catch ex As Exception

                End Try
            End If
        Next

        cargarPeriodos()
    End Sub


    ''' <summary>
    ''' Rebuilds the account combo and picks its selection. With a session account, that exact
    ''' object is selected and the combo is locked. Otherwise the configured default NIF is chosen
    ''' when there is more than one account, or else the first item, and the combo is locked when
    ''' TipoGestion is e_Ninguna. Each selection change raises SelectedIndexChanged and reloads the
    ''' periods.
    ''' </summary>
    Private Sub recargarComboCuentasExplotacion()

        cargarCuentasExplotacion()

        If Not CUserFact.CuentaSesion Is Nothing Then
            For Each Elemento As ItemEmpresa In cmbCuentasExplotacion.Items
                If DirectCast(Elemento.Empresa, CCuentaExplotacion) Is CUserFact.CuentaSesion Then
                    cmbCuentasExplotacion.SelectedItem = Elemento
                    cmbCuentasExplotacion.SelectionLength = 0
                    Exit For
                End If
            Next
            cmbCuentasExplotacion.Enabled = False
        Else
            Dim cuentaPorDefectoEncontrada As Boolean = False
            If Not (CUserFact.m_Configuracion.CuentaPorDefecto Is Nothing) Then
                If Not cmbCuentasExplotacion.Items Is Nothing AndAlso cmbCuentasExplotacion.Items.Count > 1 Then
                    For Each Elemento As ItemEmpresa In cmbCuentasExplotacion.Items
                        If Elemento.Empresa.NIF = CUserFact.m_Configuracion.CuentaPorDefecto Then
                            cmbCuentasExplotacion.SelectedItem = Elemento
                            cuentaPorDefectoEncontrada = True
                            Exit For
                        End If
                    Next
                End If
            End If
            ' With no accounts at all, setting SelectedIndex to 0 throws
            ' ArgumentOutOfRangeException to the caller.
            If Not cuentaPorDefectoEncontrada Then cmbCuentasExplotacion.SelectedIndex = 0
            If CUserFact.m_Configuracion.TipoGestion = M_Constantes.e_Ninguna Then cmbCuentasExplotacion.Enabled = False
        End If
        cmbCuentasExplotacion.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Rebuilds the periods grid for the selected account and reloads the invoices of the selected
    ''' row. Each row holds the period date, the invoice count, a status text and the Estado, with
    ''' the CPeriodoLiquidacion in Tag for the other handlers. Rows for Estado 0 and 1 are filtered
    ''' by cbAbiertas and cbCerradas, and rows for 98 and 99 by cbSemi.
    ''' </summary>
    Private Sub cargarPeriodos()

        Try
            dgvPeriodos.Rows.Clear()

            If Not bEnReApertura Then

                Periodos = FuncionesDigiFactIn.ObtenerPeriodos(CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa)

            End If

            For Each p As CPeriodoLiquidacion In Periodos
                Dim NfacVerificadas As Integer
                Dim NfacNONVerificadas As Integer
                Dim NTotalfact As Integer

                Try
                    ' When CalculoFacturas reports no invoices, the count is taken from the
                    ' FACTURA nodes of the period file. Path.Combine returns RutaXML unchanged
                    ' when it is already absolute. A failure here skips the period silently.
                    p.CalculoFacturas(NTotalfact, NfacVerificadas, NfacNONVerificadas)

                    If NTotalfact = 0 Then
                        Dim periodoDoc As New XmlDocument
                        periodoDoc.Load(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, p.RutaXML))
                        NTotalfact = periodoDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA").Count

                    End If
                    Try

                        Dim PeriodoVerificado As Boolean = p.VerificarFirma
                        Dim infoperiodo As String = IIf(PeriodoVerificado, "Firma correcta", "Firma no verificada")

                        ' And binds tighter than Or, so this reads as (cbAbiertas and Estado 0) or
                        ' (cbCerradas and Estado 1).
                        If cbAbiertas.Checked And p.Estado = 0 Or cbCerradas.Checked And p.Estado = 1 Then
                            If p.Estado = 0 Then
                                infoperiodo = infoperiodo + ". Periodo abierto."
                            Else
                                infoperiodo = infoperiodo + ". Periodo cerrado."
                            End If
                            dgvPeriodos.Rows.Add(p.Fecha, NTotalfact, infoperiodo, p.Estado)
                            ' A period whose signature does not verify gets a coloured row with
                            ' white text.
                            If Not PeriodoVerificado Then
                                dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).DefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromHtml("#D50000")
                                dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                            End If
                            dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).Tag = p
                        End If
                        If (cbSemi.Checked And p.Estado = 98) Then
                            dgvPeriodos.Rows.Add(p.Fecha, NTotalfact, "Periodo reabierto", p.Estado)
                            dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).Tag = p
                            dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).DefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromHtml("#009688")
                            dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                        End If
                        If (cbSemi.Checked And p.Estado = 99) Then
                            dgvPeriodos.Rows.Add(p.Fecha, NTotalfact, "Facturas añadidas", p.Estado)
                            dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).Tag = p
                            dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).DefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromHtml("#78909C")
                            dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                        End If
                        ' The bold font goes to the last row in the grid, which is the previous
                        ' period's row when this period added none. With no rows yet, Rows(-1)
                        ' throws and the inner Catch logs it.
                        dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).DefaultCellStyle.Font = New Font("Verdana", 9, FontStyle.Bold)
                    Catch ex As Exception
                        M_Global.Log(ex.ToString())
                    End Try
                Catch ex As Exception


                End Try

            Next

            dgvFactAbiertas.Rows.Clear()
            iniciado = True

            Try
                ' With nothing selected, SelectedCells(0) throws and only a log entry results.
                ' Otherwise the selected row's period loads its invoices with case 5.
                Dim i As Object = dgvPeriodos.SelectedCells(0).RowIndex
                With dgvPeriodos
                    bEnAnteProceso = True
                    Dim Periodo As CPeriodoLiquidacion = .Rows(.SelectedCells(0).RowIndex).Tag

                    HiloCargarFacturas(New Object() {Periodo, 5})
                End With

            Catch ex As Exception
                M_Global.Log(ex.ToString())
            End Try

        Catch ex As Exception
            M_Global.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Clears and refills the combo from CUserFact.m_CuentasExplotacion. A single account is
    ''' selected at once, which raises SelectedIndexChanged.
    ''' </summary>
    Private Sub cargarCuentasExplotacion()
        If cmbCuentasExplotacion.Items.Count > 0 Then cmbCuentasExplotacion.Items.Clear()

        For Each cuentaExplotacion As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
            cmbCuentasExplotacion.Items.Add(New ItemEmpresa(cuentaExplotacion))
        Next

        If cmbCuentasExplotacion.Items.Count = 1 Then cmbCuentasExplotacion.SelectedIndex = 0
    End Sub

    Private Sub cmbCuentasExplotacion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCuentasExplotacion.SelectedIndexChanged
        If Not (cmbCuentasExplotacion.SelectedItem Is Nothing) Then
            cargarPeriodos()
        End If
    End Sub

    Private Delegate Sub _CambiarEstiloBarraProgreso(bMarquesina As Boolean)
    Private Delegate Sub _addtorejilla(resfactura As CResultado)
    Private Delegate Sub _generico()

    ''' <summary>
    ''' Loads the invoices of a period into dgvFactAbiertas. caso is an object array: element 0 is
    ''' the CPeriodoLiquidacion, and element 1 is a case number choosing which CPeriodoLiquidacion
    ''' method lists the invoices. Each method reports its results through AddToRejillaFacturas. The
    ''' callers in this file call it directly and pass 5.
    ''' </summary>
    Public Sub HiloCargarFacturas(caso As Object)

        ' While a load is in progress, this asks the running period to stop, checking up to 1000
        ' times. Nothing in the loop waits, so if EnProceso is still True afterwards, the If below
        ' drops the new request.
        For i As Integer = 0 To 999 ' Ojo con este bucle
            If EnProceso = True Then
                If Not PeriodoEnProgreso Is Nothing Then PeriodoEnProgreso.DetenBusqueda = True
            Else
                Exit For
            End If
        Next 'Ojo con este bucle

        If Not EnProceso Then
            ' The flag flips on every accepted call, and BorrarResultados clears the grid only
            ' when the flag ends False, so it clears on alternate calls. The two callers in this
            ' file clear the grid themselves first.
            bAlternadoFacturasAbiertas = Not bAlternadoFacturasAbiertas
            BorrarResultados()

            EnProceso = True
            Try
                PeriodoEnProgreso = CType(caso(0), CPeriodoLiquidacion)

                CambiarEstiloBarraProgreso(True)

                ' Case 3 picks the closed or open listing from Estado. Case 5 passes the period's
                ' file, its date and the certified-document label matching CUserFact's
                ' FacturasONotas.
                Select Case caso(1)
                    Case 2  'No se usa??
                        CType(caso(0), CPeriodoLiquidacion).ObtenerFacturasNoVerificadas(AddressOf AddToRejillaFacturas)
                    Case 3
                        Dim Periodo As CPeriodoLiquidacion = CType(caso(0), CPeriodoLiquidacion)
                        If Periodo.Estado = "1" Then
                            Periodo.ObtenerFacturas(AddressOf AddToRejillaFacturas)
                        Else
                            Periodo.ObtenerFacturasAbiertas(AddressOf AddToRejillaFacturas)
                        End If
                    Case 4
                        CType(caso(0), CPeriodoLiquidacion).ObtenerFacturasCerradas(AddressOf AddToRejillaFacturas)
                    Case 5 'Los periodos añadidos...
                        Dim Periodo As CPeriodoLiquidacion = CType(caso(0), CPeriodoLiquidacion)

                        Dim mensaje As String
                        If CUserFact.m_Configuracion.FacturasONotas = 0 Then mensaje = "Nota de Gasto Certificada" Else mensaje = "Factura Certificada"

                        CType(caso(0), CPeriodoLiquidacion).ObtenerFacturas(AddressOf AddToRejillaFacturas, PeriodoEnProgreso.RutaXML, PeriodoEnProgreso.Fecha, mensaje)
                    Case Else
                        CType(caso(0), CPeriodoLiquidacion).ObtenerFacturas(AddressOf AddToRejillaFacturas)
                End Select

            Catch ex As Exception

            Finally
                ' The Finally resets the progress bar and both flags even when the listing throws;
                ' the exception itself is dropped.
                CambiarEstiloBarraProgreso(False)
                EnProceso = False
                bEnAnteProceso = False
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Callback for each result. The grid is shown and the open button enabled before the checks,
    ''' then results lacking a number, date or provider are skipped. The columns are number, date,
    ''' provider (its name when MostrarPorNombre is set, else the raw Proveedor value) and the
    ''' verified flag. The CResultado is kept in Tag for the open and delete buttons.
    ''' </summary>
    Public Sub AddToRejillaFacturas(ByVal ResFactura As CResultado)
        Try


            With dgvFactAbiertas
                If dgvFactAbiertas.Visible = False Then dgvFactAbiertas.Visible = True
                If Not btnAbrir.Enabled Then btnAbrir.Enabled = True
                If ResFactura Is Nothing OrElse ResFactura.NumeroDocumento Is Nothing OrElse ResFactura.Fecha Is Nothing Then Exit Sub
                If ResFactura.Proveedor Is Nothing Then Exit Sub
                If CUserFact.m_Configuracion.MostrarPorNombre Then
                    .Rows.Add(ResFactura.NumeroDocumento, ResFactura.Fecha, M_Global.sacarNombreProveedor(ResFactura.Proveedor), ResFactura.Verificada)
                Else
                    .Rows.Add(ResFactura.NumeroDocumento, ResFactura.Fecha, ResFactura.Proveedor, ResFactura.Verificada)
                End If
                .Rows(.Rows.Count - 1).Tag = ResFactura
            End With
        Catch ex As Exception
            M_Global.Log(ex.ToString())
        End Try


    End Sub

    Public Sub BorrarResultados()
        btnAbrir.Enabled = False
        If bAlternadoFacturasAbiertas Then
        Else
            dgvFactAbiertas.Rows.Clear()
            dgvFactAbiertas.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Marquee style shows an indeterminate bar while a listing runs, and Blocks restores the
    ''' normal bar.
    ''' </summary>
    Private Sub CambiarEstiloBarraProgreso(bMarquesina As Boolean)
        If bMarquesina Then
            bpgrBusqueda.Style = ProgressBarStyle.Marquee
        Else
            bpgrBusqueda.Style = ProgressBarStyle.Blocks
        End If
    End Sub

    ''' <summary>
    ''' Collects the CResultado of each checked row, growing the array one slot at a time with ReDim
    ''' Preserve. With nothing checked, the array stays Nothing and AbrirResultado2's loop throws
    ''' into its empty Catch.
    ''' </summary>
    Private Sub btnAbrir_Click(sender As Object, e As EventArgs) Handles btnAbrir.Click
        Dim resultados() As CResultado
        Dim contador As Integer = 0
        Dim dgv As DataGridView = dgvFactAbiertas

        For Each row As DataGridViewRow In dgv.Rows
            If row.Cells(row.Cells.Count - 1).Value = True Then
                ReDim Preserve resultados(contador)
                resultados(contador) = row.Tag
                contador += 1
            End If
        Next

        AbrirResultado2(resultados)
    End Sub

    ''' <summary>
    ''' Shows each result's document with VisorDocumento, looking up the period by the date in the
    ''' first selected cell of the periods grid. Closed periods are searched first, and their
    ''' RECEPTOR node supplies the party data. Open periods come next, and there the invoice's own
    ''' PROVEEDOR child supplies it. The period file is read from RutaXML, or from that path under
    ''' Procesadas when it does not exist as given. Any exception ends the whole loop silently.
    ''' </summary>
    Public Sub AbrirResultado2(obj As Object)
        Try
            For Each resultado As CResultado In obj
                If resultado IsNot Nothing Then
                    Dim fechatag As String
                    If dgvPeriodos.SelectedCells(0).Value IsNot Nothing Then
                        fechatag = dgvPeriodos.SelectedCells(0).Value.ToString()
                    End If
                    Dim cuentaactual As ItemEmpresa = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa)
                    Dim cuentaEx As CCuentaExplotacion = FuncionesDigiFactIn.CuentasExplotacion.Where(Function(m) m.NIF = cuentaactual.Empresa.NIF).FirstOrDefault

                    If cmbTipoDocumento.Items(cmbTipoDocumento.SelectedIndex) = "Nota de Gasto Certificada" Then
                        FuncionesDigiFactIn.Configuracion.FacturasONotas = 0
                    End If

                    Dim Periodo As CPeriodoLiquidacion = CUserFact.ObtenerPeriodosCerrados(cuentaEx).Where(Function(f) f.Fecha = fechatag).FirstOrDefault

                    Dim IndFacturas As New XmlDocument

                    Dim signPDF As New GalreTec.SignPdf
                    signPDF.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

                    Dim nodeProveedor As XmlNode
                    Dim nodoFactura As XmlNode
                    If Not IsNothing(Periodo) Then
                        If IO.File.Exists(Periodo.RutaXML) Then
                            IndFacturas.Load(Periodo.RutaXML)
                        Else
                            IndFacturas.Load(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, Periodo.RutaXML))
                        End If
                        nodeProveedor = IndFacturas.DocumentElement.SelectSingleNode("//RECEPTOR")
                        nodoFactura = signPDF.searchInvoicePeriodoCerrado(IndFacturas, resultado.NumeroDocumento)
                    Else
                        Periodo = CUserFact.ObtenerPeriodosAbiertos(cuentaEx).Where(Function(f) f.Fecha = fechatag).FirstOrDefault
                        If IO.File.Exists(Periodo.RutaXML) Then
                            IndFacturas.Load(Periodo.RutaXML)
                        Else
                            IndFacturas.Load(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, Periodo.RutaXML))
                        End If
                        nodoFactura = signPDF.searchInvoicePeriodoAbierto(IndFacturas, resultado.NumeroDocumento)
                        nodeProveedor = nodoFactura("PROVEEDOR")
                    End If

                    ' A result above 0 means the viewer failed, and its last exception text is
                    ' shown.
                    If resultado.VisorDocumento(nodoFactura, nodeProveedor) > 0 Then
                        CUserFact.MensajesError = resultado.UltimaExcepcion
                        M_Global.MostrarErrores()
                    End If
                End If
            Next

            cargarPeriodos()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the help manual, then clears the highlight on the icon.
    ''' </summary>
    Private Sub PctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click

        M_Global.MostrarAyuda("Manuales\4.1- Gestion de Importacion de los Periodos Impositivos.pdf")
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub btnExportarPeriodosAbiertosCSV_Click(sender As Object, e As EventArgs) Handles btnExportarPeriodosAbiertosCSV.Click
        btnExportarPeriodos(dgvPeriodos)
    End Sub

    ''' <summary>
    ''' Appends one block per checked period to a single semicolon-separated text whose first line
    ''' holds the headers, unchecking each exported row. The file is saved and opened once at the
    ''' end. The export marquee starts at the first checked row, so with nothing checked no marquee
    ''' appears and a message is shown instead.
    ''' </summary>
    Private Sub btnExportarPeriodos(gridview As DataGridView)
        Dim contador As Integer = 0
        Dim textoCSV As String = "Cuenta de Explotacion;Fecha;Periodo;Proveedor; NIF Proveedor;Numero Documento; base Imponible (%); impuesto; base imponible (%); impuesto; base imponible (%); impuesto; base exenta; suplidos; retencion; total; fecha digitalizacion; fecha registro; Ruta archivo; Tipo" & vbNewLine

        ' Account names are printed in the export, so the account list is loaded here when still
        ' Nothing.
        If (CUserFact.m_CuentasExplotacion Is Nothing) Then CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion
        'recorremos (solo) los marcados
        For Each row As DataGridViewRow In gridview.Rows
            If row.Cells(row.Cells.Count - 1).Value = True Then
                contador += 1
                Dim periodoLiquidacion As CPeriodoLiquidacion = row.Tag
                If contador = 1 Then
                    M_Global.ComenzarMarquesinaExportarCSV()
                End If
                ' row.Cells(0) is the period date, which goes into each line's Periodo column.
                ExportarPeriodoCSV(periodoLiquidacion, textoCSV, row.Cells(0).Value.ToString)
                row.Cells(row.Cells.Count - 1).Value = False
            End If
        Next row

        If contador = 0 Then
            MessageBox.Show($"No se ha seleccionado ningún Periodo de Liquidación para exportar a CSV" & vbNewLine & vbNewLine & "Para seleccionar los períodos por favor haga click en la casilla de verificación de los mismos", "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            guardarCSVPeriodos(textoCSV)
            M_Global.terminarMarquesinaExportarCSV()
        End If

    End Sub

    ''' <summary>
    ''' Reads the period file and writes one CSV line per FACTURA. buffer is ByRef, so successive
    ''' periods add to the same text. A Nothing RutaXML adds nothing, and a load failure propagates
    ''' to the caller because the Try below covers only the writing.
    ''' </summary>
    Private Sub ExportarPeriodoCSV(periodoLiquidacion As CPeriodoLiquidacion, ByRef buffer As String, periodo As String)
        If IsNothing(periodoLiquidacion.RutaXML) Then Exit Sub
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(periodoLiquidacion.RutaXML)
        Dim TipoCertificado As String = "Factura Certificada"
        If CUserFact.m_Configuracion.FacturasONotas = 0 Then TipoCertificado = "Nota de Gasto Certificada"
        Dim signPDF As New GalreTec.SignPdf


        Dim InfoReceptor As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("//RECEPTOR")

        Dim resultados As New ColResultados
        For Each nodofactura As XmlNode In xmlDoc.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
            ' Every result gets the period's RECEPTOR node, the period date and the document label
            ' chosen from FacturasONotas.
            resultados.Add(New CResultado(InfoReceptor, periodo, TipoCertificado, nodofactura, ""))
        Next

        With resultados
            Try
                If Not resultados Is Nothing Then


                    For Each resultadoBusqueda As CResultado In resultados
                        ' An account NIF missing from the list is printed as is, and a known one
                        ' is printed by name.
                        If CUserFact.m_CuentasExplotacion.Item(resultadoBusqueda.CuentaExplotacion) Is Nothing Then buffer &= resultadoBusqueda.CuentaExplotacion & ";" Else buffer &= CUserFact.m_CuentasExplotacion.Item(resultadoBusqueda.CuentaExplotacion).Nombre & ";"
                        If Not String.IsNullOrEmpty(resultadoBusqueda.Fecha) Then buffer &= resultadoBusqueda.Fecha & ";" Else buffer &= "Fecha No Registrada;"

                        buffer = buffer & resultadoBusqueda.Periodo & ";"
                        buffer = buffer & M_Global.sacarNombreProveedor(resultadoBusqueda.Proveedor) & ";"
                        buffer = buffer & resultadoBusqueda.Proveedor & ";"
                        buffer = buffer & resultadoBusqueda.NumeroDocumento & ";"
                        ' Tax lines are written only for certified invoices or notes that have a
                        ' Factura_Certificada. Other results get empty amount columns followed by
                        ' the file's last write time.
                        If resultadoBusqueda.TipoDocumento = "Factura Certificada" Or resultadoBusqueda.TipoDocumento = "Nota de Gasto Certificada" Then
                            If Not resultadoBusqueda.Factura_Certificada Is Nothing Then
                                Dim i As Integer = 0
                                For Each RegistroIVA As CRegistroIva In resultadoBusqueda.Factura_Certificada.RegistrosIva
                                    ' At most three tax lines are printed, each as two columns:
                                    ' the base with its rate, and the tax amount. Values are
                                    ' rounded first, then the culture's decimal comma becomes a
                                    ' point, so 1234.5 in a comma culture prints as 1234.50. The
                                    ' rate also loses '.00', so 21.00 prints as 21 while 10.50
                                    ' stays 10.50.
                                    If i > 2 Then Exit For
                                    buffer = buffer & Format(Math.Round(RegistroIVA.BaseImponible, 2), "0.00").Replace(",", ".") & "(" & Format(Math.Round(RegistroIVA.Tipo, 2), "0.00").Replace(",", ".").Replace(".00", "") & "%);"
                                    buffer = buffer & Format(Math.Round(RegistroIVA.IVA, 2), "0.00").Replace(",", ".") & ";"
                                    i += 1
                                Next
                                ' Each missing tax line is padded with two empty columns, keeping
                                ' the three slots aligned with the header.
                                For j As Integer = i To 2
                                    buffer &= ";;"
                                Next
                                ' Exempt base, expenses and withholding are left empty when zero,
                                ' while the total is printed as is.
                                If resultadoBusqueda.Factura_Certificada.BaseExenta > 0 Then buffer = buffer & Format(Math.Round(resultadoBusqueda.Factura_Certificada.BaseExenta, 2), "0.00").Replace(",", ".") & ";" Else buffer &= ";"
                                If resultadoBusqueda.Factura_Certificada.Suplidos > 0 Then buffer = buffer & Format(Math.Round(resultadoBusqueda.Factura_Certificada.Suplidos, 2), "0.00").Replace(",", ".") & ";" Else buffer &= ";"
                                If resultadoBusqueda.Factura_Certificada.Retencion > 0 Then buffer = buffer & Format(Math.Round(resultadoBusqueda.Factura_Certificada.Retencion, 2), "0.00").Replace(",", ".") & ";" Else buffer &= ";"
                                buffer = buffer & Format(Math.Round(resultadoBusqueda.Factura_Certificada.Total, 2), "0.00").Replace(",", ".") & ";"
                                ' Dates use the invariant culture in day/month/year hour:minute
                                ' form. The first is the document file's last write time, and the
                                ' second is that of its index file from rutaArchivoIndice.
                                buffer = buffer & IO.File.GetLastWriteTime(resultadoBusqueda.RutaArchivo).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & ";"
                                Dim rutaIndice As String = M_Global.rutaArchivoIndice(resultadoBusqueda.Factura_Certificada.NumOrden, resultadoBusqueda.Factura_Certificada.TipoDocumento.Tipo)
                                buffer = buffer & IO.File.GetLastWriteTime(rutaIndice).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & ";"
                                buffer = buffer & resultadoBusqueda.Factura_Certificada.RutaDocumento.ToString & ";"
                                buffer = buffer & resultadoBusqueda.Factura_Certificada.TipoDocumento.Tipo
                            Else
                                buffer &= ";;;;;;;;;;;"
                                buffer = buffer & IO.File.GetLastWriteTime(resultadoBusqueda.RutaArchivo).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & ";"
                            End If
                        Else
                            buffer &= ";;;;;;;;;;;"
                            buffer = buffer & IO.File.GetLastWriteTime(resultadoBusqueda.RutaArchivo).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & ";"
                        End If
                        buffer &= vbNewLine
                    Next
                End If
            Catch ex As Exception
                M_Global.Log(ex)
            End Try

        End With
    End Sub

    ''' <summary>
    ''' Writes the CSV, replacing any earlier ResultadosPeriodos.csv in the export folder, then
    ''' opens it with the program the system associates with .csv files. StreamWriter's default
    ''' encoding is UTF-8 without a byte-order mark.
    ''' </summary>
    Private Sub guardarCSVPeriodos(buffer As String)
        'GUARDAMOS FINALMENTE...
        Try
            Dim archivoCSV As String = IO.Path.Combine(M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionCSV), M_Arrays.adaptStrANombreFichero("ResultadosPeriodos.csv"))
            Dim ArchivoCSVStream As New IO.StreamWriter(archivoCSV, False)
            ArchivoCSVStream.Write(buffer)
            ArchivoCSVStream.Close()

            Process.Start(IO.Path.Combine(M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionCSV), M_Arrays.adaptStrANombreFichero("ResultadosPeriodos.csv")))

        Catch ex As Exception
            ' A failure is reported to the user and logged, and the file is not opened.
            MessageBox.Show($"No se ha podido guardar el CSV con los resultados de los periodos de liquidación seleccionados" & vbNewLine & vbNewLine & "Error: " & ex.Message, "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            M_Global.Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The check mark is set from the configuration each time, and the menu opens under this button
    ''' at the import button's X position.
    ''' </summary>
    Private Sub btnConfImp_Click(sender As Object, e As EventArgs) Handles btnConfImp.Click
        tsmnControlDuplicados.Checked = (CUserFact.m_Configuracion.ControlDuplicados <> M_Constantes.e_Ninguna)
        cnMenuImportar.Show(pnFacturas, btnRecuperarFacturasERP.Location.X, DirectCast(sender, Button).Location.Y + DirectCast(sender, Button).Size.Height)
    End Sub

    Private Sub tsmnControlDuplicados_Click(sender As Object, e As EventArgs) Handles tsmnControlDuplicados.Click
        Try
            ' A checked item switches duplicate control off (e_Ninguna) and an unchecked one
            ' switches it on (e_Todos). The change is saved at once.
            CUserFact.m_Configuracion.ControlDuplicados = IIf(tsmnControlDuplicados.Checked, M_Constantes.e_Ninguna, M_Constantes.e_Todos) 'e_todos es un 1. e_Ninguna es un 0.
            If tsmnControlDuplicados.Checked Then
                tsmnControlDuplicados.Checked = False
            End If

            CUserFact.m_Configuracion.GuardarCambios()

        Catch ex As Exception
            M_Global.Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Index 0 is invoices (FacturasONotas 1) and any other index is expense notes (0). The periods
    ''' are then reloaded.
    ''' </summary>
    Private Sub cmbTipoDocumento_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged
        If cmbTipoDocumento.SelectedIndex = 0 Then
            CUserFact.m_Configuracion.FacturasONotas = 1
        Else
            CUserFact.m_Configuracion.FacturasONotas = 0
        End If
        cargarPeriodos()
    End Sub

    ''' <summary>
    ''' A click outside column 4 on a row with Estado 0 or 1 loads that period's invoices with case
    ''' 5, while rows at 98 or 99 load nothing. A click in column 4 toggles its check mark. The
    ''' invoices grid is cleared in both cases.
    ''' </summary>
    Private Sub dgvPeriodos_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPeriodos.CellClick
        dgvFactAbiertas.Rows.Clear()
        ' And binds tighter than Or, and the parentheses keep the two Estado tests together.
        If Not dgvPeriodos.SelectedCells(0).ColumnIndex = 4 And (dgvPeriodos.Rows(e.RowIndex).Cells(3).Value = 1 Or dgvPeriodos.Rows(e.RowIndex).Cells(3).Value = 0) Then
            Dim fechatag As String
            If DirectCast(sender, DataGridView).SelectedCells(0).Value IsNot Nothing Then
                fechatag = DirectCast(sender, DataGridView).SelectedCells(0).Value.ToString()
            End If
            Dim cuentaactual As ItemEmpresa = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa)
            Dim cuentaEx As CCuentaExplotacion = FuncionesDigiFactIn.CuentasExplotacion.Where(Function(m) m.NIF = cuentaactual.Empresa.NIF).FirstOrDefault
            ' The period is found again by date in a fresh list from ObtenerPeriodos, limited to
            ' Estado 0 or 1, instead of being taken from the row's Tag.
            Dim Periodo As CPeriodoLiquidacion = FuncionesDigiFactIn.ObtenerPeriodos(cuentaEx).Where(Function(f) f.Fecha = fechatag And (f.Estado = 0 Or f.Estado = 1)).FirstOrDefault
            HiloCargarFacturas(New Object() {Periodo, 5})
        Else
            If dgvPeriodos.SelectedCells(0).ColumnIndex = 4 Then
                DirectCast(sender, DataGridView).SelectedCells(0).Value = Not DirectCast(sender, DataGridView).SelectedCells(0).Value
            End If
        End If

    End Sub

    Private Sub firmarPeriodo_Click(sender As Object, e As EventArgs) Handles firmarPeriodo.Click
        firmarXmlPeriodo(dgvPeriodos)
    End Sub

    ''' <summary>
    ''' Signs each checked period. SignPdf.ImportarXML builds a document from the period file, and
    ''' SignXML receives its bytes together with the PeriodoCerrado.xml or PeriodoCerradoNotas.xml
    ''' path beside that file. The period's entries then move to 99, the index is updated through
    ''' CrearIndPeriodos, and an XmlIntegracion.xml is built for the period folder. When ImportarXML
    ''' returns Nothing, the library's lastError is shown and the next row is tried. Returns True.
    ''' </summary>
    Private Function firmarXmlPeriodo(gridview As DataGridView) As Boolean

        Dim contador As Integer = 0

        'recorremos (solo) los marcados
        For Each row As DataGridViewRow In gridview.Rows
            If row.Cells(row.Cells.Count - 1).Value = True Then
                contador += 1
                Dim periodoLiquidacion As CPeriodoLiquidacion = row.Tag
                ' The wait window opens at the first checked row, and terminarEsperaPlain at the
                ' end runs whether or not any row was checked.
                If contador = 1 Then
                    M_Global.ComenzarEsperaPlain("Firmando periodo")
                End If
                row.Cells(row.Cells.Count - 1).Value = False

                Dim cuentaactual As ItemEmpresa = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa)
                Dim cuentaEx As CCuentaExplotacion = FuncionesDigiFactIn.CuentasExplotacion.Where(Function(m) m.NIF = cuentaactual.Empresa.NIF).FirstOrDefault

                Dim cuentaExSignPdf As New GalreTec.CCuentaExplotacionSignPDF
                cuentaExSignPdf.NIF = cuentaEx.NIF
                cuentaExSignPdf.Nombre = cuentaEx.Nombre
                cuentaExSignPdf.Direccion = cuentaEx.Direccion
                cuentaExSignPdf.Tipo = cuentaEx.Tipo
                cuentaExSignPdf.CodPostal = cuentaEx.codPostal
                cuentaExSignPdf.Ciudad = cuentaEx.Ciudad
                cuentaExSignPdf.Provincia = cuentaEx.Provincia
                cuentaExSignPdf.periodoTributario = cuentaEx.PeriodoTributario

                Dim nombreDOC As String = "PeriodoCerrado"
                Dim TipoCertificado As String = "Factura Certificada"
                If FuncionesDigiFactIn.Configuracion.FacturasONotas = 0 Then
                    nombreDOC = "PeriodoCerradoNotas"
                    TipoCertificado = "Nota de Gasto Certificada"
                End If
                Dim rutacarpeta As String = IO.Path.Combine(IO.Path.GetDirectoryName(periodoLiquidacion.RutaXML), $"{nombreDOC}.xml")

                Dim signPDF As New GalreTec.SignPdf
                signPDF.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

                Dim file As New XmlDocument
                file.Load(periodoLiquidacion.RutaXML)

                signPDF.C_RUTAFACTURAS = IO.Path.Combine(CUserFact.m_Configuracion.NoProcesadas, TipoCertificado)

                Dim sAddress As String = ""
                Dim binaryData = signPDF.ImportarXML(file, cuentaExSignPdf, sAddress, CType(periodoLiquidacion.MesInicial, Integer), CType(periodoLiquidacion.Agno, Integer), Nothing)


                If Not IsNothing(binaryData) Then
                    Dim converterStream As System.IO.MemoryStream = binaryData
                    Dim buffer As Byte()
                    Using ms = New IO.MemoryStream()
                        ' CopyTo starts at the current position, so rewinding to 0 copies the
                        ' whole stream into the byte array.
                        converterStream.Position = 0
                        converterStream.CopyTo(ms)
                        buffer = ms.ToArray()
                    End Using

                    Dim listaCertificados As IEnumerable(Of System.Security.Cryptography.X509Certificates.X509Certificate2) = signPDF.SignXML(buffer, True, FuncionesDigiFactIn.Configuracion.Certificado, FuncionesDigiFactIn.Configuracion.PdfSha, rutacarpeta, ".xml", False, "", False, False, "", "", False, False, 1, False, "", "", "", False, False, 0.0, 0.0, 0.0, 0.0, False, 0.0, "", False)

                    ' Only entries at estado 0 or 1 with this date change, so a period already at
                    ' 98 or 99 keeps its estado.
                    actualizarPeriodo(periodoLiquidacion.Fecha, cuentaEx.NIF, 99)

                    Dim nombreDOCINDICE As String
                    Dim nombreTipoDocumento As String
                    If FuncionesDigiFactIn.Configuracion.FacturasONotas = 0 Then
                        nombreDOCINDICE = "indPeriodosNotas.xml"
                        nombreTipoDocumento = "PeriodoCerradoNotas"
                    Else
                        nombreDOCINDICE = "indPeriodos.xml"
                        nombreTipoDocumento = "PeriodoCerrado"
                    End If

                    Dim indFacturas As XmlDocument = New XmlDocument
                    Dim indPeriodos As String = IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, nombreDOCINDICE)

                    'Si no existe el indice de periodos, se crea
                    If Not IO.File.Exists(indPeriodos) Then
                        ' Without an index, the period folder is created and the index starts from
                        ' the indPeriodos resource, as in incluirIndicePeriodos.
                        IO.Directory.CreateDirectory(IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, periodoLiquidacion.Fecha))
                        indFacturas.LoadXml(My.Resources.ResourceManager.GetString("indPeriodos"))
                    Else
                        indFacturas.Load(indPeriodos)
                    End If


                    Dim FacturaCerradaXml As New XmlDocument
                    FacturaCerradaXml.Load(periodoLiquidacion.RutaXML)

                    ' The index receives the signed file's path and the period's original file as
                    ' the document.
                    signPDF.CrearIndPeriodos(indFacturas, cuentaExSignPdf, periodoLiquidacion.Fecha, rutacarpeta, indPeriodos, FacturaCerradaXml, False)

                    'Crear archivos para la integración con DigiFactStoraga
                    Dim indexFacturasPeriodoXML As New XmlDocument

                    Dim RutaIndexFacturasPeriodoXML As String = IO.Path.Combine(FuncionesDigiFactIn.Configuracion.Procesadas, cuentaEx.NIF, periodoLiquidacion.Fecha, "XmlIntegracion.xml")
                    indexFacturasPeriodoXML.LoadXml(My.Resources.ResourceManager.GetString("xmlIntegracion"))
                    ' The integration document starts from the xmlIntegracion resource template on
                    ' each signing and is passed XmlIntegracion.xml in the period folder as its
                    ' path.
                    signPDF.CrearXMLIntegracion(indexFacturasPeriodoXML, cuentaExSignPdf, rutacarpeta, RutaIndexFacturasPeriodoXML)
                Else
                    CUserFact.MensajesError = signPDF.lastError
                    M_Global.MostrarErrores()

                End If

            End If

        Next row

        M_Global.terminarEsperaPlain()
        cargarPeriodos()

        Return True

    End Function

    ''' <summary>
    ''' Any of the three filter boxes reloads the grid.
    ''' </summary>
    Private Sub cb_CheckedChanged(sender As Object, e As EventArgs) Handles cbAbiertas.CheckedChanged, cbCerradas.CheckedChanged, cbSemi.CheckedChanged
        cargarPeriodos()
    End Sub

    ''' <summary>
    ''' Deletes the checked periods that are open (Estado 0 in column 3). The period file is removed
    ''' and its index entries are set to -99 by actualizarPeriodo. Rows in other states are left
    ''' alone, and each row's error is shown on its own.
    ''' </summary>
    Private Sub ClicEliminarPeriodo(sender As Object, e As EventArgs) Handles bEliminarPeriodo.Click
        For Each row As DataGridViewRow In dgvPeriodos.Rows
            If row.Cells(row.Cells.Count - 1).Value = True Then

                Try
                    Dim periodoActual As String = row.Cells(0).Value
                    If row.Cells(3).Value = 0 Then

                        Dim cuentaactual As ItemEmpresa = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa)
                        Dim cuentaEx As CCuentaExplotacion = FuncionesDigiFactIn.CuentasExplotacion.Where(Function(m) m.NIF = cuentaactual.Empresa.NIF).FirstOrDefault
                        If cmbTipoDocumento.Items(cmbTipoDocumento.SelectedIndex) = "Nota de Gasto Certificada" Then
                            FuncionesDigiFactIn.Configuracion.FacturasONotas = 0
                        End If
                        Dim periodo As CPeriodoLiquidacion = FuncionesDigiFactIn.ObtenerPeriodos(cuentaEx).Where(Function(f) f.Fecha = periodoActual And f.Estado = 0).FirstOrDefault

                        Dim file As New XmlDocument
                        ' Because the file is loaded first, one that cannot be read as XML is
                        ' reported and left in place.
                        file.Load(periodo.RutaXML)

                        For Each nodo As XmlNode In file.Item("FACTURAS")
                            If nodo.Name = "FACTURA" Then

                            End If
                        Next
                        IO.File.Delete(periodo.RutaXML)

                        ' An entry at -99 matches none of the states cargarPeriodos displays.
                        actualizarPeriodo(periodoActual, cuentaEx.NIF, -99)

                    End If
                Catch ex As Exception
                    CUserFact.MensajesError = ex.Message
                    M_Global.MostrarErrores()

                End Try

            End If

        Next

        cargarPeriodos()
    End Sub

    ''' <summary>
    ''' The close is cancelled and ExitThread ends the message loop of the form's thread, so closing
    ''' this form ends that loop rather than only hiding the window.
    ''' </summary>
    Private Sub FrmGestionPeriodosCerrados_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        e.Cancel = True
        Application.ExitThread()
    End Sub
End Class
