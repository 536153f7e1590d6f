Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Module Flash

    ''' <summary>
    ''' The number of timer ticks left in the reply window of cases 52 and 54.
    ''' </summary>
    Dim TimerFrameDelayCounter As Integer
    Dim Flash_sTxCmdDescription As String
    Dim lAutoDownLoadWaitTime As Long
    Dim Flash_iDLCRC As Integer
    Public Flash_dwXferTimeStart As System.UInt64
    Dim XferDataSegMsg As String
    Dim Flash_iSegXferAddrStart As Integer
    Dim Flash_iSegXferAddrEnd As Integer
    Dim Flash_iSegXferCRC As Integer
    Dim Flash_iTabPageAddrStart As Integer
    Dim Flash_iTabPageAddrEnd As Integer
    Dim Flash_iTabPageTotalCRC As Integer
    Public Flash_boAutoSeqDataXfer As Boolean
    Public Flash_iAutoXferAllSegmentIdx As Integer
    Public Flash_boCheckTabPageTotalCRC As Boolean
    Dim DisplayBkup As String
    Dim boFlashXferSegOK As Boolean

    '----------------------------------------------------------------------------------------------------------------------        '
    ' TAB STARTUP - COMPLETE MODULE DOWNLOAD
    '----------------------------------------------------------------------------------------------------------------------        '
    Private Sub Flash_vDoDownLoadCommandsTab(ByRef abDataBuf() As Integer)
        Dim i As Integer, s As String


        s = GetTimeString()

        ' The watchdog is checked before the dispatch, so a step stuck waiting is reset here.
        ' State 0 is left alone because case 0 keeps pushing the deadline forward.
        If GetTickCount() > Flash_lWatchDogOp Then
            If Flash_bBootLoadOpCmd <> 0 Then
                Form1.RichTextBox_Result.AppendText(vbNewLine & "Warning: Flash Communication Timeout! Operation aborted!" & vbNewLine) ' output to data window
                Flash_vDownloadInit()
            End If
        End If

        Select Case Flash_bBootLoadOpCmd

            Case 0 ' 0 = Init state: download complete
                Form1.lblDownloadDebug.Text = s
                ' While idle, the deadline is renewed on every call, so the watchdog never fires
                ' in this state.
                Flash_vRefreshOpWatchDog(5500) ' 5.5 sec timeout
                Flash_bOpSubCmdSeq = 0

            Case 2 ' Ecu Reset
                Flash_sECUReplyStr = ""
                ' The state is set to 51 before sending so that the next tick starts the reply
                ' window for this command.
                Flash_bBootLoadOpCmd = 51
                Flash_sTxCmdDescription = "ECU Cold Reset 硬件复位"
                ' The first byte is the count of bytes that follow: 02 covers 11 and 01.
                s = "02,11,01"
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 3 '-------------- Flash Read Ver Sequence [S]
                GetECUVerMsg()

            Case 4
                ReadHardwareVerNum()

            Case 5
                ReadSoftwareVerNum()
                '-------------- Flash Read Ver Sequence [E]

            Case 6
                Form1.optTxIDStd.Checked = True
                s = ">> *** Standard Tx CAN ID selected 选用了物理CAN-ID: "
                s = s & Trim(Form1.TB_TesterTxID.Text) & "h"
                formXferWindow.DisplayStr(Space(10) & "> Tx 发送 CAN-ID = " & Trim(Form1.TB_TesterTxID.Text) & "h")    ' Display this in formXfer window
                Form1.DisplayStr(s)
                ' Switching the Tx ID needs no ECU exchange, so the state returns to idle at once.
                Flash_bBootLoadOpCmd = 0 ' Initialization down

            Case 7
                Form1.optTxIDAlt.Checked = True
                s = ">> *** Alternate (Broadcast) Tx CAN ID selected 选用了功能CAN-ID: "
                s = s & Trim(Form1.TB_TesterTxIDAlt.Text) & "h"
                Form1.DisplayStr(s)
                formXferWindow.DisplayStr(Space(10) & "> Tx 发送 CAN-ID = " & Trim(Form1.TB_TesterTxIDAlt.Text) & "h")     ' Display this in formXfer window
                Flash_bBootLoadOpCmd = 0        ' Initialization down

            Case 8 ' Diagnostic Session: Default
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Diagnostic Session: Default 进入默认诊断会话"
                s = "02,10," & Form1.GetDiagCmdCode("DEFAULT")
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 9 ' Diagnostic Session: Programming
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Diagnostic Session: Programming 进入编程诊断会话"
                s = "02,10," & Form1.GetDiagCmdCode("PROGRAMMING")
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 10 ' Diagnostic Session: Extended
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Diagnostic Session: Extended 进入扩展诊断会话"
                s = "02,10," & UDS_Data_Layer.UDS_sGetDiagCode("EXTENDED")
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 11  ' Diagnostic Session: Supplier
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Diagnostic Session: Supplier 进入ECU供应商自定义诊断会话"
                s = "02,10," & Form1.GetDiagCmdCode("SUPPLIER")
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 12 ' Control DTC Setting: ON
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Control DTC Setting: ON 诊断故障码设置控制请求:开启"
                s = "02,85,01"
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 13 ' Control DTC Setting: OFF
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Control DTC Setting: OFF 诊断故障码设置控制请求:关闭"
                s = "02,85,02"
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 14 ' Communication control: Enable Tx/Rx
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Communication control: Enable Tx/Rx 通讯控制请求:开启接收和发送"
                ' The leading 03 counts the three bytes 28, 00, 03.
                s = "03,28,00,03"
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 15 ' Communication control: Disable Tx/Rx
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Communication control: Disable Tx/Rx 通讯控制请求:禁止接收和发送"
                s = "03,28,03,03"
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, s)

            Case 17 ' SET OEM Security Access

                i = SetOEMModeSecurityAccess()
                If i = 1 Then
                    ' Result in progress: exit without operation      
                ElseIf i = 0 Then
                    'Success:
                    Flash_vDownloadInit()
                Else
                    'Issue a general fail abort
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                End If


            Case 18 ' Flash_vChkProgrammingPreCondition
                Flash_vChkProgrammingPreCondition()

            Case 19 ' Flash_vAppROMBlankCheck()
                Flash_vAppROMBlankCheck()

            Case 20 ' Flash_vEraseMemory()
                Flash_vEraseMemory()


            Case 23 ' Flash_vChkAppProgramIntegrity()
                Flash_vChkAppProgramIntegrity()

            Case 25 ' 2.1.2.c Program Update Date (Supplier)
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Form1.SetProgramUpdateDateSupplier(False)

            Case 26 ' 2.1.3B  Program OEM Updating Date
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 51   ' Jump to common ECU Reply Check
                Form1.SetProgramUpdateDateOEM(False)  ' update the date if necessary

            Case 27  'Read Supplier & OEM Programming Date
                Flash_vReadAllOEMProgDate()

            Case 28 ' DOWNLOAD CURRENT IN VIEW TAB SEGMENT


                ' The segment message is built only on the first sub-step, because
                ' Flash_iDownloadRequest is called on every tick until it finishes.
                If Flash_bOpSubCmdSeq = 0 Then
                    i = Form1.Form1_iGetCurrentSegIdx() ' which segment should we be dealing with
                    s = Form1.Form1_sGetSegmentInfo(Form1.TabControl1.SelectedIndex, i)
                    XferDataSegMsg = "// Transfer " & s
                End If

                ' Return codes: 1 means in progress, 0 means accepted, and anything else means
                ' failed.
                i = Flash_iDownloadRequest()
                If i = 1 Then
                    ' Result in progress: exit without operation
                ElseIf i = 0 Then
                    'Success:
                    If Flash_boAutoSeqDataXfer Then
                        Flash_vSetDownloadCmd(29)
                        Flash_dwXferTimeStart = GetTickCount()
                    Else
                        Flash_vDownloadInit()
                    End If
                    ' This snapshot of the result text is put back in front of the current text
                    ' once the transfer finishes.
                    DisplayBkup = Form1.RichTextBox_Result.Text
                Else                                    'VALUE = ErrOpFail
                    'Issue a general fail abort
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                End If

                '======================
            Case 29 ' Perform Data Transfer, check ECU's response for success
                ' Return codes: 0 means a block was sent, 2 means all data is done, 1 means
                ' waiting, and anything else means failed.
                i = Flash_iDownload_DataXfer(abDataBuf)
                If i = 0 Then
                    ' The watchdog is refreshed only when a block went out (0). Waiting (1) does
                    ' not extend it, so an ECU that stops answering mid-transfer still times out
                    ' after 5.5 s.
                    Flash_vRefreshOpWatchDog(5500) ' 5.5 sec timeout
                ElseIf i = 2 Then
                    ' Download successful, init
                    If Flash_boAutoSeqDataXfer Then
                        Flash_vSetDownloadCmd(30)
                    Else
                        Flash_vDownloadInit()
                    End If
                    ' The snapshot taken when the download request succeeded is prepended here.
                    Form1.RichTextBox_Result.Text = DisplayBkup + Form1.RichTextBox_Result.Text

                ElseIf i = 1 Then
                    ' Result in progress: exit without operation
                Else
                    ' Download failed, stop!
                    Flash_boAutoSeqDataXfer = False
                    'Issue a general fail abort
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                End If

            Case 30 ' CHECK DATA TRANSFER ECU REPLY
                i = Flash_iDownload_XferExit()
                If i = 1 Then
                    ' Result in progress: exit without operation
                ElseIf i = 0 Then
                    'Success:
                    Flash_vDownloadInit()
                Else
                    'Issue a general fail abort
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                End If

                '-------------- Auto SEQUENTIAL XFER ALL SEG Sequence [S]

            Case 34 'Start Background


                ' play safe, set all auto xfer flag and check sum xfer flag as false before start sequencing
                Flash_bo1BtnXferWithCRC = False
                ' The CRC flag is set explicitly so that cases 34 and 35 differ only in that flag
                ' when case 36 starts.
                Flash_bBootLoadOpCmd = 36   ' equivalent to auto xfer all segment w/o Chk Sum offline

            Case 35 'Start Background Xfer With CRC
                Flash_bo1BtnXferWithCRC = True
                Flash_bBootLoadOpCmd = 36   ' equivalent to auto xfer all segment with Chk Sum offline

            Case 36  'loop to all available data in a particular tab

                'set up global for segment transfer loop.
                Flash_iAutoXferAllSegmentIdx = 0
                i = Form1.frm1_iFlashTabTitleIdx

                ' Index 0 is the startup tab and indexes above 6 are the ending tab. Tabs 1 to 6
                ' map to data rows 0 to 5.
                If i = 0 Then
                    s = "   ... No Download in Startup Tab 启动及引导程式页是无数据"
                    Flash_vAbort1BtnOperation(s)
                ElseIf i > 6 Then
                    s = "   ... No Download in Ending Tab 完结刷写及退出程式页是无数据"
                    Flash_vAbort1BtnOperation(s)
                Else
                    Form1.Form1_vCopySelectedTabData(i - 1)
                    Flash_bBootLoadOpCmd = 31   'aka configured for sequence all seg download

                End If


            Case 31
                ' get the primary TAB data for selected TAB

                If Flash_bOpSubCmdSeq = 0 Then
                    ' now check the segment data to be transfered, if it is -1 then stop, otherwise setup next seg data
                    i = Form1.Form1_abTabDataSelected(Flash_iAutoXferAllSegmentIdx, 0)

                    ' A -1 in column 0 marks the end of the segment list. Column 1 holds the start
                    ' address, column 2 the end address and column 4 the checksum.
                    If i = -1 Then
                        'this is the last segment has been configured, just reset everything and all Flags is false
                        Flash_vDownloadInit()
                        Form1.Form1_vRefreshSelectedSegData()
                        Flash_bo1BtnXferWithCRC = False
                        Exit Sub

                    End If

                    Flash_iDLDataAddrStart = Form1.Form1_abTabDataSelected(Flash_iAutoXferAllSegmentIdx, 1)
                    Flash_iDLDataAddrEnd = Form1.Form1_abTabDataSelected(Flash_iAutoXferAllSegmentIdx, 2) 'end address 
                    Flash_iDLCRC = Form1.Form1_abTabDataSelected(Flash_iAutoXferAllSegmentIdx, 4)        'checksum
                    ' step c Record the seg transfered start and end address
                    Flash_iSegXferAddrStart = Flash_iDLDataAddrStart
                    Flash_iSegXferAddrEnd = Flash_iDLDataAddrEnd
                    Flash_iSegXferCRC = Flash_iDLCRC

                    'display segment info
                    s = "Seg" & Str(Flash_iAutoXferAllSegmentIdx) & ": " & Flash_iDLDataAddrStart.ToString("X6") & " - " & Flash_iDLDataAddrEnd.ToString("X6")

                    ' size defination here
                    s = s & " (Size: "
                    ' For example, start 001000h and end 001FFFh with
                    ' Form1_iBLDataSizeCountFrom0_1 = 1 gives a size of 001000h.
                    i = Flash_iDLDataAddrEnd - Flash_iDLDataAddrStart + Form1.Form1_iBLDataSizeCountFrom0_1

                    s = s & i.ToString("X6") & "h)"
                    XferDataSegMsg = "// Transfer " & s

                    'now update the next seg
                    Flash_iAutoXferAllSegmentIdx = Flash_iAutoXferAllSegmentIdx + 1

                End If

                ' The segment set-up above, including the index increment, runs only in sub-step
                ' 0. Repeated ticks while the request is in progress therefore never skip a
                ' segment.
                i = Flash_iDownloadRequest()
                If i = 1 Then
                    ' Result in progress: exit without operation
                ElseIf i = 0 Then
                    'Success:
                    Flash_vSetDownloadCmd(32)
                    ' This stays False until the exit check in case 33 succeeds.
                    boFlashXferSegOK = False
                    Flash_dwXferTimeStart = GetTickCount()
                    DisplayBkup = Form1.RichTextBox_Result.Text

                Else                                    'VALUE = ErrOpFail
                    'Issue a general fail abort
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")

                End If
                '======================
            Case 32 ' Perform Seq transfer Data Transfer, check ECU's response for success
                i = Flash_iDownload_DataXfer(abDataBuf)

                If i = 0 Then
                    Flash_vRefreshOpWatchDog(5500) ' 5.5 sec timeout
                ElseIf i = 2 Then
                    ' Download successful, this segment has been downloaded, do data xfer exit procedure
                    Flash_vSetDownloadCmd(33)
                    Form1.RichTextBox_Result.Text = DisplayBkup + Form1.RichTextBox_Result.Text
                ElseIf i = 1 Then
                    ' Result in progress: exit without operation
                Else
                    ' Download failed, stop!
                    'Issue a general fail abort
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                End If

            Case 33 ' CHECK DATA TRANSFER ECU REPLY

                i = Flash_iDownload_XferExit()
                If i = 1 Then
                    ' Result in progress: exit without operation
                ElseIf i = 0 Then
                    'Success:
                    If Flash_bo1BtnXferWithCRC Then
                        ' In CRC mode each segment is followed by the dependency check of case 22,
                        ' which comes back to case 31. Without CRC the loop goes straight to the
                        ' next segment. Either way it ends at the -1 row.
                        Flash_vSetDownloadCmd(22)       ' do cross checking under programming sess
                    Else
                        Flash_vSetDownloadCmd(31)
                    End If
                    boFlashXferSegOK = True         ' to avoid overwrite succes msg
                Else
                    'Issue a general fail abort
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                End If

            Case 22 ' 2.1.3 Program Dependency checking

                i = Flash_iChkProgramDependency()
                If i = 1 Then
                    ' Result in progress: exit without operation
                ElseIf i = 0 Then
                    'Success:
                    If Flash_bo1BtnXferWithCRC Then
                        Flash_vSetDownloadCmd(31)       ' do next segment data available
                    Else
                        ' Outside the one-button CRC loop, for example after case 24, a single
                        ' check ends the operation.
                        Flash_vDownloadInit()
                    End If
                Else
                    'Issue a general fail abort
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                End If


            Case 24 ' Setup Check whole data segment: start - end - total crc
                ' This checks the whole page range and total CRC through case 22, not a single
                ' segment.
                Flash_boCheckTabPageTotalCRC = True
                Flash_iTabPageAddrStart = Form1.Form1_iTabPageAddrStart
                Flash_iTabPageAddrEnd = Form1.Form1_iTabPageAddrEnd
                Flash_iTabPageTotalCRC = Form1.Form1_iTabPageTotalCRC
                Flash_vSetDownloadCmd(22)       ' Jump to addr CRC checking (page checksum checking)        

                '-------------- FLASH BL SECTION '-- Adding General OEM Phase Command Section [S]
                '******  2.2.1 Read All DTCs Code Request & FRAME Response
            Case 40
                Flash_sTxCmdDescription = "Read All DTC : 读取所有诊断故障码"
                Flash_bBootLoadOpCmd = 53   ' Jump to common ECU Reply Check
                Flash_sECUReplyStr = ""
                Form1.BTN_ReadAllDTC(Flash_sTxCmdDescription)

            Case 41
                ' *******  2.2.2 Read Current DTCs Code Request & FRAME Response
                Flash_sTxCmdDescription = "Read Current DTC : 读取当前诊断故障码"

                Flash_bBootLoadOpCmd = 53   ' Jump to common ECU Reply Check
                Flash_sECUReplyStr = ""
                Form1.BTN_ReadCurrentDTC(Flash_sTxCmdDescription)

            Case 42
                ' *******  2.2.3 Clear All DTC Request & Response
                Flash_sECUReplyStr = ""
                Flash_bBootLoadOpCmd = 53   ' Jump to common ECU Reply Check
                Flash_sTxCmdDescription = "Clear DTC : 清除诊断故障码"
                Flash_sECUReplyStr = ""
                Form1.BTN_ClearAllDTC(Flash_sTxCmdDescription)
                '-------------- FLASH BL SECTION '-- Adding General OEM Phase Command Section [E]

            Case 38
                ' The response-pending wait time is changed here. ShowRCRRP_Time then returns the
                ' state machine to idle.
                UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTime = UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTimeStd ' changes this to std wait time in milliseconds

                ShowRCRRP_Time(UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTime)

            Case 39
                UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTime = UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTimeExt ' changes this to extended wait time in msec

                ShowRCRRP_Time(UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTime)

            Case 37
                ' Response pending: wait for the user to confirm it is ok to proceed
                WaitConfirmToContinue()

            Case 43
                lAutoDownLoadWaitTime = GetTickCount() + 100
                Flash_bBootLoadOpCmd = 50 ' @100 ms

            Case 44
                lAutoDownLoadWaitTime = GetTickCount() + 500
                Flash_bBootLoadOpCmd = 50 ' @500 ms
            Case 45
                lAutoDownLoadWaitTime = GetTickCount() + 1000
                Flash_bBootLoadOpCmd = 50 ' @1 sec
            Case 46
                lAutoDownLoadWaitTime = GetTickCount() + 2000
                Flash_bBootLoadOpCmd = 50 ' @2 sec
            Case 47
                lAutoDownLoadWaitTime = GetTickCount() + 3000
                Flash_bBootLoadOpCmd = 50 ' @3 sec
            Case 48
                lAutoDownLoadWaitTime = GetTickCount() + 4000
                Flash_bBootLoadOpCmd = 50 ' @4 sec
            Case 49
                lAutoDownLoadWaitTime = GetTickCount() + 5000
                Flash_bBootLoadOpCmd = 50 ' @5 sec
            Case 50

                ' Once the delay has passed, both the state and the sub-step are reset so that the
                ' next command starts from its first sub-step.
                If GetTickCount() >= lAutoDownLoadWaitTime Then
                    Flash_bBootLoadOpCmd = 0 ' go back to prepare to send data
                    Flash_bOpSubCmdSeq = 0 'back to the original addr and crc programing routine
                End If

            Case 51 ' customize timing for each command
                ' This turns a 200 ms reply window into timer ticks. For example, an Interval of
                ' 50 gives Int(4)+1 = 5, and an Interval of 30 gives Int(6.67)+1 = 7. Case 52
                ' counts down to 0 and gives up on the tick that finds 0, so the step waits one
                ' tick more than the count.
                TimerFrameDelayCounter = CInt(Int(200 / Form1.TimerDownloadOp.Interval) + 1)
                Flash_bBootLoadOpCmd = 52

            Case 52 ' Any address & CRC frame ACK, or Data transfer block ACK: generic ECU ack parsing 
                ' A reply cleared to "" also matches here, because VB compares a Nothing string as
                ' empty. That is why every sending step clears the reply first: a leftover reply
                ' from the previous command would otherwise be read as this command's answer.
                If Flash_sECUReplyStr = Nothing Then ' ECU has not response yet

                    If TimerFrameDelayCounter = 0 Then
                        ' timeout, ECU have no response and also couter reaches zero
                        Flash_vDownloadInit()
                    Else
                        ' Wait
                        TimerFrameDelayCounter = TimerFrameDelayCounter - 1
                    End If

                ElseIf Flash_sECUReplyStr.Length > 5 Then
                    ' ECU reply received, check whether it was a Nak
                    If Mid(Flash_sECUReplyStr, 1, 3) = "Nak" Or Flash_sECUReplyStr = "Time Out" Then
                        'Received a NAK
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")

                        If Form1.frm1_boFlashAutoCmdActive = True Then
                            Form1.frm1_boFlashAutoCmdActive = False
                            If Flash_sECUReplyStr = "Time Out" Then
                                formXferWindow.DisplayStr(Space(3) & "... 超时 Time Out !")
                            End If
                            formXferWindow.DisplayStr(Space(3) & "... 运作取消 Operation aborted !")

                        End If

                    End If

                    ' Any reply longer than 5 characters ends the step, whether it is Ack or Nak;
                    ' a Nak only adds the warnings. A reply of 1 to 5 characters matches neither
                    ' branch, so the state stays in 52 until the watchdog check at the top fires.
                    Flash_vDownloadInit()

                    ' The flag is cleared after every checked reply, so a later case 28 runs as a
                    ' single step unless the flag is set again.
                    Flash_boAutoSeqDataXfer = False

                End If

            Case 53 ' customize timing for each command
                TimerFrameDelayCounter = CInt(Int(500 / Form1.TimerDownloadOp.Interval) + 1)
                Flash_bBootLoadOpCmd = 54

            Case 54 ' Any address & CRC frame ACK, or Data transfer block ACK: generic ECU ack parsing 
                If Flash_sECUReplyStr = Nothing Then ' ECU has not response yet

                    If TimerFrameDelayCounter = 0 Then
                        ' timeout, ECU have no response and also couter reaches zero
                        Flash_vDownloadInit()
                    Else
                        ' Wait
                        TimerFrameDelayCounter = TimerFrameDelayCounter - 1
                    End If

                ElseIf Flash_sECUReplyStr.Length > 5 Then
                    ' ECU reply received, check whether it was a Nak
                    If Mid(Flash_sECUReplyStr, 1, 3) = "Nak" Or Flash_sECUReplyStr = "Time Out" Then
                        'Received a NAK
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")

                        If Form1.frm1_boFlashAutoCmdActive = True Then
                            Form1.frm1_boFlashAutoCmdActive = False
                            If Flash_sECUReplyStr = "Time Out" Then
                                formXferWindow.DisplayStr(Space(3) & "... 超时 Time Out !")
                            End If
                            formXferWindow.DisplayStr(Space(3) & "... 运作取消 Operation aborted !")

                        End If
                    End If

                    ' Unlike case 52, DTC replies go through the 100 ms delay of case 43 and then
                    ' case 50 before returning to idle.
                    Flash_bBootLoadOpCmd = 43       'Add a timer here

                    Flash_boAutoSeqDataXfer = False

                End If


            ' An unknown state code resets the sequence instead of leaving it stuck.
            Case Else
                Flash_vDownloadInit()

        End Select

        ' Pending window messages are handled here before returning. This can include other event
        ' handlers.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub ShowRCRRP_Time(ByVal WaitTime As Integer)

        Dim StrPrint As String, SecTime As String, i As Integer
        'convert to sec and show the time in ms

        SecTime = Trim(Str(WaitTime))
        If WaitTime < 1000 Then
            StrPrint = "0." & Right("00" & SecTime, 3) & " sec"
        Else
            i = Len(SecTime)
            ' For example, 2500 gives "2" & "." & "500", which reads "2.500 sec".
            StrPrint = Mid(SecTime, 1, i - 3) & "." & Mid(SecTime, i - 2, 3) & " sec"
        End If

        StrPrint = Space(30) & ".... Time-时间 = " & StrPrint
        formXferWindow.DisplayStr(StrPrint)

        Flash_vDownloadInit()

    End Sub
    Private Sub WaitConfirmToContinue()
        Dim i As Integer, s As String
        ' The timer is stopped while the modal box is open so that no tick advances the sequence
        ' behind it. The watchdog is refreshed afterwards because the operator may take longer
        ' than 5.5 s to answer.
        Form1.TimerDownloadOp.Enabled = False
        s = "请确认是否可以继续?" & vbNewLine & vbNewLine
        s = s & "Please confirm to continue?" & vbNewLine & vbNewLine
        i = MsgBox(s, MsgBoxStyle.YesNo, "确认 Confirmation")    ' Prompt for yes or no

        If i = vbNo Then ' Abort
            s = "...取消继续运作 Abort operation !"
            Flash_vAbort1BtnOperation(s)
        Else
            s = Space(3) & "...确认可以继续 Confirm to continue !"
            formXferWindow.DisplayStr(s)
            Flash_vDownloadInit()
        End If

        Flash_vRefreshOpWatchDog(5500) ' 5.5 sec timeout
        Form1.TimerDownloadOp.Enabled = True
    End Sub

    '' Set ECU to programming session: Security Level 1 - 0x01
    ' Return value: 0 = success, 1 = command in progress need some time, OpErrGeneral = command failed 
    Private Function SetOEMModeSecurityAccess() As Integer

        ' Automatic key generation is forced on for the exchange. The previous setting is put back
        ' at the end, and every path reaches that line because there is no early exit.
        Dim ChkGenKey As Boolean
        ChkGenKey = Form1.chkAutoGenKey.Checked
        Form1.chkAutoGenKey.Checked = True ' auto gen seed

        ' Return codes: 1 means still in progress, 0 means unlocked, and OpErrGeneral means
        ' failed. On failure the sequence has already been reset before the caller aborts.
        SetOEMModeSecurityAccess = 1  ' general return code: Cmd in Progress
        Select Case Flash_bOpSubCmdSeq
            Case 0
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1

                Flash_sECUReplyStr = ""  ' clear prev ecu reply
                Form1.lblDebugAck.Text = ""
                Call Form1.UDS_vGetSeed()
            Case 1
                ' Sub-steps 1 and 3 have no timeout of their own. If the ECU never replies, only
                ' the outer watchdog ends the wait.
                If Flash_sECUReplyStr.Length > 5 Then
                    ' ECU reply received, look for "Ack"   
                    If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                        'Received a Security Unlock Seed Request go ACK, now send the unlock keys
                        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                    Else
                        Form1.DisplayStr("Warning: Request Security Seed fail !")
                        SetOEMModeSecurityAccess = OpErrGeneral
                        'Issue a general fail abort
                        Flash_vDownloadInit()
                    End If
                End If
            Case 2
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""  ' clear prev ecu reply
                Form1.lblDebugAck.Text = ""
                Call Form1.UDS_vSendKey()
            Case 3
                If Flash_sECUReplyStr.Length > 5 Then
                    ' ECU reply received, look for "Ack"   
                    If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                        'Received a Security Unlock Key request go ACK
                        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                    Else
                        Form1.DisplayStr("Warning: Request Security Key fail !")
                        SetOEMModeSecurityAccess = OpErrGeneral
                        'Issue a general fail abort
                        Flash_vDownloadInit()
                    End If
                End If
            ' Sub-step 4 is reached only after the key has been acknowledged, so success is
            ' reported one tick after that Ack.
            Case Else
                SetOEMModeSecurityAccess = 0
                Flash_vDownloadInit()
        End Select

        Form1.chkAutoGenKey.Checked = ChkGenKey
    End Function

End Module
