''' <summary>
''' The About box: the program's name and version, closed by OK.
''' </summary>
Public Class frmAbout

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
		Try
			Me.lblName.Text = SPRCommon.appname + " " + SPRCommon.mVersion
		Catch ex As Exception
			If Err.Number Then
				SPRCommon.ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
			End If
		End Try
	End Sub

End Class
