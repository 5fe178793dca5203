Imports System.IO
Imports System.Reflection
Imports SQLPulseRate

''' <summary>
''' The main window's jobs, through frmMDI as StartUp.Main runs it.
''' </summary>
Public Class ProgramTests

    <Fact>
    Public Sub StartShowsTitleWithVersionAndDrawsStatusBar()
        Ui.Run(Sub()
                   Dim frm As New frmMDI()
                   frm.Show()
                   Ui.Pump(500)
                   ' The title is the product name followed by the version, which must be three
                   ' dot-separated numbers.
                   Assert.Equal("SQL Pulse Rate " & SPRCommon.mVersion, frm.Text)
                   Assert.Matches("^\d+\.\d+\.\d+$", SPRCommon.mVersion)
                   Assert.True(frm.StatusBar1.Visible)
                   frm.Close()
               End Sub)
    End Sub

    ''' <summary>
    ''' Reads the private TT1 field of the window and then the private mToolTip field of that
    ''' CBalloonToolTip; a non-Nothing mToolTip counts as the hint being open. Renaming either field
    ''' makes GetField answer Nothing and the test fail with a NullReferenceException.
    ''' </summary>
    Private Shared Function HintOpen(ByVal frm As frmMDI) As Boolean
        Dim hint As Object = GetType(frmMDI).GetField("TT1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        Return GetType(CBalloonToolTip).GetField("mToolTip", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(hint) IsNot Nothing
    End Function

    <Fact>
    Public Sub NewMonitorOpensInsideTheMainWindowAndClosesTheHint()
        Ui.Run(Sub()
                   Dim frm As New frmMDI()
                   frm.Show()
                   ' The hint is open once the window is shown, and opening a monitor must close
                   ' it.
                   Assert.True(HintOpen(frm))
                   frm.mnuNew.PerformClick()
                   ' Assert.Single fails unless exactly one MDI child exists, and hands that child
                   ' to the type check.
                   Assert.IsType(Of frmMain)(Assert.Single(frm.MdiChildren))
                   Assert.False(HintOpen(frm))
                   frm.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ProfileSavedWithTwoMonitorsLoadsBothBack()
        ' A fresh GUID names the profile in the temp folder so runs never share a file; it is
        ' deleted after Ui.Run returns.
        Dim profile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".c7f")
        Ui.Run(Sub()
                   Dim frm As New frmMDI()
                   frm.Show()
                   frm.mnuNew.PerformClick()
                   frm.mnuNew.PerformClick()
                   Dim first As frmMain = CType(frm.MdiChildren(0), frmMain)
                   Dim second As frmMain = CType(frm.MdiChildren(1), frmMain)
                   first.txtServer.Text = "DB1"
                   first.txtLogin.Text = "admin"
                   first.txtPwd.Text = "x"
                   second.txtServer.Text = "DB2"
                   ' Windows authentication with no login or password gives the second expected
                   ' entry, DB2~Checked~~.
                   second.chkUseNT.Checked = True
                   ' ModalAnswer types the profile path into the save dialog's empty name box and
                   ' accepts it, then accepts the message box that follows, whose caption is
                   ' matched exactly as the program shows it.
                   Using answers As New ModalAnswer(profile)
                       frm.mnuSaveProfile.PerformClick()
                       Assert.Contains(answers.Seen, Function(texts) texts.StartsWith("Infomation Message|"))
                   End Using
                   ' One line per monitor, and DB1 must not appear literally in either, so the
                   ' server name is not kept as plain text.
                   Dim lines() As String = File.ReadAllLines(profile)
                   Assert.Equal(2, lines.Length)
                   Assert.DoesNotContain("DB1", lines(0) & lines(1))

                   ' Changing a field after saving makes the load prove it restores from the file.
                   first.txtServer.Text = "changed"
                   Using New ModalAnswer(profile)
                       frm.mnuLoadProfile.PerformClick()
                   End Using
                   ' Each monitor becomes server~check state~login~password, and sorting makes the
                   ' comparison ignore the order of the children; exactly two entries means the
                   ' load left no further windows beside the two it restored.
                   Dim loaded = frm.MdiChildren.Cast(Of frmMain).Select(Function(m) String.Join("~", m.txtServer.Text, m.chkUseNT.CheckState, m.txtLogin.Text, m.txtPwd.Text))
                   Assert.Equal({"DB1~Unchecked~admin~x", "DB2~Checked~~"}, loaded.OrderBy(Function(s) s))
                   ' The DB1 monitor's caption is exactly its server name.
                   Assert.Equal("DB1", frm.MdiChildren.First(Function(m) m.Text.StartsWith("DB1")).Text)
                   frm.Close()
               End Sub)
        File.Delete(profile)
    End Sub

    <Fact>
    Public Sub WindowMenuTilesAndCascadesTheMonitors()
        Ui.Run(Sub()
                   Dim frm As New frmMDI()
                   ' A fixed size gives the tiling room to set the two children apart.
                   frm.Size = New Size(900, 600)
                   frm.Show()
                   frm.mnuNew.PerformClick()
                   frm.mnuNew.PerformClick()
                   Dim a As Form = frm.MdiChildren(0), b As Form = frm.MdiChildren(1)
                   ' Vertical tiling puts the children side by side, sharing Top; horizontal
                   ' tiling stacks them, sharing Left; cascading offsets both.
                   frm.mnuTileVert.PerformClick()
                   Assert.Equal(a.Top, b.Top)
                   Assert.NotEqual(a.Left, b.Left)
                   frm.mnuTileHori.PerformClick()
                   Assert.Equal(a.Left, b.Left)
                   Assert.NotEqual(a.Top, b.Top)
                   frm.mnuCascade.PerformClick()
                   Assert.NotEqual(a.Top, b.Top)
                   Assert.NotEqual(a.Left, b.Left)
                   frm.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsNameAndVersionAndClosesOnOK()
        Ui.Run(Sub()
                   Dim frm As New frmMDI()
                   frm.Show()
                   ' With no file name ModalAnswer only clicks the About box's accept button; its
                   ' record is the caption, then each control's text, so About, the name with
                   ' version and OK must be the box's only texts in that order.
                   Using answers As New ModalAnswer()
                       frm.mnuAbout.PerformClick()
                       Assert.Contains(answers.Seen, Function(texts) texts = "About|SQL Pulse Rate " & SPRCommon.mVersion & "|OK")
                   End Using
                   ' Once OK is clicked no frmAbout may remain open.
                   Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is frmAbout)
                   frm.Close()
               End Sub)
    End Sub

    ''' <summary>
    ''' 91 is logged without a box; 18456 (login failed) only sets ErrCode.
    ''' </summary>
    <Fact>
    Public Sub ErrHandlerLogsToGcerrOrOnlySetsErrCode()
        ' The log sits beside the program and is deleted first, so the text read back holds only
        ' this entry.
        Dim log As String = Path.Combine(Ui.AppPath, "gcerr.txt")
        File.Delete(log)
        SPRCommon.ErrHandler(91, "Object variable not set", "TestRoutine")
        Dim entry As String = File.ReadAllText(log)
        Assert.Contains("ErrNum:91" & vbCrLf & "Description:Object variable not set" & vbCrLf & "Routine:TestRoutine", entry)

        ' A login failure must leave the log exactly as it was and only set the shared ErrCode.
        SPRCommon.ErrHandler(18456, "Login failed for user 'sa'.", "TestRoutine")
        Assert.Equal(entry, File.ReadAllText(log))
        Assert.Equal(18456, ErrCode())
        File.Delete(log)
    End Sub

    ''' <summary>
    ''' With the log file locked, a logged error shows one box for the failed write, which is not
    ''' logged again: the program's ErrHandler, and the graph control's with its gcerrlog.txt.
    ''' </summary>
    <Fact>
    Public Sub ALockedLogShowsOneBoxInsteadOfLoggingForever()
        ' The graph control keeps its own ErrHandler in a type named common in its assembly,
        ' reached by reflection and invoked with no instance because it is shared.
        Dim control As MethodInfo = GetType(GraphixControl.GraphControl1).Assembly.GetType("GraphixControl.common").GetMethod("ErrHandler")
        ShowsOneBoxWithLocked("gcerr.txt", Sub() SPRCommon.ErrHandler(91, "Object variable not set", "TestRoutine"))
        ShowsOneBoxWithLocked("gcerrlog.txt", Sub() control.Invoke(Nothing, New Object() {91, "Object variable not set", "TestRoutine"}))
    End Sub

    Private Shared Sub ShowsOneBoxWithLocked(ByVal log As String, ByVal logAnError As Action)
        ' FileShare.None holds the log open exclusively, and Append creates it when missing, so
        ' every write the handler tries fails for the whole Ui.Run.
        Using New FileStream(Path.Combine(Ui.AppPath, log), FileMode.Append, FileAccess.Write, FileShare.None)
            Ui.Run(Sub()
                       Using answers As New ModalAnswer()
                           logAnError()
                           ' Exactly one box may appear, captioned Error in:WriteToErrorLog; a
                           ' second would mean the failed write was itself logged again.
                           Assert.Equal("Error in:WriteToErrorLog", Assert.Single(answers.Seen).Split("|"c)(0))
                       End Using
                   End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Reads the program's private shared ErrCode by reflection, for these tests and for
    ''' MonitorTests.
    ''' </summary>
    Friend Shared Function ErrCode() As Integer
        Return CInt(GetType(SPRCommon).GetField("ErrCode", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
    End Function

End Class
