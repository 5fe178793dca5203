Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

' Windows Forms under Mono draws through one GDI+ that is not safe from two UI threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's windows for a test on a thread of their own, pumps their messages and
''' answers the modal windows they open, as a user would.
''' </summary>
Friend Module Ui

    Friend Const Server As String = "127.0.0.1,14330" ' the SQL Server stand-in that .ci/run starts
    Friend ReadOnly AppPath As String = Path.GetDirectoryName(GetType(SQLPulseRate.frmMDI).Assembly.Location)

    ''' <summary>
    ''' Runs body on an STA thread and fails with what it threw, or after a minute.
    ''' </summary>
    Friend Sub Run(ByVal body As Action)
        Dim thrown As Exception = Nothing
        Dim worker As New Thread(Sub()
                                     Try
                                         body()
                                     Catch ex As Exception
                                         thrown = ex
                                     End Try
                                 End Sub)
        worker.IsBackground = True
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        Assert.True(worker.Join(60000), "the windows did not finish within a minute")
        If thrown IsNot Nothing Then Throw New Exception(thrown.Message, thrown)
    End Sub

    Friend Sub Pump(ByVal milliseconds As Integer)
        Dim until As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    Friend Iterator Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandchild As Control In AllControls(child)
                Yield grandchild
            Next
        Next
    End Function

    <DllImport("libc")> Private Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function close(ByVal fd As Integer) As Integer
    End Function

    ''' <summary>
    ''' What native code (the winmm stand-in) prints to standard output while body runs.
    ''' </summary>
    Friend Function NativeOutput(ByVal body As Action) As String
        Dim file As String = Path.GetTempFileName()
        Using capture As New FileStream(file, FileMode.Create)
            Dim saved As Integer = dup(1)
            dup2(capture.SafeFileHandle.DangerousGetHandle().ToInt32(), 1)
            Try
                body()
            Finally
                dup2(saved, 1)
                close(saved)
            End Try
        End Using
        Return IO.File.ReadAllText(file)
    End Function

End Module

''' <summary>
''' While it lives, answers each modal window of this thread: types FileName into a file
''' dialog's name box and clicks the window's accept button. Seen keeps each window's caption
''' and control texts.
''' </summary>
Friend Class ModalAnswer
    Implements IDisposable

    Private WithEvents mTimer As New System.Windows.Forms.Timer With {.Interval = 200}
    Private mFileName As String
    Friend ReadOnly Seen As New List(Of String)

    Friend Sub New(Optional ByVal fileName As String = "")
        mFileName = fileName
        mTimer.Start()
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each modal As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
            Seen.Add(modal.Text & "|" & String.Join("|", AllControls(modal).Select(Function(c) c.Text)))
            Dim nameBox As Control = AllControls(modal).FirstOrDefault(Function(c) TypeOf c Is ComboBox AndAlso c.Visible AndAlso c.Text = "")
            If nameBox IsNot Nothing Then nameBox.Text = mFileName
            modal.AcceptButton.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub

End Class
