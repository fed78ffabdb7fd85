<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEdCuentasExplotacion
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then DisposeShapeContainer(ShapeContainer1)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        Dim lfor As System.Collections.Generic.List(Of Microsoft.VisualBasic.PowerPacks.Shape)
        If Not AShapeContainer Is Nothing Then
            If Not AShapeContainer.Shapes Is Nothing Then
                lfor = New System.Collections.Generic.List(Of Microsoft.VisualBasic.PowerPacks.Shape)()
                For Each lShape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                    lfor.Add(lShape)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()
                For Each lShape As Microsoft.VisualBasic.PowerPacks.Shape In lfor
                    lShape.Dispose()
                Next
            End If
            AShapeContainer.Dispose()
        End If
    End Sub
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEdCuentasExplotacion))
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.rctNombreNif = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.cmbCuentasExplotacion = New System.Windows.Forms.ComboBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.lbTipoPersona = New System.Windows.Forms.Label()
        Me.cmbTipoPersona = New System.Windows.Forms.ComboBox()
        Me.cmbPeriodoImpositivo = New System.Windows.Forms.ComboBox()
        Me.lbPeriodoImpositivo = New System.Windows.Forms.Label()
        Me.lbNif = New System.Windows.Forms.Label()
        Me.txtNif = New System.Windows.Forms.TextBox()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.lbNombre = New System.Windows.Forms.Label()
        Me.txtDireccion = New System.Windows.Forms.TextBox()
        Me.lbDireccion = New System.Windows.Forms.Label()
        Me.txtCodPostal = New System.Windows.Forms.TextBox()
        Me.lbCodPostal = New System.Windows.Forms.Label()
        Me.txtCiudad = New System.Windows.Forms.TextBox()
        Me.lbCiudad = New System.Windows.Forms.Label()
        Me.txtProvincia = New System.Windows.Forms.TextBox()
        Me.lbProvincia = New System.Windows.Forms.Label()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnAnnadir = New System.Windows.Forms.Button()
        Me.PctAyuda = New System.Windows.Forms.PictureBox()
        Me.btnCentros = New System.Windows.Forms.Button()
        Me.btnDatos = New System.Windows.Forms.Button()
        Me.btnNombreNif = New System.Windows.Forms.Button()
        Me.lbNombreNif = New System.Windows.Forms.Label()
        Me.CmbCuentaExplotacionNombre = New System.Windows.Forms.ComboBox()
        Me.ctMenuXNif = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnPorNombre = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkCuentaPorDefecto = New System.Windows.Forms.CheckBox()
        Me.btnImportarCuentaEx = New System.Windows.Forms.Button()
        Me.cmbPais = New System.Windows.Forms.ComboBox()
        Me.lbPais = New System.Windows.Forms.Label()
        Me.btnNif = New System.Windows.Forms.Button()
        Me.btnPlugins = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctMenuXNif.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.rctNombreNif, Me.LineShape2, Me.bordeDatos, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'rctNombreNif
        '
        resources.ApplyResources(Me.rctNombreNif, "rctNombreNif")
        Me.rctNombreNif.Name = "rctNombreNif"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'bordeDatos
        '
        resources.ApplyResources(Me.bordeDatos, "bordeDatos")
        Me.bordeDatos.Name = "RectangleShape1"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'cmbCuentasExplotacion
        '
        resources.ApplyResources(Me.cmbCuentasExplotacion, "cmbCuentasExplotacion")
        Me.cmbCuentasExplotacion.FormattingEnabled = True
        Me.cmbCuentasExplotacion.Name = "cmbCuentasExplotacion"
        Me.cmbCuentasExplotacion.Sorted = True
        '
        'lbTitulo
        '
        resources.ApplyResources(Me.lbTitulo, "lbTitulo")
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.Name = "lbTitulo"
        '
        'lbTipoPersona
        '
        resources.ApplyResources(Me.lbTipoPersona, "lbTipoPersona")
        Me.lbTipoPersona.Name = "lbTipoPersona"
        Me.lbTipoPersona.Tag = "1"
        '
        'cmbTipoPersona
        '
        Me.cmbTipoPersona.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbTipoPersona.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbTipoPersona.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.cmbTipoPersona, "cmbTipoPersona")
        Me.cmbTipoPersona.FormattingEnabled = True
        Me.cmbTipoPersona.Name = "cmbTipoPersona"
        Me.cmbTipoPersona.Tag = "1"
        '
        'cmbPeriodoImpositivo
        '
        Me.cmbPeriodoImpositivo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPeriodoImpositivo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        resources.ApplyResources(Me.cmbPeriodoImpositivo, "cmbPeriodoImpositivo")
        Me.cmbPeriodoImpositivo.FormattingEnabled = True
        Me.cmbPeriodoImpositivo.Items.AddRange(New Object() {resources.GetString("cmbPeriodoImpositivo.Items"), resources.GetString("cmbPeriodoImpositivo.Items1")})
        Me.cmbPeriodoImpositivo.Name = "cmbPeriodoImpositivo"
        Me.cmbPeriodoImpositivo.Tag = "1"
        '
        'lbPeriodoImpositivo
        '
        resources.ApplyResources(Me.lbPeriodoImpositivo, "lbPeriodoImpositivo")
        Me.lbPeriodoImpositivo.Name = "lbPeriodoImpositivo"
        Me.lbPeriodoImpositivo.Tag = "1"
        '
        'lbNif
        '
        resources.ApplyResources(Me.lbNif, "lbNif")
        Me.lbNif.Name = "lbNif"
        Me.lbNif.Tag = "1"
        '
        'txtNif
        '
        Me.txtNif.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtNif, "txtNif")
        Me.txtNif.Name = "txtNif"
        Me.txtNif.ReadOnly = True
        Me.txtNif.Tag = "1"
        '
        'txtNombre
        '
        resources.ApplyResources(Me.txtNombre, "txtNombre")
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Tag = "1"
        '
        'lbNombre
        '
        resources.ApplyResources(Me.lbNombre, "lbNombre")
        Me.lbNombre.Name = "lbNombre"
        Me.lbNombre.Tag = "1"
        '
        'txtDireccion
        '
        resources.ApplyResources(Me.txtDireccion, "txtDireccion")
        Me.txtDireccion.Name = "txtDireccion"
        Me.txtDireccion.Tag = "1"
        '
        'lbDireccion
        '
        resources.ApplyResources(Me.lbDireccion, "lbDireccion")
        Me.lbDireccion.Name = "lbDireccion"
        Me.lbDireccion.Tag = "1"
        '
        'txtCodPostal
        '
        resources.ApplyResources(Me.txtCodPostal, "txtCodPostal")
        Me.txtCodPostal.Name = "txtCodPostal"
        Me.txtCodPostal.Tag = "1"
        '
        'lbCodPostal
        '
        resources.ApplyResources(Me.lbCodPostal, "lbCodPostal")
        Me.lbCodPostal.Name = "lbCodPostal"
        Me.lbCodPostal.Tag = "1"
        '
        'txtCiudad
        '
        resources.ApplyResources(Me.txtCiudad, "txtCiudad")
        Me.txtCiudad.Name = "txtCiudad"
        Me.txtCiudad.Tag = "1"
        '
        'lbCiudad
        '
        resources.ApplyResources(Me.lbCiudad, "lbCiudad")
        Me.lbCiudad.Name = "lbCiudad"
        Me.lbCiudad.Tag = "1"
        '
        'txtProvincia
        '
        resources.ApplyResources(Me.txtProvincia, "txtProvincia")
        Me.txtProvincia.Name = "txtProvincia"
        Me.txtProvincia.Tag = "1"
        '
        'lbProvincia
        '
        resources.ApplyResources(Me.lbProvincia, "lbProvincia")
        Me.lbProvincia.Name = "lbProvincia"
        Me.lbProvincia.Tag = "1"
        '
        'btnGuardar
        '
        resources.ApplyResources(Me.btnGuardar, "btnGuardar")
        Me.btnGuardar.Image = Global.PriviTix.My.Resources.Resources.checkN
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Tag = "1"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        resources.ApplyResources(Me.btnEliminar, "btnEliminar")
        Me.btnEliminar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnEliminar.Image = Global.PriviTix.My.Resources.Resources.cancelar_4_rojo_24
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Tag = "1"
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'btnAnnadir
        '
        resources.ApplyResources(Me.btnAnnadir, "btnAnnadir")
        Me.btnAnnadir.Image = Global.PriviTix.My.Resources.Resources.add_4_azul16
        Me.btnAnnadir.Name = "btnAnnadir"
        Me.btnAnnadir.Tag = "1"
        Me.btnAnnadir.UseVisualStyleBackColor = True
        '
        'PctAyuda
        '
        resources.ApplyResources(Me.PctAyuda, "PctAyuda")
        Me.PctAyuda.Image = Global.PriviTix.My.Resources.Resources.ayudaN
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.TabStop = False
        '
        'btnCentros
        '
        resources.ApplyResources(Me.btnCentros, "btnCentros")
        Me.btnCentros.Name = "btnCentros"
        Me.btnCentros.Tag = "1"
        Me.btnCentros.UseVisualStyleBackColor = True
        '
        'btnDatos
        '
        resources.ApplyResources(Me.btnDatos, "btnDatos")
        Me.btnDatos.Name = "btnDatos"
        Me.btnDatos.Tag = "1"
        Me.btnDatos.UseVisualStyleBackColor = True
        '
        'btnNombreNif
        '
        resources.ApplyResources(Me.btnNombreNif, "btnNombreNif")
        Me.btnNombreNif.Image = Global.PriviTix.My.Resources.Resources.bullet_arrow_down
        Me.btnNombreNif.Name = "btnNombreNif"
        Me.btnNombreNif.UseVisualStyleBackColor = True
        '
        'lbNombreNif
        '
        resources.ApplyResources(Me.lbNombreNif, "lbNombreNif")
        Me.lbNombreNif.Name = "lbNombreNif"
        '
        'CmbCuentaExplotacionNombre
        '
        Me.CmbCuentaExplotacionNombre.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CmbCuentaExplotacionNombre.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        resources.ApplyResources(Me.CmbCuentaExplotacionNombre, "CmbCuentaExplotacionNombre")
        Me.CmbCuentaExplotacionNombre.FormattingEnabled = True
        Me.CmbCuentaExplotacionNombre.Name = "CmbCuentaExplotacionNombre"
        Me.CmbCuentaExplotacionNombre.Sorted = True
        '
        'ctMenuXNif
        '
        Me.ctMenuXNif.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnPorNombre})
        Me.ctMenuXNif.Name = "ctMenuXNif"
        Me.ctMenuXNif.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ctMenuXNif.ShowImageMargin = False
        resources.ApplyResources(Me.ctMenuXNif, "ctMenuXNif")
        '
        'tsmnPorNombre
        '
        Me.tsmnPorNombre.Name = "tsmnPorNombre"
        resources.ApplyResources(Me.tsmnPorNombre, "tsmnPorNombre")
        '
        'chkCuentaPorDefecto
        '
        resources.ApplyResources(Me.chkCuentaPorDefecto, "chkCuentaPorDefecto")
        Me.chkCuentaPorDefecto.BackColor = System.Drawing.Color.Transparent
        Me.chkCuentaPorDefecto.Name = "chkCuentaPorDefecto"
        Me.chkCuentaPorDefecto.Tag = "1"
        Me.chkCuentaPorDefecto.UseVisualStyleBackColor = False
        '
        'btnImportarCuentaEx
        '
        resources.ApplyResources(Me.btnImportarCuentaEx, "btnImportarCuentaEx")
        Me.btnImportarCuentaEx.Image = Global.PriviTix.My.Resources.Resources.importarN_16
        Me.btnImportarCuentaEx.Name = "btnImportarCuentaEx"
        Me.btnImportarCuentaEx.UseVisualStyleBackColor = True
        '
        'cmbPais
        '
        Me.cmbPais.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPais.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        resources.ApplyResources(Me.cmbPais, "cmbPais")
        Me.cmbPais.FormattingEnabled = True
        Me.cmbPais.Name = "cmbPais"
        Me.cmbPais.Tag = "1"
        '
        'lbPais
        '
        resources.ApplyResources(Me.lbPais, "lbPais")
        Me.lbPais.Name = "lbPais"
        Me.lbPais.Tag = "1"
        '
        'btnNif
        '
        resources.ApplyResources(Me.btnNif, "btnNif")
        Me.btnNif.Name = "btnNif"
        Me.btnNif.Tag = "1"
        Me.btnNif.UseVisualStyleBackColor = True
        '
        'btnPlugins
        '
        resources.ApplyResources(Me.btnPlugins, "btnPlugins")
        Me.btnPlugins.Name = "btnPlugins"
        Me.btnPlugins.Tag = "1"
        Me.btnPlugins.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'FrmEdCuentasExplotacion
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnPlugins)
        Me.Controls.Add(Me.btnNif)
        Me.Controls.Add(Me.cmbPais)
        Me.Controls.Add(Me.lbPais)
        Me.Controls.Add(Me.btnImportarCuentaEx)
        Me.Controls.Add(Me.CmbCuentaExplotacionNombre)
        Me.Controls.Add(Me.btnNombreNif)
        Me.Controls.Add(Me.lbNombreNif)
        Me.Controls.Add(Me.btnDatos)
        Me.Controls.Add(Me.btnCentros)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.btnAnnadir)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.txtProvincia)
        Me.Controls.Add(Me.lbProvincia)
        Me.Controls.Add(Me.txtCiudad)
        Me.Controls.Add(Me.lbCiudad)
        Me.Controls.Add(Me.txtCodPostal)
        Me.Controls.Add(Me.lbCodPostal)
        Me.Controls.Add(Me.txtDireccion)
        Me.Controls.Add(Me.lbDireccion)
        Me.Controls.Add(Me.txtNombre)
        Me.Controls.Add(Me.lbNombre)
        Me.Controls.Add(Me.txtNif)
        Me.Controls.Add(Me.lbNif)
        Me.Controls.Add(Me.cmbPeriodoImpositivo)
        Me.Controls.Add(Me.lbPeriodoImpositivo)
        Me.Controls.Add(Me.cmbTipoPersona)
        Me.Controls.Add(Me.lbTipoPersona)
        Me.Controls.Add(Me.cmbCuentasExplotacion)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.chkCuentaPorDefecto)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmEdCuentasExplotacion"
        Me.TopMost = True
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctMenuXNif.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbCuentasExplotacion As System.Windows.Forms.ComboBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents lbTipoPersona As System.Windows.Forms.Label
    Friend WithEvents cmbTipoPersona As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPeriodoImpositivo As System.Windows.Forms.ComboBox
    Friend WithEvents lbPeriodoImpositivo As System.Windows.Forms.Label
    Friend WithEvents lbNif As System.Windows.Forms.Label
    Friend WithEvents txtNif As System.Windows.Forms.TextBox
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents lbNombre As System.Windows.Forms.Label
    Friend WithEvents txtDireccion As System.Windows.Forms.TextBox
    Friend WithEvents lbDireccion As System.Windows.Forms.Label
    Friend WithEvents txtCodPostal As System.Windows.Forms.TextBox
    Friend WithEvents lbCodPostal As System.Windows.Forms.Label
    Friend WithEvents txtCiudad As System.Windows.Forms.TextBox
    Friend WithEvents lbCiudad As System.Windows.Forms.Label
    Friend WithEvents txtProvincia As System.Windows.Forms.TextBox
    Friend WithEvents lbProvincia As System.Windows.Forms.Label
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnAnnadir As System.Windows.Forms.Button
    Friend WithEvents PctAyuda As System.Windows.Forms.PictureBox
    Friend WithEvents btnCentros As System.Windows.Forms.Button
    Friend WithEvents btnDatos As System.Windows.Forms.Button
    Friend WithEvents btnNombreNif As System.Windows.Forms.Button
    Friend WithEvents lbNombreNif As System.Windows.Forms.Label
    Friend WithEvents CmbCuentaExplotacionNombre As System.Windows.Forms.ComboBox
    Friend WithEvents ctMenuXNif As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmnPorNombre As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkCuentaPorDefecto As System.Windows.Forms.CheckBox
    Friend WithEvents btnImportarCuentaEx As System.Windows.Forms.Button
    Friend WithEvents cmbPais As System.Windows.Forms.ComboBox
    Friend WithEvents lbPais As System.Windows.Forms.Label
    Friend WithEvents btnNif As System.Windows.Forms.Button
    Friend WithEvents btnPlugins As System.Windows.Forms.Button
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents rctNombreNif As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
