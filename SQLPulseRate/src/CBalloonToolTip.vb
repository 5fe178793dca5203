''' <summary>
''' The startup hint: a balloon with a title and an icon over the window whose handle it is
''' given, built on the Windows Forms ToolTip.
''' </summary>
Public Class CBalloonToolTip

    Public Enum ttStyleEnum
        TTBalloon = 1
    End Enum

    ''' <summary>
    ''' The values are those of ToolTipIcon, so an icon converts straight to it.
    ''' </summary>
    Public Enum ttIconType
        TTIconInfo = 1
    End Enum

    Private mToolTip As ToolTip
    Private mWindow As Control

    ''' <summary>
    ''' A Win32 COLORREF, as ColorTranslator.ToWin32 gives it.
    ''' </summary>
    Public Property BackColor() As Integer
    Public Property Style() As ttStyleEnum
    Public Property Icon() As ttIconType
    Public Property Title() As String
    Public Property TipText() As String
    Public Property PopupOnDemand() As Boolean
    ''' <summary>
    ''' Milliseconds the balloon stays up.
    ''' </summary>
    Public Property VisibleTime() As Integer

    Public Sub CreateToolTip(ByVal hWnd As Integer)
        Try
            mWindow = Control.FromHandle(New IntPtr(hWnd))
            mToolTip = New ToolTip
            mToolTip.IsBalloon = (Style = ttStyleEnum.TTBalloon)
            mToolTip.BackColor = ColorTranslator.FromWin32(BackColor)
            mToolTip.ToolTipIcon = CType(Icon, ToolTipIcon)
            mToolTip.ToolTipTitle = Title
        Catch ex As Exception
            If Err.Number Then
                SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Sub

    Public Sub Show(ByVal x As Integer, ByVal y As Integer, ByVal hWnd As Integer)
        Try
            mToolTip.Show(TipText, Control.FromHandle(New IntPtr(hWnd)), x, y, VisibleTime)
        Catch ex As Exception
            If Err.Number Then
                SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Closes the balloon. Called again when it is already gone, it does nothing.
    ''' </summary>
    Public Sub Destroy()
        Try
            If mToolTip IsNot Nothing Then
                mToolTip.Hide(mWindow)
                mToolTip.Dispose()
                mToolTip = Nothing
            End If
        Catch ex As Exception
            If Err.Number Then
                SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Sub

End Class
