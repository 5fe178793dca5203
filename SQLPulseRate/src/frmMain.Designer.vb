Partial Class frmMain
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents pnlConnect As System.Windows.Forms.Panel
	Friend WithEvents lblServer As System.Windows.Forms.Label
	Friend WithEvents txtServer As System.Windows.Forms.TextBox
	Friend WithEvents chkUseNT As System.Windows.Forms.CheckBox
	Friend WithEvents lblLogin As System.Windows.Forms.Label
	Friend WithEvents txtLogin As System.Windows.Forms.TextBox
	Friend WithEvents lblPwd As System.Windows.Forms.Label
	Friend WithEvents txtPwd As System.Windows.Forms.TextBox
	Friend WithEvents btnStart As System.Windows.Forms.Button
	Friend WithEvents btnStop As System.Windows.Forms.Button
	Friend WithEvents GraphControl11 As GraphixControl.GraphControl1
	Friend WithEvents tmrPoll As System.Windows.Forms.Timer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.pnlConnect = New System.Windows.Forms.Panel
		Me.lblServer = New System.Windows.Forms.Label
		Me.txtServer = New System.Windows.Forms.TextBox
		Me.chkUseNT = New System.Windows.Forms.CheckBox
		Me.lblLogin = New System.Windows.Forms.Label
		Me.txtLogin = New System.Windows.Forms.TextBox
		Me.lblPwd = New System.Windows.Forms.Label
		Me.txtPwd = New System.Windows.Forms.TextBox
		Me.btnStart = New System.Windows.Forms.Button
		Me.btnStop = New System.Windows.Forms.Button
		Me.GraphControl11 = New GraphixControl.GraphControl1
		Me.tmrPoll = New System.Windows.Forms.Timer(Me.components)
		Me.pnlConnect.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlConnect
		'
		Me.pnlConnect.Controls.Add(Me.lblServer)
		Me.pnlConnect.Controls.Add(Me.txtServer)
		Me.pnlConnect.Controls.Add(Me.chkUseNT)
		Me.pnlConnect.Controls.Add(Me.lblLogin)
		Me.pnlConnect.Controls.Add(Me.txtLogin)
		Me.pnlConnect.Controls.Add(Me.lblPwd)
		Me.pnlConnect.Controls.Add(Me.txtPwd)
		Me.pnlConnect.Controls.Add(Me.btnStart)
		Me.pnlConnect.Controls.Add(Me.btnStop)
		Me.pnlConnect.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlConnect.Name = "pnlConnect"
		Me.pnlConnect.Size = New System.Drawing.Size(420, 58)
		Me.pnlConnect.TabIndex = 0
		'
		'lblServer
		'
		Me.lblServer.Location = New System.Drawing.Point(4, 8)
		Me.lblServer.Name = "lblServer"
		Me.lblServer.Size = New System.Drawing.Size(56, 16)
		Me.lblServer.Text = "Server"
		'
		'txtServer
		'
		Me.txtServer.Location = New System.Drawing.Point(62, 5)
		Me.txtServer.Name = "txtServer"
		Me.txtServer.Size = New System.Drawing.Size(130, 20)
		Me.txtServer.TabIndex = 0
		Me.txtServer.Tag = "srv"
		'
		'chkUseNT
		'
		Me.chkUseNT.Location = New System.Drawing.Point(200, 5)
		Me.chkUseNT.Name = "chkUseNT"
		Me.chkUseNT.Size = New System.Drawing.Size(140, 20)
		Me.chkUseNT.TabIndex = 1
		Me.chkUseNT.Tag = "usent"
		Me.chkUseNT.Text = "Windows authentication"
		'
		'lblLogin
		'
		Me.lblLogin.Location = New System.Drawing.Point(4, 34)
		Me.lblLogin.Name = "lblLogin"
		Me.lblLogin.Size = New System.Drawing.Size(56, 16)
		Me.lblLogin.Text = "Login"
		'
		'txtLogin
		'
		Me.txtLogin.Location = New System.Drawing.Point(62, 31)
		Me.txtLogin.Name = "txtLogin"
		Me.txtLogin.Size = New System.Drawing.Size(90, 20)
		Me.txtLogin.TabIndex = 2
		Me.txtLogin.Tag = "login"
		'
		'lblPwd
		'
		Me.lblPwd.Location = New System.Drawing.Point(160, 34)
		Me.lblPwd.Name = "lblPwd"
		Me.lblPwd.Size = New System.Drawing.Size(58, 16)
		Me.lblPwd.Text = "Password"
		'
		'txtPwd
		'
		Me.txtPwd.Location = New System.Drawing.Point(220, 31)
		Me.txtPwd.Name = "txtPwd"
		Me.txtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.txtPwd.Size = New System.Drawing.Size(110, 20)
		Me.txtPwd.TabIndex = 3
		Me.txtPwd.Tag = "pwd"
		'
		'btnStart
		'
		Me.btnStart.Location = New System.Drawing.Point(342, 4)
		Me.btnStart.Name = "btnStart"
		Me.btnStart.Size = New System.Drawing.Size(70, 23)
		Me.btnStart.TabIndex = 4
		Me.btnStart.Text = "Start"
		'
		'btnStop
		'
		Me.btnStop.Enabled = False
		Me.btnStop.Location = New System.Drawing.Point(342, 30)
		Me.btnStop.Name = "btnStop"
		Me.btnStop.Size = New System.Drawing.Size(70, 23)
		Me.btnStop.TabIndex = 5
		Me.btnStop.Text = "Stop"
		'
		'GraphControl11
		'
		Me.GraphControl11.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.GraphControl11.Location = New System.Drawing.Point(0, 58)
		Me.GraphControl11.Name = "GraphControl11"
		Me.GraphControl11.Size = New System.Drawing.Size(420, 196)
		Me.GraphControl11.TabIndex = 1
		'
		'frmMain
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(420, 254)
		' The panel goes in first: SaveProfile searches Controls(0) for the tagged fields.
		Me.Controls.Add(Me.pnlConnect)
		Me.Controls.Add(Me.GraphControl11)
		Me.Name = "frmMain"
		Me.Text = "New Monitor"
		Me.pnlConnect.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
