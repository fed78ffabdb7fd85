<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEdProveedores
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                DisposeShapeContainer(Me.ShapeContainer1)
            End If
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        Try
            If AShapeContainer IsNot Nothing Then
                If AShapeContainer.Shapes IsNot Nothing Then
                    Dim oList As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                    For Each oShape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                        oList.Add(oShape)
                    Next
                    AShapeContainer.Shapes.Clear()
                    AShapeContainer.Shapes.Dispose()
                    For Each oShape As Microsoft.VisualBasic.PowerPacks.Shape In oList
                        oShape.Dispose()
                    Next
                End If
                AShapeContainer.Dispose()
            End If
        Catch
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEdProveedores))
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.rctNombreNif = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.bordeDatos = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.cmbProveedores = New System.Windows.Forms.ComboBox()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.lbTipoPersona = New System.Windows.Forms.Label()
        Me.cmbTipoPersona = New System.Windows.Forms.ComboBox()
        Me.cmbTipoResidencia = New System.Windows.Forms.ComboBox()
        Me.lbTipoResidencia = New System.Windows.Forms.Label()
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
        Me.btnCCC = New System.Windows.Forms.Button()
        Me.lbNombreNif = New System.Windows.Forms.Label()
        Me.cmbProveedoresNombre = New System.Windows.Forms.ComboBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.btnNombreNif = New System.Windows.Forms.Button()
        Me.ctMenuXNif = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnPorNombre = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDatos = New System.Windows.Forms.Button()
        Me.btnImportarProveedores = New System.Windows.Forms.Button()
        Me.lbPais = New System.Windows.Forms.Label()
        Me.cmbPais = New System.Windows.Forms.ComboBox()
        Me.btnNif = New System.Windows.Forms.Button()
        Me.lbTieneFactReg = New System.Windows.Forms.Label()
        Me.chkIVAGeneral = New System.Windows.Forms.CheckBox()
        Me.chkIVAReducido = New System.Windows.Forms.CheckBox()
        Me.chkIVASuperReducido = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPagTotal = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnAsignarFormatoNumero = New System.Windows.Forms.Button()
        Me.btnAsignarFormatoFecha = New System.Windows.Forms.Button()
        Me.lbNPagina = New System.Windows.Forms.Label()
        Me.cmbPagina = New System.Windows.Forms.ComboBox()
        Me.chkBaseExenta = New System.Windows.Forms.CheckBox()
        Me.chkFacturaRetencion = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPorcentajeRetencion = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbFiltroOCR = New System.Windows.Forms.ComboBox()
        Me.lDesde = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctMenuXNif.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.TabStop = False
        '
        'rctNombreNif
        '
        resources.ApplyResources(Me.rctNombreNif, "rctNombreNif")
        Me.rctNombreNif.Name = "RectangleShape1"
        '
        'bordeDatos
        '
        resources.ApplyResources(Me.bordeDatos, "bordeDatos")
        Me.bordeDatos.Name = "bordeDatos"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'cmbProveedores
        '
        Me.cmbProveedores.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbProveedores.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        resources.ApplyResources(Me.cmbProveedores, "cmbProveedores")
        Me.cmbProveedores.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbProveedores.FormattingEnabled = True
        Me.cmbProveedores.Name = "cmbProveedores"
        Me.cmbProveedores.Sorted = True
        Me.cmbProveedores.Tag = "1"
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
        Me.cmbTipoPersona.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbTipoPersona, "cmbTipoPersona")
        Me.cmbTipoPersona.FormattingEnabled = True
        Me.cmbTipoPersona.Name = "cmbTipoPersona"
        Me.cmbTipoPersona.Tag = "1"
        '
        'cmbTipoResidencia
        '
        Me.cmbTipoResidencia.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbTipoResidencia.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbTipoResidencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbTipoResidencia, "cmbTipoResidencia")
        Me.cmbTipoResidencia.FormattingEnabled = True
        Me.cmbTipoResidencia.Name = "cmbTipoResidencia"
        Me.cmbTipoResidencia.Tag = "1"
        '
        'lbTipoResidencia
        '
        resources.ApplyResources(Me.lbTipoResidencia, "lbTipoResidencia")
        Me.lbTipoResidencia.Name = "lbTipoResidencia"
        Me.lbTipoResidencia.Tag = "1"
        '
        'lbNif
        '
        resources.ApplyResources(Me.lbNif, "lbNif")
        Me.lbNif.Name = "lbNif"
        Me.lbNif.Tag = "1"
        '
        'txtNif
        '
        resources.ApplyResources(Me.txtNif, "txtNif")
        Me.txtNif.Name = "txtNif"
        Me.txtNif.ReadOnly = True
        Me.txtNif.Tag = "1"
        '
        'txtNombre
        '
        Me.txtNombre.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        Me.txtDireccion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        Me.txtCodPostal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        Me.txtCiudad.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        Me.txtProvincia.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        Me.btnGuardar.Image = My.Resources.Resources.checkN
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Tag = "1"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        resources.ApplyResources(Me.btnEliminar, "btnEliminar")
        Me.btnEliminar.Image = My.Resources.Resources.cancelar_4_rojo_24
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Tag = "1"
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'btnAnnadir
        '
        resources.ApplyResources(Me.btnAnnadir, "btnAnnadir")
        Me.btnAnnadir.Image = My.Resources.Resources.add_4_azul16
        Me.btnAnnadir.Name = "btnAnnadir"
        Me.btnAnnadir.Tag = "1"
        Me.btnAnnadir.UseVisualStyleBackColor = True
        '
        'PctAyuda
        '
        resources.ApplyResources(Me.PctAyuda, "PctAyuda")
        Me.PctAyuda.Image = My.Resources.Resources.ayudaN
        Me.PctAyuda.Name = "PctAyuda"
        Me.PctAyuda.TabStop = False
        '
        'btnCCC
        '
        resources.ApplyResources(Me.btnCCC, "btnCCC")
        Me.btnCCC.Name = "btnCCC"
        Me.btnCCC.Tag = "1"
        Me.btnCCC.UseVisualStyleBackColor = True
        '
        'lbNombreNif
        '
        resources.ApplyResources(Me.lbNombreNif, "lbNombreNif")
        Me.lbNombreNif.Name = "lbNombreNif"
        '
        'cmbProveedoresNombre
        '
        Me.cmbProveedoresNombre.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbProveedoresNombre.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        resources.ApplyResources(Me.cmbProveedoresNombre, "cmbProveedoresNombre")
        Me.cmbProveedoresNombre.FormattingEnabled = True
        Me.cmbProveedoresNombre.Name = "cmbProveedoresNombre"
        Me.cmbProveedoresNombre.Sorted = True
        '
        'btnBuscar
        '
        resources.ApplyResources(Me.btnBuscar, "btnBuscar")
        Me.btnBuscar.Image = My.Resources.Resources.buscar_azul_16
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Tag = "1"
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'btnNombreNif
        '
        resources.ApplyResources(Me.btnNombreNif, "btnNombreNif")
        Me.btnNombreNif.Image = My.Resources.Resources.bullet_arrow_down
        Me.btnNombreNif.Name = "btnNombreNif"
        Me.btnNombreNif.UseVisualStyleBackColor = True
        '
        'ctMenuXNif
        '
        Me.ctMenuXNif.ImageScalingSize = New System.Drawing.Size(20, 20)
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
        'btnDatos
        '
        resources.ApplyResources(Me.btnDatos, "btnDatos")
        Me.btnDatos.Name = "btnDatos"
        Me.btnDatos.Tag = "1"
        Me.btnDatos.UseVisualStyleBackColor = True
        '
        'btnImportarProveedores
        '
        resources.ApplyResources(Me.btnImportarProveedores, "btnImportarProveedores")
        Me.btnImportarProveedores.Image = My.Resources.Resources.importarN_16
        Me.btnImportarProveedores.Name = "btnImportarProveedores"
        Me.btnImportarProveedores.UseVisualStyleBackColor = True
        '
        'lbPais
        '
        resources.ApplyResources(Me.lbPais, "lbPais")
        Me.lbPais.Name = "lbPais"
        Me.lbPais.Tag = "1"
        '
        'cmbPais
        '
        Me.cmbPais.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPais.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPais.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbPais, "cmbPais")
        Me.cmbPais.FormattingEnabled = True
        Me.cmbPais.Name = "cmbPais"
        Me.cmbPais.Tag = "1"
        '
        'btnNif
        '
        resources.ApplyResources(Me.btnNif, "btnNif")
        Me.btnNif.Name = "btnNif"
        Me.btnNif.Tag = "1"
        Me.btnNif.UseVisualStyleBackColor = True
        '
        'lbTieneFactReg
        '
        resources.ApplyResources(Me.lbTieneFactReg, "lbTieneFactReg")
        Me.lbTieneFactReg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbTieneFactReg.Name = "lbTieneFactReg"
        Me.lbTieneFactReg.Tag = "1"
        '
        'chkIVAGeneral
        '
        resources.ApplyResources(Me.chkIVAGeneral, "chkIVAGeneral")
        Me.chkIVAGeneral.Name = "chkIVAGeneral"
        Me.chkIVAGeneral.Tag = "1"
        Me.chkIVAGeneral.UseVisualStyleBackColor = True
        '
        'chkIVAReducido
        '
        resources.ApplyResources(Me.chkIVAReducido, "chkIVAReducido")
        Me.chkIVAReducido.Name = "chkIVAReducido"
        Me.chkIVAReducido.Tag = "1"
        Me.chkIVAReducido.UseVisualStyleBackColor = True
        '
        'chkIVASuperReducido
        '
        resources.ApplyResources(Me.chkIVASuperReducido, "chkIVASuperReducido")
        Me.chkIVASuperReducido.Name = "chkIVASuperReducido"
        Me.chkIVASuperReducido.Tag = "1"
        Me.chkIVASuperReducido.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label1.Name = "Label1"
        Me.Label1.Tag = "1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label2.Name = "Label2"
        Me.Label2.Tag = "1"
        '
        'txtPagTotal
        '
        resources.ApplyResources(Me.txtPagTotal, "txtPagTotal")
        Me.txtPagTotal.Name = "txtPagTotal"
        Me.txtPagTotal.Tag = "1"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label3.Name = "Label3"
        Me.Label3.Tag = "1"
        '
        'btnAsignarFormatoNumero
        '
        resources.ApplyResources(Me.btnAsignarFormatoNumero, "btnAsignarFormatoNumero")
        Me.btnAsignarFormatoNumero.Name = "btnAsignarFormatoNumero"
        Me.btnAsignarFormatoNumero.Tag = "1"
        Me.btnAsignarFormatoNumero.UseVisualStyleBackColor = True
        '
        'btnAsignarFormatoFecha
        '
        resources.ApplyResources(Me.btnAsignarFormatoFecha, "btnAsignarFormatoFecha")
        Me.btnAsignarFormatoFecha.Name = "btnAsignarFormatoFecha"
        Me.btnAsignarFormatoFecha.Tag = "1"
        Me.btnAsignarFormatoFecha.UseVisualStyleBackColor = True
        '
        'lbNPagina
        '
        resources.ApplyResources(Me.lbNPagina, "lbNPagina")
        Me.lbNPagina.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbNPagina.Name = "lbNPagina"
        '
        'cmbPagina
        '
        Me.cmbPagina.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPagina.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPagina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbPagina, "cmbPagina")
        Me.cmbPagina.Items.AddRange(New Object() {resources.GetString("cmbPagina.Items"), resources.GetString("cmbPagina.Items1"), resources.GetString("cmbPagina.Items2")})
        Me.cmbPagina.Name = "cmbPagina"
        Me.cmbPagina.Tag = "1"
        '
        'chkBaseExenta
        '
        resources.ApplyResources(Me.chkBaseExenta, "chkBaseExenta")
        Me.chkBaseExenta.Name = "chkBaseExenta"
        Me.chkBaseExenta.Tag = "1"
        Me.chkBaseExenta.UseVisualStyleBackColor = True
        '
        'chkFacturaRetencion
        '
        resources.ApplyResources(Me.chkFacturaRetencion, "chkFacturaRetencion")
        Me.chkFacturaRetencion.Name = "chkFacturaRetencion"
        Me.chkFacturaRetencion.Tag = "1"
        Me.chkFacturaRetencion.UseVisualStyleBackColor = True
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer1"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.rctNombreNif, Me.bordeDatos, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer2.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtPorcentajeRetencion
        '
        resources.ApplyResources(Me.txtPorcentajeRetencion, "txtPorcentajeRetencion")
        Me.txtPorcentajeRetencion.Name = "txtPorcentajeRetencion"
        Me.txtPorcentajeRetencion.Tag = "1"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label5.Name = "Label5"
        '
        'cmbFiltroOCR
        '
        Me.cmbFiltroOCR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbFiltroOCR, "cmbFiltroOCR")
        Me.cmbFiltroOCR.FormattingEnabled = True
        Me.cmbFiltroOCR.Items.AddRange(New Object() {resources.GetString("cmbFiltroOCR.Items"), resources.GetString("cmbFiltroOCR.Items1"), resources.GetString("cmbFiltroOCR.Items2"), resources.GetString("cmbFiltroOCR.Items3"), resources.GetString("cmbFiltroOCR.Items4"), resources.GetString("cmbFiltroOCR.Items5"), resources.GetString("cmbFiltroOCR.Items6"), resources.GetString("cmbFiltroOCR.Items7"), resources.GetString("cmbFiltroOCR.Items8"), resources.GetString("cmbFiltroOCR.Items9"), resources.GetString("cmbFiltroOCR.Items10")})
        Me.cmbFiltroOCR.Name = "cmbFiltroOCR"
        '
        'lDesde
        '
        resources.ApplyResources(Me.lDesde, "lDesde")
        Me.lDesde.Name = "lDesde"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.GroupBox1.Controls.Add(Me.cmbFiltroOCR)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtPorcentajeRetencion)
        Me.GroupBox1.Controls.Add(Me.chkFacturaRetencion)
        Me.GroupBox1.Controls.Add(Me.chkBaseExenta)
        Me.GroupBox1.Controls.Add(Me.cmbPagina)
        Me.GroupBox1.Controls.Add(Me.lbNPagina)
        Me.GroupBox1.Controls.Add(Me.btnAsignarFormatoFecha)
        Me.GroupBox1.Controls.Add(Me.btnAsignarFormatoNumero)
        Me.GroupBox1.Controls.Add(Me.txtPagTotal)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.chkIVASuperReducido)
        Me.GroupBox1.Controls.Add(Me.chkIVAReducido)
        Me.GroupBox1.Controls.Add(Me.chkIVAGeneral)
        Me.GroupBox1.Controls.Add(Me.lbTieneFactReg)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnNif)
        Me.GroupBox2.Controls.Add(Me.cmbPais)
        Me.GroupBox2.Controls.Add(Me.lbPais)
        Me.GroupBox2.Controls.Add(Me.txtProvincia)
        Me.GroupBox2.Controls.Add(Me.lbProvincia)
        Me.GroupBox2.Controls.Add(Me.txtCiudad)
        Me.GroupBox2.Controls.Add(Me.lbCiudad)
        Me.GroupBox2.Controls.Add(Me.txtCodPostal)
        Me.GroupBox2.Controls.Add(Me.lbCodPostal)
        Me.GroupBox2.Controls.Add(Me.lbDireccion)
        Me.GroupBox2.Controls.Add(Me.lbNombre)
        Me.GroupBox2.Controls.Add(Me.txtNif)
        Me.GroupBox2.Controls.Add(Me.lbNif)
        Me.GroupBox2.Controls.Add(Me.lbTipoResidencia)
        Me.GroupBox2.Controls.Add(Me.txtDireccion)
        Me.GroupBox2.Controls.Add(Me.cmbTipoPersona)
        Me.GroupBox2.Controls.Add(Me.txtNombre)
        Me.GroupBox2.Controls.Add(Me.lbTipoPersona)
        Me.GroupBox2.Controls.Add(Me.cmbTipoResidencia)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'FrmEdProveedores
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lDesde)
        Me.Controls.Add(Me.btnImportarProveedores)
        Me.Controls.Add(Me.btnDatos)
        Me.Controls.Add(Me.btnNombreNif)
        Me.Controls.Add(Me.btnBuscar)
        Me.Controls.Add(Me.btnCCC)
        Me.Controls.Add(Me.PctAyuda)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.btnAnnadir)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.cmbProveedores)
        Me.Controls.Add(Me.lbTitulo)
        Me.Controls.Add(Me.cmbProveedoresNombre)
        Me.Controls.Add(Me.lbNombreNif)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmEdProveedores"
        Me.TopMost = True
        CType(Me.PctAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctMenuXNif.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbProveedores As System.Windows.Forms.ComboBox
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents lbTipoPersona As System.Windows.Forms.Label
    Friend WithEvents cmbTipoPersona As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTipoResidencia As System.Windows.Forms.ComboBox
    Friend WithEvents lbTipoResidencia As System.Windows.Forms.Label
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
    Friend WithEvents btnCCC As System.Windows.Forms.Button
    Friend WithEvents lbNombreNif As System.Windows.Forms.Label
    Friend WithEvents cmbProveedoresNombre As System.Windows.Forms.ComboBox
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents btnNombreNif As System.Windows.Forms.Button
    Friend WithEvents ctMenuXNif As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmnPorNombre As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDatos As System.Windows.Forms.Button
    Friend WithEvents btnImportarProveedores As System.Windows.Forms.Button
    Friend WithEvents lbPais As System.Windows.Forms.Label
    Friend WithEvents cmbPais As System.Windows.Forms.ComboBox
    Friend WithEvents btnNif As System.Windows.Forms.Button
    Friend WithEvents lbTieneFactReg As System.Windows.Forms.Label
    Friend WithEvents chkIVAGeneral As System.Windows.Forms.CheckBox
    Friend WithEvents chkIVAReducido As System.Windows.Forms.CheckBox
    Friend WithEvents chkIVASuperReducido As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents bordeDatos As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents rctNombreNif As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPagTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnAsignarFormatoNumero As System.Windows.Forms.Button
    Friend WithEvents btnAsignarFormatoFecha As System.Windows.Forms.Button
    Friend WithEvents lbNPagina As System.Windows.Forms.Label
    Friend WithEvents cmbPagina As System.Windows.Forms.ComboBox
    Friend WithEvents chkBaseExenta As System.Windows.Forms.CheckBox
    Friend WithEvents chkFacturaRetencion As System.Windows.Forms.CheckBox
    Private WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPorcentajeRetencion As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbFiltroOCR As System.Windows.Forms.ComboBox
    Friend WithEvents lDesde As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
