Partial Class CntrlEditImaging
    Inherits System.Windows.Forms.UserControl

    Private WithEvents bordeCntrlEdit As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents tsBarControles As System.Windows.Forms.ToolStrip
    Private WithEvents CmdPagAnterior As System.Windows.Forms.ToolStripButton
    Private WithEvents tslbNumeropagina As System.Windows.Forms.ToolStripLabel
    Private WithEvents CmdPagSiguiente As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepNumPagina As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnGirarIzq As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnGirarDer As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepZoom As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnAumentarZoom As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnDisminuirZoom As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnCancelarZoom As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnZoomToSelection As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepAmpliarZona As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnAmpliarZona As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnAjusteZoomVertical As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepZonaOCR As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnPunteroSeleccionar As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnPunteroScroll As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepnotastif As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnInsertarNota As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnInsertarSello As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepCopiar As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnCopiarPortaPapeles As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnCopiarComoTexto As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepcortarEliminar As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnCortar As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnEliminar As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepguardar As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnGuardarCambios As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnGuardarComo As System.Windows.Forms.ToolStripButton

    Private WithEvents tssepProgramas As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnInsertarEnWord As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnEditarImagen As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepReescaneo As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnVerTexto As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnReescanear As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepImprimirAyuda As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbtnImprimir As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnAyuda As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnCrearZonaOCR As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnEliTodasZonas As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnEliUltimaZona As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbtnVerOcultarZonas As System.Windows.Forms.ToolStripButton
    Private WithEvents tssepCursores As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tstbNumeroPagina As System.Windows.Forms.ToolStripTextBox
    Private WithEvents tsbtnSeleccionarTodasZonas As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditImageWpfHost As Windows.Forms.Integration.ElementHost

    Public Event CambiarNombre As CambiarNombreEventHandler
End Class
