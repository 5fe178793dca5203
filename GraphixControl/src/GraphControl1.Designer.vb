Partial Class GraphControl1
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            CloseOut()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.picGraph = New System.Windows.Forms.PictureBox
        Me.tmrClose = New System.Windows.Forms.Timer(Me.components)
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.tmrGarbageCollector = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrGmove = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'picGraph
        '
        Me.picGraph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picGraph.BackColor = System.Drawing.Color.Black
        Me.picGraph.Location = New System.Drawing.Point(4, 4)
        Me.picGraph.Name = "picGraph"
        Me.picGraph.Size = New System.Drawing.Size(388, 188)
        Me.picGraph.TabIndex = 0
        Me.picGraph.TabStop = False
        '
        'tmrClose
        '
        Me.tmrClose.Interval = 1000
        '
        'ColorDialog1
        '
        Me.ColorDialog1.Color = System.Drawing.Color.Lime
        '
        'tmrGarbageCollector
        '
        Me.tmrGarbageCollector.Enabled = True
        Me.tmrGarbageCollector.Interval = 45000
        '
        'GraphControl1
        '
        Me.Controls.Add(Me.picGraph)
        Me.Name = "GraphControl1"
        Me.Size = New System.Drawing.Size(400, 196)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents picGraph As System.Windows.Forms.PictureBox
    Friend WithEvents tmrClose As System.Windows.Forms.Timer
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents tmrGarbageCollector As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tmrGmove As System.Windows.Forms.Timer

End Class
