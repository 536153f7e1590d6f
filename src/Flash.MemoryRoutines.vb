' Runs three multi-step operations against the ECU over UDS: an application ROM blank check (a
' read-by-identifier request), a flash erase routine, and a program-dependency (CRC) check
' routine. It also sends the request-download and transfer-exit frames of an application download.
' Each procedure is a step machine keyed on the shared Flash_bOpSubCmdSeq and is meant to be
' called repeatedly, one step per call. Request steps build a comma-separated hex command from the
' module's DID and command strings and send it through Form1. Reply steps return without change
' until Flash_sECUReplyStr is long enough, then parse it and advance, loop back or abort. Address
' ranges come either from Form1's tab total range or from the download, segment and tab-page
' globals.
Partial Module Flash

    ''' <summary>
    ''' Number of polls skipped in step 2 before the routine-results request goes out. As an unset
    ''' module field it starts at 0, so the first request is sent at once. Step 3 reloads it to 15
    ''' for the erase or 5 for the dependency check whenever the ECU reports the routine still
    ''' running. Both routines share it.
    ''' </summary>
    Private Flash_iRequestDelayCounter As Integer

    ''' <summary>
    ''' 128 is the fail value of Flash_iChkProgramDependency, which uses 0 for done and 1 for in
    ''' progress.
    ''' </summary>
    Const OpErrGeneral As Integer = &H80

    '<<=============================================================================
    Public mFA_sDIDEraseMemory As String
    ''' <summary>
    ''' DID strings replace the ",DID" placeholder, so each must start with a comma. With commas
    ''' turned into spaces they are also matched against reply text. A two-byte DID written as
    ''' ",AA,BB" becomes " AA BB" and fills exactly the 11 or 14 characters the reply checks
    ''' compare.
    ''' </summary>
    Public mFA_sDIDMemoryBlankCheck As String
    Public mFA_sDIDGetAppDependency As String

    ''' <summary>
    ''' Start-request templates. Each must contain the ",DID" placeholder and is then extended with
    ''' the start address, size and data length by the Flash_sSet... and Flash_sAddDataLen helpers.
    ''' </summary>
    Public mFA_sCmdStrEraseMemory As String
    Public mFA_sCmdStrMemoryBlankCheck As String
    Public mFA_sCmdStrGetAppDependency As String

    '>>=============================================================================

    Public Sub Flash_vAppROMBlankCheck()
        ' Step 0 sends the blank-check request for the chosen range. Step 1 waits for a positive
        ' read-by-identifier reply (0x62, the UDS response to service 0x22) that echoes the DID,
        ' then reads its status byte. Any later step reinitialises the download.
        Dim iAddrStart As Integer, iAddrEnd As Integer
        Dim strTmp As String

        Dim strCmd As String, strStart As String, strSize As String
        Dim str1 As String
        Dim bFnReply As Byte

        ' Prefix for the transmit description and log lines, showing the DID without commas.
        str1 = "Read Data By ID-Blank Check (DID-" + mFA_sDIDMemoryBlankCheck.Replace(",", "") + "): "

        ' With the erase-all option the whole tab range is checked; otherwise only the current
        ' download block is checked.
        If Form1.OptEraseAllSegment.Checked Then
            Form1.Form1_vGetTabTotalRange(iAddrStart, iAddrEnd)
        Else
            iAddrStart = Flash_iDLDataAddrStart
            iAddrEnd = Flash_iDLDataAddrEnd
        End If

        Select Case Flash_bOpSubCmdSeq
            Case 0 'Request Blank Check Operation
                Flash_bOpSubCmdSeq += 1
                ' Cleared before sending, so step 1 cannot mistake the previous command's reply
                ' for this one.
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""

                Flash_sTxCmdDescription = str1 + "Application ROM Blank Check 内存空白查询请求"
                strCmd = mFA_sCmdStrMemoryBlankCheck
                strCmd = strCmd.Replace(",DID", mFA_sDIDMemoryBlankCheck)
                'Add Start address
                strStart = Flash_sStartAddrIntToStr(iAddrStart)
                strCmd = Flash_sSetStartAddrLength(strCmd, strStart)
                'Add Memory Size
                strSize = Flash_sMemorySizeIntToStr(iAddrStart, iAddrEnd)
                strCmd = Flash_sSetSizeLength(strCmd, strSize)

                strCmd = Flash_sAddDataLen(strCmd)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
            Case 1 'Reply for Application Blank Check
                ' The reply text is "Ack >> " followed by space-separated hex bytes. Mid from
                ' character 7, dropping the last character, plus Trim leaves just the bytes, for
                ' example "04 62 AA BB 00", where byte n starts at character 3n-2.
                If Flash_sECUReplyStr.Length > 7 Then
                    strTmp = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    Dim strBlankCheckReply As String = "04 62" & mFA_sDIDMemoryBlankCheck
                    strBlankCheckReply = strBlankCheckReply.Replace(",", " ")

                    ' Only an Ack whose first four bytes are count 04, 0x62 and the DID is
                    ' accepted. Any other reply leaves the step at 1, so the next call checks
                    ' again.
                    If (Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>") And (Mid(strTmp, 1, 11) = strBlankCheckReply) Then 'e.g. >> ByteLen DID XXXX 
                        ' Byte 5 (characters 13-14) is the blank status, compared with the routine
                        ' OK and fail codes.
                        strSize = Mid(strTmp, 13, 2)
                        strCmd = "Blank Check reply code: " + strSize
                        bFnReply = Convert.ToByte(strSize, 16)
                        If bFnReply = mFA_bRoutineFnResultOK Then  ' Blank
                            strCmd = strCmd + " (Blank)"
                        ElseIf bFnReply = mFA_bRoutineFnResultFail Then ' Not Blank
                            strCmd = strCmd + " (Not Blank)"
                            ' A not-blank result aborts the one-button operation, but the step
                            ' still advances below, so the next call lands in Case Else.
                            Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                        Else
                            strCmd = strCmd + " (Undefined)"
                        End If
                        ' Lets the form process pending messages so the log line appears before
                        ' work continues.
                        Application.DoEvents()
                        Form1.DisplayStr(Space(7) & "- " + strCmd + vbCrLf)

                        Flash_bOpSubCmdSeq += 1
                    End If
                End If
            Case Else
                Flash_vDownloadInit()
        End Select
    End Sub

    ''' <summary>
    ''' Six-step erase. It sends the start request from mFA_sCmdStrEraseMemory and checks the start
    ''' reply. It then polls routine results (sub-function 03) until the status is no longer 03,
    ''' stops the routine (sub-function 02) and logs the stop reply. When
    ''' mFA_boRoutineUseStartReplyAsResult is set, the start reply alone decides pass or fail and
    ''' the sequence ends after step 1.
    ''' </summary>
    Public Sub Flash_vEraseMemory()
        Dim iAddrStart As Integer, iAddrEnd As Integer
        Dim strTmp, str1 As String
        Dim bFnReply As Byte
        Dim str2 As String
        Dim strCmd As String, strStart As String, strSize As String

        str1 = "Erase Flash Memory (DID-" + mFA_sDIDEraseMemory.Replace(",", "") + "): "

        ' Auto-command mode also erases the whole tab range, not just the current block.
        If Form1.OptEraseAllSegment.Checked Or Form1.frm1_boFlashAutoCmdActive Then
            Form1.Form1_vGetTabTotalRange(iAddrStart, iAddrEnd)
        Else
            iAddrStart = Flash_iDLDataAddrStart
            iAddrEnd = Flash_iDLDataAddrEnd
        End If

        Select Case Flash_bOpSubCmdSeq
            Case 0 'Request Erase Memory Operation
                Flash_bOpSubCmdSeq += 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""

                Flash_sTxCmdDescription = str1 + "Request to Start Routine 擦除内存开始请求"
                strCmd = mFA_sCmdStrEraseMemory
                strCmd = strCmd.Replace(",DID", mFA_sDIDEraseMemory)
                'Add Start address
                strStart = Flash_sStartAddrIntToStr(iAddrStart)
                strCmd = Flash_sSetStartAddrLength(strCmd, strStart)
                'Add Memory Size
                strSize = Flash_sMemorySizeIntToStr(iAddrStart, iAddrEnd)
                strCmd = Flash_sSetSizeLength(strCmd, strSize)

                strCmd = Flash_sAddDataLen(strCmd)

                ' Logs the range in eight-digit hex; a start of &H8000 prints as "00008000h".
                str2 = vbCrLf & "// Erase Memory Range: " + iAddrStart.ToString("X8") + "h - " +
                    iAddrEnd.ToString("X8") + "h"
                str2 = str2 + " Size=" & strSize.Replace(",", "")
                Form1.DisplayStr(str2)

                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)

            Case 1 'Reply for Erase Memory Routine
                ' In this mode the ECU's start reply carries the final routine result.
                If mFA_boRoutineUseStartReplyAsResult Then
                    If Flash_sECUReplyStr.Length > 7 Then
                        strTmp = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        If (Mid(Flash_sECUReplyStr, 1, 3) = "Ack") Then
                            ' Byte 6 (characters 16-17) of the RoutineControl reply is the routine
                            ' result.
                            strSize = Trim(Mid(strTmp, 16, 2))
                            strCmd = str1 + " result code: " + strSize

                            bFnReply = Convert.ToByte(strSize, 16)
                            If (bFnReply = mFA_bRoutineFnResultOK) Then ' Routine success
                                strCmd = strCmd + " (Pass !)"
                            ElseIf (bFnReply = mFA_bRoutineFnResultFail) Then ' Routine fail
                                strCmd = strCmd + " (Fail !)"
                                Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                            Else
                                strCmd = strCmd + " (Undefined)"
                            End If

                            ' Advances even on fail or undefined results, but Flash_vDownloadInit
                            ' below ends the sequence anyway.
                            Flash_bOpSubCmdSeq += 1
                        Else
                            Form1.DisplayStr("Warning: Request service '" + Flash_sTxCmdDescription + "' fail 不成功!")
                            strCmd = str1 + " request fail !"
                            Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                        End If

                        Application.DoEvents()
                        Form1.DisplayStr(Space(7) & "- " + strCmd + vbCrLf)
                        ' In this mode the sequence ends here: Flash_vDownloadInit runs after
                        ' every parsed reply, whether it passed, failed or was negative.
                        Flash_vDownloadInit()
                    End If
                Else
                    ' The reply's first byte is its byte count. 04 means no status byte, so the
                    ' start is accepted. 05 means a status byte at byte 6 that must equal
                    ' mFA_bRoutineStartResultOK. Any other count is logged as undefined but still
                    ' accepted.
                    If Flash_sECUReplyStr.Length > 5 Then
                        strTmp = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        str2 = Mid(strTmp, 1, 2)

                        If (Mid(Flash_sECUReplyStr, 1, 3) = "Ack") Then
                            If (str2 = "04") Then
                                strCmd = "Start Routine reply code: Nil"

                                Flash_bOpSubCmdSeq += 1
                            ElseIf (str2 = "05") Then
                                strSize = Trim(Mid(strTmp, 16, 2))
                                strCmd = "Start Routine reply code: " + strSize
                                bFnReply = Convert.ToByte(strSize, 16)
                                If bFnReply = mFA_bRoutineStartResultOK Then
                                    strCmd = strCmd + " (Match !)"

                                    Flash_bOpSubCmdSeq += 1
                                Else
                                    strCmd = strCmd + " (Not Match !)"
                                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                                End If
                            Else
                                strCmd = "Start Routine reply code: Undefined!"

                                Flash_bOpSubCmdSeq += 1
                            End If

                            Form1.DisplayStr(Space(7) & "- " + strCmd)
                        Else
                            ' A negative reply aborts the operation and leaves the step at 1.
                            Form1.DisplayStr("Warning: Request service '" + Flash_sTxCmdDescription + "' fail 不成功!")
                            Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                        End If
                    End If
                End If

            ' Polled wait: each call with a non-zero counter only decrements it. After a "still
            ' running" reply sets 15, the results request goes out on the 16th call to this step.
            Case 2 'Request for Routine Results Operation - time delay
                If Flash_iRequestDelayCounter = 0 Then
                    Flash_bOpSubCmdSeq += 1
                    Flash_sECUReplyStr = ""
                    Form1.lblDebugAck.Text = ""
                    Flash_sTxCmdDescription = str1 + "Request for Routine Results 擦除内存态查询请求"

                    ' Byte count 04, RoutineControl 0x31, sub-function 03 (request routine
                    ' results), then the two DID bytes that replace ",DID".
                    strCmd = "04,31,03,DID"
                    strCmd = strCmd.Replace(",DID", mFA_sDIDEraseMemory)

                    Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
                Else
                    Flash_iRequestDelayCounter -= 1
                End If

            Case 3 'Reply for for Routine Results Operation
                If Flash_sECUReplyStr.Length > 5 Then
                    strTmp = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))

                    ' Expected prefix: count 05, positive response 0x71, sub-function 03 and the
                    ' DID; that is 14 characters with a two-byte DID.
                    str2 = "05 71 03" + mFA_sDIDEraseMemory
                    str2 = str2.Replace(",", " ")

                    If (Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>") And (Mid(strTmp, 1, 14) = str2) Then
                        strSize = Mid(strTmp, 16, 2)
                        ' Status 03 sends the machine back to step 2 with a 15-poll delay. Any
                        ' other status moves on to the stop request without judging pass or fail.
                        If strSize = "03" Then 'Request Routine Result is ongoing -  in process
                            Flash_bOpSubCmdSeq = 2 'Stay at this step until process completed
                            Flash_iRequestDelayCounter = 15
                        Else
                            Flash_bOpSubCmdSeq += 1
                        End If
                    Else
                        ' A reply that is not a matching Ack aborts the operation.
                        Form1.DisplayStr("Warning: Request service '" + Flash_sTxCmdDescription + "' fail 不成功!")
                        Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                    End If
                End If

            Case 4 'Request to Stop Routine Operation
                Flash_bOpSubCmdSeq += 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = str1 + "Request to Stop Routine 擦除内存停止请求"

                ' Sub-function 02 stops the routine; the layout matches the results request.
                strCmd = "04,31,02,DID"
                strCmd = strCmd.Replace(",DID", mFA_sDIDEraseMemory)

                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)

            Case 5 'Reply for Stop Routine Operation
                If Flash_sECUReplyStr.Length > 5 Then
                    strTmp = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    If (Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>") Then
                        ' Byte 7 (characters 19-20), the byte after the stop status, is only shown
                        ' in the log.
                        strSize = Mid(strTmp, 19, 2)
                        strCmd = "Erase operation completed : " & strSize
                        Flash_bOpSubCmdSeq += 1
                    Else
                        strCmd = "Erase operation Fail!"
                        Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                    End If

                    Form1.DisplayStr(Space(7) & "- " + strCmd + vbCrLf)
                End If

            ' Past step 5 the erase is finished and download state is reinitialised.
            Case Else
                Flash_vDownloadInit()
        End Select
    End Sub

    ''' <summary>
    ''' Same six-step routine sequence as the erase, but for the dependency (CRC) check. It returns
    ''' a status instead of aborting on most reply failures. Step 0 picks the range and expected
    ''' CRC. In auto mode this is either the whole tab page (once, while
    ''' Flash_boCheckTabPageTotalCRC is set) or the last transferred segment; otherwise it is the
    ''' current download block.
    ''' </summary>
    Public Function Flash_iChkProgramDependency() As Integer    ' Return 0 for Success, 1 in progress, >=128 for Fail
        Dim strTmp, str1 As String, str2 As String
        Dim bFnReply As Byte
        Dim strCmd As String, strStart As String, strSize As String
        Dim iCRC As Integer
        Dim iOpErr As Integer

        ' Starts as the fail value, so any path that does not set it returns OpErrGeneral. This
        ' includes a reply step called before the reply text is long enough.
        iOpErr = OpErrGeneral
        iCRC = 0

        str2 = "Check Program Dependency (DID-" + mFA_sDIDGetAppDependency.Replace(",", "") + "): "
        Select Case Flash_bOpSubCmdSeq
            Case 0 'Download 'Check Program Dependency' Instruction
                Flash_bOpSubCmdSeq += 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = str2 + "Request to Start Routine 检验刷写可靠性开始请求"
                'Add DID
                strCmd = mFA_sCmdStrGetAppDependency
                strCmd = strCmd.Replace(",DID", mFA_sDIDGetAppDependency)
                If Form1.frm1_boFlashAutoCmdActive Then
                    ' Auto mode refuses to check unless a segment transfer succeeded; it aborts
                    ' and returns fail before sending.
                    If boFlashXferSegOK = False Then
                        str1 = "...No previous download record 无下载成功记录"
                        Flash_vAbort1BtnOperation(str1)
                        iOpErr = OpErrGeneral
                        Return iOpErr
                    Else
                        ' One-shot flag: it is cleared after use, so later checks in auto mode
                        ' fall back to the last segment's range and CRC.
                        If Flash_boCheckTabPageTotalCRC Then
                            'Add Start address
                            strStart = Flash_sStartAddrIntToStr(Flash_iTabPageAddrStart)
                            strCmd = Flash_sSetStartAddrLength(strCmd, strStart)
                            'Add Memory Size
                            strSize = Flash_sMemorySizeIntToStr(Flash_iTabPageAddrStart, Flash_iTabPageAddrEnd)
                            strCmd = Flash_sSetSizeLength(strCmd, strSize)

                            iCRC = Flash_iTabPageTotalCRC
                            Flash_boCheckTabPageTotalCRC = False
                        Else
                            'Add Start address
                            strStart = Flash_sStartAddrIntToStr(Flash_iSegXferAddrStart)
                            strCmd = Flash_sSetStartAddrLength(strCmd, strStart)
                            'Add Memory Size
                            strSize = Flash_sMemorySizeIntToStr(Flash_iSegXferAddrStart, Flash_iSegXferAddrEnd)
                            strCmd = Flash_sSetSizeLength(strCmd, strSize)

                            iCRC = Flash_iSegXferCRC
                        End If
                    End If
                Else
                    'Add Start address
                    strStart = Flash_sStartAddrIntToStr(Flash_iDLDataAddrStart)
                    strCmd = Flash_sSetStartAddrLength(strCmd, strStart)
                    'Add Memory Size
                    strSize = Flash_sMemorySizeIntToStr(Flash_iDLDataAddrStart, Flash_iDLDataAddrEnd)
                    strCmd = Flash_sSetSizeLength(strCmd, strSize)

                    iCRC = Flash_iDLCRC
                End If

                ' The three accepted CRC widths all call UpdateChksums with the same arguments.
                ' Any other width aborts and returns the fail value before anything is sent.
                If Flash_iDLCRCtype = 32 Then
                    strCmd = UpdateChksums(strCmd, iCRC)
                    strCmd = Flash_sAddDataLen(strCmd)
                    Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
                ElseIf Flash_iDLCRCtype = 16 Then
                    strCmd = UpdateChksums(strCmd, iCRC)
                    strCmd = Flash_sAddDataLen(strCmd)
                    Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
                ElseIf Flash_iDLCRCtype = 8 Then
                    strCmd = UpdateChksums(strCmd, iCRC)
                    strCmd = Flash_sAddDataLen(strCmd)
                    Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
                Else
                    Flash_vAbort1BtnOperation("???Unknown CRC Type 未知CRC校验和型式")
                    iOpErr = OpErrGeneral
                    Return iOpErr
                End If
                ' The request was sent, so report in progress.
                iOpErr = 1

            Case 1 'Reply for Check Program Dependency 'Request for Download initiated
                If mFA_boRoutineUseStartReplyAsResult Then
                    If Flash_sECUReplyStr.Length > 7 Then
                        ' Here the names swap roles: strSize holds the reply bytes and strTmp
                        ' holds the result byte at characters 16-17.
                        strSize = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        If (Mid(Flash_sECUReplyStr, 1, 3) = "Ack") Then
                            strTmp = Trim(Mid(strSize, 16, 2))
                            str2 = str2 + " result code: " + strTmp

                            bFnReply = Convert.ToByte(strTmp, 16)
                            ' A pass returns 0 (done) even though the step advances to 2. A fail
                            ' or undefined code returns the fail value without calling
                            ' Flash_vAbort1BtnOperation.
                            If (bFnReply = mFA_bRoutineFnResultOK) Then ' Routine success
                                str2 = str2 + " (Pass !)"
                                iOpErr = 0
                            ElseIf (bFnReply = mFA_bRoutineFnResultFail) Then ' Routine fail
                                str2 = str2 + " (Fail !)"
                                iOpErr = OpErrGeneral
                            Else
                                str2 = str2 + " (Undefined)"
                                iOpErr = OpErrGeneral
                            End If
                            Flash_bOpSubCmdSeq += 1
                        Else
                            Form1.DisplayStr("Warning: Request service '" + Flash_sTxCmdDescription + "' fail 不成功!")
                            str2 = str2 + " request fail !"
                            iOpErr = OpErrGeneral
                        End If

                        Form1.DisplayStr(Space(7) & "- " + str2 + vbCrLf)
                    End If
                Else
                    ' Same start-reply rules as the erase: count 04 is accepted, 05 needs
                    ' mFA_bRoutineStartResultOK, and other counts are accepted as undefined.
                    If Flash_sECUReplyStr.Length > 5 Then
                        strSize = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        str1 = Mid(strSize, 1, 2)
                        If Flash_sECUReplyStr.Length > 5 Then
                            strSize = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                            str1 = Mid(strSize, 1, 2)
                            If (Mid(Flash_sECUReplyStr, 1, 3) = "Ack") Then
                                If (str1 = "04") Then
                                    str2 = "Start Routine reply code: Nil"
                                    Flash_bOpSubCmdSeq += 1
                                    iOpErr = 1
                                ElseIf (str1 = "05") Then
                                    strTmp = Trim(Mid(strSize, 16, 2))
                                    str2 = "Start Routine reply code: " + strTmp

                                    bFnReply = Convert.ToByte(strTmp, 16)
                                    If bFnReply = mFA_bRoutineStartResultOK Then
                                        str2 = str2 + " (Match !)"
                                        Flash_bOpSubCmdSeq += 1
                                        iOpErr = 1
                                    Else
                                        ' A mismatched start status returns the fail value and
                                        ' leaves the step at 1. Unlike the erase, it does not call
                                        ' Flash_vAbort1BtnOperation.
                                        str2 = str2 + " (Not Match !)"
                                        iOpErr = OpErrGeneral
                                    End If
                                Else
                                    str2 = "Start Routine reply code: Undefined!"
                                    Flash_bOpSubCmdSeq += 1
                                    iOpErr = 1
                                End If
                                Form1.DisplayStr(Space(7) & "- " + str2)
                            Else
                                Form1.DisplayStr("Warning: Request service '" + Flash_sTxCmdDescription + "' fail 不成功!")
                                iOpErr = OpErrGeneral
                            End If
                        End If
                    End If
                End If

            ' Polled wait as in the erase. With the counter reloaded to 5, the results request
            ' goes out on the sixth call.
            Case 2 'Request for Routine Results Operation - time delay
                iOpErr = 1
                If Flash_iRequestDelayCounter = 0 Then
                    Flash_bOpSubCmdSeq += 1
                    Flash_sECUReplyStr = ""
                    Form1.lblDebugAck.Text = ""
                    Flash_sTxCmdDescription = str2 + "Request for Routine Results 检验刷写可靠性状态查询请求"

                    strCmd = "04,31,03,DID"
                    strCmd = strCmd.Replace(",DID", mFA_sDIDGetAppDependency)

                    Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
                Else
                    Flash_iRequestDelayCounter -= 1
                End If

            Case 3 'Reply for Request for Routine Results Progress - check CRC pass/fail
                If Flash_sECUReplyStr.Length > 7 Then
                    strSize = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    str1 = "05 71 03" + mFA_sDIDGetAppDependency
                    str1 = str1.Replace(",", " ")
                    ' The reply must be a positive Ack starting with count 05, 0x71, sub-function
                    ' 03 and the DID. Otherwise a warning is logged and fail is returned.
                    If (Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>") And (Mid(strSize, 1, 14) = str1) Then
                        strTmp = Mid(strSize, 16, 2)
                        ' Status 03 loops back to step 2. Any other status advances to the stop
                        ' request; the CRC values are only shown at step 5.
                        If strTmp = "03" Then 'Request Routine Result is ongoing - Program dependency in process
                            Flash_bOpSubCmdSeq = 2 'Stay at this step until process completed
                            Flash_iRequestDelayCounter = 5
                        Else
                            Flash_bOpSubCmdSeq += 1
                        End If
                        iOpErr = 1
                    Else
                        Form1.DisplayStr("Warning: Request service '" + Flash_sTxCmdDescription + "' fail 不成功!")
                        iOpErr = OpErrGeneral
                    End If
                End If
            Case 4 'Request to Stop Routine Operation
                Flash_bOpSubCmdSeq += 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = str2 + "Request to Stop Routine 检验刷写可靠性停止请求"

                ' Stops the routine with sub-function 02 and reports in progress.
                strCmd = "04,31,02,DID"
                strCmd = strCmd.Replace(",DID", mFA_sDIDGetAppDependency)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
                iOpErr = 1
            Case 5 'Reply for Stop Routine Operation
                If Flash_sECUReplyStr.Length > 7 Then
                    If Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>" Then
                        strSize = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))

                        ' Bytes 7 onward of the stop reply are shown as the ECU's CRC. CRC32 shows
                        ' four bytes (characters 19, 22, 25, 28); CRC16 and any other width show
                        ' two.
                        If Flash_iDLCRCtype = 32 Then
                            strCmd = Mid(strSize, 19, 2)
                            strCmd = strCmd + Mid(strSize, 22, 2)
                            strCmd = strCmd + Mid(strSize, 25, 2)
                            strCmd = strCmd + Mid(strSize, 28, 2)
                            Form1.DisplayStr(Space(7) & "- Check CRC32 reply: " + strCmd + vbCrLf)
                        ElseIf Flash_iDLCRCtype = 16 Then
                            strCmd = Mid(strSize, 19, 2)
                            strCmd = strCmd + Mid(strSize, 22, 2)

                            Form1.DisplayStr(Space(7) & "- Check CRC16 reply: " + strCmd + vbCrLf)
                        Else
                            strCmd = Mid(strSize, 19, 2)
                            strCmd = strCmd + Mid(strSize, 22, 2)
                            Form1.DisplayStr(Space(7) & "- Check CRC?? reply: " + strCmd + vbCrLf)
                        End If
                        Flash_bOpSubCmdSeq += 1
                        iOpErr = 1
                    Else
                        ' A stop reply that is not "Ack >>" logs a failure and returns the fail
                        ' value, leaving the step at 5.
                        Form1.DisplayStr(Space(7) & "- Check CRC operation fail!: " + vbCrLf)
                        iOpErr = OpErrGeneral
                    End If
                End If

            Case Else
                ' Past step 5 the check is complete and reports success.
                iOpErr = 0
        End Select

        Return iOpErr
    End Function

    ''' <summary>
    ''' Frames an application download. Step 0 sends RequestDownload (0x34) for the current block.
    ''' After an Ack, step 2 jumps to step 9, so the next call reinitialises. Steps 4 and 5 send
    ''' RequestTransferExit (0x37) and wait for its Ack. A negative reply at step 1 or 5 logs a
    ''' warning and reinitialises without aborting.
    ''' </summary>
    Private Sub FLASH_vApplicationDownload()
        Dim strCmd, strStart, strSize, str1 As String

        str1 = "Application Program download: "

        Select Case Flash_bOpSubCmdSeq
            Case 0 'Download 'Request for Download' Instruction
                Flash_bOpSubCmdSeq += 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""

                Flash_sTxCmdDescription = str1 + "Request for DOWNLOAD"
                ' Fixed byte count 0B = 11: service 34, data format 00 and address/length format
                ' 44 (four-byte address and four-byte size under UDS) give 3 + 4 + 4 bytes. Unlike
                ' the routine commands, the address and size strings are appended directly and
                ' Flash_sAddDataLen is not applied.
                strCmd = "0B,34,00,44" 'Request for Download instruction
                'Add Start address
                strStart = Flash_sStartAddrIntToStr(Flash_iDLDataAddrStart)
                strCmd = strCmd + strStart
                'Add Memory Size
                strSize = Flash_sMemorySizeIntToStr(Flash_iDLDataAddrStart, Flash_iDLDataAddrEnd)
                strCmd = strCmd + strSize

                Form1.DisplayStr(Space(7) & "- Request for Download initiated")
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
            Case 1 'Reply for Request for Download with AckFail error message
                If Flash_sECUReplyStr.Length > 5 Then
                    ' Only the "Ack" prefix is checked; the reply bytes are not parsed.
                    If (Mid(Flash_sECUReplyStr, 1, 3) = "Ack") Then
                        Form1.DisplayStr(Space(7) & "- Request for Download successful!")
                        Flash_bOpSubCmdSeq += 1
                    Else
                        Form1.DisplayStr("Warning: Request service '" + Flash_sTxCmdDescription + "' fail 不成功!")
                        Flash_vDownloadInit()
                    End If
                End If

            Case 2 'Download 'Transfer Data' Instruction
                ' Jumps past steps 3 to 5, so the next call lands in Case Else and reinitialises.
                ' From this step, steps 4 and 5 are not reached within this method.
                Flash_bOpSubCmdSeq = 9

            Case 3 'Reply for Transfer Data with ACK or error message - only if NRC is thrown

            Case 4 'Download 'Request Transfer EXIT' Instruction
                Flash_bOpSubCmdSeq += 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""

                Flash_sTxCmdDescription = str1 + "Request Transfer EXIT"
                ' Byte count 01 and service 0x37 (RequestTransferExit), sent with no parameters.
                strCmd = "01,37"

                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, strCmd)
            Case 5 'Reply for Request Transfer EXIT Instruction
                If Flash_sECUReplyStr.Length > 5 Then
                    If (Mid(Flash_sECUReplyStr, 1, 3) = "Ack") Then
                        ' Advancing to step 6 means the next call reaches Case Else and
                        ' reinitialises the download.
                        Flash_bOpSubCmdSeq += 1
                    Else
                        Form1.DisplayStr("Warning: Request service '" + Flash_sTxCmdDescription + "' fail 不成功!")
                        Flash_vDownloadInit()
                    End If
                End If

            Case Else
                Flash_vDownloadInit()
        End Select

    End Sub

End Module
