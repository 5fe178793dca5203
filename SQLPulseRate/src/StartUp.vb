' Starts the application: it sets the invariant culture and below-normal priority on the UI
' thread, then runs the main MDI form until it closes.
Imports System.Globalization
Imports System.Reflection

Module StartUp

    <STAThread()> _
    Friend Sub Main()
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("", False)
            Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.BelowNormal
            System.Windows.Forms.Application.Run(New frmMDI())
        Catch ex As Exception
            If Err.Number Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Sub

End Module
