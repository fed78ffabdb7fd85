<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCertificar
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCertificar))
        Me.cmdCerrarAplicación = New System.Windows.Forms.Button()
        Me.CmdAcercade = New System.Windows.Forms.Button()
        Me.cntMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AbrirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OcultarCertificarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CerrarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ListBoxErroes = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnAnrirLog = New System.Windows.Forms.Button()
        Me.BtnAbrirCarpeta = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ListBoxCorrectos = New System.Windows.Forms.ListBox()
        Me.chkMostrarListaDocProcesados = New System.Windows.Forms.CheckBox()
        Me.chkMostrarError = New System.Windows.Forms.CheckBox()
        Me.chkNotificaciones = New System.Windows.Forms.CheckBox()
        Me.btnLimpiarListaProcesados = New System.Windows.Forms.Button()
        Me.BtnLimpiarListaNoProcesados = New System.Windows.Forms.Button()
        Me.chkNotificacionesNoProcesados = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListBoxSubidos = New System.Windows.Forms.ListBox()
        Me.ListBoxNoSubidos = New System.Windows.Forms.ListBox()
        Me.chkNotificacionesSubidos = New System.Windows.Forms.CheckBox()
        Me.chkMostrarListaNoSubidos = New System.Windows.Forms.CheckBox()
        Me.chkMostrarListaSubidos = New System.Windows.Forms.CheckBox()
        Me.lbContadorNoProcesados = New System.Windows.Forms.Label()
        Me.lbContadorProcesados = New System.Windows.Forms.Label()
        Me.lbContadorSubidos = New System.Windows.Forms.Label()
        Me.lbContadorNoSubidos = New System.Windows.Forms.Label()
        Me.btnLimpiarListaSubidos = New System.Windows.Forms.Button()
        Me.btnLimpiarListaNoSubidos = New System.Windows.Forms.Button()
        Me.GroupBoxProcesados = New System.Windows.Forms.GroupBox()
        Me.GroupBoxSubidos = New System.Windows.Forms.GroupBox()
        Me.ChkNotificacionesNoSubidos = New System.Windows.Forms.CheckBox()
        Me.btninformacion = New System.Windows.Forms.Button()
        Me.btnSubirListaNoSubidos = New System.Windows.Forms.Button()
        Me.btnAbrirDocumento = New System.Windows.Forms.Button()
        Me.GroupBoxListasSubirWebApi = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBoxListProcesados = New System.Windows.Forms.GroupBox()
        Me.GroupBoxAvisos = New System.Windows.Forms.GroupBox()
        Me.tbaviso = New System.Windows.Forms.TextBox()
        Me.btnOkAviso = New System.Windows.Forms.Button()
        Me.tbInformacion = New System.Windows.Forms.TextBox()
        Me.cntMenu.SuspendLayout()
        Me.GroupBoxProcesados.SuspendLayout()
        Me.GroupBoxSubidos.SuspendLayout()
        Me.GroupBoxListasSubirWebApi.SuspendLayout()
        Me.GroupBoxListProcesados.SuspendLayout()
        Me.GroupBoxAvisos.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCerrarAplicación
        '
        Me.cmdCerrarAplicación.Location = New System.Drawing.Point(8, 539)
        Me.cmdCerrarAplicación.Name = "cmdCerrarAplicación"
        Me.cmdCerrarAplicación.Size = New System.Drawing.Size(227, 34)
        Me.cmdCerrarAplicación.TabIndex = 2
        Me.cmdCerrarAplicación.Text = "&Cerrar Aplicación"
        Me.cmdCerrarAplicación.UseVisualStyleBackColor = True
        '
        'CmdAcercade
        '
        Me.CmdAcercade.Location = New System.Drawing.Point(8, 499)
        Me.CmdAcercade.Name = "CmdAcercade"
        Me.CmdAcercade.Size = New System.Drawing.Size(227, 34)
        Me.CmdAcercade.TabIndex = 5
        Me.CmdAcercade.Text = "&Acerca de..."
        Me.CmdAcercade.UseVisualStyleBackColor = True
        '
        'cntMenu
        '
        Me.cntMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AbrirToolStripMenuItem, Me.OcultarCertificarToolStripMenuItem, Me.CerrarToolStripMenuItem})
        Me.cntMenu.Name = "cntMenu"
        Me.cntMenu.Size = New System.Drawing.Size(167, 70)
        '
        'AbrirToolStripMenuItem
        '
        Me.AbrirToolStripMenuItem.Name = "AbrirToolStripMenuItem"
        Me.AbrirToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.AbrirToolStripMenuItem.Text = "Mostrar Certificar"
        '
        'OcultarCertificarToolStripMenuItem
        '
        Me.OcultarCertificarToolStripMenuItem.Name = "OcultarCertificarToolStripMenuItem"
        Me.OcultarCertificarToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.OcultarCertificarToolStripMenuItem.Text = "Ocultar Certificar"
        '
        'CerrarToolStripMenuItem
        '
        Me.CerrarToolStripMenuItem.Name = "CerrarToolStripMenuItem"
        Me.CerrarToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.CerrarToolStripMenuItem.Text = "Cerrar Aplicación"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(8, 572)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(227, 34)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "&Ocultar Aplicación"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ListBoxErroes
        '
        Me.ListBoxErroes.FormattingEnabled = True
        Me.ListBoxErroes.Location = New System.Drawing.Point(9, 37)
        Me.ListBoxErroes.Name = "ListBoxErroes"
        Me.ListBoxErroes.Size = New System.Drawing.Size(281, 524)
        Me.ListBoxErroes.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(169, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Lista  documentos no procesados:"
        '
        'btnAnrirLog
        '
        Me.btnAnrirLog.Location = New System.Drawing.Point(8, 366)
        Me.btnAnrirLog.Name = "btnAnrirLog"
        Me.btnAnrirLog.Size = New System.Drawing.Size(227, 34)
        Me.btnAnrirLog.TabIndex = 3
        Me.btnAnrirLog.Text = "Abrir Archivo &Log"
        Me.btnAnrirLog.UseVisualStyleBackColor = True
        '
        'BtnAbrirCarpeta
        '
        Me.BtnAbrirCarpeta.Location = New System.Drawing.Point(8, 406)
        Me.BtnAbrirCarpeta.Name = "BtnAbrirCarpeta"
        Me.BtnAbrirCarpeta.Size = New System.Drawing.Size(227, 34)
        Me.BtnAbrirCarpeta.TabIndex = 4
        Me.BtnAbrirCarpeta.Text = "A&brir Carpeta Documento Seleccionado"
        Me.BtnAbrirCarpeta.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(293, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(154, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Lista  documentos procesados:"
        '
        'ListBoxCorrectos
        '
        Me.ListBoxCorrectos.FormattingEnabled = True
        Me.ListBoxCorrectos.Location = New System.Drawing.Point(296, 37)
        Me.ListBoxCorrectos.Name = "ListBoxCorrectos"
        Me.ListBoxCorrectos.Size = New System.Drawing.Size(281, 524)
        Me.ListBoxCorrectos.TabIndex = 7
        '
        'chkMostrarListaDocProcesados
        '
        Me.chkMostrarListaDocProcesados.AutoSize = True
        Me.chkMostrarListaDocProcesados.Location = New System.Drawing.Point(8, 109)
        Me.chkMostrarListaDocProcesados.Name = "chkMostrarListaDocProcesados"
        Me.chkMostrarListaDocProcesados.Size = New System.Drawing.Size(183, 17)
        Me.chkMostrarListaDocProcesados.TabIndex = 9
        Me.chkMostrarListaDocProcesados.Text = "Mostrar Documentos &Procesados"
        Me.chkMostrarListaDocProcesados.UseVisualStyleBackColor = True
        '
        'chkMostrarError
        '
        Me.chkMostrarError.AutoSize = True
        Me.chkMostrarError.Location = New System.Drawing.Point(8, 51)
        Me.chkMostrarError.Name = "chkMostrarError"
        Me.chkMostrarError.Size = New System.Drawing.Size(200, 17)
        Me.chkMostrarError.TabIndex = 10
        Me.chkMostrarError.Text = "Mostrar Documentos &No Procesados"
        Me.chkMostrarError.UseVisualStyleBackColor = True
        '
        'chkNotificaciones
        '
        Me.chkNotificaciones.AutoSize = True
        Me.chkNotificaciones.Location = New System.Drawing.Point(8, 86)
        Me.chkNotificaciones.Name = "chkNotificaciones"
        Me.chkNotificaciones.Size = New System.Drawing.Size(190, 17)
        Me.chkNotificaciones.TabIndex = 11
        Me.chkNotificaciones.Text = "Mostrar Noti&ficaciones Procesados"
        Me.chkNotificaciones.UseVisualStyleBackColor = True
        '
        'btnLimpiarListaProcesados
        '
        Me.btnLimpiarListaProcesados.Location = New System.Drawing.Point(296, 572)
        Me.btnLimpiarListaProcesados.Name = "btnLimpiarListaProcesados"
        Me.btnLimpiarListaProcesados.Size = New System.Drawing.Size(212, 34)
        Me.btnLimpiarListaProcesados.TabIndex = 12
        Me.btnLimpiarListaProcesados.Text = "&Limpiar Lista Procesados"
        Me.btnLimpiarListaProcesados.UseVisualStyleBackColor = True
        Me.btnLimpiarListaProcesados.Visible = False
        '
        'BtnLimpiarListaNoProcesados
        '
        Me.BtnLimpiarListaNoProcesados.Location = New System.Drawing.Point(9, 572)
        Me.BtnLimpiarListaNoProcesados.Name = "BtnLimpiarListaNoProcesados"
        Me.BtnLimpiarListaNoProcesados.Size = New System.Drawing.Size(221, 34)
        Me.BtnLimpiarListaNoProcesados.TabIndex = 13
        Me.BtnLimpiarListaNoProcesados.Text = "L&impiar Lista No Procesados"
        Me.BtnLimpiarListaNoProcesados.UseVisualStyleBackColor = True
        Me.BtnLimpiarListaNoProcesados.Visible = False
        '
        'chkNotificacionesNoProcesados
        '
        Me.chkNotificacionesNoProcesados.AutoSize = True
        Me.chkNotificacionesNoProcesados.Location = New System.Drawing.Point(8, 28)
        Me.chkNotificacionesNoProcesados.Name = "chkNotificacionesNoProcesados"
        Me.chkNotificacionesNoProcesados.Size = New System.Drawing.Size(207, 17)
        Me.chkNotificacionesNoProcesados.TabIndex = 14
        Me.chkNotificacionesNoProcesados.Text = "Mostrar Noti&ficaciones No Procesados"
        Me.chkNotificacionesNoProcesados.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(328, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(226, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Lista  documentos subidos DigiFactin.WebApi:"
        '
        'ListBoxSubidos
        '
        Me.ListBoxSubidos.FormattingEnabled = True
        Me.ListBoxSubidos.Location = New System.Drawing.Point(293, 39)
        Me.ListBoxSubidos.Name = "ListBoxSubidos"
        Me.ListBoxSubidos.Size = New System.Drawing.Size(281, 524)
        Me.ListBoxSubidos.TabIndex = 17
        '
        'ListBoxNoSubidos
        '
        Me.ListBoxNoSubidos.FormattingEnabled = True
        Me.ListBoxNoSubidos.Location = New System.Drawing.Point(6, 41)
        Me.ListBoxNoSubidos.Name = "ListBoxNoSubidos"
        Me.ListBoxNoSubidos.Size = New System.Drawing.Size(281, 524)
        Me.ListBoxNoSubidos.TabIndex = 15
        '
        'chkNotificacionesSubidos
        '
        Me.chkNotificacionesSubidos.AutoSize = True
        Me.chkNotificacionesSubidos.Location = New System.Drawing.Point(8, 83)
        Me.chkNotificacionesSubidos.Name = "chkNotificacionesSubidos"
        Me.chkNotificacionesSubidos.Size = New System.Drawing.Size(175, 17)
        Me.chkNotificacionesSubidos.TabIndex = 21
        Me.chkNotificacionesSubidos.Text = "Mostrar Notificaciones  Subidos"
        Me.chkNotificacionesSubidos.UseVisualStyleBackColor = True
        '
        'chkMostrarListaNoSubidos
        '
        Me.chkMostrarListaNoSubidos.AutoSize = True
        Me.chkMostrarListaNoSubidos.Location = New System.Drawing.Point(8, 42)
        Me.chkMostrarListaNoSubidos.Name = "chkMostrarListaNoSubidos"
        Me.chkMostrarListaNoSubidos.Size = New System.Drawing.Size(185, 17)
        Me.chkMostrarListaNoSubidos.TabIndex = 20
        Me.chkMostrarListaNoSubidos.Text = "Mostrar Documentos No Subidos "
        Me.chkMostrarListaNoSubidos.UseVisualStyleBackColor = True
        '
        'chkMostrarListaSubidos
        '
        Me.chkMostrarListaSubidos.AutoSize = True
        Me.chkMostrarListaSubidos.Location = New System.Drawing.Point(8, 106)
        Me.chkMostrarListaSubidos.Name = "chkMostrarListaSubidos"
        Me.chkMostrarListaSubidos.Size = New System.Drawing.Size(168, 17)
        Me.chkMostrarListaSubidos.TabIndex = 19
        Me.chkMostrarListaSubidos.Text = "Mostrar Documentos  Subidos"
        Me.chkMostrarListaSubidos.UseVisualStyleBackColor = True
        '
        'lbContadorNoProcesados
        '
        Me.lbContadorNoProcesados.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbContadorNoProcesados.Location = New System.Drawing.Point(233, 572)
        Me.lbContadorNoProcesados.Name = "lbContadorNoProcesados"
        Me.lbContadorNoProcesados.Size = New System.Drawing.Size(57, 33)
        Me.lbContadorNoProcesados.TabIndex = 23
        Me.lbContadorNoProcesados.Text = "0"
        Me.lbContadorNoProcesados.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbContadorProcesados
        '
        Me.lbContadorProcesados.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbContadorProcesados.Location = New System.Drawing.Point(514, 572)
        Me.lbContadorProcesados.Name = "lbContadorProcesados"
        Me.lbContadorProcesados.Size = New System.Drawing.Size(57, 33)
        Me.lbContadorProcesados.TabIndex = 24
        Me.lbContadorProcesados.Text = "0"
        Me.lbContadorProcesados.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbContadorSubidos
        '
        Me.lbContadorSubidos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbContadorSubidos.Location = New System.Drawing.Point(520, 572)
        Me.lbContadorSubidos.Name = "lbContadorSubidos"
        Me.lbContadorSubidos.Size = New System.Drawing.Size(57, 32)
        Me.lbContadorSubidos.TabIndex = 28
        Me.lbContadorSubidos.Text = "0"
        Me.lbContadorSubidos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbContadorNoSubidos
        '
        Me.lbContadorNoSubidos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbContadorNoSubidos.Location = New System.Drawing.Point(230, 572)
        Me.lbContadorNoSubidos.Name = "lbContadorNoSubidos"
        Me.lbContadorNoSubidos.Size = New System.Drawing.Size(57, 33)
        Me.lbContadorNoSubidos.TabIndex = 27
        Me.lbContadorNoSubidos.Text = "0"
        Me.lbContadorNoSubidos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnLimpiarListaSubidos
        '
        Me.btnLimpiarListaSubidos.Location = New System.Drawing.Point(293, 572)
        Me.btnLimpiarListaSubidos.Name = "btnLimpiarListaSubidos"
        Me.btnLimpiarListaSubidos.Size = New System.Drawing.Size(221, 34)
        Me.btnLimpiarListaSubidos.TabIndex = 26
        Me.btnLimpiarListaSubidos.Text = "L&impiar Lista Subidos"
        Me.btnLimpiarListaSubidos.UseVisualStyleBackColor = True
        Me.btnLimpiarListaSubidos.Visible = False
        '
        'btnLimpiarListaNoSubidos
        '
        Me.btnLimpiarListaNoSubidos.Location = New System.Drawing.Point(92, 572)
        Me.btnLimpiarListaNoSubidos.Name = "btnLimpiarListaNoSubidos"
        Me.btnLimpiarListaNoSubidos.Size = New System.Drawing.Size(107, 34)
        Me.btnLimpiarListaNoSubidos.TabIndex = 25
        Me.btnLimpiarListaNoSubidos.Text = "&Limpiar Lista No Subidos"
        Me.btnLimpiarListaNoSubidos.UseVisualStyleBackColor = True
        Me.btnLimpiarListaNoSubidos.Visible = False
        '
        'GroupBoxProcesados
        '
        Me.GroupBoxProcesados.Controls.Add(Me.chkNotificacionesNoProcesados)
        Me.GroupBoxProcesados.Controls.Add(Me.chkNotificaciones)
        Me.GroupBoxProcesados.Controls.Add(Me.chkMostrarError)
        Me.GroupBoxProcesados.Controls.Add(Me.chkMostrarListaDocProcesados)
        Me.GroupBoxProcesados.Location = New System.Drawing.Point(4, 5)
        Me.GroupBoxProcesados.Name = "GroupBoxProcesados"
        Me.GroupBoxProcesados.Size = New System.Drawing.Size(229, 134)
        Me.GroupBoxProcesados.TabIndex = 29
        Me.GroupBoxProcesados.TabStop = False
        Me.GroupBoxProcesados.Text = "Mensjaes Documentos  Prcoesados"
        '
        'GroupBoxSubidos
        '
        Me.GroupBoxSubidos.Controls.Add(Me.ChkNotificacionesNoSubidos)
        Me.GroupBoxSubidos.Controls.Add(Me.chkNotificacionesSubidos)
        Me.GroupBoxSubidos.Controls.Add(Me.chkMostrarListaNoSubidos)
        Me.GroupBoxSubidos.Controls.Add(Me.chkMostrarListaSubidos)
        Me.GroupBoxSubidos.Location = New System.Drawing.Point(4, 156)
        Me.GroupBoxSubidos.Name = "GroupBoxSubidos"
        Me.GroupBoxSubidos.Size = New System.Drawing.Size(231, 131)
        Me.GroupBoxSubidos.TabIndex = 30
        Me.GroupBoxSubidos.TabStop = False
        Me.GroupBoxSubidos.Text = "Mensajes Documentos Subiddos WebApi"
        '
        'ChkNotificacionesNoSubidos
        '
        Me.ChkNotificacionesNoSubidos.AutoSize = True
        Me.ChkNotificacionesNoSubidos.Location = New System.Drawing.Point(8, 19)
        Me.ChkNotificacionesNoSubidos.Name = "ChkNotificacionesNoSubidos"
        Me.ChkNotificacionesNoSubidos.Size = New System.Drawing.Size(192, 17)
        Me.ChkNotificacionesNoSubidos.TabIndex = 23
        Me.ChkNotificacionesNoSubidos.Text = "Mostrar Notificaciones No Subidos "
        Me.ChkNotificacionesNoSubidos.UseVisualStyleBackColor = True
        '
        'btninformacion
        '
        Me.btninformacion.Location = New System.Drawing.Point(8, 326)
        Me.btninformacion.Name = "btninformacion"
        Me.btninformacion.Size = New System.Drawing.Size(227, 34)
        Me.btninformacion.TabIndex = 32
        Me.btninformacion.Text = " Ver/Ocultar &Información  Documento"
        Me.btninformacion.UseVisualStyleBackColor = True
        '
        'btnSubirListaNoSubidos
        '
        Me.btnSubirListaNoSubidos.AccessibleRole = System.Windows.Forms.AccessibleRole.SplitButton
        Me.btnSubirListaNoSubidos.Location = New System.Drawing.Point(0, 572)
        Me.btnSubirListaNoSubidos.Name = "btnSubirListaNoSubidos"
        Me.btnSubirListaNoSubidos.Size = New System.Drawing.Size(211, 34)
        Me.btnSubirListaNoSubidos.TabIndex = 33
        Me.btnSubirListaNoSubidos.Text = "&Reintentar Subida"
        Me.btnSubirListaNoSubidos.UseVisualStyleBackColor = True
        '
        'btnAbrirDocumento
        '
        Me.btnAbrirDocumento.Location = New System.Drawing.Point(8, 448)
        Me.btnAbrirDocumento.Name = "btnAbrirDocumento"
        Me.btnAbrirDocumento.Size = New System.Drawing.Size(227, 34)
        Me.btnAbrirDocumento.TabIndex = 34
        Me.btnAbrirDocumento.Text = "Abrir &Documento Seleccionado"
        Me.btnAbrirDocumento.UseVisualStyleBackColor = True
        '
        'GroupBoxListasSubirWebApi
        '
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.Label4)
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.btnLimpiarListaSubidos)
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.btnLimpiarListaNoSubidos)
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.Label3)
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.ListBoxSubidos)
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.btnSubirListaNoSubidos)
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.lbContadorSubidos)
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.lbContadorNoSubidos)
        Me.GroupBoxListasSubirWebApi.Controls.Add(Me.ListBoxNoSubidos)
        Me.GroupBoxListasSubirWebApi.Location = New System.Drawing.Point(828, 5)
        Me.GroupBoxListasSubirWebApi.Name = "GroupBoxListasSubirWebApi"
        Me.GroupBoxListasSubirWebApi.Size = New System.Drawing.Size(583, 609)
        Me.GroupBoxListasSubirWebApi.TabIndex = 35
        Me.GroupBoxListasSubirWebApi.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(241, 13)
        Me.Label4.TabIndex = 34
        Me.Label4.Text = "Lista  documentos no subidos DigiFactin.WebApi:"
        '
        'GroupBoxListProcesados
        '
        Me.GroupBoxListProcesados.Controls.Add(Me.lbContadorProcesados)
        Me.GroupBoxListProcesados.Controls.Add(Me.lbContadorNoProcesados)
        Me.GroupBoxListProcesados.Controls.Add(Me.BtnLimpiarListaNoProcesados)
        Me.GroupBoxListProcesados.Controls.Add(Me.btnLimpiarListaProcesados)
        Me.GroupBoxListProcesados.Controls.Add(Me.Label2)
        Me.GroupBoxListProcesados.Controls.Add(Me.ListBoxCorrectos)
        Me.GroupBoxListProcesados.Controls.Add(Me.Label1)
        Me.GroupBoxListProcesados.Controls.Add(Me.ListBoxErroes)
        Me.GroupBoxListProcesados.Location = New System.Drawing.Point(239, 5)
        Me.GroupBoxListProcesados.Name = "GroupBoxListProcesados"
        Me.GroupBoxListProcesados.Size = New System.Drawing.Size(583, 609)
        Me.GroupBoxListProcesados.TabIndex = 36
        Me.GroupBoxListProcesados.TabStop = False
        '
        'GroupBoxAvisos
        '
        Me.GroupBoxAvisos.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.GroupBoxAvisos.Controls.Add(Me.tbaviso)
        Me.GroupBoxAvisos.Controls.Add(Me.btnOkAviso)
        Me.GroupBoxAvisos.Location = New System.Drawing.Point(6, 145)
        Me.GroupBoxAvisos.Name = "GroupBoxAvisos"
        Me.GroupBoxAvisos.Size = New System.Drawing.Size(228, 162)
        Me.GroupBoxAvisos.TabIndex = 37
        Me.GroupBoxAvisos.TabStop = False
        Me.GroupBoxAvisos.Visible = False
        '
        'tbaviso
        '
        Me.tbaviso.BackColor = System.Drawing.SystemColors.Control
        Me.tbaviso.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbaviso.Location = New System.Drawing.Point(6, 18)
        Me.tbaviso.Multiline = True
        Me.tbaviso.Name = "tbaviso"
        Me.tbaviso.Size = New System.Drawing.Size(217, 93)
        Me.tbaviso.TabIndex = 2
        '
        'btnOkAviso
        '
        Me.btnOkAviso.Location = New System.Drawing.Point(36, 117)
        Me.btnOkAviso.Name = "btnOkAviso"
        Me.btnOkAviso.Size = New System.Drawing.Size(155, 35)
        Me.btnOkAviso.TabIndex = 1
        Me.btnOkAviso.Text = "Ocultar"
        Me.btnOkAviso.UseVisualStyleBackColor = True
        '
        'tbInformacion
        '
        Me.tbInformacion.Location = New System.Drawing.Point(828, 42)
        Me.tbInformacion.Multiline = True
        Me.tbInformacion.Name = "tbInformacion"
        Me.tbInformacion.Size = New System.Drawing.Size(583, 528)
        Me.tbInformacion.TabIndex = 44
        Me.tbInformacion.Visible = False
        '
        'FormCertificar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(1416, 623)
        Me.Controls.Add(Me.GroupBoxAvisos)
        Me.Controls.Add(Me.GroupBoxListProcesados)
        Me.Controls.Add(Me.btnAbrirDocumento)
        Me.Controls.Add(Me.btninformacion)
        Me.Controls.Add(Me.GroupBoxSubidos)
        Me.Controls.Add(Me.GroupBoxProcesados)
        Me.Controls.Add(Me.BtnAbrirCarpeta)
        Me.Controls.Add(Me.btnAnrirLog)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.cmdCerrarAplicación)
        Me.Controls.Add(Me.CmdAcercade)
        Me.Controls.Add(Me.tbInformacion)
        Me.Controls.Add(Me.GroupBoxListasSubirWebApi)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FormCertificar"
        Me.Text = "Lorvivex DigiFactIn HotFolder Certificar"
        Me.cntMenu.ResumeLayout(False)
        Me.GroupBoxProcesados.ResumeLayout(False)
        Me.GroupBoxProcesados.PerformLayout()
        Me.GroupBoxSubidos.ResumeLayout(False)
        Me.GroupBoxSubidos.PerformLayout()
        Me.GroupBoxListasSubirWebApi.ResumeLayout(False)
        Me.GroupBoxListasSubirWebApi.PerformLayout()
        Me.GroupBoxListProcesados.ResumeLayout(False)
        Me.GroupBoxListProcesados.PerformLayout()
        Me.GroupBoxAvisos.ResumeLayout(False)
        Me.GroupBoxAvisos.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdAcercade As System.Windows.Forms.Button
    Friend WithEvents cmdCerrarAplicación As System.Windows.Forms.Button
    Friend WithEvents cntMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AbrirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CerrarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ListBoxErroes As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnAnrirLog As System.Windows.Forms.Button
    Friend WithEvents BtnAbrirCarpeta As System.Windows.Forms.Button
    Friend WithEvents OcultarCertificarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ListBoxCorrectos As System.Windows.Forms.ListBox
    Friend WithEvents chkMostrarListaDocProcesados As System.Windows.Forms.CheckBox
    Friend WithEvents chkMostrarError As System.Windows.Forms.CheckBox
    Friend WithEvents chkNotificaciones As System.Windows.Forms.CheckBox
    Friend WithEvents btnLimpiarListaProcesados As System.Windows.Forms.Button
    Friend WithEvents BtnLimpiarListaNoProcesados As System.Windows.Forms.Button
    Friend WithEvents chkNotificacionesNoProcesados As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListBoxSubidos As System.Windows.Forms.ListBox
    Friend WithEvents ListBoxNoSubidos As System.Windows.Forms.ListBox
    Friend WithEvents chkNotificacionesSubidos As System.Windows.Forms.CheckBox
    Friend WithEvents chkMostrarListaNoSubidos As System.Windows.Forms.CheckBox
    Friend WithEvents chkMostrarListaSubidos As System.Windows.Forms.CheckBox
    Friend WithEvents lbContadorNoProcesados As System.Windows.Forms.Label
    Friend WithEvents lbContadorProcesados As System.Windows.Forms.Label
    Friend WithEvents lbContadorSubidos As System.Windows.Forms.Label
    Friend WithEvents lbContadorNoSubidos As System.Windows.Forms.Label
    Friend WithEvents btnLimpiarListaSubidos As System.Windows.Forms.Button
    Friend WithEvents btnLimpiarListaNoSubidos As System.Windows.Forms.Button
    Friend WithEvents GroupBoxProcesados As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxSubidos As System.Windows.Forms.GroupBox
    Friend WithEvents ChkNotificacionesNoSubidos As System.Windows.Forms.CheckBox
    Friend WithEvents btninformacion As System.Windows.Forms.Button
    Friend WithEvents btnSubirListaNoSubidos As System.Windows.Forms.Button
    Friend WithEvents btnAbrirDocumento As System.Windows.Forms.Button
    Friend WithEvents GroupBoxListasSubirWebApi As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBoxListProcesados As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxAvisos As System.Windows.Forms.GroupBox
    Friend WithEvents btnOkAviso As System.Windows.Forms.Button
    Friend WithEvents tbaviso As System.Windows.Forms.TextBox
    Friend WithEvents tbInformacion As System.Windows.Forms.TextBox
    Public WithEvents NtfIcono As System.Windows.Forms.NotifyIcon

End Class
