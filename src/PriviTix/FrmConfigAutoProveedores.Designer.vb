<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigAutoProveedores
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                DisposeShapeContainer(ShapeContainer1)
            End If
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)

        Dim AShapes As System.Collections.Generic.List(Of Microsoft.VisualBasic.PowerPacks.Shape)
        Dim AShape As Microsoft.VisualBasic.PowerPacks.Shape 'shape pasa a ser component en tiempo de ejecución, por lo que hay que destruir los objetos.

        If (Not (AShapeContainer) Is Nothing) Then
            If (Not (AShapeContainer.Shapes) Is Nothing) Then
                AShapes = New System.Collections.Generic.List(Of Microsoft.VisualBasic.PowerPacks.Shape)

                For Each AShape In AShapeContainer.Shapes
                    AShapes.Add(AShape)
                Next

                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()

                For Each AShape In AShapes
                    AShape.Dispose()
                Next
            End If

            AShapeContainer.Dispose()

        End If
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmConfigAutoProveedores))
        Me.txtCarpetaConfiguracion = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnConfiguracion = New System.Windows.Forms.Button()
        Me.cmbProveedores = New Windows.Forms.ComboBox()
        Me.grpDatos = New Windows.Forms.GroupBox()
        Me.btnEdProveedores = New Windows.Forms.Button()
        Me.btnFrasesCEX = New Windows.Forms.Button()
        Me.btnWEBSCEX = New Windows.Forms.Button()
        Me.btnEmailsCEX = New Windows.Forms.Button()
        Me.btnNombresCEX = New Windows.Forms.Button()
        Me.btnCCCCEX = New Windows.Forms.Button()
        Me.btnTelefonosCEX = New Windows.Forms.Button()
        Me.btnEdProveedor = New Windows.Forms.Button()
        Me.btnEliFrases = New System.Windows.Forms.Button()
        Me.btnAddFrases = New System.Windows.Forms.Button()
        Me.cmbAddFrases = New Windows.Forms.ComboBox()
        Me.cmbAlmFrases = New Windows.Forms.ComboBox()
        Me.lbFrases = New System.Windows.Forms.Label()
        Me.btnEliWebs = New System.Windows.Forms.Button()
        Me.btnAddWebs = New System.Windows.Forms.Button()
        Me.cmbAddWebs = New Windows.Forms.ComboBox()
        Me.cmbAlmWebs = New Windows.Forms.ComboBox()
        Me.lbWebs = New System.Windows.Forms.Label()
        Me.btnEliEmails = New System.Windows.Forms.Button()
        Me.btnEliNifs = New System.Windows.Forms.Button()
        Me.btnEliNombres = New System.Windows.Forms.Button()
        Me.btnEliCCCs = New System.Windows.Forms.Button()
        Me.btnEliTelefonos = New System.Windows.Forms.Button()
        Me.cmbProveedoresNombre = New Windows.Forms.ComboBox()
        Me.lbAdd = New System.Windows.Forms.Label()
        Me.lbAlm = New System.Windows.Forms.Label()
        Me.btnAddEmails = New System.Windows.Forms.Button()
        Me.cmbAddEmails = New Windows.Forms.ComboBox()
        Me.cmbAlmEmails = New Windows.Forms.ComboBox()
        Me.lbEmails = New System.Windows.Forms.Label()
        Me.btnAddNifs = New System.Windows.Forms.Button()
        Me.cmbNifs = New Windows.Forms.ComboBox()
        Me.cmbAlmNifs = New Windows.Forms.ComboBox()
        Me.lbNifs = New System.Windows.Forms.Label()
        Me.btnAddNombres = New System.Windows.Forms.Button()
        Me.cmbAddNombres = New Windows.Forms.ComboBox()
        Me.cmbAlmNombres = New Windows.Forms.ComboBox()
        Me.lbNombres = New System.Windows.Forms.Label()
        Me.btnAddCCCs = New System.Windows.Forms.Button()
        Me.cmbAddCCCs = New Windows.Forms.ComboBox()
        Me.cmbAlmCCCs = New Windows.Forms.ComboBox()
        Me.lbCCC = New System.Windows.Forms.Label()
        Me.btnAddTelefonos = New System.Windows.Forms.Button()
        Me.cmbAddTelefonos = New Windows.Forms.ComboBox()
        Me.cmbAlmTelefonos = New Windows.Forms.ComboBox()
        Me.lbTelefonos = New System.Windows.Forms.Label()
        Me.btnNombreNif = New System.Windows.Forms.Button()
        Me.lbNombreNif = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineaSeparadora = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.rctNombreNif = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lbTitulo = New System.Windows.Forms.Label()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.ctMenuXNif = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmnPorNombre = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkMostrarSiempre = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.grpDatos.SuspendLayout()
        Me.ctMenuXNif.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtCarpetaConfiguracion
        '
        Me.txtCarpetaConfiguracion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCarpetaConfiguracion.Location = New System.Drawing.Point(16, 20)
        Me.txtCarpetaConfiguracion.Name = "txtCarpetaConfiguracion"
        Me.txtCarpetaConfiguracion.ReadOnly = True
        Me.txtCarpetaConfiguracion.Size = New System.Drawing.Size(574, 21)
        Me.txtCarpetaConfiguracion.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.btnConfiguracion)
        Me.GroupBox1.Controls.Add(Me.txtCarpetaConfiguracion)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(640, 60)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Carpeta Configuración"
        '
        'btnConfiguracion
        '
        Me.btnConfiguracion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfiguracion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfiguracion.Location = New System.Drawing.Point(593, 20)
        Me.btnConfiguracion.Margin = New System.Windows.Forms.Padding(0)
        Me.btnConfiguracion.Name = "btnConfiguracion"
        Me.btnConfiguracion.Size = New System.Drawing.Size(32, 20)
        Me.btnConfiguracion.TabIndex = 0
        Me.btnConfiguracion.Text = "..."
        Me.btnConfiguracion.UseVisualStyleBackColor = True
        '
        'cmbProveedores
        '
        Me.cmbProveedores.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbProveedores.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbProveedores.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbProveedores.FormattingEnabled = True
        Me.cmbProveedores.Location = New System.Drawing.Point(255, 20)
        Me.cmbProveedores.Name = "cmbProveedores"
        Me.cmbProveedores.Size = New System.Drawing.Size(345, 21)
        Me.cmbProveedores.Sorted = True
        Me.cmbProveedores.TabIndex = 44
        '
        'grpDatos
        '
        Me.grpDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDatos.Controls.Add(Me.btnEdProveedores)
        Me.grpDatos.Controls.Add(Me.btnFrasesCEX)
        Me.grpDatos.Controls.Add(Me.btnWEBSCEX)
        Me.grpDatos.Controls.Add(Me.btnEmailsCEX)
        Me.grpDatos.Controls.Add(Me.btnNombresCEX)
        Me.grpDatos.Controls.Add(Me.btnCCCCEX)
        Me.grpDatos.Controls.Add(Me.btnTelefonosCEX)
        Me.grpDatos.Controls.Add(Me.btnEdProveedor)
        Me.grpDatos.Controls.Add(Me.btnEliFrases)
        Me.grpDatos.Controls.Add(Me.btnAddFrases)
        Me.grpDatos.Controls.Add(Me.cmbAddFrases)
        Me.grpDatos.Controls.Add(Me.cmbAlmFrases)
        Me.grpDatos.Controls.Add(Me.lbFrases)
        Me.grpDatos.Controls.Add(Me.btnEliWebs)
        Me.grpDatos.Controls.Add(Me.btnAddWebs)
        Me.grpDatos.Controls.Add(Me.cmbAddWebs)
        Me.grpDatos.Controls.Add(Me.cmbAlmWebs)
        Me.grpDatos.Controls.Add(Me.lbWebs)
        Me.grpDatos.Controls.Add(Me.btnEliEmails)
        Me.grpDatos.Controls.Add(Me.btnEliNifs)
        Me.grpDatos.Controls.Add(Me.btnEliNombres)
        Me.grpDatos.Controls.Add(Me.btnEliCCCs)
        Me.grpDatos.Controls.Add(Me.btnEliTelefonos)
        Me.grpDatos.Controls.Add(Me.cmbProveedoresNombre)
        Me.grpDatos.Controls.Add(Me.lbAdd)
        Me.grpDatos.Controls.Add(Me.lbAlm)
        Me.grpDatos.Controls.Add(Me.btnAddEmails)
        Me.grpDatos.Controls.Add(Me.cmbAddEmails)
        Me.grpDatos.Controls.Add(Me.cmbAlmEmails)
        Me.grpDatos.Controls.Add(Me.lbEmails)
        Me.grpDatos.Controls.Add(Me.btnAddNifs)
        Me.grpDatos.Controls.Add(Me.cmbNifs)
        Me.grpDatos.Controls.Add(Me.cmbAlmNifs)
        Me.grpDatos.Controls.Add(Me.lbNifs)
        Me.grpDatos.Controls.Add(Me.btnAddNombres)
        Me.grpDatos.Controls.Add(Me.cmbAddNombres)
        Me.grpDatos.Controls.Add(Me.cmbAlmNombres)
        Me.grpDatos.Controls.Add(Me.lbNombres)
        Me.grpDatos.Controls.Add(Me.btnAddCCCs)
        Me.grpDatos.Controls.Add(Me.cmbAddCCCs)
        Me.grpDatos.Controls.Add(Me.cmbAlmCCCs)
        Me.grpDatos.Controls.Add(Me.lbCCC)
        Me.grpDatos.Controls.Add(Me.btnAddTelefonos)
        Me.grpDatos.Controls.Add(Me.cmbAddTelefonos)
        Me.grpDatos.Controls.Add(Me.cmbAlmTelefonos)
        Me.grpDatos.Controls.Add(Me.lbTelefonos)
        Me.grpDatos.Controls.Add(Me.btnNombreNif)
        Me.grpDatos.Controls.Add(Me.lbNombreNif)
        Me.grpDatos.Controls.Add(Me.cmbProveedores)
        Me.grpDatos.Controls.Add(Me.ShapeContainer1)
        Me.grpDatos.Controls.Add(Me.lbTitulo)
        Me.grpDatos.Location = New System.Drawing.Point(12, 78)
        Me.grpDatos.Name = "grpDatos"
        Me.grpDatos.Size = New System.Drawing.Size(640, 326)
        Me.grpDatos.TabIndex = 0
        Me.grpDatos.TabStop = False
        Me.grpDatos.Text = "Colección de Datos de Proveedores"
        '
        'btnEdProveedores
        '
        Me.btnEdProveedores.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdProveedores.Enabled = False
        Me.btnEdProveedores.Image = CType(resources.GetObject("btnEdProveedores.Image"), System.Drawing.Image)
        Me.btnEdProveedores.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEdProveedores.Location = New System.Drawing.Point(606, 17)
        Me.btnEdProveedores.Name = "btnEdProveedores"
        Me.btnEdProveedores.Size = New System.Drawing.Size(25, 25)
        Me.btnEdProveedores.TabIndex = 163
        Me.btnEdProveedores.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEdProveedores.UseVisualStyleBackColor = True
        '
        'btnFrasesCEX
        '
        Me.btnFrasesCEX.Location = New System.Drawing.Point(6, 287)
        Me.btnFrasesCEX.Name = "btnFrasesCEX"
        Me.btnFrasesCEX.Size = New System.Drawing.Size(40, 22)
        Me.btnFrasesCEX.TabIndex = 162
        Me.btnFrasesCEX.Text = "<<"
        Me.btnFrasesCEX.UseVisualStyleBackColor = True
        Me.btnFrasesCEX.Visible = False
        '
        'btnWEBSCEX
        '
        Me.btnWEBSCEX.Location = New System.Drawing.Point(6, 251)
        Me.btnWEBSCEX.Name = "btnWEBSCEX"
        Me.btnWEBSCEX.Size = New System.Drawing.Size(40, 22)
        Me.btnWEBSCEX.TabIndex = 161
        Me.btnWEBSCEX.Text = "<<"
        Me.btnWEBSCEX.UseVisualStyleBackColor = True
        Me.btnWEBSCEX.Visible = False
        '
        'btnEmailsCEX
        '
        Me.btnEmailsCEX.Location = New System.Drawing.Point(6, 215)
        Me.btnEmailsCEX.Name = "btnEmailsCEX"
        Me.btnEmailsCEX.Size = New System.Drawing.Size(40, 22)
        Me.btnEmailsCEX.TabIndex = 160
        Me.btnEmailsCEX.Text = "<<"
        Me.btnEmailsCEX.UseVisualStyleBackColor = True
        Me.btnEmailsCEX.Visible = False
        '
        'btnNombresCEX
        '
        Me.btnNombresCEX.Location = New System.Drawing.Point(6, 143)
        Me.btnNombresCEX.Name = "btnNombresCEX"
        Me.btnNombresCEX.Size = New System.Drawing.Size(40, 22)
        Me.btnNombresCEX.TabIndex = 159
        Me.btnNombresCEX.Text = "<<"
        Me.btnNombresCEX.UseVisualStyleBackColor = True
        Me.btnNombresCEX.Visible = False
        '
        'btnCCCCEX
        '
        Me.btnCCCCEX.Location = New System.Drawing.Point(6, 179)
        Me.btnCCCCEX.Name = "btnCCCCEX"
        Me.btnCCCCEX.Size = New System.Drawing.Size(40, 22)
        Me.btnCCCCEX.TabIndex = 158
        Me.btnCCCCEX.Text = "<<"
        Me.btnCCCCEX.UseVisualStyleBackColor = True
        Me.btnCCCCEX.Visible = False
        '
        'btnTelefonosCEX
        '
        Me.btnTelefonosCEX.Location = New System.Drawing.Point(6, 107)
        Me.btnTelefonosCEX.Name = "btnTelefonosCEX"
        Me.btnTelefonosCEX.Size = New System.Drawing.Size(40, 22)
        Me.btnTelefonosCEX.TabIndex = 157
        Me.btnTelefonosCEX.Text = "<<"
        Me.btnTelefonosCEX.UseVisualStyleBackColor = True
        Me.btnTelefonosCEX.Visible = False
        '
        'btnEdProveedor
        '
        Me.btnEdProveedor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdProveedor.Enabled = False
        Me.btnEdProveedor.Image = My.Resources.Resources.asterisk_green00
        Me.btnEdProveedor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEdProveedor.Location = New System.Drawing.Point(546, 54)
        Me.btnEdProveedor.Name = "btnEdProveedor"
        Me.btnEdProveedor.Size = New System.Drawing.Size(85, 25)
        Me.btnEdProveedor.TabIndex = 2
        Me.btnEdProveedor.Text = "Nuevo"
        Me.btnEdProveedor.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEdProveedor.UseVisualStyleBackColor = True
        '
        'btnEliFrases
        '
        Me.btnEliFrases.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliFrases.Image = My.Resources.Resources.cancelar
        Me.btnEliFrases.Location = New System.Drawing.Point(592, 287)
        Me.btnEliFrases.Name = "btnEliFrases"
        Me.btnEliFrases.Size = New System.Drawing.Size(40, 22)
        Me.btnEliFrases.TabIndex = 156
        Me.btnEliFrases.UseVisualStyleBackColor = True
        '
        'btnAddFrases
        '
        Me.btnAddFrases.Location = New System.Drawing.Point(328, 287)
        Me.btnAddFrases.Name = "btnAddFrases"
        Me.btnAddFrases.Size = New System.Drawing.Size(40, 22)
        Me.btnAddFrases.TabIndex = 155
        Me.btnAddFrases.Text = ">>"
        Me.btnAddFrases.UseVisualStyleBackColor = True
        '
        'cmbAddFrases
        '
        Me.cmbAddFrases.DropDownWidth = 500
        Me.cmbAddFrases.FormattingEnabled = True
        Me.cmbAddFrases.Location = New System.Drawing.Point(112, 287)
        Me.cmbAddFrases.MaxDropDownItems = 100
        Me.cmbAddFrases.Name = "cmbAddFrases"
        Me.cmbAddFrases.Size = New System.Drawing.Size(210, 21)
        Me.cmbAddFrases.TabIndex = 12
        '
        'cmbAlmFrases
        '
        Me.cmbAlmFrases.Location = New System.Drawing.Point(376, 287)
        Me.cmbAlmFrases.Name = "cmbAlmFrases"
        Me.cmbAlmFrases.Size = New System.Drawing.Size(210, 21)
        Me.cmbAlmFrases.TabIndex = 13
        '
        'lbFrases
        '
        Me.lbFrases.AutoSize = True
        Me.lbFrases.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbFrases.Location = New System.Drawing.Point(47, 290)
        Me.lbFrases.Name = "lbFrases"
        Me.lbFrases.Size = New System.Drawing.Size(44, 13)
        Me.lbFrases.TabIndex = 152
        Me.lbFrases.Text = "Frases"
        '
        'btnEliWebs
        '
        Me.btnEliWebs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliWebs.Image = My.Resources.Resources.cancelar
        Me.btnEliWebs.Location = New System.Drawing.Point(592, 251)
        Me.btnEliWebs.Name = "btnEliWebs"
        Me.btnEliWebs.Size = New System.Drawing.Size(40, 22)
        Me.btnEliWebs.TabIndex = 151
        Me.btnEliWebs.UseVisualStyleBackColor = True
        '
        'btnAddWebs
        '
        Me.btnAddWebs.Location = New System.Drawing.Point(328, 251)
        Me.btnAddWebs.Name = "btnAddWebs"
        Me.btnAddWebs.Size = New System.Drawing.Size(40, 22)
        Me.btnAddWebs.TabIndex = 150
        Me.btnAddWebs.Text = ">>"
        Me.btnAddWebs.UseVisualStyleBackColor = True
        '
        'cmbAddWebs
        '
        Me.cmbAddWebs.DropDownWidth = 210
        Me.cmbAddWebs.FormattingEnabled = True
        Me.cmbAddWebs.Location = New System.Drawing.Point(112, 251)
        Me.cmbAddWebs.MaxDropDownItems = 100
        Me.cmbAddWebs.Name = "cmbAddWebs"
        Me.cmbAddWebs.Size = New System.Drawing.Size(210, 21)
        Me.cmbAddWebs.TabIndex = 10
        '
        'cmbAlmWebs
        '
        Me.cmbAlmWebs.Location = New System.Drawing.Point(376, 251)
        Me.cmbAlmWebs.Name = "cmbAlmWebs"
        Me.cmbAlmWebs.Size = New System.Drawing.Size(210, 21)
        Me.cmbAlmWebs.TabIndex = 11
        '
        'lbWebs
        '
        Me.lbWebs.AutoSize = True
        Me.lbWebs.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbWebs.Location = New System.Drawing.Point(47, 254)
        Me.lbWebs.Name = "lbWebs"
        Me.lbWebs.Size = New System.Drawing.Size(41, 13)
        Me.lbWebs.TabIndex = 147
        Me.lbWebs.Text = "WEBS"
        '
        'btnEliEmails
        '
        Me.btnEliEmails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliEmails.Image = My.Resources.Resources.cancelar
        Me.btnEliEmails.Location = New System.Drawing.Point(592, 215)
        Me.btnEliEmails.Name = "btnEliEmails"
        Me.btnEliEmails.Size = New System.Drawing.Size(40, 22)
        Me.btnEliEmails.TabIndex = 135
        Me.btnEliEmails.UseVisualStyleBackColor = True
        '
        'btnEliNifs
        '
        Me.btnEliNifs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliNifs.Image = My.Resources.Resources.cancelar
        Me.btnEliNifs.Location = New System.Drawing.Point(591, 76)
        Me.btnEliNifs.Name = "btnEliNifs"
        Me.btnEliNifs.Size = New System.Drawing.Size(40, 22)
        Me.btnEliNifs.TabIndex = 134
        Me.btnEliNifs.UseVisualStyleBackColor = True
        Me.btnEliNifs.Visible = False
        '
        'btnEliNombres
        '
        Me.btnEliNombres.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliNombres.Image = My.Resources.Resources.cancelar
        Me.btnEliNombres.Location = New System.Drawing.Point(592, 143)
        Me.btnEliNombres.Name = "btnEliNombres"
        Me.btnEliNombres.Size = New System.Drawing.Size(40, 22)
        Me.btnEliNombres.TabIndex = 133
        Me.btnEliNombres.UseVisualStyleBackColor = True
        '
        'btnEliCCCs
        '
        Me.btnEliCCCs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliCCCs.Image = My.Resources.Resources.cancelar
        Me.btnEliCCCs.Location = New System.Drawing.Point(592, 179)
        Me.btnEliCCCs.Name = "btnEliCCCs"
        Me.btnEliCCCs.Size = New System.Drawing.Size(40, 22)
        Me.btnEliCCCs.TabIndex = 132
        Me.btnEliCCCs.UseVisualStyleBackColor = True
        '
        'btnEliTelefonos
        '
        Me.btnEliTelefonos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliTelefonos.Image = My.Resources.Resources.cancelar
        Me.btnEliTelefonos.Location = New System.Drawing.Point(592, 107)
        Me.btnEliTelefonos.Name = "btnEliTelefonos"
        Me.btnEliTelefonos.Size = New System.Drawing.Size(40, 22)
        Me.btnEliTelefonos.TabIndex = 131
        Me.btnEliTelefonos.UseVisualStyleBackColor = True
        '
        'cmbProveedoresNombre
        '
        Me.cmbProveedoresNombre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbProveedoresNombre.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbProveedoresNombre.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbProveedoresNombre.Location = New System.Drawing.Point(255, 20)
        Me.cmbProveedoresNombre.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmbProveedoresNombre.Name = "cmbProveedoresNombre"
        Me.cmbProveedoresNombre.Size = New System.Drawing.Size(344, 21)
        Me.cmbProveedoresNombre.Sorted = True
        Me.cmbProveedoresNombre.TabIndex = 0
        Me.cmbProveedoresNombre.Visible = False
        '
        'lbAdd
        '
        Me.lbAdd.AutoSize = True
        Me.lbAdd.Location = New System.Drawing.Point(140, 82)
        Me.lbAdd.Name = "lbAdd"
        Me.lbAdd.Size = New System.Drawing.Size(98, 13)
        Me.lbAdd.TabIndex = 130
        Me.lbAdd.Text = "OCR / Añadidos"
        '
        'lbAlm
        '
        Me.lbAlm.AutoSize = True
        Me.lbAlm.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbAlm.Location = New System.Drawing.Point(421, 82)
        Me.lbAlm.Name = "lbAlm"
        Me.lbAlm.Size = New System.Drawing.Size(83, 13)
        Me.lbAlm.TabIndex = 129
        Me.lbAlm.Text = "Almacenados"
        '
        'btnAddEmails
        '
        Me.btnAddEmails.Location = New System.Drawing.Point(328, 215)
        Me.btnAddEmails.Name = "btnAddEmails"
        Me.btnAddEmails.Size = New System.Drawing.Size(40, 22)
        Me.btnAddEmails.TabIndex = 124
        Me.btnAddEmails.Text = ">>"
        Me.btnAddEmails.UseVisualStyleBackColor = True
        '
        'cmbAddEmails
        '
        Me.cmbAddEmails.DropDownWidth = 210
        Me.cmbAddEmails.FormattingEnabled = True
        Me.cmbAddEmails.Location = New System.Drawing.Point(112, 215)
        Me.cmbAddEmails.MaxDropDownItems = 100
        Me.cmbAddEmails.Name = "cmbAddEmails"
        Me.cmbAddEmails.Size = New System.Drawing.Size(210, 21)
        Me.cmbAddEmails.TabIndex = 8
        '
        'cmbAlmEmails
        '
        Me.cmbAlmEmails.Location = New System.Drawing.Point(376, 215)
        Me.cmbAlmEmails.Name = "cmbAlmEmails"
        Me.cmbAlmEmails.Size = New System.Drawing.Size(210, 21)
        Me.cmbAlmEmails.TabIndex = 9
        '
        'lbEmails
        '
        Me.lbEmails.AutoSize = True
        Me.lbEmails.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbEmails.Location = New System.Drawing.Point(47, 218)
        Me.lbEmails.Name = "lbEmails"
        Me.lbEmails.Size = New System.Drawing.Size(44, 13)
        Me.lbEmails.TabIndex = 121
        Me.lbEmails.Text = "Emails"
        '
        'btnAddNifs
        '
        Me.btnAddNifs.Location = New System.Drawing.Point(327, 77)
        Me.btnAddNifs.Name = "btnAddNifs"
        Me.btnAddNifs.Size = New System.Drawing.Size(40, 22)
        Me.btnAddNifs.TabIndex = 120
        Me.btnAddNifs.Text = ">>"
        Me.btnAddNifs.UseVisualStyleBackColor = True
        Me.btnAddNifs.Visible = False
        '
        'cmbNifs
        '
        Me.cmbNifs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbNifs.FormattingEnabled = True
        Me.cmbNifs.Location = New System.Drawing.Point(106, 55)
        Me.cmbNifs.Name = "cmbNifs"
        Me.cmbNifs.Size = New System.Drawing.Size(434, 21)
        Me.cmbNifs.TabIndex = 1
        '
        'cmbAlmNifs
        '
        Me.cmbAlmNifs.Location = New System.Drawing.Point(381, 76)
        Me.cmbAlmNifs.Name = "cmbAlmNifs"
        Me.cmbAlmNifs.Size = New System.Drawing.Size(204, 21)
        Me.cmbAlmNifs.TabIndex = 118
        Me.cmbAlmNifs.Visible = False
        '
        'lbNifs
        '
        Me.lbNifs.AutoSize = True
        Me.lbNifs.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbNifs.Location = New System.Drawing.Point(14, 60)
        Me.lbNifs.Name = "lbNifs"
        Me.lbNifs.Size = New System.Drawing.Size(86, 13)
        Me.lbNifs.TabIndex = 117
        Me.lbNifs.Text = "NIF's hallados"
        '
        'btnAddNombres
        '
        Me.btnAddNombres.Location = New System.Drawing.Point(328, 143)
        Me.btnAddNombres.Name = "btnAddNombres"
        Me.btnAddNombres.Size = New System.Drawing.Size(40, 22)
        Me.btnAddNombres.TabIndex = 116
        Me.btnAddNombres.Text = ">>"
        Me.btnAddNombres.UseVisualStyleBackColor = True
        '
        'cmbAddNombres
        '
        Me.cmbAddNombres.DropDownWidth = 210
        Me.cmbAddNombres.FormattingEnabled = True
        Me.cmbAddNombres.Location = New System.Drawing.Point(112, 143)
        Me.cmbAddNombres.MaxDropDownItems = 100
        Me.cmbAddNombres.Name = "cmbAddNombres"
        Me.cmbAddNombres.Size = New System.Drawing.Size(210, 21)
        Me.cmbAddNombres.TabIndex = 4
        '
        'cmbAlmNombres
        '
        Me.cmbAlmNombres.Location = New System.Drawing.Point(376, 143)
        Me.cmbAlmNombres.Name = "cmbAlmNombres"
        Me.cmbAlmNombres.Size = New System.Drawing.Size(210, 21)
        Me.cmbAlmNombres.TabIndex = 5
        '
        'lbNombres
        '
        Me.lbNombres.AutoSize = True
        Me.lbNombres.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbNombres.Location = New System.Drawing.Point(47, 146)
        Me.lbNombres.Name = "lbNombres"
        Me.lbNombres.Size = New System.Drawing.Size(58, 13)
        Me.lbNombres.TabIndex = 113
        Me.lbNombres.Text = "Nombres"
        '
        'btnAddCCCs
        '
        Me.btnAddCCCs.Location = New System.Drawing.Point(328, 179)
        Me.btnAddCCCs.Name = "btnAddCCCs"
        Me.btnAddCCCs.Size = New System.Drawing.Size(40, 22)
        Me.btnAddCCCs.TabIndex = 112
        Me.btnAddCCCs.Text = ">>"
        Me.btnAddCCCs.UseVisualStyleBackColor = True
        '
        'cmbAddCCCs
        '
        Me.cmbAddCCCs.DropDownWidth = 210
        Me.cmbAddCCCs.FormattingEnabled = True
        Me.cmbAddCCCs.Location = New System.Drawing.Point(112, 179)
        Me.cmbAddCCCs.MaxDropDownItems = 100
        Me.cmbAddCCCs.Name = "cmbAddCCCs"
        Me.cmbAddCCCs.Size = New System.Drawing.Size(210, 21)
        Me.cmbAddCCCs.TabIndex = 6
        '
        'cmbAlmCCCs
        '
        Me.cmbAlmCCCs.Location = New System.Drawing.Point(376, 179)
        Me.cmbAlmCCCs.Name = "cmbAlmCCCs"
        Me.cmbAlmCCCs.Size = New System.Drawing.Size(210, 21)
        Me.cmbAlmCCCs.TabIndex = 7
        '
        'lbCCC
        '
        Me.lbCCC.AutoSize = True
        Me.lbCCC.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbCCC.Location = New System.Drawing.Point(47, 182)
        Me.lbCCC.Name = "lbCCC"
        Me.lbCCC.Size = New System.Drawing.Size(46, 13)
        Me.lbCCC.TabIndex = 109
        Me.lbCCC.Text = "C C C "
        '
        'btnAddTelefonos
        '
        Me.btnAddTelefonos.Location = New System.Drawing.Point(328, 107)
        Me.btnAddTelefonos.Name = "btnAddTelefonos"
        Me.btnAddTelefonos.Size = New System.Drawing.Size(40, 22)
        Me.btnAddTelefonos.TabIndex = 108
        Me.btnAddTelefonos.Text = ">>"
        Me.btnAddTelefonos.UseVisualStyleBackColor = True
        '
        'cmbAddTelefonos
        '
        Me.cmbAddTelefonos.DropDownWidth = 210
        Me.cmbAddTelefonos.FormattingEnabled = True
        Me.cmbAddTelefonos.Location = New System.Drawing.Point(112, 107)
        Me.cmbAddTelefonos.MaxDropDownItems = 100
        Me.cmbAddTelefonos.Name = "cmbAddTelefonos"
        Me.cmbAddTelefonos.Size = New System.Drawing.Size(210, 21)
        Me.cmbAddTelefonos.TabIndex = 2
        '
        'cmbAlmTelefonos
        '
        Me.cmbAlmTelefonos.Location = New System.Drawing.Point(376, 107)
        Me.cmbAlmTelefonos.Name = "cmbAlmTelefonos"
        Me.cmbAlmTelefonos.Size = New System.Drawing.Size(210, 21)
        Me.cmbAlmTelefonos.TabIndex = 3
        '
        'lbTelefonos
        '
        Me.lbTelefonos.AutoSize = True
        Me.lbTelefonos.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbTelefonos.Location = New System.Drawing.Point(47, 110)
        Me.lbTelefonos.Name = "lbTelefonos"
        Me.lbTelefonos.Size = New System.Drawing.Size(61, 13)
        Me.lbTelefonos.TabIndex = 105
        Me.lbTelefonos.Text = "Teléfonos"
        '
        'btnNombreNif
        '
        Me.btnNombreNif.BackgroundImage = My.Resources.Resources.bullet_arrow_down
        Me.btnNombreNif.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNombreNif.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnNombreNif.Location = New System.Drawing.Point(233, 21)
        Me.btnNombreNif.Name = "btnNombreNif"
        Me.btnNombreNif.Size = New System.Drawing.Size(14, 17)
        Me.btnNombreNif.TabIndex = 104
        Me.btnNombreNif.UseVisualStyleBackColor = True
        '
        'lbNombreNif
        '
        Me.lbNombreNif.AutoSize = True
        Me.lbNombreNif.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lbNombreNif.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbNombreNif.Location = New System.Drawing.Point(149, 21)
        Me.lbNombreNif.Name = "lbNombreNif"
        Me.lbNombreNif.Size = New System.Drawing.Size(49, 13)
        Me.lbNombreNif.TabIndex = 103
        Me.lbNombreNif.Text = "Por NIF"
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 17)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineaSeparadora, Me.rctNombreNif, Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(634, 306)
        Me.ShapeContainer1.TabIndex = 46
        Me.ShapeContainer1.TabStop = False
        '
        'LineaSeparadora
        '
        Me.LineaSeparadora.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.LineaSeparadora.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.LineaSeparadora.Name = "LineShape2"
        Me.LineaSeparadora.X1 = 369
        Me.LineaSeparadora.X2 = 369
        Me.LineaSeparadora.Y1 = 296
        Me.LineaSeparadora.Y2 = 90
        '
        'rctNombreNif
        '
        Me.rctNombreNif.BorderColor = System.Drawing.Color.Silver
        Me.rctNombreNif.BorderStyle = System.Drawing.Drawing2D.DashStyle.DashDot
        Me.rctNombreNif.Location = New System.Drawing.Point(143, 0)
        Me.rctNombreNif.Name = "rctNombreNif"
        Me.rctNombreNif.Size = New System.Drawing.Size(102, 25)
        '
        'LineShape1
        '
        Me.LineShape1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineShape1.BorderColor = System.Drawing.Color.Black
        Me.LineShape1.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 13
        Me.LineShape1.X2 = 618
        Me.LineShape1.Y1 = 29
        Me.LineShape1.Y2 = 29
        '
        'lbTitulo
        '
        Me.lbTitulo.AutoSize = True
        Me.lbTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lbTitulo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbTitulo.Location = New System.Drawing.Point(13, 23)
        Me.lbTitulo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbTitulo.Name = "lbTitulo"
        Me.lbTitulo.Size = New System.Drawing.Size(135, 13)
        Me.lbTitulo.TabIndex = 45
        Me.lbTitulo.Text = "Seleccione Proveedor "
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAceptar.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.btnAceptar.Image = My.Resources.Resources.aceptar
        Me.btnAceptar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAceptar.Location = New System.Drawing.Point(558, 410)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 27)
        Me.btnAceptar.TabIndex = 46
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'ctMenuXNif
        '
        Me.ctMenuXNif.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmnPorNombre})
        Me.ctMenuXNif.Name = "ctMenuXNif"
        Me.ctMenuXNif.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ctMenuXNif.ShowImageMargin = False
        Me.ctMenuXNif.Size = New System.Drawing.Size(115, 26)
        '
        'tsmnPorNombre
        '
        Me.tsmnPorNombre.Name = "tsmnPorNombre"
        Me.tsmnPorNombre.Size = New System.Drawing.Size(114, 22)
        Me.tsmnPorNombre.Text = "Por Nombre"
        '
        'chkMostrarSiempre
        '
        Me.chkMostrarSiempre.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkMostrarSiempre.AutoSize = True
        Me.chkMostrarSiempre.Location = New System.Drawing.Point(15, 416)
        Me.chkMostrarSiempre.Name = "chkMostrarSiempre"
        Me.chkMostrarSiempre.Size = New System.Drawing.Size(237, 17)
        Me.chkMostrarSiempre.TabIndex = 47
        Me.chkMostrarSiempre.Text = "Mostrar Siempre (Modo Aprendizaje)"
        Me.chkMostrarSiempre.UseVisualStyleBackColor = True
        '
        'FrmConfigAutoProveedores
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(664, 445)
        Me.Controls.Add(Me.chkMostrarSiempre)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.grpDatos)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(672, 479)
        Me.Name = "FrmConfigAutoProveedores"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuración Auto Detectar Proveedores"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.grpDatos.ResumeLayout(False)
        Me.grpDatos.PerformLayout()
        Me.ctMenuXNif.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtCarpetaConfiguracion As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnConfiguracion As System.Windows.Forms.Button
    Friend WithEvents cmbProveedores As System.Windows.Forms.ComboBox
    Friend WithEvents grpDatos As System.Windows.Forms.GroupBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lbTitulo As System.Windows.Forms.Label
    Friend WithEvents btnNombreNif As System.Windows.Forms.Button
    Friend WithEvents lbNombreNif As System.Windows.Forms.Label
    Friend WithEvents lbTelefonos As System.Windows.Forms.Label
    Friend WithEvents cmbAddTelefonos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlmTelefonos As System.Windows.Forms.ComboBox
    Friend WithEvents btnAddEmails As System.Windows.Forms.Button
    Friend WithEvents cmbAddEmails As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlmEmails As System.Windows.Forms.ComboBox
    Friend WithEvents lbEmails As System.Windows.Forms.Label
    Friend WithEvents btnAddNifs As System.Windows.Forms.Button
    Friend WithEvents cmbNifs As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlmNifs As System.Windows.Forms.ComboBox
    Friend WithEvents lbNifs As System.Windows.Forms.Label
    Friend WithEvents btnAddNombres As System.Windows.Forms.Button
    Friend WithEvents cmbAddNombres As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlmNombres As System.Windows.Forms.ComboBox
    Friend WithEvents lbNombres As System.Windows.Forms.Label
    Friend WithEvents btnAddCCCs As System.Windows.Forms.Button
    Friend WithEvents cmbAddCCCs As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlmCCCs As System.Windows.Forms.ComboBox
    Friend WithEvents lbCCC As System.Windows.Forms.Label
    Friend WithEvents btnAddTelefonos As System.Windows.Forms.Button
    Friend WithEvents lbAdd As System.Windows.Forms.Label
    Friend WithEvents lbAlm As System.Windows.Forms.Label
    Friend WithEvents ctMenuXNif As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmnPorNombre As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbProveedoresNombre As System.Windows.Forms.ComboBox
    Friend WithEvents btnEliEmails As System.Windows.Forms.Button
    Friend WithEvents btnEliNifs As System.Windows.Forms.Button
    Friend WithEvents btnEliNombres As System.Windows.Forms.Button
    Friend WithEvents btnEliCCCs As System.Windows.Forms.Button
    Friend WithEvents btnEliTelefonos As System.Windows.Forms.Button
    Friend WithEvents btnEliWebs As System.Windows.Forms.Button
    Friend WithEvents btnAddWebs As System.Windows.Forms.Button
    Friend WithEvents cmbAddWebs As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlmWebs As System.Windows.Forms.ComboBox
    Friend WithEvents lbWebs As System.Windows.Forms.Label
    Friend WithEvents btnEliFrases As System.Windows.Forms.Button
    Friend WithEvents btnAddFrases As System.Windows.Forms.Button
    Friend WithEvents cmbAddFrases As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlmFrases As System.Windows.Forms.ComboBox
    Friend WithEvents lbFrases As System.Windows.Forms.Label
    Friend WithEvents chkMostrarSiempre As System.Windows.Forms.CheckBox
    Friend WithEvents btnEdProveedor As System.Windows.Forms.Button
    Friend WithEvents btnFrasesCEX As System.Windows.Forms.Button
    Friend WithEvents btnWEBSCEX As System.Windows.Forms.Button
    Friend WithEvents btnEmailsCEX As System.Windows.Forms.Button
    Friend WithEvents btnNombresCEX As System.Windows.Forms.Button
    Friend WithEvents btnCCCCEX As System.Windows.Forms.Button
    Friend WithEvents btnTelefonosCEX As System.Windows.Forms.Button
    Friend WithEvents btnEdProveedores As System.Windows.Forms.Button
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents rctNombreNif As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents LineaSeparadora As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
