Option Strict Off
Option Explicit On
Module modPort
	
	Public TmpTarget As Integer
	Public TargetType As Integer
	Public strSelectComPort As String
	Public strSelectDestination As String
	Private objPort As SerialPort
	
	' Clears the target, port and destination before a write
	Public Sub InitDefaultTarget()
		TmpTarget = 0
		TargetType = 0
		strSelectComPort = ""
		strSelectDestination = ""
	End Sub
	
	' Opens a port at 115200 8N1, lines ending in CR LF
	Private Sub PortOpen(ByVal strComNo As String)
		objPort = New SerialPort(strComNo, 115200, Parity.None, 8, StopBits.One) With {.NewLine = vbCrLf, .ReadTimeout = 3000}
		objPort.Open()
	End Sub
	
	' Closes the port if it is open
	Public Sub PortClose()
		If objPort IsNot Nothing AndAlso objPort.IsOpen Then objPort.Close()
	End Sub
	
	' Sends a command, reopening strSelectComPort; its reply, or "" on a failure
	Public Function SendCommand(ByVal strCmd As String) As String
		Try
			If Not objPort.IsOpen Then PortOpen(strSelectComPort)
			objPort.WriteLine(strCmd)
			Return objPort.ReadLine().Trim()
		Catch
			Return ""
		End Try
	End Function
	
	' Finds the port whose unit answers ID as a DWM-03N and leaves it open
	Public Function GetUseComNo(ByRef intTarget As Integer, ByRef strComNo As String) As Boolean
		For Each strName As String In SerialPort.GetPortNames()
			PortClose()
			Try
				PortOpen(strName)
			Catch
				Continue For
			End Try
			Dim strRet As String = SendCommand("ID")
			If strRet Like "DWM03N #*" Then
				intTarget = CInt(Mid(strRet, 8))
				strComNo = strName
				Return True
			End If
		Next
		Return False
	End Function
	
	' Reads the unit's category and destination number
	Public Function GetDestination(ByRef strCategory As String, ByVal intDestination() As Integer) As Boolean
		Dim strPart() As String = Split(SendCommand("DST"), ",")
		If UBound(strPart) <> 1 OrElse Not IsNumeric(strPart(1)) Then Return False
		strCategory = strPart(0)
		intDestination(0) = CInt(strPart(1))
		Return True
	End Function
	
	' Accepts a destination for which a channel plan ships, giving back its name
	Public Function CheckDestination(ByVal strCategory As String, ByVal intDestination() As Integer, ByRef strDestination As String) As Boolean
		strDestination = strCategory & intDestination(0)
		Return File.Exists(FirmPath("CH" & strDestination & ".bin"))
	End Function
End Module
