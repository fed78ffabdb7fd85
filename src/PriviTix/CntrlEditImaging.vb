Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.PowerPacks
Imports TorneTra.MetodosMultihilo
Imports NtnDocDigitizerNetF
Imports melleTia
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports ObneRel
Imports System.Runtime.InteropServices
Imports FreeImageAPI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class CntrlEditImaging
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base Dispose run even when releasing the components throws, so the
        ' base class still frees its handles; the exception then propagates after it.
        Try
            ' Owned components are released only on an explicit Dispose call, never from the
            ' finalizer path, where disposing is False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The inner Try swallows any exception from the base Dispose, so nothing thrown there
            ' leaves this method.
            Try
                MyBase.Dispose(disposing)
            Catch
            End Try
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared without WithEvents, so Handles clauses cannot bind to this control's events; any
    ''' handler must be attached with AddHandler and detached with RemoveHandler.
    ''' </summary>
    Friend EditImageWpf As garlaVik.UserControlEditImage

    Private bDibujadoRectangulo As Boolean
    Private bRecorteRectangulo As Boolean
    Private bSeleccionRectangulo As Boolean
    Private bSelloPuesto As Boolean

    Private strDirArchiSeleccionado As String

    ''' <summary>
    ''' Herramienta de edicion seleccionada, 0= Puntero de seleccion 
    ''' 1= Puntero de desplazamiento o scroll 
    ''' 2= Recorte de parte seleccionada 
    ''' ----------------------------------- 
    ''' </summary>
    ''' <remarks></remarks>
    Private nHerramientaEdicion As Integer

    Private bCopiaAlPortapapeles As Boolean

    Private m_Anotaciones As ColAnotaciones

    Private bZonasVisibles As Boolean
    Private OCRTodasAnotaciones As Boolean
    Private PorPortaPapeles As Boolean
    ''' <summary>
    ''' Ńúmero de anotaciones leidas por la OCR
    ''' ----------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    Private nAnotacionesOCR As Integer
    ''' <summary>
    ''' Mientras se hace el OCR a varios archivos o porPortapapeles o por Call Center 
    ''' ----------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    Private bAtravesArchivo As Boolean
    ''' <summary>
    ''' Variables necesarias para leer una lista de archivos por Call Center
    ''' ------------------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    Private strPaginasRestantes As String
    ''' <summary>
    ''' These start as Nothing, so calling a string method on one before it is assigned throws a
    ''' NullReferenceException.
    ''' </summary>
    Private strArchivoSalida As String
    Private strArchivoAnt As String
    Private strArchivoAct As String

    Private bOCRRealizadoTodasPaginas As Boolean

    ''' <summary>
    ''' Public and writable from outside the control, starting at 0 for each new instance.
    ''' </summary>
    Public YaseHechoOCRCognitivoPorZonas As Integer

    Private nMarcaCercada As Integer
    Private nMarcaCercadaY As Integer

    Private bCreadaByN As Boolean
    ''' <summary>
    ''' true se hacen los procesos despues de la copia tecto de fores manual
    ''' </summary>
    Private m_AutomaticoCopiaTexto As Boolean

    Private m_EliminandoNotas As Boolean
    ''' <summary>
    ''' ultimo zon
    ''' </summary>
    ''' <remarks></remarks>
    Friend UltimoZoomSeleccionado As garlaVik.EnumAjusteImagen

    ''' <summary>
    ''' Nothing until the array is created, so it must be assigned or ReDim'd before any element is
    ''' read.
    ''' </summary>
    Friend ZonasOcrRecalculadas() As Boolean

    Friend pUnirConceptos As String
    Friend pResultadoOCRConceptos As TorneTra.ResultadoOcr

    Private _CurrentResultQueryJsonOcrCompleto As usemelleTia

#Region "Impresora"
    ''' <summary>
    ''' A form field rather than a local, so the image and the page counters below keep their values
    ''' between calls.
    ''' </summary>
    Private m_Image As Image
    Private m_CurrentPage As Integer
    Private m_PageCount As Integer


#End Region


End Class
