Partial Class frmMDI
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

	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExitMDI As System.Windows.Forms.MenuItem
	Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
	Friend WithEvents mnuWindow As System.Windows.Forms.MenuItem
	Friend WithEvents mnuCascade As System.Windows.Forms.MenuItem
	Friend WithEvents mnuTileHori As System.Windows.Forms.MenuItem
	Friend WithEvents mnuTileVert As System.Windows.Forms.MenuItem
	Friend WithEvents mnuWindows As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFileMDI As System.Windows.Forms.MenuItem
	Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
	Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
	Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
	Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
	Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
	Friend WithEvents mnuSeperator1 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuSeperator2 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuSaveProfile As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuLoadProfile As System.Windows.Forms.MenuItem

       'NOTE: The following procedure is required by the Windows Form Designer
       'It can be modified using the Windows Form Designer.  
       'Do not modify it using the code editor.
       <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
           Me.components = New System.ComponentModel.Container
           Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMDI))
           Me.MainMenu1 = New System.Windows.Forms.MainMenu
           Me.mnuFileMDI = New System.Windows.Forms.MenuItem
           Me.mnuNew = New System.Windows.Forms.MenuItem
           Me.mnuSeperator1 = New System.Windows.Forms.MenuItem
           Me.mnuSaveProfile = New System.Windows.Forms.MenuItem
           Me.mnuLoadProfile = New System.Windows.Forms.MenuItem
           Me.MenuItem1 = New System.Windows.Forms.MenuItem
           Me.mnuExitMDI = New System.Windows.Forms.MenuItem
           Me.mnuWindow = New System.Windows.Forms.MenuItem
           Me.mnuCascade = New System.Windows.Forms.MenuItem
           Me.mnuTileHori = New System.Windows.Forms.MenuItem
           Me.mnuTileVert = New System.Windows.Forms.MenuItem
           Me.mnuSeperator2 = New System.Windows.Forms.MenuItem
           Me.mnuWindows = New System.Windows.Forms.MenuItem
           Me.mnuHelp = New System.Windows.Forms.MenuItem
           Me.mnuAbout = New System.Windows.Forms.MenuItem
           Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
           Me.StatusBar1 = New System.Windows.Forms.StatusBar
           Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
           Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
           CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
           Me.SuspendLayout()
           '
           'MainMenu1
           '
           Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileMDI, Me.mnuWindow, Me.mnuHelp})
           '
           'mnuFileMDI
           '
           Me.mnuFileMDI.Index = 0
           Me.mnuFileMDI.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNew, Me.mnuSeperator1, Me.mnuSaveProfile, Me.mnuLoadProfile, Me.MenuItem1, Me.mnuExitMDI})
           Me.mnuFileMDI.MergeType = System.Windows.Forms.MenuMerge.MergeItems
           Me.mnuFileMDI.Text = "File"
           '
           'mnuNew
           '
           Me.mnuNew.Index = 0
           Me.mnuNew.Shortcut = System.Windows.Forms.Shortcut.F5
           Me.mnuNew.Text = "New Monitor"
           '
           'mnuSeperator1
           '
           Me.mnuSeperator1.Index = 1
           Me.mnuSeperator1.MergeOrder = 2
           Me.mnuSeperator1.Text = "-"
           '
           'mnuSaveProfile
           '
           Me.mnuSaveProfile.Index = 2
           Me.mnuSaveProfile.Shortcut = System.Windows.Forms.Shortcut.F6
           Me.mnuSaveProfile.Text = "Save Current as Profile"
           '
           'mnuLoadProfile
           '
           Me.mnuLoadProfile.Index = 3
           Me.mnuLoadProfile.Shortcut = System.Windows.Forms.Shortcut.F7
           Me.mnuLoadProfile.Text = "Load Profile"
           '
           'MenuItem1
           '
           Me.MenuItem1.Index = 4
           Me.MenuItem1.Text = "-"
           '
           'mnuExitMDI
           '
           Me.mnuExitMDI.Index = 5
           Me.mnuExitMDI.MergeOrder = 8
           Me.mnuExitMDI.Shortcut = System.Windows.Forms.Shortcut.Alt4
           Me.mnuExitMDI.Text = "&Exit"
           '
           'mnuWindow
           '
           Me.mnuWindow.Index = 1
           Me.mnuWindow.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCascade, Me.mnuTileHori, Me.mnuTileVert, Me.mnuSeperator2, Me.mnuWindows})
           Me.mnuWindow.Text = "Window"
           '
           'mnuCascade
           '
           Me.mnuCascade.Index = 0
           Me.mnuCascade.Text = "Cascade"
           '
           'mnuTileHori
           '
           Me.mnuTileHori.Index = 1
           Me.mnuTileHori.Text = "Tile Horizontal"
           '
           'mnuTileVert
           '
           Me.mnuTileVert.Index = 2
           Me.mnuTileVert.Text = "Tile Vertical"
           '
           'mnuSeperator2
           '
           Me.mnuSeperator2.Index = 3
           Me.mnuSeperator2.Text = "-"
           '
           'mnuWindows
           '
           Me.mnuWindows.Index = 4
           Me.mnuWindows.MdiList = True
           Me.mnuWindows.Text = "Windows"
           '
           'mnuHelp
           '
           Me.mnuHelp.Index = 2
           Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAbout})
           Me.mnuHelp.Text = "Help"
           '
           'mnuAbout
           '
           Me.mnuAbout.Index = 0
           Me.mnuAbout.Text = "About"
           '
           'ImageList1
           '
           Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
           Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
           Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
           Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
           '
           'StatusBar1
           '
           Me.StatusBar1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.StatusBar1.Location = New System.Drawing.Point(0, 179)
           Me.StatusBar1.Name = "StatusBar1"
           Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
           Me.StatusBar1.ShowPanels = True
           Me.StatusBar1.Size = New System.Drawing.Size(568, 22)
           Me.StatusBar1.TabIndex = 1
           Me.StatusBar1.Text = "Developed by John Sample 2005"
           '
           'StatusBarPanel1
           '
           Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
           Me.StatusBarPanel1.Style = System.Windows.Forms.StatusBarPanelStyle.OwnerDraw
           Me.StatusBarPanel1.Width = 552
           '
           'HelpProvider1
           '
           Me.HelpProvider1.HelpNamespace = "C:\mine\SQLPulseRate\SQLPulseRate\bin\help\SQLPulseRate.chm"
           '
           'frmMDI
           '
           Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
           Me.ClientSize = New System.Drawing.Size(568, 201)
           Me.Controls.Add(Me.StatusBar1)
           Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
           Me.IsMdiContainer = True
           Me.Menu = Me.MainMenu1
           Me.Name = "frmMDI"
           Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
           Me.Text = "SQL Pulse Rate"
           Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
           CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
           Me.ResumeLayout(False)

       End Sub

End Class
