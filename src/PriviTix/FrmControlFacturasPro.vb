<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Any error in this method is swallowed and execution goes on with the next statement, so
        ' MyBase.Dispose still runs even if disposing the shapes or components fails. Such
        ' failures are silent.
        On Error Resume Next
        If disposing Then
            ' Only ShapeContainer1 and its shapes are released here, before the designer
            ' components.
            Me.DisposeShapeContainer(Me.ShapeContainer1)
        End If
        ' components stays Nothing when the designer created no components, so it is checked
        ' before use.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer


    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        Dim lShapes As List(Of Microsoft.VisualBasic.PowerPacks.Shape)
        ' A Nothing container is skipped entirely.
        If Not (AShapeContainer Is Nothing) Then
            If Not (AShapeContainer.Shapes Is Nothing) Then
                lShapes = New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                ' The shapes are copied out first because Clear empties the collection. After that
                ' they could no longer be enumerated to dispose each one.
                For Each lShape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                    lShapes.Add(lShape)
                Next
                AShapeContainer.Shapes.Clear()
                ' The collection itself is disposed only once it is empty. Each shape is then
                ' disposed from the copy.
                AShapeContainer.Shapes.Dispose()
                For Each lShape As Microsoft.VisualBasic.PowerPacks.Shape In lShapes
                    lShape.Dispose()
                Next
            End If
            ' The container is disposed even when its Shapes collection is Nothing.
            AShapeContainer.Dispose()
        End If
    End Sub


#Region " Código generado por el Diseñador de Windows Forms "

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.


#End Region

    ''' <summary>
    ''' With no As clause, this constant takes Integer from its literal.
    ''' </summary>
    Const C_TOP_PNZONAS = 31


    Private Proveedor As DLLCOM.CProveedor
    Private TipoDoc As DLLCOM.CTipoDocumento
    Private Factura As DLLCOM.CFactura

    Private Centro_Sel As DLLCOM.CCuentaExplotacion.CCentro

    Private bEditandoProveedor As Boolean
    Private bEditandoCuenta As Boolean
    Private bProcesandoCCC As Boolean

    Private bSeleccionRectangulo As Boolean
    Private markeando As Boolean
    Private lbInfZonasManuales As Label
    Private lbInfDatosCalc As Label

    Private bDesplazarBarra As Boolean
    Private bYaDesplazado As Boolean

    Private nHerramientaEdicion As Integer

    ''' <summary>
    ''' Boolean fields start False, so each of these flags reads False until the form sets it.
    ''' </summary>
    Private bOCRCompletado As Boolean
    Private bRegistrarPosOCR As Boolean

    Private bCambiandoCentroAdm As Boolean

    Private bCopiaPPRapida As Boolean       ' Para establecer el modo de copia rápida de plantillas
    ''' <summary>
    ''' Its -1 and zone-number states are set by code, not by this declaration.
    ''' </summary>
    Private nZonaCopiaRapida As Integer     ' -1 Habilitamos este modo de funcionamiento, > -1 guardamos la zona gráfica que estamos utilizando para la copia

    ''' <summary>
    ''' These arrays are Nothing until assigned or ReDim'd, so indexing them or calling UBound on
    ''' them before that throws.
    ''' </summary>
    Private ImagenesRealizadas() As Boolean
    Private ImagenesTIFF() As String
    Private CertificadoPDF() As String

    Private itImagenes As Integer
    Private itImgPasada As Integer

    Private itZonas As Integer

    Private bContinuaMarcando As Boolean
    Private bProveedorOCR As Boolean
    Private bIniciado As Boolean

    Private bIniciadoAutoProvOCR As Boolean
    Private bContinuaAutoOCR As Boolean

    ''' <summary>
    ''' Nothing until filled, like the arrays above. Code reading it must allow for a Nothing array.
    ''' </summary>
    Private NifsCandidatos() As SNifCandidato
    Private ArchOCRAutoProv As String
    Private DatoProvEncontrado As SIdentificadorAutoProv
    Private ListaNegraProveedores() As DLLCOM.CProveedor

    Private bRealizandoDetectProveedores As Boolean

    Private zNumerRegIVA As String

#Region " PosIniciales del Formulario "

    ' Distancia que tiene la cabecera del formulario desde el borde superior en tiempo de diseno
    Private Const C_Tope_Info As Integer = 177
    ' Tamaño que tiene la información que se visualiza en cabecera del formulario en tiempo de diseno
    Private Const C_Tamaño_Info As Integer = 166
    ' Tamaño que tenga el borde que rodea el cuadro de información en tiempo de diseno
    Private Const C_Tamaño_BordeInfo As Integer = 168
    ' Tope Que tiene el boton de desplazamiento del formulario en tiempo de diseno
    Private Const C_Tope_btnDesp1 As Integer = 289
    ' Tamaño mínimo de ancho que queremos dar al panel derecho.
    Private Const C_MinimoTamañoPnDerecha As Integer = 289
    ' Left Inicial del panel derecho
    Private Const C_LeftPnDerecha As Integer = 296


#End Region

#Region " Variables del Formulario "


    ''' <summary>
    ''' Visual Basic names ignore case, so these differ from bYaDesplazado and bDesplazarBarra only
    ''' by the trailing 1.
    ''' </summary>
    Private bYaDesplazado1 As Boolean
    Private bDesplazarbarra1 As Boolean


#End Region

End Class
