' Hosts the application's MDI parent window, which opens frmMain monitor windows as its children,
' arranges them, saves and reloads profiles through mProfile, and owner-draws its status bar. On
' load it puts SPRCommon's name and version in the caption, shows a balloon hint and starts a
' timer that removes the hint; creating a monitor, opening a menu or loading a profile also
' destroy it. Loading a profile closes every open child first, then creates one child per entry in
' mProfile.ProfileArray. Each handler wraps its work in Try and passes a caught error with a
' nonzero Err.Number, plus the current method's name, to SPRCommon.ErrHandler.
Imports System.IO
Imports GraphixControl


Public Class frmMDI

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	''' <summary>
	''' One balloon tooltip, created with the form and shared by TooltipStart and each handler that
	''' calls Destroy on it.
	''' </summary>
	Private TT1 As New CBalloonToolTip
       ''' <summary>
       ''' WithEvents ties this timer to m_BalloonTimer_Tick; it does not tick until frmMDI_Load
       ''' enables it.
       ''' </summary>
       Private WithEvents m_BalloonTimer As New System.Windows.Forms.Timer
	Private fnt As New System.Drawing.Font("Arial", 6)
	Private br As New System.Drawing.SolidBrush(System.Drawing.Color.LightGray)

	''' <summary>
	''' Builds and shows the start-up hint balloon at x, y. The tooltip takes its colour and this
	''' form's window handle as Win32 integers, hence ColorTranslator.ToWin32 and Handle.ToInt32; it
	''' is created on the handle before Show is called with it.
	''' </summary>
	Private Sub TooltipStart(ByVal x As Integer, ByVal y As Integer)
           Try
               '	this creates a brush color that is pale green
               Dim myVBLongIntColor As Color = Color.PaleGreen
               Dim myBackground As Integer = ColorTranslator.ToWin32(myVBLongIntColor)
               Application.DoEvents()
               TT1.BackColor = myBackground
               TT1.Style = CBalloonToolTip.ttStyleEnum.TTBalloon
               TT1.Icon = CBalloonToolTip.ttIconType.TTIconInfo
               TT1.Title = "Information!"
               TT1.TipText = "Click File\New Monitor or F5 to begin"
               TT1.PopupOnDemand = True  ' show immediately
               TT1.CreateToolTip(Me.Handle.ToInt32) ' Create the tooltip via Me.Handle.ToInt32
               TT1.VisibleTime = 12000 ' set this to how long the thing stays up
               TT1.Show(x, y, Me.Handle.ToInt32) ' show the balloon tooltip at x, y
           Catch ex As ApplicationException
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       ''' <summary>
       ''' Opens one new, empty monitor window as a child of this form, removing the start-up
       ''' balloon first.
       ''' </summary>
       Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
           Dim NewChild As frmMain

           Try
               ' close tooltip
               If TT1 IsNot Nothing Then
                   TT1.Destroy()
               End If
               Cursor.Current = Cursors.WaitCursor
               ' An empty string gives a monitor with no profile entry; mnuLoadProfile_Click
               ' passes an entry from the loaded profile instead.
               NewChild = New frmMain("")
               NewChild.MdiParent = Me
               NewChild.Show()
               NewChild.Update()
               ' Restores the cursor set at the start; an exception before this line skips it.
               Cursor.Current = Cursors.Default
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       ''' <summary>
       ''' Each of the three layout handlers pumps pending messages first, then asks the form to
       ''' arrange its MDI children in one style.
       ''' </summary>
       Private Sub mnuCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCascade.Click
           Try
               Application.DoEvents()
               LayoutMdi(System.Windows.Forms.MdiLayout.Cascade)
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       Private Sub mnuTileVert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTileVert.Click
           Try
               Application.DoEvents()
               LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       Private Sub mnuTileHori_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTileHori.Click
           Try
               Application.DoEvents()
               LayoutMdi(System.Windows.Forms.MdiLayout.TileHorizontal)
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       ''' <summary>
       ''' Application.Exit closes every open form, children included, and ends the message loop.
       ''' </summary>
       Private Sub mnuExitMDI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExitMDI.Click
           Try
               Application.Exit()
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       ''' <summary>
       ''' Removes the balloon and disables the timer, so the Tick runs once, about 8 seconds after
       ''' load.
       ''' </summary>
       Private Sub m_BalloonTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_BalloonTimer.Tick
           Try
               TT1.Destroy()
               m_BalloonTimer.Enabled = False
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       Private Sub frmMDI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
           Try
               '	--- version increment goes here for display purposes not used for setups/deploy
               Me.Text = SPRCommon.appname.ToString + " " + SPRCommon.mVersion
               ' Shows the hint near the form's top-left corner, before the timer that removes it
               ' is started.
               Call TooltipStart(16, 16)
               '	Set the interval to a value in milliseconds that the balloon tool tip will be visible - 8 seconds
               m_BalloonTimer.Interval = 8000
               m_BalloonTimer.Enabled = True
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub


       Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
           Try
               ' ShowDialog blocks until the About box closes; a form shown modally is not
               ' disposed on close, so it is disposed here.
               Dim fmAbout As New frmAbout
               fmAbout.ShowDialog()
               fmAbout.Update()
               If Not fmAbout Is Nothing Then
                   fmAbout.Dispose()
                   fmAbout = Nothing
               End If
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       ''' <summary>
       ''' Owner-draws each status bar panel: a two-tone border, a pale fill and a right-aligned
       ''' line of text near the bottom of the panel.
       ''' </summary>
       Private Sub StatusBar1_DrawItem(ByVal sender As Object, ByVal sbdevent As System.Windows.Forms.StatusBarDrawItemEventArgs) Handles StatusBar1.DrawItem
           Dim gr As System.Drawing.Graphics
           Dim p As System.Drawing.Pen, pw As System.Drawing.Pen
           Dim rec As System.Drawing.RectangleF
           Dim sbp As System.Windows.Forms.StatusBarPanel
           ' Create solid brush.
           Dim b As System.Drawing.SolidBrush
           Dim sf As System.Drawing.StringFormat
           Dim c As System.Drawing.Color
           Dim offset As Single

           Try
               ' Half the space the font leaves free in the panel, cut to a whole number: a 22 px
               ' panel with a 13 px font gives Int(9 / 2) = 4.
               offset = Int((sbdevent.Bounds.Height - StatusBar1.Font.GetHeight(sbdevent.Graphics)) / 2)

               p = New Pen(Color.Gray, 2)
               pw = New Pen(Color.WhiteSmoke, 1)
               ' RGB packs the three channels into a Win32 colour integer, which FromWin32 turns
               ' back into a Color for the fill brush.
               c = ColorTranslator.FromWin32(RGB(254, 250, 240))

               gr = sbdevent.Graphics
               sbp = sbdevent.Panel
               b = New System.Drawing.SolidBrush(c)
               sf = New System.Drawing.StringFormat
               ' Setting a panel property repaints the status bar at once, so each is set only
               ' when it differs.
               If sbdevent.Panel.Alignment <> HorizontalAlignment.Center Then sbdevent.Panel.Alignment = HorizontalAlignment.Center

               ' The rectangle starts offset pixels lower than the panel but keeps its full
               ' height, so its bottom lies offset pixels below the panel.
               rec = New System.Drawing.RectangleF( _
                 sbdevent.Bounds.X, _
                 sbdevent.Bounds.Y + offset, _
                 sbdevent.Bounds.Width, _
                 sbdevent.Bounds.Height)

               ' Far on both axes puts the text at the bottom-right of rec.
               sf.LineAlignment = StringAlignment.Far
               sf.Alignment = StringAlignment.Far

               If sbp.BorderStyle <> StatusBarPanelBorderStyle.None Then sbp.BorderStyle = StatusBarPanelBorderStyle.None

               gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
               ' The 2 px gray outline is drawn first and the 1 px WhiteSmoke one over its middle;
               ' the fill then covers rec, which starts offset pixels down, so the top edge of the
               ' border stays visible.
               gr.DrawRectangle(p, sbdevent.Bounds)
               gr.DrawRectangle(pw, sbdevent.Bounds)
               gr.FillRectangle(b, rec)

               'BRush
               sbdevent.Graphics.DrawString("Developed by John Sample 2005", StatusBar1.Font, System.Drawing.Brushes.DimGray, rec)

               ' The Graphics is the framework's, lent to this handler: it is not disposed here.
               gr = Nothing
               ' The pens, brush and format are created on every paint, so each is disposed before
               ' the handler returns.
               If Not p Is Nothing Then
                   p.Dispose()
                   p = Nothing
               End If
               If Not pw Is Nothing Then
                   pw.Dispose()
                   pw = Nothing
               End If
               If Not b Is Nothing Then
                   b.Dispose()
                   b = Nothing
               End If
               If Not sf Is Nothing Then
                   sf.Dispose()
                   sf = Nothing
               End If
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       ''' <summary>
       ''' Opening any menu of this form removes the start-up balloon.
       ''' </summary>
       Private Sub frmMDI_MenuStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MenuStart
           Try
               If TT1 IsNot Nothing Then
                   TT1.Destroy()
               End If
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub


       ''' <summary>
       ''' Asks for a .c7f file name under the application's c7f folder and saves the profile to it.
       ''' </summary>
       Private Sub mnuSaveProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveProfile.Click
           Try
               Dim oSaveFileDialog As New Windows.Forms.SaveFileDialog
               oSaveFileDialog.Filter = "Profile (*.c7f)|*.c7f"
               oSaveFileDialog.Title = "Save Profile"
               oSaveFileDialog.InitialDirectory = SPRCommon.sAppPAth + "\c7f\"
               '	---------------------------------
               If oSaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                   Dim sProfileName As String = oSaveFileDialog.FileName
                   ' FileName is copied into sProfileName before the dialog is disposed, so the
                   ' save never reads the disposed dialog.
                   oSaveFileDialog.Dispose()
                   ' mProfile.SaveProfile gets this form as well as the chosen path.
                   mProfile.SaveProfile(Me, sProfileName)
               Else
                   oSaveFileDialog.Dispose()
               End If
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       ''' <summary>
       ''' Closes every MDI child of xParentForm.
       ''' </summary>
       Private Sub CloseAllChildForms(ByVal xParentForm As Form)
           Try
               Dim ChildForm As Form
               ' MdiChildren returns an array, so children closing during the loop do not disturb
               ' the iteration.
               For Each ChildForm In xParentForm.MdiChildren
                   ChildForm.Close()
               Next ChildForm
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

       ''' <summary>
       ''' Replaces the open monitors with the ones listed in a saved .c7f profile.
       ''' </summary>
       Private Sub mnuLoadProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoadProfile.Click
           Try
               Dim oOpenFileDialog As New Windows.Forms.OpenFileDialog
               oOpenFileDialog.Filter = "Profile (*.c7f)|*.c7f"
               oOpenFileDialog.Title = "Load Saved Profile"
               oOpenFileDialog.InitialDirectory = SPRCommon.sAppPAth + "\c7f\"
               '-------------------------------------------------------
               If TT1 IsNot Nothing Then
                   TT1.Destroy()
               End If
               If oOpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                   '	close all child forms then load profile
                   Me.CloseAllChildForms(Me)
                   mProfile.ReadConnectionInfo(oOpenFileDialog.FileName)
                   ' ProfileArray is enumerated straight after ReadConnectionInfo reads the chosen
                   ' file; with no entries, no child is created.
                   Dim profile As IEnumerator = mProfile.ProfileArray.GetEnumerator
                   While (profile.MoveNext())
                       ' The inner Try keeps one failing child from stopping the rest: its error
                       ' is reported and the loop moves to the next entry.
                       Try
                           Cursor.Current = Cursors.WaitCursor
                           Application.DoEvents()
                           Dim Newchild As frmMain
                           ' Each entry's text is handed to frmMain, where a new monitor gets an
                           ' empty string.
                           Newchild = New frmMain(profile.Current.ToString)
                           Newchild.MdiParent = Me
                           Newchild.Show()
                           Newchild.Update()
                       Catch ex As Exception
                           If Err.Number Then
                               SPRCommon.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                           End If
                       End Try
                   End While
                   If oOpenFileDialog IsNot Nothing Then
                       oOpenFileDialog.Dispose()
                       oOpenFileDialog = Nothing
                   End If
               Else
                   oOpenFileDialog.Dispose()
               End If
           Catch ex As Exception
               If Err.Number Then
                   SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
               End If
           End Try
       End Sub

End Class
