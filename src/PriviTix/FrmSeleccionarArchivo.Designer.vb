<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSeleccionarArchivo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSeleccionarArchivo))
        Me.lstbArchivos = New Microsoft.VisualBasic.Compatibility.VB6.FileListBox()
        Me.cmbDiscos = New Microsoft.VisualBasic.Compatibility.VB6.DriveListBox()
        Me.twDirectorios = New Microsoft.VisualBasic.Compatibility.VB6.DirListBox()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdAceptar = New System.Windows.Forms.Button()
        Me.pnDisplay = New System.Windows.Forms.Panel()
        Me.btnDesplazamiento1 = New System.Windows.Forms.Button()
        Me.pnSelecArchivo = New System.Windows.Forms.Panel()
        Me.btnDesplazamiento2 = New System.Windows.Forms.Button()
        Me.pnImaging = New System.Windows.Forms.Panel()
        Me.CntrlEditImaging1 = New CntrlEditImaging()
        Me.pnDisplay.SuspendLayout()
        Me.pnSelecArchivo.SuspendLayout()
        Me.pnImaging.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstbArchivos
        '
        resources.ApplyResources(Me.lstbArchivos, "lstbArchivos")
        Me.lstbArchivos.BackColor = System.Drawing.Color.White
        Me.lstbArchivos.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstbArchivos.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstbArchivos.FormattingEnabled = True
        Me.lstbArchivos.Name = "lstbArchivos"
        Me.lstbArchivos.Pattern = "*.TIF;*.TIFF"
        '
        'cmbDiscos
        '
        resources.ApplyResources(Me.cmbDiscos, "cmbDiscos")
        Me.cmbDiscos.BackColor = System.Drawing.Color.White
        Me.cmbDiscos.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbDiscos.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbDiscos.FormattingEnabled = True
        Me.cmbDiscos.Name = "cmbDiscos"
        '
        'twDirectorios
        '
        resources.ApplyResources(Me.twDirectorios, "twDirectorios")
        Me.twDirectorios.BackColor = System.Drawing.Color.White
        Me.twDirectorios.Cursor = System.Windows.Forms.Cursors.Default
        Me.twDirectorios.ForeColor = System.Drawing.SystemColors.WindowText
        Me.twDirectorios.FormattingEnabled = True
        Me.twDirectorios.Name = "twDirectorios"
        '
        'CmdSalir
        '
        resources.ApplyResources(Me.CmdSalir, "CmdSalir")
        Me.CmdSalir.Image = My.Resources.Resources.cancelar
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'CmdAceptar
        '
        resources.ApplyResources(Me.CmdAceptar, "CmdAceptar")
        Me.CmdAceptar.Image = My.Resources.Resources.procesardoc
        Me.CmdAceptar.Name = "CmdAceptar"
        Me.CmdAceptar.UseVisualStyleBackColor = True
        '
        'pnDisplay
        '
        resources.ApplyResources(Me.pnDisplay, "pnDisplay")
        Me.pnDisplay.Controls.Add(Me.btnDesplazamiento1)
        Me.pnDisplay.Controls.Add(Me.pnSelecArchivo)
        Me.pnDisplay.Controls.Add(Me.pnImaging)
        Me.pnDisplay.Name = "pnDisplay"
        '
        'btnDesplazamiento1
        '
        resources.ApplyResources(Me.btnDesplazamiento1, "btnDesplazamiento1")
        Me.btnDesplazamiento1.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.btnDesplazamiento1.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.btnDesplazamiento1.Name = "btnDesplazamiento1"
        Me.btnDesplazamiento1.UseVisualStyleBackColor = True
        '
        'pnSelecArchivo
        '
        resources.ApplyResources(Me.pnSelecArchivo, "pnSelecArchivo")
        Me.pnSelecArchivo.Controls.Add(Me.btnDesplazamiento2)
        Me.pnSelecArchivo.Controls.Add(Me.twDirectorios)
        Me.pnSelecArchivo.Controls.Add(Me.cmbDiscos)
        Me.pnSelecArchivo.Controls.Add(Me.lstbArchivos)
        Me.pnSelecArchivo.Name = "pnSelecArchivo"
        '
        'btnDesplazamiento2
        '
        resources.ApplyResources(Me.btnDesplazamiento2, "btnDesplazamiento2")
        Me.btnDesplazamiento2.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.btnDesplazamiento2.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.btnDesplazamiento2.Name = "btnDesplazamiento2"
        Me.btnDesplazamiento2.UseVisualStyleBackColor = True
        '
        'pnImaging
        '
        resources.ApplyResources(Me.pnImaging, "pnImaging")
        Me.pnImaging.Controls.Add(Me.CntrlEditImaging1)
        Me.pnImaging.Name = "pnImaging"
        '
        'CntrlEditImaging1
        '
        Me.CntrlEditImaging1.AutomaticoCopiaTexto = False
        resources.ApplyResources(Me.CntrlEditImaging1, "CntrlEditImaging1")
        Me.CntrlEditImaging1.LZonasPlaV4Pagina = Nothing
        Me.CntrlEditImaging1.Name = "CntrlEditImaging1"
        Me.CntrlEditImaging1.ResultadoOCRCompleto = Nothing
        Me.CntrlEditImaging1.RutaPlantillaActual = Nothing
        '
        'FrmSeleccionarArchivo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.Controls.Add(Me.pnDisplay)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdAceptar)
        Me.Name = "FrmSeleccionarArchivo"
        Me.TopMost = True
        Me.pnDisplay.ResumeLayout(False)
        Me.pnSelecArchivo.ResumeLayout(False)
        Me.pnImaging.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents lstbArchivos As Microsoft.VisualBasic.Compatibility.VB6.FileListBox
    Public WithEvents cmbDiscos As Microsoft.VisualBasic.Compatibility.VB6.DriveListBox
    Public WithEvents twDirectorios As Microsoft.VisualBasic.Compatibility.VB6.DirListBox
    Friend WithEvents CmdAceptar As System.Windows.Forms.Button
    Friend WithEvents CmdSalir As System.Windows.Forms.Button
    Friend WithEvents pnDisplay As System.Windows.Forms.Panel
    Friend WithEvents pnImaging As System.Windows.Forms.Panel
    Friend WithEvents pnSelecArchivo As System.Windows.Forms.Panel
    Friend WithEvents btnDesplazamiento1 As System.Windows.Forms.Button
    Friend WithEvents btnDesplazamiento2 As System.Windows.Forms.Button
    Friend WithEvents CntrlEditImaging1 As CntrlEditImaging
End Class
