Option Strict Off
Option Explicit On
Module modProgress
	
	' Shows or hides the progress bar
	Public Sub ControlVisibleProgressBar(ByVal bVisible As Boolean)
		FrmMain.PrgBar.Visible = bVisible
		Application.DoEvents()
	End Sub
	
	' Sets the bar's style: 3 = marquee, else continuous
	Public Sub ControlBarStyleProgressBar(ByVal intStyle As Integer)
		FrmMain.PrgBar.Style = If(intStyle = 3, ProgressBarStyle.Marquee, ProgressBarStyle.Continuous)
	End Sub
	
	' Sets the bar's value in percent
	Public Sub SetProgressBarValue(ByVal intValue As Integer)
		FrmMain.PrgBar.Value = intValue
		Application.DoEvents()
	End Sub
	
	' Shows a message under the bar
	Public Sub PutProgressBarMsg(ByVal strMsg As String)
		FrmMain.LblMsg.Text = strMsg
		Application.DoEvents()
	End Sub
	
	' Shows message intNo in a box, its number first, then strText
	Public Sub SubMsg(ByVal intNo As Integer, ByVal strText As String)
		Dim strMsg As String
		Select Case intNo
			Case 100
				strMsg = "No DWM-03N was found."
			Case 101
				strMsg = "The destination of this DWM-03N is not supported."
			Case 110 To 124
				strMsg = "Writing completed."
			Case Else
				strMsg = "Writing failed."
		End Select
		MessageBox.Show("[" & intNo & "] " & strMsg & " " & strText, FrmMain.Text)
	End Sub
End Module
