' Runs single diagnostic exchanges with an ECU during a flash session: reading the bootloader,
' hardware and software version identifiers, running the programming pre-condition and program
' integrity routines, and reading the OEM programming date. Each procedure is a small step machine
' keyed on the shared Flash_bOpSubCmdSeq. A sending step builds a request from a configured
' command template, swaps its ",DID" placeholder for the configured identifier bytes and passes it
' to Form1.UDS_vSendCmdByDirectString. The next step parses Flash_sECUReplyStr once it is long
' enough. Replies are text such as "Ack >>" followed by space-separated two-digit hex tokens, so
' each byte is picked out by character position at three characters per byte. Once a procedure's
' step passes its last case it calls Flash_vDownloadInit, and refused requests call either that or
' Flash_vAbort1BtnOperation.
Option Strict Off
Option Explicit On

Partial Module Flash
    ''' <summary>
    ''' Routine status bytes compared against parsed reply tokens. mFA_bRoutineStartResultOK is
    ''' checked against the start-routine status when start replies are not used as results. The two
    ''' Fn values are checked against the routine's pass/fail result.
    ''' </summary>
    Public mFA_bRoutineStartResultOK, mFA_bRoutineFnResultOK, mFA_bRoutineFnResultFail As Byte
    ''' <summary>
    ''' Selects how the routine procedures treat the start-routine reply. When True, that reply is
    ''' parsed as the final result and the procedure ends there. When False, the start is confirmed
    ''' and the procedure goes on to ask for results and stop the routine.
    ''' </summary>
    Public mFA_boRoutineUseStartReplyAsResult As Boolean

    ''' <summary>
    ''' Reply text the version readers take their payload from, instead of Flash_sECUReplyStr which
    ''' they only use for the Ack check and length test.
    ''' </summary>
    Public Flash_sECUReplyRawData As String
    ''' <summary>
    ''' Count handed to UpdateTotalChksums for the integrity check when the automatic flash command
    ''' is not active.
    ''' </summary>
    Private Flash_iDLCRCTotal As Integer

    ''' <summary>
    ''' Format string passed with the date bytes to Flash_sExtractProgDate.
    ''' </summary>
    Public mFA_sFmtFlashProgDateOEM As String

    ''' <summary>
    ''' Identifier bytes substituted for ",DID" in the templates. Each starts with a comma, so
    ''' ",F0,01" turns "...,DID" into "...,F0,01", and removing the commas gives "F001" for the
    ''' titles.
    ''' </summary>
    Public mFA_sDIDCheckPreCondition,
        mFA_sDIDCheckProgramIntegrity,
        mFA_sDIDGetBootloaderID,
        mFA_sDIDReadHardwareVerNum,
        mFA_sDIDReadSoftwareVerNum,
        mFA_sDIDUpdateFlashProgDateOEM As String
    Public mFA_sDIDUpdateFlashProgDateSupplier, mFA_sDIDUpdateFlashProgDateOEMAlt As String

    ''' <summary>
    ''' Request templates in comma-separated hex. They may contain a ",DID" placeholder and a
    ''' ",{ASCII}", ",{HEX}" or ",{BCD}" marker that chooses how the reply is decoded.
    ''' </summary>
    Public mFA_sCmdStrCheckPreCondition,
        mFA_sCmdStrCheckProgramIntegrity,
        mFA_sCmdStrGetBootloaderID,
        mFA_sCmdStrReadHardwareVerNum,
        mFA_sCmdStrReadSoftwareVerNum,
        mFA_sCmdStrReadFlashProgDateOEM As String
    Public mFA_sCmdStrUpdateFlashProgDateSupplier, mFA_sCmdStrUpdateFlashProgDateOEM, mFA_sCmdStrUpdateFlashProgDateOEMAlt, mFA_sCmdStrManualEntryFingerPrintOEM As String
    Public mFA_sProgTesterID As String

    Public mFA_sCmdStrGetAllDTC, mFA_sCmdStrGetCurrentDTC, mFA_sCmdStrGetDTCCount, mFA_sCmdStrClearAllDTC As String
    ''' <summary>
    ''' Each mask is ",hh..." as read from the definition file, appended after the service bytes.
    ''' </summary>
    Public mFA_sDTCReadStatusCountMask, mFA_sDTCReadCurrentStatusMask, mFA_sDTCClearInfoByStatusMask As String
    Public mFA_sCmdStrProgramModeAccessCode, mFA_sCmdStrExtendedModeAccessCode, mFA_sCmdStrSupplierAccessCode As String

    '-----------------------------------------------------------------------------------
    Private Sub GetECUVerMsg()
        ' V3.48f: Read Boot Software Identification
        Dim iPayloadLen%
        Dim sMsg$

        ' Step 0 sends the read request and step 1 checks the reply. A reply of five characters or
        ' fewer leaves the step at 1, so a later call looks at the reply again.
        Select Case Flash_bOpSubCmdSeq
            Case 0
                ' The step is advanced and the old reply cleared before sending, so a reply left
                ' over from the previous request cannot pass step 1's length test.
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = "Bootloader Software Identification 检查 刷写软件版本号"
                sMsg = mFA_sCmdStrGetBootloaderID
                sMsg = sMsg.Replace(",DID", mFA_sDIDGetBootloaderID)
                ' The format markers are removed so they are not sent as bytes. Step 1 still looks
                ' for ",{ASCII}" in the unmodified template to choose the decoding.
                sMsg = sMsg.Replace(",{ASCII}", "")
                sMsg = sMsg.Replace(",{HEX}", "")
                sMsg = sMsg.Replace(",{BCD}", "")
                ' Flash_sAddDataLen runs only after the DID is in place and the markers are gone,
                ' so it sees only the bytes that go out.
                sMsg = Flash_sAddDataLen(sMsg)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sMsg)
            Case 1
                If Flash_sECUReplyStr.Length > 5 Then
                    ' [16 8A]
                    If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                        ' Takes characters 13 through the second-last of the raw reply, which
                        ' drops the first twelve characters and the final one. Trim then removes
                        ' surrounding spaces.
                        iPayloadLen = Len(Flash_sECUReplyRawData) - 13
                        sMsg = Trim(Mid(Flash_sECUReplyRawData, 13, iPayloadLen))

                        ' Templates marked ",{ASCII}" are decoded as text. Both ",{HEX}" and
                        ' ",{BCD}" fall through to hex display.
                        Dim sTemp As String = If(InStr(mFA_sCmdStrGetBootloaderID, ",{ASCII}") <> 0, ExtractAsciiStr(sMsg), ExtractHexStr(sMsg))
                        sMsg = Space(9) & "-Bootloader Software Identification  刷写软件版本号 = " & sTemp & vbNewLine
                        Form1.DisplayStr(sMsg)

                        ' Moving to step 2 makes the next call reach Case Else and
                        ' Flash_vDownloadInit.
                        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                    Else
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                        ' Any reply that is long enough but does not begin with "Ack" ends the
                        ' sequence here instead of waiting further.
                        Flash_vDownloadInit()
                    End If
                End If
            Case Else
                Flash_vDownloadInit()
        End Select
    End Sub

    ''' <summary>
    ''' Has the same two steps as GetECUVerMsg, using the hardware version template and DID. The
    ''' version text is cut from the same character range of Flash_sECUReplyRawData.
    ''' </summary>
    Private Sub ReadHardwareVerNum()
        Dim iPayloadLen%
        Dim sMsg$

        Select Case Flash_bOpSubCmdSeq
            Case 0
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = "Read Hardware Version Number 读取下位机硬件版本号"
                sMsg = mFA_sCmdStrReadHardwareVerNum
                sMsg = sMsg.Replace(",DID", mFA_sDIDReadHardwareVerNum)
                sMsg = sMsg.Replace(",{ASCII}", "")
                sMsg = sMsg.Replace(",{HEX}", "")
                sMsg = sMsg.Replace(",{BCD}", "")
                sMsg = Flash_sAddDataLen(sMsg)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sMsg)
            Case 1
                If Flash_sECUReplyStr.Length > 5 Then
                    ' [16 21]
                    If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                        iPayloadLen = Len(Flash_sECUReplyRawData) - 13
                        sMsg = Trim(Mid(Flash_sECUReplyRawData, 13, iPayloadLen))

                        ' The decoding choice comes from this method's own template, so hardware
                        ' and software versions can use different formats.
                        Dim sTemp As String = If(InStr(mFA_sCmdStrReadHardwareVerNum, ",{ASCII}") <> 0, ExtractAsciiStr(sMsg), ExtractHexStr(sMsg))
                        sMsg = Space(9) & "-Hardware Verion Number 硬件版本号 = " & sTemp & vbNewLine
                        Form1.DisplayStr(sMsg)

                        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                    Else
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                        Flash_vDownloadInit()
                    End If
                End If
            Case Else
                Flash_vDownloadInit()
        End Select
    End Sub

    ''' <summary>
    ''' Has the same two steps as ReadHardwareVerNum, using the software version template and DID.
    ''' </summary>
    Private Sub ReadSoftwareVerNum()
        Dim iPayloadLen%
        Dim sMsg$

        Select Case Flash_bOpSubCmdSeq
            Case 0
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = "Read Software Version Number 读取下位机软件版本号"
                sMsg = mFA_sCmdStrReadSoftwareVerNum
                sMsg = sMsg.Replace(",DID", mFA_sDIDReadSoftwareVerNum)
                sMsg = sMsg.Replace(",{ASCII}", "")
                sMsg = sMsg.Replace(",{HEX}", "")
                sMsg = sMsg.Replace(",{BCD}", "")
                sMsg = Flash_sAddDataLen(sMsg)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sMsg)
            Case 1
                If Flash_sECUReplyStr.Length > 5 Then
                    ' [16 21]
                    If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                        iPayloadLen = Len(Flash_sECUReplyRawData) - 13
                        sMsg = Trim(Mid(Flash_sECUReplyRawData, 13, iPayloadLen))

                        ' ASCII decoding only when this template carries ",{ASCII}"; otherwise the
                        ' payload is shown as hex.
                        Dim sTemp As String = If(InStr(mFA_sCmdStrReadSoftwareVerNum, ",{ASCII}") <> 0, ExtractAsciiStr(sMsg), ExtractHexStr(sMsg))
                        sMsg = Space(9) & "-Software Verion Number 软件版本号 = " & sTemp & vbNewLine
                        Form1.DisplayStr(sMsg)

                        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                    Else
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                        Flash_vDownloadInit()
                    End If
                End If
            Case Else
                Flash_vDownloadInit()
        End Select
    End Sub

    ''' <summary>
    ''' Runs the pre-condition routine. Steps 0 and 1 start it, steps 2 and 3 poll for results, and
    ''' steps 4 and 5 stop it. When mFA_boRoutineUseStartReplyAsResult is True, only steps 0 and 1
    ''' are used.
    ''' </summary>
    Private Sub Flash_vChkProgrammingPreCondition()
        ' Check Programming Pre-Conditions (DID-F381): 检验刷写安全条件
        Dim sMsg$, sInfo$, sECURoutineResultNo$
        Dim sData$
        Dim bECURoutineResultNo As Byte
        ' Commas are removed so the DID reads as one hex word in messages; ",F0,01" gives
        ' "(DID-F001): ".
        Dim sOpTitle As String = "Check Programming Pre-Conditions (DID-" & mFA_sDIDCheckPreCondition.Replace(",", "") & "): "
        Dim sTemp As String

        Select Case Flash_bOpSubCmdSeq
            Case 0
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = sOpTitle & "Request to Start Routine 检验刷写安全条件开始请求"
                ' 31 01 Fe 02,31 01 Fe 02
                sInfo = mFA_sCmdStrCheckPreCondition
                sInfo = sInfo.Replace(",DID", mFA_sDIDCheckPreCondition)
                ' Only the start request goes through Flash_sAddDataLen. The results and stop
                ' requests below carry a literal leading "04".
                sInfo = Flash_sAddDataLen(sInfo)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sInfo)

            Case 1
                ' Both branches take the reply text after "Ack >>" without its last character. Its
                ' first token is then the reply's byte count: "04" means no status byte follows,
                ' and "05" means one status byte follows 71, 01 and the two DID bytes.
                If mFA_boRoutineUseStartReplyAsResult = True Then
                    ' 20151020 
                    If Flash_sECUReplyStr.Length > 7 Then
                        sTemp = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        sECURoutineResultNo = Mid(sTemp, 1, 2)
                        If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                            If sECURoutineResultNo = "04" Then
                                ' 71 01 FE 00
                                sInfo = "Start Routine reply code: Nil"
                                ' A start reply with no status only advances the step.
                                ' Flash_vDownloadInit below still runs on every path of this
                                ' branch.
                                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                            ElseIf sECURoutineResultNo = "05" Then
                                ' 71 01 FE 02 01 or 71 01 FE 02 00
                                ' 01 = Pass
                                ' 00 = Fail
                                sECURoutineResultNo = Trim(Mid(sTemp, 16, 2))
                                sInfo = sOpTitle & " result code: " & sECURoutineResultNo
                                ' Character 16 begins the sixth token, the status byte after the
                                ' count, 71, 01 and the two DID bytes. In "05 71 01 F0 01 01" it
                                ' is "01", which Convert.ToByte reads as 1.
                                bECURoutineResultNo = Convert.ToByte(sECURoutineResultNo, 16)
                                If bECURoutineResultNo = mFA_bRoutineFnResultOK Then
                                    sInfo = sInfo & " (Pass !)"
                                ElseIf bECURoutineResultNo = mFA_bRoutineFnResultFail Then
                                    sInfo = sInfo & " (Fail !)"
                                    ' In this mode a failing result aborts the button operation.
                                    ' An undefined value is only reported.
                                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                                Else
                                    sInfo = sInfo & " (Undefined)"
                                End If
                            Else
                                sInfo = "Start Routine reply code: Undefined!"
                            End If
                        Else
                            sInfo = sOpTitle & " request fail 不成功!"
                            Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                        End If

                        ' Application.DoEvents processes pending window messages before the result
                        ' line is shown and the sequence ends.
                        Application.DoEvents()
                        Form1.DisplayStr(Space(7) & "- " & sInfo & vbNewLine)
                        ' Reached on every path of this branch once the reply is long enough. It
                        ' is the same call the Case Else makes after the last step.
                        Flash_vDownloadInit()
                    End If
                Else
                    If Flash_sECUReplyStr.Length > 5 Then
                        ' 71 01 Fe 04 00
                        sTemp = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        ' Same count token as the other branch: "04" and "05" select how the reply
                        ' is read.
                        sECURoutineResultNo = Mid(sTemp, 1, 2)
                        If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                            If sECURoutineResultNo = "04" Then
                                ' 71 01 FE 00
                                sInfo = "Start Routine reply code: Nil 无"
                                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                            ElseIf sECURoutineResultNo = "05" Then
                                ' 71 01 FE 02 01 or 71 01 FE 02 00
                                sECURoutineResultNo = Trim(Mid(sTemp, 16, 2))
                                sInfo = "Start Routine reply code: " & sECURoutineResultNo
                                bECURoutineResultNo = Convert.ToByte(sECURoutineResultNo, 16)
                                ' Here the status is compared with the start-result value, not the
                                ' pass/fail values. A mismatch aborts, and a match moves on to the
                                ' results request.
                                If bECURoutineResultNo = mFA_bRoutineStartResultOK Then
                                    sInfo = sInfo & " (Match 相符!)"
                                    Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                                Else
                                    sInfo = sInfo & " (Not Match 不相符!)"
                                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                                End If
                            Else
                                sInfo = "Start Routine reply code: Undefined 不明确!"
                                ' An unrecognised count still advances, so polling for results
                                ' goes ahead.
                                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                            End If
                            Form1.DisplayStr(Space(7) & "- " & sInfo)
                        Else
                            ' A refused start aborts instead of calling Flash_vDownloadInit,
                            ' unlike the other branch.
                            Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                            Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                        End If
                    End If
                End If

            Case 2
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = sOpTitle & "Request for Routine Results 检验刷写安全条件状态查询请求"
                ' 31 03 Fe 02
                sMsg = "04,31,03,DID"
                ' The literal "04" equals the four bytes 31, 03 and a two-byte DID. A longer DID
                ' would not change it.
                sMsg = sMsg.Replace(",DID", mFA_sDIDCheckPreCondition)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sMsg)

            Case 3
                If Flash_sECUReplyStr.Length > 5 Then
                    sData = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    ' 71 03 Fe 02 01 or 71 03 Fe 02 02
                    ' **** **** 04 **** 0E 0A C0 46 FE 47 CF 1B
                    Dim sHeadResult$ = "05 71 03" & mFA_sDIDCheckPreCondition  ' Example: "05 71 03 F0 01"
                    ' Builds the expected reply start. With DID ",F0,01", "05 71 03" & ",F0,01"
                    ' becomes "05 71 03 F0 01", exactly the 14 characters compared below.
                    sHeadResult = sHeadResult.Replace(",", " ")
                    If Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>" And _
                        Mid(sData, 1, 14) = sHeadResult Then
                        ' Characters 16–17 hold the sixth token, the routine status after the five
                        ' header tokens.
                        sMsg = Mid(sData, 16, 2)
                        ' 02 = Completed, 03 = In Progress (asked again); the stop reply then gives the result
                        If sMsg = "03" Then
                            ' Returning to step 2 sends the results request again. Any status
                            ' other than "03" moves on to the stop request.
                            Flash_bOpSubCmdSeq = 2
                        Else
                            Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                        End If
                    Else
                        ' Both a refused request and an Ack with a different header abort the
                        ' operation.
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                        Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                    End If
                End If

            Case 4
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = sOpTitle & "Request to Stop Routine 检验刷写安全条件停止请求"
                ' 31 02 Fe 02,31 02 Fe 02
                sMsg = "04,31,02,DID"
                ' Same fixed "04" count as the results request, here with sub-function 02.
                sMsg = sMsg.Replace(",DID", mFA_sDIDCheckPreCondition)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sMsg)

            Case 5
                If Flash_sECUReplyStr.Length > 5 Then
                    sData = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    ' 71 02 Fe 02 01 or 71 02 Fe 02 02
                    If Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>" Then
                        ' Position 19 is the seventh token. Any Ack moves to step 6, where Case
                        ' Else calls Flash_vDownloadInit.
                        sMsg = Mid(sData, 19, 2)
                        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                    Else
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                        Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                    End If
                End If
            ' Also reached directly if Flash_bOpSubCmdSeq holds a value outside 0–5 when this is
            ' called.
            Case Else
                Flash_vDownloadInit()
        End Select
    End Sub

    ''' <summary>
    ''' Runs the program integrity routine through the same six steps as
    ''' Flash_vChkProgrammingPreCondition. Its start request also carries a count chosen from the
    ''' flash path in use, and the final pass/fail is read from the stop reply.
    ''' </summary>
    Sub Flash_vChkAppProgramIntegrity()
        ' Check Program Integrity (DID-FF84 or F381): 检验应用程序有效性
        Dim sMsg$, sInfo$, sECURoutineResultNo$
        Dim sData$
        Dim bECURoutineResultNo As Byte, iLoc As Integer
        Dim sOpTitle As String = "Check Program Integrity (DID-" & mFA_sDIDCheckProgramIntegrity.Replace(",", "") & "): "

        Select Case Flash_bOpSubCmdSeq
            Case 0
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = sOpTitle & "Request to Start Routine 检验应用程序有效性开始请求"
                ' 31 01 F0 84,31 01 F0 81
                sInfo = mFA_sCmdStrCheckProgramIntegrity
                sInfo = sInfo.Replace(",DID", mFA_sDIDCheckProgramIntegrity)

                ' The automatic flash path takes its count from Form1.Form1_iTabPageTotalCRC, and
                ' the manual path takes it from Flash_iDLCRCTotal.
                If Form1.frm1_boFlashAutoCmdActive = True Then
                    ' 2nd path of doing FLASH 标准刷写
                    iLoc = Form1.Form1_iTabPageTotalCRC
                Else
                    ' 2nd path of doing FLASH 手动刷写
                    iLoc = Flash_iDLCRCTotal
                End If

                ' The template, with the DID already in place, and the count go to
                ' UpdateTotalChksums before Flash_sAddDataLen is applied to the result.
                sInfo = UpdateTotalChksums(sInfo, iLoc)

                sInfo = Flash_sAddDataLen(sInfo)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sInfo)

            Case 1
                If mFA_boRoutineUseStartReplyAsResult = True Then
                    ' 20151020 
                    If Flash_sECUReplyStr.Length > 7 Then
                        sData = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                            ' In this mode the status is read straight from the sixth token
                            ' without checking the count token. A failing result is reported and
                            ' the step advanced, but nothing is aborted.
                            sECURoutineResultNo = Trim(Mid(sData, 16, 2))
                            sInfo = sOpTitle & " result code: " & sECURoutineResultNo
                            bECURoutineResultNo = Convert.ToByte(sECURoutineResultNo, 16)
                            If bECURoutineResultNo = mFA_bRoutineFnResultOK Then
                                sInfo = sInfo & " (Pass !)"
                            ElseIf bECURoutineResultNo = mFA_bRoutineFnResultFail Then
                                sInfo = sInfo & " (Fail !)"
                            Else
                                sInfo = sInfo & " (Undefined)"
                            End If
                            Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                        Else
                            Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                            ' Clearing this Form1 flag makes later integrity runs take the manual
                            ' count from Flash_iDLCRCTotal at step 0.
                            Form1.frm1_boFlashAutoCmdActive = False
                            sInfo = sOpTitle & " request fail !"
                        End If

                        Application.DoEvents()
                        Form1.DisplayStr(Space(7) & "- " & sInfo & vbNewLine)
                        ' Ends the sequence on every path of this branch, the same as the
                        ' pre-condition check does.
                        Flash_vDownloadInit()
                    End If
                Else
                    If Flash_sECUReplyStr.Length > 5 Then
                        ' 71 01 Ff 84 00
                        sData = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                        sECURoutineResultNo = Mid(sData, 1, 2)
                        If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                            If sECURoutineResultNo = "04" Then
                                ' 71 01 FE 00
                                sInfo = "Start Routine reply code: Nil"
                                ' A start reply with no status moves on to polling, the same as in
                                ' the pre-condition check.
                                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                            ElseIf sECURoutineResultNo = "05" Then
                                ' 71 01 FE 02 01 or 71 01 FE 02 00
                                sECURoutineResultNo = Trim(Mid(sData, 16, 2))
                                sInfo = "Start Routine reply code: " & sECURoutineResultNo
                                bECURoutineResultNo = Convert.ToByte(sECURoutineResultNo, 16)
                                ' As in the pre-condition check, the start status is matched
                                ' against mFA_bRoutineStartResultOK. Only a mismatch aborts.
                                If bECURoutineResultNo = mFA_bRoutineStartResultOK Then
                                    sInfo = sInfo & " (Match !)"
                                    Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                                Else
                                    sInfo = sInfo & " (Not Match !)"
                                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                                End If
                            Else
                                sInfo = "Start Routine reply code: Undefined!"
                                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                            End If
                            Form1.DisplayStr(Space(7) & "- " & sInfo)
                        Else
                            Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                            Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                        End If
                    End If
                End If

            Case 2
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = sOpTitle & "Request for Routine Results 检验应用程序有效性状态查询请求"
                ' 31 03 F0 84,31 01 F0 84
                sMsg = "04,31,03,DID"
                ' The literal "04" counts 31, 03 and a two-byte DID.
                sMsg = sMsg.Replace(",DID", mFA_sDIDCheckProgramIntegrity)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sMsg)

            Case 3
                ' The results and stop replies here need more than seven characters, where the
                ' pre-condition check needs more than five.
                If Flash_sECUReplyStr.Length > 7 Then
                    sData = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    ' 71 03 Fc 84 01 or 71 03 Fc 84 02
                    ' **** **** 04 **** 0E 0A C0 46 FE 47 CF 1B
                    Dim sHeadResult$ = "05 71 03" & mFA_sDIDCheckProgramIntegrity  ' Example: "05 71 03 F0 01"
                    ' With DID ",F0,01" this gives "05 71 03 F0 01", which must equal the first 14
                    ' characters of the reply data.
                    sHeadResult = sHeadResult.Replace(",", " ")
                    If Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>" And _
                        Mid(sData, 1, 14) = sHeadResult Then
                        sMsg = Mid(sData, 16, 2)
                        ' 02 = Completed, 03 = In Progress (asked again); the stop reply then gives the result
                        If sMsg = "03" Then
                            ' Status "03" repeats the results request. Any other status goes on to
                            ' stop the routine.
                            Flash_bOpSubCmdSeq = 2
                        Else
                            Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                        End If
                    Else
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                        Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                    End If
                End If

            Case 4
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = sOpTitle & "Request to Stop Routine 检验应用程序有效性停止请求"
                ' 31 02 F0 84,31 02 F0 84
                sMsg = "04,31,02,DID"
                sMsg = sMsg.Replace(",DID", mFA_sDIDCheckProgramIntegrity)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sMsg)

            Case 5
                If Flash_sECUReplyStr.Length > 7 Then
                    sData = Trim(Mid(Flash_sECUReplyStr, 7, Len(Flash_sECUReplyStr) - 7))
                    ' 71 02 Fc 84 01 or 71 02 Fc 84 02 or 71 02 Fc 83 00
                    If Mid(Flash_sECUReplyStr, 1, 3) = "Ack" Then
                        ' The seventh token, at characters 19–20, holds the result that decides
                        ' pass or fail for this routine.
                        sECURoutineResultNo = Trim(Mid(sData, 19, 2))
                        sInfo = "Program Integrity reply code: " & sECURoutineResultNo
                        bECURoutineResultNo = Convert.ToByte(sECURoutineResultNo, 16)
                        If bECURoutineResultNo = mFA_bRoutineFnResultOK Then
                            sInfo = sInfo & " (Pass !)"
                        ElseIf bECURoutineResultNo = mFA_bRoutineFnResultFail Then
                            sInfo = sInfo & " (Fail !)"
                            ' Only the fail value aborts. An undefined value is displayed, and the
                            ' step still advances to Case Else.
                            Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                        Else
                            sInfo = sInfo & " (Undefined)"
                        End If
                        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                    Else
                        Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                        sInfo = "Program Integrity request fail !"
                        Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                    End If
                    ' Shown for both an Ack and a refusal, after any abort has been requested.
                    Form1.DisplayStr(Space(7) & "- " & sInfo & vbNewLine)
                End If
            Case Else
                Flash_vDownloadInit()
        End Select
    End Sub

    ''' <summary>
    ''' Reads the OEM programming date in two steps: step 0 sends the read request, and step 1
    ''' checks the reply header and formats the date bytes with mFA_sFmtFlashProgDateOEM.
    ''' </summary>
    Sub Flash_vReadAllOEMProgDate()
        'Read Data By ID- OEM Program Date (DID-FCF0)
        Dim sOpTitle As String = "Read Data By ID- OEM Program Date (DID-" & mFA_sDIDUpdateFlashProgDateOEM.Replace(",", "") & "): "
        ' Title and request both use mFA_sDIDUpdateFlashProgDateOEM, so the same DID is used to
        ' read the date and to check the reply header.
        Dim sTemp, sData, sInfo As String
        Dim iDataTotalLen As Integer

        Select Case Flash_bOpSubCmdSeq
            Case 0
                Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
                Flash_sECUReplyStr = ""
                Form1.lblDebugAck.Text = ""
                Flash_sTxCmdDescription = sOpTitle & "Read OEM Program Date 刷写日期查询请求(指纹)"

                ' {Request} {22 FC F0} 
                sInfo = mFA_sCmdStrReadFlashProgDateOEM
                sInfo = sInfo.Replace(",DID", mFA_sDIDUpdateFlashProgDateOEM)
                sInfo = Flash_sAddDataLen(sInfo)
                Form1.UDS_vSendCmdByDirectString(Flash_sTxCmdDescription, sInfo)

            Case 1
                ' A refusal or no reply at all fails the read; neither holds a date to parse.
                If Mid(Flash_sECUReplyStr, 1, 3) = "Nak" Or Flash_sECUReplyStr = "Time Out" Then
                    ' Unlike the other readers, this one recognises "Time Out" and fails on it
                    ' instead of waiting.
                    Form1.DisplayStr("Warning: Request service '" & Flash_sTxCmdDescription & "' fail 不成功!")
                    Flash_vAbort1BtnOperation("...Request Fail 不成功!")
                ElseIf Flash_sECUReplyStr.Length > 7 Then
                    ' Get program completed date 
                    sData = Trim(Mid(Flash_sECUReplyStr, 10, Len(Flash_sECUReplyStr) - 10))
                    ' Data is taken from character 10, three characters later than the other
                    ' handlers, so it starts one token further on. Its first token is read as a
                    ' hex byte count.
                    sTemp = Mid(sData, 1, 2)
                    ' Three is subtracted for the "62" byte and the two DID bytes, leaving the
                    ' date byte count. For example "0B" is 11, which leaves 8.
                    iDataTotalLen = Convert.ToInt32(sTemp, 16) - 3

                    ' 62 FC F0
                    Dim sHead As String = "62" & mFA_sDIDUpdateFlashProgDateOEM
                    ' DID ",FC,F0" gives "62,FC,F0" and then "62 FC F0", the 8 characters compared
                    ' with tokens 2–4 of the data.
                    sHead = sHead.Replace(",", " ")
                    sTemp = Mid(sData, 4, 8)
                    ' An Ack whose header does not match, or a reply that is neither Ack nor a
                    ' refusal, leaves the step at 1 without a message.
                    If Mid(Flash_sECUReplyStr, 1, 6) = "Ack >>" And _
                        sTemp = sHead Then
                        ' Each byte takes three characters of text, so 8 date bytes become 24
                        ' characters.
                        iDataTotalLen = iDataTotalLen * 3
                        ' Character 13 starts the fifth token, the first byte after the count,
                        ' "62" and the two DID bytes.
                        sData = Mid(sData, 13, iDataTotalLen)
                        sInfo = Flash_sExtractProgDate(mFA_sFmtFlashProgDateOEM, sData)
                        Form1.DisplayStr(sInfo)
                        ' Moving to step 2 makes the next call reach Case Else and
                        ' Flash_vDownloadInit.
                        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1

                    End If
                End If
            Case Else
                Flash_vDownloadInit()
        End Select

    End Sub

End Module
