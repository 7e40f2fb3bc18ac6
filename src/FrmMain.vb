Option Strict Off
Option Explicit On
Public Class FrmMain
	Inherits Form
	
	Friend WithEvents BtnWrite As New Button With {.Text = "Write", .Bounds = New Rectangle(20, 20, 100, 30)}
	''' <summary>
	''' The button's centre is 190 by 35, and the start-and-exit test clicks there. Moving the
	''' button breaks that test.
	''' </summary>
	Friend WithEvents BtnExit As New Button With {.Text = "Exit", .Bounds = New Rectangle(140, 20, 100, 30)}
	Friend PrgBar As New ProgressBar With {.Bounds = New Rectangle(20, 65, 220, 20)}
	Friend LblMsg As New Label With {.Bounds = New Rectangle(20, 90, 220, 20)}
	
	' Starts the program on the form's default instance
	Public Shared Sub Main()
		' Runs the default instance because the progress routines change the bar and label through
		' FrmMain itself, so they only show on this instance.
		Application.Run(FrmMain)
	End Sub
	
	' Lays out the window
	Public Sub New()
		Text = "DWM-03N Updater for User"
		ClientSize = New Size(260, 120)
		Controls.AddRange({BtnWrite, BtnExit, PrgBar, LblMsg})
	End Sub
	
	' Shows the buttons, hides the bar
	Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
		InitButton()
		ControlVisibleProgressBar(False)
	End Sub
	
	' Write
	Private Sub BtnWrite_Click(sender As Object, e As EventArgs) Handles BtnWrite.Click
		Btn_Write_Job()
	End Sub
	
	' Exit
	Private Sub BtnExit_Click(sender As Object, e As EventArgs) Handles BtnExit.Click
		Btn_Exit_Job()
	End Sub
End Class
