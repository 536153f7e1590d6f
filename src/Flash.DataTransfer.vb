' Drives a UDS flash download as three polled step machines: Flash_iDownloadRequest sends Request
' Download (34h), Flash_iDownload_DataXfer sends one Transfer Data (36h) block per pass, and
' Flash_iDownload_XferExit sends Request Transfer Exit (37h) and can check the ECU's 8-bit sum.
' Each function branches on Flash_bOpSubCmdSeq: step 0 builds and sends a request and moves to
' step 1, and step 1 parses Flash_sECUReplyStr on later calls. They return 1 while pending, 0 on
' success, or an error code. Flash_vUpdateSelectTabData must load the segment's addresses, CRC
' type and checksums first. The request step then sets the block size, sequence counter and buffer
' index that the transfer steps advance.
Option Explicit On

Imports WT_UDS_CAN_Diagnostic_Tool.Module_CRC32
Imports WT_UDS_CAN_Diagnostic_Tool.Module_SumChksums

Partial Module Flash

    '*****************************************************************************************************************
    '* UDS Routine Control - Start Address
    '*****************************************************************************************************************


    Public mFA_sCmdStrDownloadRequest As String
    Public mFA_sCmdStrDownloadDataXfer As String
    ''' <summary>
    ''' Exit command template. An empty value sends a bare 37, and any ",Chksums" token is filled in
    ''' or removed according to the segment's CRC type.
    ''' </summary>
    Public mFA_sCmdStrDownloadXferExit As String
    ''' <summary>
    ''' Routine status codes 2 to 5, given their values by Flash_vSetDefaultDID.
    ''' </summary>
    Public mFA_bRoutineCompleted As Byte
    Public mFA_bRoutineInProgress As Byte
    Public mFA_bRoutineStopped As Byte
    Public mFA_bRoutineFailureOrNotRun As Byte
    ''' <summary>
    ''' When either flag is set and the exit reply carries exactly one parameter byte, that byte is
    ''' compared with the 8-bit sum taken at Request Download. The Invert flag wins if both are set.
    ''' </summary>
    Public mFA_boTransferExit8bitSumCSum As Boolean
    Public mFA_boTransferExit8bitSumCSumInvert As Boolean

    ''' <summary>
    ''' Counts consecutive polls of the transfer ack step that find no reply. It is reset each time
    ''' a block is sent, and a count above 500 fails the block.
    ''' </summary>
    Private Flash_bDataXferWatchDog As Integer

    Private Flash_iDLDataBufIdx As Integer

    ''' <summary>
    ''' Buffer address of the next block to send. The download reply sets it to the start address,
    ''' and each acked block adds the block size, so passing the end address ends the transfer.
    ''' </summary>
    Private Flash_iDLDataBlockXferIdx As Integer
    ''' <summary>
    ''' Block sequence counter. It starts at 1 after a good download reply, and the increment is
    ''' masked with FFh, so 255 is followed by 0.
    ''' </summary>
    Private Flash_iDLDataBlockSeqNum As Integer
    ''' <summary>
    ''' Data bytes per Transfer Data request: the ECU's maximum block length minus 2, for the
    ''' service byte and the counter byte. It stays 0 until a download request is accepted.
    ''' </summary>
    Private Flash_iDLDataBlockXferSize As Integer

    ''' <summary>
    ''' Holds the low 16 bits of the segment's total-CRC hex string.
    ''' </summary>
    Private Flash_iDLCRC16CSum As Integer
    ''' <summary>
    ''' The segment's Integer CRC re-read as unsigned through its 8-digit hex form, so a negative
    ''' value keeps its bit pattern.
    ''' </summary>
    Private Flash_u32DLCRC32CSum As UInt32
    Private Flash_u32DLCRC32CSumTotal As UInt32
    '   0 (bit = 00)      = No CRC
    '   8               = 8 bitSumChecksum
    '   16 (bit = 0000)   = Result is in Sum CRC16 (2 bytes)
    '   32 (bit = 0000 0000) = 4 bytes CRC32 format 

    Public Flash_dwXferTimeEnd As ULong

    '****************************************************************
    '*  Error Numbers (internal use)
    '****************************************************************
    Const OpErrSequence = &H81                   ' Programming Operation must Begin with Sub Routine 0
    Const OpErrTimeout = &H83                   '   ECU reply timed out
    Const OpErrXferExitCSums = &H84       '    Transfer exit checksum mismatch

    ''' <summary>
    ''' Step 0 sends Request Download for Flash_iDLDataAddrStart..Flash_iDLDataAddrEnd and returns
    ''' 1. Step 1 returns 1 until a reply longer than 5 characters arrives. On a positive 74h reply
    ''' it takes the ECU's maximum block length, sets up the transfer state and enables the transfer
    ''' buttons, returning 0. Otherwise it returns OpErrTimeout or OpErrGeneral, and any other step
    ''' returns OpErrSequence.
    ''' </summary>
    Private Function Flash_iDownloadRequest() As Integer
        '---------------------------------------------------
        Dim TempStr As String
        Dim Tstr As String
        Dim bResult As Integer
        Dim Tint As Integer
        Dim TD_Descriptor As String = "Application Program download: "
        '---------------------------------------------------

        Select Case (Flash_bOpSubCmdSeq)

            Case Is = 0                             ' Start Sub Routine 0
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""

                Flash_sTxCmdDescription = TD_Descriptor & "Request for DOWNLOAD 下载服务请求"

                ' The template gets the 4-byte address and 4-byte size appended in comma-hex form,
                ' and then a leading byte count from Flash_sAddDataLen.
                TempStr = mFA_sCmdStrDownloadRequest
                Tstr = Flash_sStartAddrIntToStr(Flash_iDLDataAddrStart)
                TempStr = Flash_sSetStartAddrLength(TempStr, Tstr)

                Tstr = Flash_sMemorySizeIntToStr(Flash_iDLDataAddrStart, Flash_iDLDataAddrEnd)
                TempStr = Flash_sSetSizeLength(TempStr, Tstr)
                TempStr = Flash_sAddDataLen(TempStr)
                Form1.DisplayStr(XferDataSegMsg)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, TempStr)
                bResult = 1                             ' Pending
                ' Clears any block size loaded with the segment, so only the size the ECU reports
                ' in step 1 can drive the transfer.
                Flash_iDLDataBlockXferSize = 0
                ' The 8-bit sum of the segment's bytes is taken here, before any block is sent,
                ' for comparison with the ECU's value at transfer exit.
                Flash_iByteSumCSum8 = SUMChkSums_iCalc8bitSum(Flash_abTab0Buffer, Flash_iDLDataAddrStart, Flash_iDLDataAddrEnd)
                Form1.lblDebugAck.Text = "Flash_iByteSumCSum8% : " & Flash_iByteSumCSum8.ToString("X2")
                ' The transfer button stays off until step 1 accepts the reply.
                Form1.btnFlashDownloadDataXfer.Enabled = False

            Case Is = 1                                             'Get Program Ack
                If Flash_sECUReplyStr.Length > 5 Then
                    If UCase(Flash_sECUReplyStr) = "TIME OUT" Then   '*** ECU reply timed out: No Reply
                        bResult = OpErrTimeout
                    Else                                            '** Check if reply Ack packet
                        ' Drops the 6-character "Ack >>" prefix and the final character, leaving
                        ' space-separated hex bytes whose first token is the length and second the
                        ' response code.
                        TempStr = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        ' 74h is the positive response to 34h, so characters 4-5 of the payload
                        ' must read 74.
                        If Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>" And Mid(TempStr, 4, 2) = "74" Then
                            Dim TSplt() As String
                            TSplt = Split(TempStr, " ")
                            Dim Treplysize As String = ""
                            ' The high digit of the third token gives how many following tokens
                            ' form the block length, from 1 to 4. For example, "04 74 20 0F FA"
                            ' gives "2", so the tokens join to "0FFA".
                            If Mid(TSplt(2), 1, 1) = "1" Then
                                Treplysize = TSplt(3)
                            ElseIf Mid(TSplt(2), 1, 1) = "2" Then
                                Treplysize = TSplt(3) & TSplt(4)
                            ElseIf Mid(TSplt(2), 1, 1) = "3" Then
                                Treplysize = TSplt(3) & TSplt(4) & TSplt(5)
                            ElseIf Mid(TSplt(2), 1, 1) = "4" Then
                                Treplysize = TSplt(3) & TSplt(4) & TSplt(5) & TSplt(6)
                            Else
                                If Mid(TSplt(2), 1, 1) = "0" Then
                                    TempStr = "Warning: Byte length for the block size cannot be 0. Cannot proceed!"
                                Else
                                    TempStr = "Warning: Byte length for the block size has exceeded 4 bytes. Cannot proceed!"
                                End If
                                Form1.DisplayStr(Space(7) & TempStr)
                                bResult = OpErrGeneral
                            End If
                            If Treplysize <> "" Then       'Got the positive reply
                                ' An ECU that reports a length of 0 gets the backup default size
                                ' instead, printed with 4 or 8 hex digits depending on whether the
                                ' default is below 10000h.
                                If Convert.ToInt64(Treplysize, 16) = 0 Then
                                    If UDS_Data_Layer.UDS_iDefaultDownloadDataXferSize < &H10000 Then
                                        Treplysize = Form1.Bkup_UDS_iDefaultDownloadDataXferSize.ToString("X4")
                                    Else
                                        Treplysize = Form1.Bkup_UDS_iDefaultDownloadDataXferSize.ToString("X8")
                                    End If
                                    Form1.DisplayStr(Space(7) & "** Warning: Reply Download Block size is 0: Will use default size " & Treplysize & "h")
                                End If
                                Tint = Convert.ToInt32(Treplysize, 16)
                                ' These zero-strips only shorten the display string. Tint already
                                ' holds the value.
                                If Mid(Treplysize, 1, 4) = "0000" Then          ' Do not strip the 0000xxxx
                                    Treplysize = Mid(Treplysize, 5, 4)
                                ElseIf Mid(Treplysize, 1, 2) = "00" Then          ' Strip the last 00
                                    Treplysize = Mid(Treplysize, 3, 6)
                                End If

                                ' In the 0FFAh example, Tint = 4090, so the effective size is 4088
                                ' = 00000FF8h, shown as "0FF8".
                                TempStr = (Tint - 2).ToString("X8")
                                If Mid(TempStr, 1, 4) = "0000" Then          ' Do not strip the 0000xxxx
                                    TempStr = Mid(TempStr, 5, 4)
                                ElseIf Mid(TempStr, 1, 2) = "00" Then          ' Strip the last 00
                                    TempStr = Mid(TempStr, 3, 6)
                                End If

                                Form1.DisplayStr(Space(7) & "- Download total block size is " & Treplysize & "h")
                                Form1.DisplayStr(Space(7) & "- Effective Data block size is " & TempStr & "h")

                                ' Block sizes are limited to 0..65535 before any state is
                                ' committed. Out of range gives OpErrGeneral and leaves the
                                ' transfer buttons off.
                                If Tint < 0 Or Tint > 65535 Then                    '*** Prevent values above 64k
                                    TempStr = "Warning: Transfer block size has exceeded 64K. Cannot proceed!"
                                    Form1.DisplayStr(Space(7) & TempStr)
                                    bResult = OpErrGeneral
                                Else
                                    Flash_iDLDataBlockXferSize = Tint - 2
                                    bResult = 0
                                    ' The counter starts at 1 and the index at the segment start,
                                    ' ready for the first Transfer Data call.
                                    Flash_iDLDataBlockSeqNum = 1
                                    Flash_iDLDataBlockXferIdx = Flash_iDLDataAddrStart
                                    Form1.btnFlashDownloadDataXfer.Enabled = True
                                    Form1.btnFlashDownloadXferExit.Enabled = True
                                    Form1.DisplayStr(Space(7) & "- Request for Download successful !")
                                End If
                            End If
                        Else
                            Form1.DisplayStr(Space(7) & "- Request for Download Fail !")
                            bResult = OpErrGeneral
                        End If
                    End If
                Else
                    bResult = 1                         ' Pending
                End If

            Case Else
                ' Any step other than 0 or 1 means the sequence was not started at step 0, so both
                ' transfer buttons are turned off.
                bResult = OpErrSequence                        ' Routine not started with sub sequence 0
                Form1.btnFlashDownloadDataXfer.Enabled = False
                Form1.btnFlashDownloadXferExit.Enabled = False

        End Select
        Flash_iDownloadRequest = bResult
    End Function


    ''' <summary>
    ''' Each step-0 call sends one Transfer Data block, and step 1 checks its ack. It returns 2 once
    ''' the index passes the end address, 1 while step 1 waits for the reply, otherwise 0 or OpErrGeneral.
    ''' </summary>
    Private Function Flash_iDownload_DataXfer(ByRef Flash_abBuffer() As Integer) As Integer
        '---------------------------------------------------
        Dim TdelX As Integer
        Dim TempStr As String
        Dim sState, dtstr As String
        Dim Tcur, Tend As Integer
        Dim TD_Descriptor As String = "Application Program download: "
        '---------------------------------------------------
        Select Case (Flash_bOpSubCmdSeq)

            Case Is = 0 '** Start Sub Routine 

                Flash_vRefreshOpWatchDog(5500)
                ' The end and start addresses become 9-character labels: 8 hex digits zero-padded
                ' from the left plus "h", e.g. 1234 gives "00001234h".
                dtstr = "000000" & Trim(Hex(Flash_iDLDataAddrEnd)) & "h"
                dtstr = Right(dtstr, 9)

                TempStr = "000000" & Trim(Hex(Flash_iDLDataAddrStart)) & "h"
                TempStr = Right(TempStr, 9)
                sState = "Tx=> " & TempStr & ":" & dtstr
                ' Completion is checked before any send. The last acked block pushes the index
                ' past the end address, so the next step-0 call reports the time, sets step 255
                ' and returns 2.
                If Flash_iDLDataBlockXferIdx > Flash_iDLDataAddrEnd Then
                    Flash_bOpSubCmdSeq = 255                            'Terminate sub cmds for the program
                    ' The elapsed tick count in milliseconds is shown as MM:SS.hh. Padding to 4
                    ' digits keeps at least one seconds digit: 125430 ms gives 125 s, i.e. minutes
                    ' "02", seconds 125 mod 60 = "05", and digits 4-5 "43", so the text is
                    ' "02:05.43".
                    Flash_dwXferTimeEnd = (GetTickCount() - Flash_dwXferTimeStart)
                    dtstr = Trim(Str(Flash_dwXferTimeEnd))
                    If Len(dtstr) < 4 Then
                        dtstr = "0000" & dtstr
                        dtstr = Right(dtstr, 4)
                    End If
                    Tend = Val(Mid(dtstr, 1, Len(dtstr) - 3))
                    Tcur = Fix(Tend Mod 60)
                    TempStr = "00" & Trim(Str(Fix(Tend / 60)))
                    TempStr = Right(TempStr, 2) & ":"
                    TempStr = TempStr & Right("00" & Trim(Str(Tcur)), 2) & "."
                    TempStr = TempStr & Mid(dtstr, Len(dtstr) - 2, 2)
                    Form1.DisplayStr(">> End of Transfer Data Block Reached ! Elapsed Time:" & TempStr)
                    sState = sState & " (100% in " & TempStr & ")" & vbCrLf
                    Form1.DisplayStr(sState)
                    Flash_iDownload_DataXfer = 2
                    Exit Function
                End If
                ' Progress is the share of the range already passed. With start 0, end 1023 and
                ' index 512, the remainder is (511*100)/1023 = 49.95, stored as 50, so "50%
                ' Completed" is shown.
                TdelX = Flash_iDLDataBlockXferIdx - Flash_iDLDataAddrStart
                Tcur = Flash_iDLDataAddrEnd - Flash_iDLDataAddrStart
                Tend = (((Tcur - TdelX) * 100) / Tcur)
                sState = sState & " (" & Trim$(Str$(100 - Tend)) & "% Completed)"

                Form1.RichTextBox_Result.Clear()
                Form1.DisplayStr(XferDataSegMsg)

                Flash_sTxCmdDescription = TD_Descriptor & "Transfer Data Block 传输请求"
                Form1.DisplayStr(Flash_sTxCmdDescription)
                Form1.DisplayStr(sState)
                Flash_bOpSubCmdSeq = 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""

                ' The bytes left from the index to the end, inclusive, are capped at the block
                ' size, so only the last block can be shorter.
                TdelX = Flash_iDLDataAddrEnd - Flash_iDLDataBlockXferIdx + 1
                If TdelX > Flash_iDLDataBlockXferSize Then TdelX = Flash_iDLDataBlockXferSize

                ' The byte count covers the data plus the 36h service byte and the sequence byte.
                ' The data is copied from the buffer at the index masked by Flash_nPageRangeMasked
                ' into slot 3 onward.
                Form1.frm1_abDirectCmdBuffer(0) = TdelX + 2                 ' 1 byte for cmd + 1 byte Seq#
                Form1.frm1_abDirectCmdBuffer(1) = &H36                      ' Cmd
                Form1.frm1_abDirectCmdBuffer(2) = Flash_iDLDataBlockSeqNum And &HFF   ' SEQ#

                ' *** Some newer add the sequence number Repeating 1 thru 255 and back to 1 - So page transfer length may overlap
                Array.Copy(Flash_abBuffer, Flash_iDLDataBlockXferIdx And Flash_nPageRangeMasked, Form1.frm1_abDirectCmdBuffer, 3, TdelX)

                ' Sending a block resets the tester-present timer, since the request itself keeps
                ' the session busy.
                Form1.UDS_bTesterPresentTimer500ms = 0
                Form1.UDS_vDownloadXferBlock()
                ' The no-reply counter restarts for each block, so the limit applies per block,
                ' not to the whole transfer.
                Flash_bDataXferWatchDog = 0
                Flash_iDownload_DataXfer = 0
                Form1.btnFlashDownloadDataXfer.Enabled = False
                ' Lets the form process events, so the reply can be delivered into
                ' Flash_sECUReplyStr before the next poll.
                Application.DoEvents()

            Case Is = 1                                             'Get Program Upload Ack
                ' Returns 1 unless a branch below changes it, including the sequence-mismatch
                ' branch, which only moves to step 4.
                Flash_iDownload_DataXfer = 1
                If Flash_sECUReplyStr <> "" Then
                    TempStr = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    ' A positive reply must be exactly two bytes, "02 76", followed by the echoed
                    ' counter in characters 7-8.
                    If Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>" And Mid(TempStr, 1, 5) = "02 76" Then
                        sState = Trim(Mid(TempStr, 7, 2))
                        ' Only a matching counter advances the state. The counter is masked to 8
                        ' bits, and the index moves by a full block even after a short last block,
                        ' which is what trips the end check.
                        If Val("&H" & sState) = Flash_iDLDataBlockSeqNum Then
                            Flash_iDLDataBlockSeqNum = (Flash_iDLDataBlockSeqNum + 1) And &HFF
                            Flash_iDLDataBlockXferIdx = Flash_iDLDataBlockXferIdx + Flash_iDLDataBlockXferSize
                            Flash_iDownload_DataXfer = 0
                            Form1.btnFlashDownloadDataXfer.Enabled = True
                            Flash_bOpSubCmdSeq = 0      ' Return for the next segment
                        Else                            'Error: Block Seq# is wrong
                            ' Step 4 falls into Case Else on the next call, which then returns
                            ' OpErrGeneral.
                            Flash_bOpSubCmdSeq = 4      ' Go exit so the user can try "ECU already in page mode"
                        End If
                    Else                                ' A negative reply or "Time Out" fails the block
                        Flash_iDownload_DataXfer = OpErrGeneral
                        Flash_bOpSubCmdSeq = 4
                    End If
                Else
                    Flash_bDataXferWatchDog = Flash_bDataXferWatchDog + 1
                    ' A failure is raised only after 501 consecutive polls find Flash_sECUReplyStr
                    ' still empty.
                    If Flash_bDataXferWatchDog > 500 Then   '*** watchdog timer, 50 seconds : Loop counter is 100mS Timer
                        sState = "Error: Response timeout from ECU for block seg#: " & Str$(Flash_iDLDataBlockSeqNum)
                        Form1.RichTextBox_Result.AppendText(sState)
                        Flash_iDownload_DataXfer = OpErrGeneral
                        Flash_bOpSubCmdSeq = 4
                    End If
                End If

            Case Else
                ' Steps 4, 255 and any other value end here with OpErrGeneral.
                Flash_iDownload_DataXfer = OpErrGeneral

        End Select

        Exit Function

    End Function

    ''' <summary>
    ''' Step 0 builds and sends Request Transfer Exit, optionally with the total and segment
    ''' checksums, and returns 1. Step 1 reads the 77h reply, shows its parameter bytes and, when
    ''' enabled, checks the ECU's 8-bit sum. It returns 0, OpErrXferExitCSums, OpErrGeneral,
    ''' OpErrTimeout or 1 while pending.
    ''' </summary>
    Private Function Flash_iDownload_XferExit() As Integer
        '---------------------------------------------------
        Dim ECUChkSum, CurChKSum, ECUNbrBytes As Integer
        Dim TempStr, TempStr2 As String
        Dim bResult As Integer
        Dim sState As String
        Dim sPrmDesc As String
        Dim Tstr, CheckSumType As String
        Dim TD_Descriptor As String = "Application Program download: "
        '---------------------------------------------------
        Select Case (Flash_bOpSubCmdSeq)

            Case Is = 0                                             ' Start Sub Routine 0
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Form1.DisplayStr(XferDataSegMsg)

                Flash_sTxCmdDescription = TD_Descriptor & "Request Transfer EXIT 传输退出请求"
                Tstr = mFA_sCmdStrDownloadXferExit
                If Tstr <> "" Then
                    If Form1.frm1_boFlashAutoCmdActive Then
                        ' In auto-command mode the total comes from Form1, and in manual mode from
                        ' the hex string stored by Flash_vUpdateSelectTabData.
                        CurChKSum = Form1.Form1_iTabPageTotalCRC
                    Else
                        CurChKSum = Flash_iDLCRCTotal
                    End If
                    Tstr = UpdateTotalChksums(Tstr, CurChKSum)

                    ' The segment checksum depends on mode: in auto mode it is either the tab-page
                    ' total or the per-segment transfer CRC, and in manual mode it is the
                    ' segment's own CRC.
                    If Form1.frm1_boFlashAutoCmdActive Then
                        If Flash_boCheckTabPageTotalCRC Then
                            ECUChkSum = Flash_iTabPageTotalCRC
                        Else
                            ECUChkSum = Flash_iSegXferCRC
                        End If
                    Else
                        ECUChkSum = Flash_iDLCRC
                    End If

                    '   0 (bit = 00)      = No CRC param
                    '   8               = 8 bitSumChecksum
                    '   16 (bit = 0000)   = Result is in Sum CRC16 (2 bytes)
                    '   32 (bit = 0000 0000) = 4 bytes CRC32 format 
                    If Flash_iDLCRCtype = 32 Then           '##############  CRC Param ##############
                        ' The 32, 16 and 8 types all call the same UpdateChksums. Any other type,
                        ' including 0, removes the ",Chksums" placeholder so that no checksum
                        ' bytes are sent.
                        Tstr = UpdateChksums(Tstr, ECUChkSum)
                    ElseIf Flash_iDLCRCtype = 16 Then           '##############  CRC Param ##############
                        Tstr = UpdateChksums(Tstr, ECUChkSum)
                    ElseIf Flash_iDLCRCtype = 8 Then           '##############  CRC Param ##############
                        Tstr = UpdateChksums(Tstr, ECUChkSum)
                    Else
                        Tstr = Tstr.Replace(",Chksums", "")
                    End If

                Else
                    ' With no template configured, only the bare 37h service byte is sent.
                    Tstr = "37"
                End If
                ' Flash_sAddDataLen turns "37" into "01,37".
                Tstr = Flash_sAddDataLen(Tstr)

                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, Tstr)
                bResult = 1         ' *** pending

            Case Is = 1                                             'Get Program Ack
                ' A reply of 5 characters or fewer that is not "TIME OUT" falls through to the
                ' pending result.
                If Flash_sECUReplyStr.Length > 5 And UCase(Flash_sECUReplyStr) <> "TIME OUT" Then
                    TempStr2 = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    TempStr = Mid(TempStr2, 4, 2)
                    ' The length token minus 1 is the number of parameter bytes after 77h. Each
                    ' takes 3 characters ("HH "), so that many bytes are read from character 7
                    ' onward.
                    ECUNbrBytes = Convert.ToInt32(Mid(TempStr2, 1, 2), 16) - 1
                    If Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>" And TempStr = "77" Then
                        sPrmDesc = Trim(Mid(TempStr2, 7, ECUNbrBytes * 3))
                        sState = Mid(TempStr2, 1, 2)
                        ' A length of 01 means the reply is 77 alone, with no parameters, and both
                        ' branches return 0.
                        If sState = "01" Then      '01 is special case
                            TempStr2 = "Routine Exit Parameter: Nil (没有)"
                            bResult = 0     '* Return OK
                        Else
                            TempStr2 = "Routine Exit Parameter: " & sPrmDesc
                            bResult = 0
                        End If
                        ' The sum is compared only when the reply carries exactly one parameter
                        ' byte (2 hex characters). For example, if the computed sum is 3Ch, an
                        ' inverted reply of C3h XOR FFh gives 3Ch, which matches.
                        If (mFA_boTransferExit8bitSumCSum Or mFA_boTransferExit8bitSumCSumInvert) And Len(sPrmDesc) = 2 Then
                            ECUChkSum = Convert.ToInt32(sPrmDesc, 16)
                            If mFA_boTransferExit8bitSumCSumInvert Then
                                ECUChkSum = ECUChkSum Xor &HFF
                                CheckSumType = " (Inverted 8 bit Sum Checksum "
                            Else
                                CheckSumType = " (Non-Inverted 8 bit Sum Checksum "
                            End If
                            If ECUChkSum = Flash_iByteSumCSum8 Then
                                TempStr2 = TempStr2 & CheckSumType & "Match OK - 对)"
                                bResult = 0     '* Return OK                            
                            Else
                                TempStr2 = TempStr2 & CheckSumType & "Not Match - 不对)"
                                bResult = OpErrXferExitCSums
                            End If
                        End If
                    Else
                        TempStr2 = " Request Transfer Exit Fail 不成功!"
                        bResult = OpErrGeneral
                    End If
                    Form1.DisplayStr(Space(7) & "- " & TempStr2 & vbCrLf)
                ElseIf UCase(Flash_sECUReplyStr) = "TIME OUT" Then   '*** ECU reply timed out: No Reply
                    ' A timed-out reply fails the exit step directly, even though step 0 already
                    ' sent the request.
                    bResult = OpErrTimeout
                Else
                    bResult = 1         ' Default return a pending
                End If

            Case Else
                bResult = OpErrSequence             ' Routine not started with sub sequence 0

        End Select
        Flash_iDownload_XferExit = bResult
    End Function


    ''' <summary>
    ''' Writes the address as four comma-led bytes, most significant first, from an 8-digit hex
    ''' form. For example, 8000h gives ",00,00,80,00".
    ''' </summary>
    Private Function Flash_sStartAddrIntToStr(i As Integer) As String
        '---------------------------------------------------
        Dim TempStr, Result As String
        '---------------------------------------------------
        TempStr = "00000000" & Hex(i)
        TempStr = Right(TempStr, 8)
        Result = "," & Mid(TempStr, 1, 2)
        Result = Result & "," & Mid(TempStr, 3, 2)
        Result = Result & "," & Mid(TempStr, 5, 2)
        Result = Result & "," & Mid(TempStr, 7, 2)
        Flash_sStartAddrIntToStr = Result

    End Function
    ''' <summary>
    ''' The size is E - S plus Form1's count adjustment. With S = 1000h, E = 1FFFh and an adjustment
    ''' of 1, it is 1000h, giving ",00,00,10,00".
    ''' </summary>
    Private Function Flash_sMemorySizeIntToStr(S As Integer, E As Integer) As String
        '---------------------------------------------------
        Dim TempStr, Result As String
        Dim i As Integer
        '---------------------------------------------------
        i = E - S + Form1.Form1_iBLDataSizeCountFrom0_1
        TempStr = "00000000" & Hex(i)
        TempStr = Right(TempStr, 8)
        Result = "," & Mid(TempStr, 1, 2)
        Result = Result & "," & Mid(TempStr, 3, 2)
        Result = Result & "," & Mid(TempStr, 5, 2)
        Result = Result & "," & Mid(TempStr, 7, 2)
        Flash_sMemorySizeIntToStr = Result
    End Function

    ''' <summary>
    ''' Returns Fmt with its YYYY/YY, MM and DD tokens replaced by comma-led bytes of today's date,
    ''' or of a user-entered YYYYMMDD string when boConfirmDateCode is set. It returns "" if the
    ''' user cancels.
    ''' </summary>
    Public Function Flash_sGetProgramUpdateDate(Fmt As String, boConfirmDateCode As Boolean) As String
        '---------------------------------------------------
        Dim bResult As Boolean
        Dim TempStr, sState As String
        Dim d As String
        Dim Tmonth As String
        Dim Tday As String
        Dim Tyear As String
        Dim caption As String
        Dim defaultValue As String
        '---------------------------------------------------
        Tyear = "0000" & Trim$(CStr(Year(Now)))
        Tyear = Right$(Tyear, 4)
        Tmonth = "00" & Trim$(CStr(Month(Now)))
        Tmonth = Right$(Tmonth, 2)
        Tday = "00" & Trim$(CStr(DateAndTime.Day(Now)))
        Tday = Right$(Tday, 2)

        TempStr = Tyear & Tmonth & Tday
        d = TempStr
        If boConfirmDateCode = True Then
            caption = "Please Enter the Date in YYYYMMDD" & vbCrLf & vbCrLf & "请输入日期为 YYYYMMDD"
            sState = "Update Programming Date 更新日期(指纹)"
            defaultValue = TempStr
            d = defaultValue
            bResult = True
            ' The loop repeats until the entry is exactly 8 characters. Only the length is
            ' checked, not whether the characters are digits.
            While bResult = True             'InputBox will return empty string if Cancel button is pressed
                d = InputBox(caption, sState, d)
                If d = "" Then  'Empty means cancelled
                    Flash_sGetProgramUpdateDate = ""
                    Exit Function
                End If
                If Len(d) <> 8 Then
                    MsgBox("Please enter the date in YYYYMMDD" & vbCrLf & vbCrLf & "请输入日期为 YYYYMMDD", MsgBoxStyle.Critical, "Error 错误")
                Else
                    bResult = False
                End If
            End While
        End If
        Dim Tcentury As String = "," & Mid$(d, 1, 2)
        Tyear = "," & Mid$(d, 3, 2)
        Tmonth = "," & Mid$(d, 5, 2)
        Tday = "," & Mid$(d, 7, 2)
        TempStr = Fmt
        ' YYYY must be replaced before YY, or YY would match inside YYYY. YYYY becomes two bytes,
        ' century then year, e.g. ",20,25".
        TempStr = TempStr.Replace("YYYY", Tcentury & Tyear)
        TempStr = TempStr.Replace("YY", Tyear)
        TempStr = TempStr.Replace("MM", Tmonth)
        TempStr = TempStr.Replace("DD", Tday)
        Flash_sGetProgramUpdateDate = TempStr
    End Function



    ''' <summary>
    ''' Sets the routine status and result codes used for comparison, and turns off the
    ''' transfer-exit sum checks and the start-reply-as-result option.
    ''' </summary>
    Public Sub Flash_vSetDefaultDID()
        '---------------------------------------------------
        'Subroutine will provide the valid state of checking.

        mFA_bRoutineStartResultOK = 1
        mFA_bRoutineCompleted = 2
        mFA_bRoutineInProgress = 3
        mFA_bRoutineStopped = 4
        mFA_bRoutineFailureOrNotRun = 5

        mFA_bRoutineFnResultOK = 1
        mFA_bRoutineFnResultFail = 2

        mFA_boTransferExit8bitSumCSum = False
        mFA_boTransferExit8bitSumCSumInvert = False
        mFA_boRoutineUseStartReplyAsResult = False
    End Sub

    ''' <summary>
    ''' Left-pads the DID to at least 4 characters, keeps the last 4 and splits them into two
    ''' comma-led bytes. For example, "1A2" gives ",01,A2", and a longer string keeps only its last
    ''' 4 characters.
    ''' </summary>
    Public Function Flash_sExtractDID(ByVal DID As String) As String
        '---------------------------------------------------
        Dim TempStr As String
        '---------------------------------------------------
        TempStr = "0000" & DID
        TempStr = Right(TempStr, 4)
        TempStr = "," & Mid(TempStr, 1, 2) & "," & Mid(TempStr, 3, 2)
        Flash_sExtractDID = TempStr
    End Function

    Public Sub Flash_vExtractCmdStr(ByVal CmdStr As String)

    End Sub

    ''' <summary>
    ''' Prefixes the byte count of a comma-separated hex string. Each byte takes 3 characters except
    ''' the last, so the count is (Len + 1) / 3. For example, "37,01" has 6 / 3 = 2 bytes and
    ''' becomes "02,37,01". The count is written as two hex digits.
    ''' </summary>
    Public Function Flash_sAddDataLen(Tsrc As String) As String
        '---------------------------------------------------
        Dim i As Integer
        Dim TempStr, Result As String
        '---------------------------------------------------
        i = (Len(Tsrc) + 1) / 3
        TempStr = "0" & Trim(Hex(i))
        TempStr = Right(TempStr, 2) & ","
        Result = TempStr & Tsrc
        Flash_sAddDataLen = Result
    End Function


    Private Sub Flash_vUpdateToolTipDID()


    End Sub


    '************************************************************************************
    '* Clear the buffer for a specific Flash_abBuffer page.
    '************************************************************************************
    Public Sub Flash_vResetBuffer(ByVal TabIdx As Integer)
        ' Indices 0 to 5 all clear the same Flash_abTab0Buffer. Other indices only print a warning
        ' and leave the buffer unchanged.
        Select Case TabIdx
            Case 0          ' Bootloader - Allow all data to be erased
                Flash_vClearDataBuffer(Flash_abTab0Buffer)

            Case 1          ' Tab  appli program
                Flash_vClearDataBuffer(Flash_abTab0Buffer)

            Case 2          ' Tab  appli pattern word config
                Flash_vClearDataBuffer(Flash_abTab0Buffer)

            Case 3          ' Tab  appli eeprom
                Flash_vClearDataBuffer(Flash_abTab0Buffer)

            Case 4          ' Tab  External
                Flash_vClearDataBuffer(Flash_abTab0Buffer)

            Case 5
                Flash_vClearDataBuffer(Flash_abTab0Buffer)

            Case Else
                Form1.DisplayStr("Warning: Clear Buffer index out of range !")
        End Select


    End Sub

    ''' <summary>
    ''' Fills every cell with FFFFh, the no-data mark that the segment scan, CRCs and sums rely on.
    ''' </summary>
    Private Sub Flash_vClearDataBuffer(ByRef Flash_abBuffer() As Integer)
        For i As Integer = 0 To UBound(Flash_abBuffer)
            Flash_abBuffer(i) = &HFFFF
        Next
    End Sub

    ''' <summary>
    ''' Each tab's file name is kept in Form1_abTabLoadAscFileName, where the tab loaders set it.
    ''' </summary>
    Public Sub mFA_vClearTabFN(ByVal Idx As Integer)
        Form1.Form1_abTabLoadAscFileName(Idx) = Nothing
    End Sub

    ''' <summary>
    ''' Covers indices 0 to 5, the same tab range that Flash_vResetBuffer accepts.
    ''' </summary>
    Public Sub mFA_vClearAllTabFN()
        For Idx As Integer = 0 To 5
            mFA_vClearTabFN(Idx)
        Next
    End Sub

    ''' <summary>
    ''' Segment descriptor from the tab data: element 0 is the CRC type, 1 the start address, 2 the
    ''' end address, 3 the block size and 4 the segment CRC.
    ''' </summary>
    Dim Flash_abSelectedSegTabData() As Integer

    ''' <summary>
    ''' Must run before Flash_iDownloadRequest, because the request step reads the addresses set
    ''' here. The array is stored by reference, not copied. CRCTotal is a hex string, with an
    ''' optional "h" that is removed.
    ''' </summary>
    Public Sub Flash_vUpdateSelectTabData(ByVal TabBufIdx As Integer, abTabData() As Integer, ByVal CRCTotal As String)
        Flash_abSelectedSegTabData = abTabData
        CRCTotal = CRCTotal.Replace("h", "")

        Flash_iDLDataBufIdx = TabBufIdx
        Flash_iDLDataAddrStart = Flash_abSelectedSegTabData(1)
        Flash_iDLDataAddrEnd = Flash_abSelectedSegTabData(2)
        Flash_iDLDataBlockXferSize = Flash_abSelectedSegTabData(3)
        Flash_iDLCRCtype = Flash_abSelectedSegTabData(0)

        Flash_iDLCRC = Flash_abSelectedSegTabData(4)
        ' The total is parsed as Int32 here, and as UInt32 below for the 32-bit copy.
        Flash_iDLCRCTotal = Convert.ToInt32(CRCTotal, 16)

        Flash_iDLCRC16CSum = Flash_abSelectedSegTabData(4)
        ' The CRC16 value is taken from the last 4 hex digits of the total string. For example,
        ' "12AB34CD" gives 34CDh.
        Dim s As String = Right(CRCTotal, 4)
        Flash_iDLCRC16CSum = Convert.ToInt32(s, 16)

        ' Formatting as X8 and parsing as UInt32 keeps the bit pattern, so -1 becomes FFFFFFFFh
        ' instead of failing a signed-to-unsigned conversion.
        s = Flash_abSelectedSegTabData(4).ToString("X8")
        Flash_u32DLCRC32CSum = Convert.ToUInt32(s, 16)
        Flash_u32DLCRC32CSumTotal = Convert.ToUInt32(CRCTotal, 16)

    End Sub

    ''' <summary>
    ''' Only tab 0 is computed, over AddrStart..AddrEnd of Flash_abTab0Buffer. Any other index
    ''' returns 0.
    ''' </summary>
    Public Function Flash_u32DebugGetTabBufCRC32(ByVal TabIdx As Integer, ByVal AddrStart As Integer, ByVal AddrEnd As Integer) As UInt32
        '------------------------------------------------------
        Dim CRC32 As UInt32                  '* 32 bit data type
        '------------------------------------------------------

        Select Case TabIdx
            Case 0
                CRC32 = CRC32_u32CalcChksums(Flash_abTab0Buffer, AddrStart, AddrEnd)

        End Select

        Flash_u32DebugGetTabBufCRC32 = CRC32

    End Function

    ''' <summary>
    ''' Only tab 0 is computed. Any other index returns the initial -1.
    ''' </summary>
    Public Function Flash_iDebugGetTabBufSumCSum16(ByVal TabIdx As Integer, ByVal AddrStart As Integer, ByVal AddrEnd As Integer) As Integer
        '------------------------------------------------------
        Dim SumChkSum16 As Integer = -1
        '------------------------------------------------------

        Select Case TabIdx
            Case 0
                SumChkSum16 = SUMChkSums_iCalc16bitSum(Flash_abTab0Buffer, AddrStart, AddrEnd)

        End Select

        Flash_iDebugGetTabBufSumCSum16 = SumChkSum16

    End Function

    Public Sub Flash_vUpdateActiveDLData(ByVal BufIdx As Integer, ByVal SegIdx As Integer)
        Select Case BufIdx
            Case 0
        End Select
    End Sub

End Module
