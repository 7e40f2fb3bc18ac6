Option Strict Off
Option Explicit On
Module modWrite
	
	' Path of an image in the Firm folder beside the exe
	Public Function FirmPath(ByVal strFile As String) As String
		Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Firm", strFile)
	End Function
	
	' Sends an image in hex chunks with strCmd, each answered OK
	Private Function SubWriteImage(ByVal strCmd As String, ByVal strFile As String) As Boolean
		If Not File.Exists(FirmPath(strFile)) Then Return False
		Dim bytData() As Byte = File.ReadAllBytes(FirmPath(strFile))
		PutProgressBarMsg("Writing " & strFile & "...")
		SetProgressBarValue(0)
		For intPos As Integer = 0 To bytData.Length - 1 Step 256
			Dim intLen As Integer = Math.Min(256, bytData.Length - intPos)
			If SendCommand(strCmd & " " & BitConverter.ToString(bytData, intPos, intLen).Replace("-", "")) <> "OK" Then Return False
			SetProgressBarValue((intPos + intLen) * 100 \ bytData.Length)
		Next
		Return True
	End Function
	
	' Writes the channel plan
	Public Function SubWriteChannelPlan(ByVal intType As Integer, ByRef intCode As Short, ByVal strDestination As String) As Boolean
		Return SubWriteImage("WC", "CH" & strDestination & ".bin")
	End Function
	
	' Compares the unit's band code with the first line of the channel plan
	Public Function Check_BandcodeAndDestination(ByVal intType As Integer) As Boolean
		Return SendCommand("BND") = File.ReadAllLines(FirmPath("CH" & strSelectDestination & ".bin"))(0).Trim()
	End Function
	
	' Writes the main CPU
	Public Function SubWriteMainCPU(ByVal intType As Integer, ByRef intCode As Short) As Boolean
		Return SubWriteImage("WM", "Main" & intType & ".bin")
	End Function
	
	' Writes the FPGA
	Public Function SubWriteFPGA(ByVal intType As Integer, ByRef intCode As Short) As Boolean
		Return SubWriteImage("WF", "FPGA" & intType & ".bin")
	End Function
	
	' Writes the Rm CPU
	Public Function SubWriteRmCPU(ByVal intType As Integer, ByRef intCode As Short) As Boolean
		Return SubWriteImage("WR", "Rm" & intType & ".bin")
	End Function
	
	' Resets the main CPU
	Public Function SubResetMainCPU(ByRef intCode As Short) As Boolean
		Return SendCommand("RST") = "OK"
	End Function
	
	' Rewrites the main CPU and resets it, so that its destination can be read again
	Public Function ReWrite_MainCPU(ByVal intType As Integer) As Boolean
		Return SubWriteMainCPU(intType, 0) AndAlso SubResetMainCPU(0)
	End Function
End Module
