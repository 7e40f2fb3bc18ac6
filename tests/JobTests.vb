Option Strict Off
Option Explicit On
Public Class JobTests
	
	' Start, then Exit ends the program with code 0
	<Fact>
	Public Sub StartAndExit()
		' FirmPath("../…") leaves the Firm folder, so the exe is run under mono from the base
		' directory.
		Dim objApp As Process = Process.Start("mono", FirmPath("../DWM03NUpdaterforUser.exe"))
		' Waits for a visible window named with DWM-03N, then clicks the middle of the Exit
		' button.
		Process.Start("xdotool", "search --sync --onlyvisible --name DWM-03N mousemove --window %1 190 35 click 1")
		' After 20 seconds without an exit, WaitForExit gives False and the test fails.
		Assert.True(objApp.WaitForExit(20000))
		Assert.Equal(0, objApp.ExitCode)
	End Sub
	
	' Write: its message, and the commands the stand-in (type category destination band mode) got
	<Theory>
	<InlineData("", "[100]", "")>
	<InlineData("1 K 3 B1 ok", "[101]", "ID DST")>
	<InlineData("1 J 1 B1 ok", "[110]", "ID DST WC BND WM WF WR RST")>
	<InlineData("4 J 1 B1 ok", "[113]", "ID DST WC BND WM WR RST")>
	<InlineData("2 U 2 B2 ok", "[111]", "ID DST WC WM WF WR RST")>
	<InlineData("13 J 1 B1 blank", "[124]", "ID DST WM RST DST WC WM WF WR RST")>
	<InlineData("1 J 1 B1 dead", "[102]", "ID DST WM RST DST")>
	<InlineData("1 J 1 B2 ok", "[102]", "ID DST WC BND")>
	Public Sub WriteJob(ByVal strUnit As String, ByVal strMsg As String, ByVal strLog As String)
		Dim strLogFile As String = Path.GetTempFileName()
		Dim objUnit As Process = Nothing
		If strUnit <> "" Then
			' socat links a pseudo-terminal at /dev/ttyUSB0 and runs the stub with the unit's
			' fields and the log file path.
			objUnit = Process.Start("socat", "pty,raw,echo=0,link=/dev/ttyUSB0 ""EXEC:sh " & FirmPath("../../../../../stubs/unit.sh ") & strUnit & " " & strLogFile & """")
			' The write starts only once the link exists, or once socat has quit.
			Do Until File.Exists("/dev/ttyUSB0") OrElse objUnit.HasExited
				Threading.Thread.Sleep(100)
			Loop
		End If
		' A timer ticking inside the box's modal loop reads and closes it
		Dim strText As String = ""
		Dim objTimer As New Timer With {.Interval = 200}
		AddHandler objTimer.Tick, Sub()
			For Each objForm As Form In Application.OpenForms
				If objForm.GetType().Name = "MessageBoxForm" Then
					' The box's text sits in a non-public field of this runtime's box form, so it
					' is read by reflection.
					strText = objForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objForm)
					objForm.Close()
					Exit For
				End If
			Next
		End Sub
		objTimer.Start()
		Btn_Write_Job()
		objTimer.Stop()
		If objUnit IsNot Nothing Then
			objUnit.Kill()
			File.Delete("/dev/ttyUSB0")
		End If
		Assert.StartsWith(strMsg, strText)
		Dim strLines() As String = File.ReadAllLines(strLogFile)
		' The first word of each log line is the command, so log lines for ID, DST and WC give "ID
		' DST WC".
		Assert.Equal(strLog, String.Join(" ", strLines.Select(Function(strLine) Split(strLine)(0))))
		' Val takes the leading type, so "13 J 1 B1 blank" compares each WM line with Main13.bin
		' as hex.
		Assert.All(strLines.Where(Function(strLine) strLine Like "WM *"), Sub(strLine) Assert.Equal("WM " & BitConverter.ToString(File.ReadAllBytes(FirmPath("Main" & Val(strUnit) & ".bin"))).Replace("-", ""), strLine))
	End Sub
End Class
