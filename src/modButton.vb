' Drives the main form's Write and Exit buttons and runs the write sequence behind the Write
' button. Btn_Write_Job hides the buttons, finds a COM port for the target, then reads and checks
' a destination. It then runs the write steps in a fixed order and restores the buttons and
' progress bar whether it succeeds or fails. The chosen port, destination and target type go into
' shared variables before the write steps run. Every failure goes to one handler, which closes the
' port and shows a message picked by the error code.
Option Strict Off
Option Explicit On
Module modButton
	
	Public Sub InitButton()
		FrmMain.BtnWrite.Visible = True
		FrmMain.BtnExit.Visible = True
	End Sub
	
	'**********************************************************************************
	'   Function Name   : ControlEnabledButton
	'   Prameter In     : ボタンEnabledプロパティ設定値
	'   Prameter Out    : None
	'   Return Value    : None
	'   Common Variable : None
	'   Function        : ボタンのEnabled設定
	'   Date            : 2015/02/06
	'   Update          :
	'**********************************************************************************
	Public Sub ControlEnabledButton(ByVal bWrite As Boolean, ByVal bExit As Boolean)
		' Each button is set separately, so a caller can enable one and not the other.
		FrmMain.BtnWrite.Enabled = bWrite
		FrmMain.BtnExit.Enabled = bExit
	End Sub
	
	'**********************************************************************************
	'   Function Name   : ControlVisibleButton
	'   Prameter In     : ボタンVisibleプロパティ設定値
	'   Prameter Out    : None
	'   Return Value    : None
	'   Common Variable : None
	'   Function        : ボタンのVisible設定
	'   Date            : 2015/02/06
	'   Update          :
	'**********************************************************************************
	Public Sub ControlVisibleButton(ByVal bWrite As Boolean, ByVal bExit As Boolean)
		FrmMain.BtnWrite.Visible = bWrite
		FrmMain.BtnExit.Visible = bExit
	End Sub
	
	'**********************************************************************************
	'   Function Name   : Btn_Write_Job
	'   Prameter In     : None
	'   Prameter Out    : None
	'   Return Value    : None
	'   Common Variable : None
	'   Function        : 書込
	'   Date            : 2015/02/06
	'   Update          :
	'**********************************************************************************
	Public Sub Btn_Write_Job()
		
		' Holds the message code shown on failure: 100 means no port was found, 101 means the
		' destination was rejected, and 102 means a later step failed.
		Dim intPortErrorCode As Short
		Dim strComNo As String
		' Single-element array that GetDestination fills and CheckDestination then reads.
		Dim intDestination(0) As Integer
		Dim strDestination As String
		Dim strCategory As String
		Dim bRet As Boolean
		
		'エラーコード
		intPortErrorCode = 0
		strComNo = ""
		strCategory = ""
		strDestination = ""
		bRet = False
		
		' Runtime errors also land in the handler, which then shows the code last set, starting
		' from 0.
		On Error GoTo Btn_Write_Job_Err
		
		'ターゲット初期化
		InitDefaultTarget()
		
		ControlVisibleButton(False, False)
		
		'プログレスバー表示
		ControlVisibleProgressBar(True)
		' Style 3 is used while connecting and style 1 once the port is found.
		ControlBarStyleProgressBar(3)
		
		'プログレスバーメッセージ設定
		PutProgressBarMsg("Now connecting...")
		
		If GetUseComNo(TmpTarget, strComNo) = True Then
			strSelectComPort = strComNo
			bRet = True
		End If
		
		' TargetType is taken from TmpTarget only after a port has been found.
		If bRet = True Then
			TargetType = TmpTarget
		Else
			intPortErrorCode = 100
			GoTo Btn_Write_Job_Err
		End If
		
		ControlBarStyleProgressBar(1)
		PutProgressBarMsg("")
		
		If GetDestination(strCategory, intDestination) = True Then
			If CheckDestination(strCategory, intDestination, strDestination) = True Then
				strSelectDestination = strDestination
			Else
				strSelectDestination = "Nothing"
				intPortErrorCode = 101
				GoTo Btn_Write_Job_Err
			End If
		Else
			' If the destination cannot be read, the port is closed and ReWrite_MainCPU is run for
			' the target, then the read and check are tried once more; a second read failure gives
			' code 102.
			PortClose()
			If ReWrite_MainCPU(TargetType) = False Then
				intPortErrorCode = 102
				GoTo Btn_Write_Job_Err
			Else
				If GetDestination(strCategory, intDestination) = True Then
					If CheckDestination(strCategory, intDestination, strDestination) = True Then
						strSelectDestination = strDestination
					Else
						strSelectDestination = "Nothing"
						intPortErrorCode = 101
						GoTo Btn_Write_Job_Err
					End If
				Else
					intPortErrorCode = 102
					GoTo Btn_Write_Job_Err
				End If
			End If
			
		End If
		
		'ポートクローズ
		PortClose()
		
		' The error code variable is passed into each write step.
		If SubWriteChannelPlan(TargetType, intPortErrorCode, strSelectDestination) = False Then
			intPortErrorCode = 102
			GoTo Btn_Write_Job_Err
		End If
		
		' Only these types get the band code and destination check; for example, TargetType 4 is
		' checked here but skips the FPGA write below, while TargetType 2 skips the check but does
		' the FPGA write.
		Select Case TargetType
			Case 1, 3, 4, 5, 6, 9, 10
				If Check_BandcodeAndDestination(TargetType) = False Then
					intPortErrorCode = 102
					GoTo Btn_Write_Job_Err
				End If
		End Select
		
		'(1)
		If SubWriteMainCPU(TargetType, intPortErrorCode) = False Then
			intPortErrorCode = 102
			GoTo Btn_Write_Job_Err
		End If
		
		Select Case TargetType
			Case 1, 2, 3, 9, 10, 13
				'(2)
				If SubWriteFPGA(TargetType, intPortErrorCode) = False Then
					intPortErrorCode = 102
					GoTo Btn_Write_Job_Err
				End If
		End Select
		
		'(3)
		If SubWriteRmCPU(TargetType, intPortErrorCode) = False Then
			intPortErrorCode = 102
			GoTo Btn_Write_Job_Err
		End If
		
		'(4)
		If SubResetMainCPU(intPortErrorCode) = False Then
			intPortErrorCode = 102
			GoTo Btn_Write_Job_Err
		End If
		
		' Restores the same screen state as the error handler, and also resets the progress bar
		' value to 0.
		ControlVisibleProgressBar(False)
		SetProgressBarValue(0)
		ControlVisibleButton(True, True)
		
		PutProgressBarMsg("")
		
		' Each supported type has its own success message; a type not listed here shows none.
		Select Case TargetType
			Case 1
				'正常終了
				SubMsg(110, "")
			Case 2
				'正常終了
				SubMsg(111, "")
			Case 3
				'正常終了
				SubMsg(112, "")
			Case 4
				'正常終了
				SubMsg(113, "")
			Case 5
				'正常終了
				SubMsg(114, "")
			Case 6
				'正常終了
				SubMsg(115, "")
			Case 9
				'正常終了
				SubMsg(120, "")
			Case 10
				'正常終了
				SubMsg(121, "")
			Case 13
				'正常終了
				SubMsg(124, "")
		End Select
		
		' Stops the success path from falling through into the error handler.
		Exit Sub
		
Btn_Write_Job_Err: 
		
		'ポートクローズ
		PortClose()
		
		'プログレスバー非表示
		ControlVisibleProgressBar(False)
		
		'ボタン表示
		ControlVisibleButton(True, True)
		
		PutProgressBarMsg("")
		
		'メッセージ表示
		SubMsg(intPortErrorCode, "")
		
	End Sub
	
	'**********************************************************************************
	'   Function Name   : Btn_Exit_Job
	'   Prameter In     : None
	'   Prameter Out    : None
	'   Return Value    : None
	'   Common Variable : None
	'   Function        : 終了
	'   Date            : 2015/02/06
	'   Update          :
	'**********************************************************************************
	Public Sub Btn_Exit_Job()
		
		' Closes the main form, then End stops the whole program at once.
		FrmMain.Close()
		End
	End Sub
End Module
