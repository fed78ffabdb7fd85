<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Class frmClient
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmClient))
        Me.TxtUserName = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.ChkAuthKey = New System.Windows.Forms.CheckBox()
        Me.txtProductKey = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ChkImNotAnUser = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdHelp = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MyToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblProgramName = New System.Windows.Forms.Label()
        Me.chkAllowDemo = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TxtUserName
        '
        resources.ApplyResources(Me.TxtUserName, "TxtUserName")
        Me.TxtUserName.Name = "TxtUserName"
        Me.MyToolTip.SetToolTip(Me.TxtUserName, resources.GetString("TxtUserName.ToolTip"))
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.MyToolTip.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.MyToolTip.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'TxtPassword
        '
        resources.ApplyResources(Me.TxtPassword, "TxtPassword")
        Me.TxtPassword.Name = "TxtPassword"
        Me.MyToolTip.SetToolTip(Me.TxtPassword, resources.GetString("TxtPassword.ToolTip"))
        '
        'ChkAuthKey
        '
        resources.ApplyResources(Me.ChkAuthKey, "ChkAuthKey")
        Me.ChkAuthKey.Name = "ChkAuthKey"
        Me.MyToolTip.SetToolTip(Me.ChkAuthKey, resources.GetString("ChkAuthKey.ToolTip"))
        Me.ChkAuthKey.UseVisualStyleBackColor = True
        '
        'txtProductKey
        '
        resources.ApplyResources(Me.txtProductKey, "txtProductKey")
        Me.txtProductKey.Name = "txtProductKey"
        Me.MyToolTip.SetToolTip(Me.txtProductKey, resources.GetString("txtProductKey.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.MyToolTip.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'ChkImNotAnUser
        '
        resources.ApplyResources(Me.ChkImNotAnUser, "ChkImNotAnUser")
        Me.ChkImNotAnUser.Name = "ChkImNotAnUser"
        Me.MyToolTip.SetToolTip(Me.ChkImNotAnUser, resources.GetString("ChkImNotAnUser.ToolTip"))
        Me.ChkImNotAnUser.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.MyToolTip.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.MyToolTip.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.Color.Gray
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.Panel1.Name = "Panel1"
        Me.MyToolTip.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Name = "Label5"
        Me.MyToolTip.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.Color.Gray
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.Panel2.Name = "Panel2"
        Me.MyToolTip.SetToolTip(Me.Panel2, resources.GetString("Panel2.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Name = "Label7"
        Me.MyToolTip.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.BackColor = System.Drawing.Color.Gray
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.Panel3.Name = "Panel3"
        Me.MyToolTip.SetToolTip(Me.Panel3, resources.GetString("Panel3.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Name = "Label8"
        Me.MyToolTip.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'Panel4
        '
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.BackColor = System.Drawing.Color.Gray
        Me.Panel4.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.Panel4.Name = "Panel4"
        Me.MyToolTip.SetToolTip(Me.Panel4, resources.GetString("Panel4.ToolTip"))
        '
        'CmdOk
        '
        resources.ApplyResources(Me.CmdOk, "CmdOk")
        Me.CmdOk.Image = My.Resources.Resources.apply
        Me.CmdOk.Name = "CmdOk"
        Me.MyToolTip.SetToolTip(Me.CmdOk, resources.GetString("CmdOk.ToolTip"))
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'CmdHelp
        '
        resources.ApplyResources(Me.CmdHelp, "CmdHelp")
        Me.CmdHelp.Image = My.Resources.Resources.Help
        Me.CmdHelp.Name = "CmdHelp"
        Me.MyToolTip.SetToolTip(Me.CmdHelp, resources.GetString("CmdHelp.ToolTip"))
        Me.CmdHelp.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = My.Resources.Resources.App_Icon64px
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        Me.MyToolTip.SetToolTip(Me.PictureBox1, resources.GetString("PictureBox1.ToolTip"))
        '
        'lblProgramName
        '
        resources.ApplyResources(Me.lblProgramName, "lblProgramName")
        Me.lblProgramName.Name = "lblProgramName"
        Me.MyToolTip.SetToolTip(Me.lblProgramName, resources.GetString("lblProgramName.ToolTip"))
        '
        'chkAllowDemo
        '
        resources.ApplyResources(Me.chkAllowDemo, "chkAllowDemo")
        Me.chkAllowDemo.Name = "chkAllowDemo"
        Me.MyToolTip.SetToolTip(Me.chkAllowDemo, resources.GetString("chkAllowDemo.ToolTip"))
        Me.chkAllowDemo.UseVisualStyleBackColor = True
        '
        'frmClient
        '
        Me.AcceptButton = Me.CmdOk
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkAllowDemo)
        Me.Controls.Add(Me.lblProgramName)
        Me.Controls.Add(Me.CmdHelp)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ChkImNotAnUser)
        Me.Controls.Add(Me.TxtPassword)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtProductKey)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ChkAuthKey)
        Me.Controls.Add(Me.TxtUserName)
        Me.Controls.Add(Me.CmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmClient"
        Me.MyToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtUserName As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtPassword As TextBox
    Friend WithEvents ChkAuthKey As CheckBox
    Friend WithEvents CmdOk As Button
    Friend WithEvents txtProductKey As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents ChkImNotAnUser As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label5 As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label7 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Label8 As Label
    Friend WithEvents Panel4 As Panel
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents CmdHelp As Button
    Friend WithEvents MyToolTip As ToolTip
    Friend WithEvents lblProgramName As Label
    Friend WithEvents chkAllowDemo As CheckBox
End Class
