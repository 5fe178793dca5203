Imports System.IO
Imports System.Threading
Imports SQLPulseRate
Imports XMLCfgFile

''' <summary>
''' The monitor window against the SQL Server stand-in that .ci/run starts (login sa, password
''' secret), with the settings file beside the program.
''' </summary>
Public Class MonitorTests

    ''' <summary>
    ''' The monitor gets one tilde-separated string, server~check state~login~password~, the same
    ''' field order the profile test reads back from the text boxes; Unchecked is the chkUseNT
    ''' state, so the sa login and the given password are what reach the server.
    ''' </summary>
    Private Shared Function NewMonitor(ByVal password As String) As frmMain
        Dim monitor As New frmMain(Ui.Server & "~Unchecked~sa~" & password & "~")
        monitor.GraphControl11.GraphInterval = 1
        monitor.Show()
        Return monitor
    End Function

    ''' <summary>
    ''' The pulse of a poll while every core is kept busy, Stop and Start around it.
    ''' </summary>
    Private Shared Function BusyPulse(ByVal monitor As frmMain) As Single
        ' Every core spins until the same deadline 1.5 s ahead; the threads end by themselves once
        ' it passes, so none outlives the call.
        Dim until As DateTime = DateTime.Now.AddMilliseconds(1500)
        Dim burn As ThreadStart = Sub()
                                      While DateTime.Now < until
                                      End While
                                  End Sub
        For core As Integer = 1 To Environment.ProcessorCount
            Call New Thread(burn).Start()
        Next
        ' Stop then Start restarts polling, so the reading taken below comes from the busy period
        ' and not from the idle run.
        monitor.btnStop.PerformClick()
        monitor.btnStart.PerformClick()
        ' Pumping for the full 1.5 s lets the timer fire and the graph take the busy reading while
        ' the cores are still loaded.
        Ui.Pump(1500)
        Return monitor.GraphControl11.GraphPoint
    End Function

    <Fact>
    Public Sub PulseReachesTheGraphAndFollowsTheLoad()
        Ui.Run(Sub()
                   Dim monitor As frmMain = NewMonitor("secret")
                   monitor.btnStart.PerformClick()
                   Assert.True(monitor.tmrPoll.Enabled)
                   ' Letting the timer fire on an idle machine gives a baseline reading to compare
                   ' the busy one with.
                   Ui.Pump(2200)
                   Dim idle As Single = monitor.GraphControl11.GraphPoint
                   Dim busy As Single = BusyPulse(monitor)
                   ' The busy reading must lie between 50 and 100 and exceed the idle one; the
                   ' failure message carries both values.
                   Assert.InRange(busy, 50, 100)
                   Assert.True(busy > idle, "busy " & busy & " after idle " & idle)
                   monitor.btnStop.PerformClick()
                   Assert.False(monitor.tmrPoll.Enabled)
                   monitor.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub RefusedLoginLeavesTheMonitorStoppedWithErrCode18456()
        ' ErrCode is a shared field that outlives each test, so it is reset first; otherwise an
        ' 18456 left by an earlier test would pass the check.
        ErrCodeReset()
        Ui.Run(Sub()
                   Dim monitor As frmMain = NewMonitor("wrong")
                   monitor.btnStart.PerformClick()
                   ' 18456 is SQL Server's login-failed error; the refused Start must also leave
                   ' the timer off and the Start button usable.
                   Assert.Equal(18456, ProgramTests.ErrCode())
                   Assert.False(monitor.tmrPoll.Enabled)
                   Assert.True(monitor.btnStart.Enabled)
                   monitor.Close()
               End Sub)
    End Sub

    Private Shared Sub ErrCodeReset()
        ' 17 only sets ErrCode, with no box and no log.
        SPRCommon.ErrHandler(17, "", "")
    End Sub

    ''' <summary>
    ''' Writes the settings through CfgReader as the program's users would, runs body, then puts
    ''' the shipped settings back.
    ''' </summary>
    Private Shared Sub WithSettings(ByVal threshold As String, ByVal body As Action)
        ' The program reads SQLPulseRate.xml from its own folder.
        Dim settings As String = Path.Combine(Ui.AppPath, "SQLPulseRate.xml")
        ' The shipped text is kept and written back in Finally, so later tests see the shipped
        ' settings even when body fails.
        Dim shipped As String = File.ReadAllText(settings)
        Try
            Dim cfg As New CfgReader(settings)
            ' The colours and the threshold go to the Graph section.
            cfg.ConfigFileName = "Graph"
            cfg.GraphBackColor = "Navy"
            cfg.GridLineColor = "Gray"
            cfg.GraphLineColor = "Yellow"
            cfg.ThresholdValue = threshold
            cfg.WriteConfigFile()
            body()
        Finally
            File.WriteAllText(settings, shipped)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsColoursAndThresholdApply()
        ' Settings are written before the window is built, so its construction picks them up; an
        ' empty connection string is enough because nothing is polled.
        WithSettings("95", Sub() Ui.Run(Sub()
                                           Dim monitor As New frmMain("")
                                           Assert.Equal(Color.Navy, monitor.GraphControl11.BackgroundGridColor)
                                           Assert.Equal(Color.Gray, monitor.GraphControl11.GridColor)
                                           Assert.Equal(Color.Yellow, monitor.GraphControl11.LineColor)
                                           monitor.Dispose()
                                       End Sub))
        ' After the restore, a new window shows the shipped line colour, Lime.
        Ui.Run(Sub()
                   Dim shipped As New frmMain("")
                   Assert.Equal(Color.Lime, shipped.GraphControl11.LineColor)
                   shipped.Dispose()
               End Sub)
    End Sub

    ''' <summary>
    ''' What the winmm stand-in prints while a monitor polls for 2.5 s under the given threshold.
    ''' </summary>
    Private Shared Function AlertOutput(ByVal threshold As String) As String
        ' The lambdas capture and assign this, and it is returned only after WithSettings has put
        ' the shipped file back.
        Dim printed As String = String.Empty
        ' NativeOutput collects what native code writes to standard output while the monitor
        ' polls.
        WithSettings(threshold, Sub() printed = Ui.NativeOutput(Sub() Ui.Run(Sub()
                                                                                 Dim monitor As frmMain = NewMonitor("secret")
                                                                                 monitor.btnStart.PerformClick()
                                                                                 Ui.Pump(2500)
                                                                                 monitor.Close()
                                                                             End Sub)))
        Return printed
    End Function

    <Fact>
    Public Sub AlertPlaysAtTheThresholdAndNotBelow()
        ' Threshold 0 is reached by any pulse, so a sound plays; 101 lies above the 0 to 100 range
        ' a pulse is read in, so PlaySound never appears.
        Assert.Contains("-byte WAVE from memory", AlertOutput("0"))
        Assert.DoesNotContain("PlaySound", AlertOutput("101"))
    End Sub

End Class
