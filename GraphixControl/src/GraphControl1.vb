Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports System.Reflection

Public Class GraphControl1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Try
            EnableDoubleBuffering()
            Me.GphKillSwitch = 6
            Call MakeGrid()
            Me.mStartTime = Now
            ReSizeIt()
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
                Me.tmrClose.Enabled = True
                Me.tmrClose.Start()
            End If
        End Try

    End Sub


    Private TheThread As New ThreadStart(AddressOf GraphThread)
    Private oThread As New Thread(TheThread)  'Our graphing thread.

    Private flag As Boolean 'Thread Flag.

    Private mover As Integer 'Subroutine variable for the writing of the graph - leave alone!
    Private mGrid As Integer = 12
    Private Const intDivision As Integer = 2 'scroll step of the graph and its grid per point, in pixels
    Dim values As New ArrayList()
    Dim MoveList As New ArrayList()
    Dim vList As New ArrayList()
    Private mGraphPoint As Single 'Our y point to graph by.
    
    Dim gColor As Color = Color.Lime  'Our graph default color.
    Dim YPen As New Pen(gColor, 1)
    
    Dim MaxValue As Integer = 100 'Our Gap
    Dim bottomVAlue As Integer 'Nothing length.
    Dim GphKillSwitch As Integer = 6 'Kill Switch for the timer.
    Dim mStartTime As DateTime = Now   'Start Time.
    Dim mTimeStamp As String = String.Empty  'Time Stamp For screen.
    Dim mPosition As Integer 'Parameter of where to start the graph.
    Dim mRefreshValue As Integer = 3 'refresh value, seconds.
    Dim mGraphStartTime As String = Now.ToString() ' Start Time, string.
    Dim mError As String = String.Empty ' Error String.
    Dim mBackGroundColor As Color = Color.Black 'Background Color.
    Dim mGridColor As Color = Color.LightSteelBlue 'Grid Color.


    Public Property LineColor() As Color 'Graph point color.
        Get
            Return gColor
        End Get
        Set(ByVal Value As Color)
            gColor = Value
            YPen = New Pen(gColor, 1)
        End Set
    End Property


    Public Property GridColor() As Color 'Grid Color.
        Get
            Return mGridColor
        End Get
        Set(ByVal Value As Color)
            mGridColor = Value
        End Set
    End Property
    Public Property BackgroundGridColor() As Color 'background Color.
        Get
            Return mBackGroundColor
        End Get
        Set(ByVal Value As Color)
            mBackGroundColor = Value
        End Set
    End Property
    Public Property GraphPoint() As Single 'Property Let for the graph point.
        Get
            Return mGraphPoint
        End Get
        Set(ByVal Value As Single)
            mGraphPoint = Value
        End Set
    End Property

    Public Property GraphInterval() As Integer 'Property let for the refresh of the graph in seconds.
        Get
            Return mRefreshValue
        End Get
        Set(ByVal Value As Integer)
            mRefreshValue = Value
        End Set
    End Property

    Public Property ErrorCode() As String 'Property to set or get an error string.
        Get
            Return mError
        End Get
        Set(ByVal Value As String)
            mError = Value
        End Set
    End Property


    Private Sub tmrGarbageCollector_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrGarbageCollector.Tick
        'A real memory hog, this control.  Used to prevent the need
        'for a parent to run .net garbage collector.
        Try
            If GC.GetGeneration(Me) > 0 Then
                GC.Collect()
            End If
        Catch ex As Exception
            tmrGarbageCollector.Enabled = False
            ErrHandler(333, ex.ToString, MethodBase.GetCurrentMethod.Name.ToString)
        End Try
    End Sub

    Private Sub tmrGmove_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrGmove.Tick
        'Timer to refesh the graph.
        Try
            Me.picGraph.Refresh()

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
            Me.tmrClose.Enabled = True
            Me.tmrClose.Start()
        End Try

    End Sub


    Private Sub picGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picGraph.Paint
        'This is the main draw routine.
        Try

            Dim grfx As Graphics = e.Graphics ' Sereen graphic point
            Dim mClippingRect As RectangleF = e.ClipRectangle 'screen Rectangle

            Dim mStringFormat As StringFormat = New StringFormat() 'The Format of the string text.
            mStringFormat.Alignment = StringAlignment.Center 'The text for the time stamp, centers the text around the red line.
            Dim gpen As Pen = New Pen(Color.White) 'Pen for the time stamp line. 
            Dim mLinePen As Pen = New Pen(Me.mGridColor, 1) 'Pen for the entire grid.

            Me.picGraph.BackColor = Me.mBackGroundColor 'makes sure the backgrount is the same as the backgroundcolor selected.

           
            
            Dim x As Integer = 0
            For x = 1 To CInt(Me.Height / Me.mGrid) 'Draws the horizontal lines based on the grid size(Me.mgrid).

                e.Graphics.DrawLine(mLinePen, 0, x * Me.mGrid, Me.Width, x * Me.mGrid)
            Next
            For x = 1 To CInt(Me.Width / Me.mGrid) 'Draws the vertical lines based on the grid size(Me.mgrid).

                e.Graphics.DrawLine(mLinePen, (x * Me.mGrid) - Me.mover, 0, (x * Me.mGrid) - Me.mover, Me.Height)
            Next
            
            For x = 1 To Me.values.Count - 1
                e.Graphics.DrawLine(Me.YPen, Me.Width - (intDivision * (Me.values.Count - x)), _
                CInt((Me.Height * (Me.MaxValue - CInt(Me.values(x))) / (Me.MaxValue - Me.bottomVAlue))), _
                Me.Width - (intDivision * (Me.values.Count - (x - 1))), _
                CInt((Me.Height * (Me.MaxValue - CInt(Me.values(x - 1))) / (Me.MaxValue - Me.bottomVAlue))))
            Next

            If Me.mPosition <= 0 Then
                Me.MoveList.Clear()
                Me.MoveList.Add(1)
                Me.mStartTime = Now
                Me.mPosition = Me.picGraph.Width - (intDivision * (Me.MoveList.Count - 1))
                Me.mTimeStamp = Format(Now, "HH:mm:ss")
                grfx.DrawString(Me.mTimeStamp.ToString, Me.Font, Brushes.LightGray, Me.mPosition, _
                        CInt(Me.picGraph.Height / 2))
                grfx.DrawLine(gpen, Me.mPosition, 1, Me.mPosition, Me.Height - 1)


            Else
                Me.mPosition = Me.picGraph.Width - (intDivision * (Me.MoveList.Count - 1))

                grfx.DrawString(Me.mTimeStamp.ToString, Me.Font, Brushes.LightGray, Me.mPosition, _
                        CInt(Me.picGraph.Height / 2))

                grfx.DrawLine(gpen, Me.mPosition, 1, Me.mPosition, Me.Height - 1)
            End If
            gpen.Dispose()
            mLinePen.Dispose()
            mStringFormat.Dispose()

            
           
            e.Graphics.SmoothingMode = SmoothingMode.HighSpeed
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub frmGraphPic_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            ReSizeIt()
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        'This is the control's safety mechanism, if something does happen, this spring will unload this control,
        'Avoiding the dreaded Hourglass locking up the parent.
        Try
            Me.tmrGarbageCollector.Enabled = False
            GphKillSwitch -= 1
            If GphKillSwitch = 0 Then
                tmrClose.Enabled = False
                Me.Dispose()
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub GraphThread()
        Try
            Do Until flag

                If mover >= mGrid - intDivision Then
                    mover = 0

                Else
                    mover = mover + intDivision
                End If

                Me.tmrGmove.Interval = Me.mRefreshValue * 1000
                Me.values.Add(Me.mGraphPoint)
                MoveList.Add(1)
                Thread.Sleep(Me.mRefreshValue * 1000) 'Sets the delay for the graph to write the point 
                'to the values array.
                Me.Invalidate()

            Loop
        Catch ex As Exception
            ' Mono aborts this background thread when the program ends: no error to report.
            If Err.Number <> 0 AndAlso Not TypeOf ex Is ThreadAbortException Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Public Sub StopGraph() 'Stops the graph.
        Try
            Me.oThread.Suspend()
            Me.tmrGmove.Enabled = False
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
            Me.tmrClose.Enabled = True
            Me.tmrClose.Start()
        End Try
    End Sub

    Public Sub ResumeGraph() 'Resumes the control.
        Try
            Me.oThread.Resume()
            Me.tmrGmove.Interval = Me.mRefreshValue * 1000
            Me.tmrGmove.Enabled = True

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
            Me.tmrClose.Enabled = True
            Me.tmrClose.Start()
        End Try
    End Sub
    Public Sub StartGraph() 'starts the graph.
        Try
            Me.oThread.IsBackground = True 'background thread, it ends when the main app closes.
            Me.oThread.Priority = ThreadPriority.Lowest 'Lower the priority of the thread.
            Me.oThread.Start() 'Start the thread.
            Me.tmrGmove.Interval = Me.mRefreshValue * 1000 'apply the refresh.
            Me.tmrGmove.Enabled = True
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
            Me.tmrClose.Enabled = True
            Me.tmrClose.Start()
        End Try
    End Sub

    Private Sub MakeGrid() 'Draws the background of the graph.
        Try

            Dim MyBMP As New Bitmap(Me.picGraph.Width, Me.picGraph.Height)
            Dim MyGphx As Graphics = Graphics.FromImage(MyBMP)
            MyGphx.ScaleTransform(1, -101.0F / Me.picGraph.Height)
            MyGphx.TranslateTransform(0, -101)
            MyGphx.Dispose()
            Me.picGraph.Image = MyBMP
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
        End Try
        
    End Sub

    Private Sub CloseOut() 'Subroutine to free memory when the program is closing.
        On Error Resume Next
        Me.tmrGarbageCollector.Enabled = False
        Me.values.Clear()
        MoveList.Clear()
        vList.Clear()
      
    End Sub

    Private Sub ReSizeIt() 'RESIZES THE CONTROL PICTURE PLACEHOLDER
        Try
            With Me.picGraph
                .Top = 0
                .Height = Me.Height
                .Left = 0
                .Width = Me.Width
            End With
            picGraph.Refresh()
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub EnableDoubleBuffering() 'Subroutine to double buffer the display, to alleviate the flickering
        Try
            ' Set the value of the double-buffering style bits to true.
            Me.SetStyle(ControlStyles.DoubleBuffer Or _
            ControlStyles.UserPaint Or _
            ControlStyles.AllPaintingInWmPaint, _
            True)

            Me.UpdateStyles()
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub


End Class
