''' <summary>
''' Builds UDS diagnostic requests into CAN frames, sends them through a UDS_Network_Layer, and
''' turns the replies into readable text. A request array holds the payload length in element 0 and
''' the service ID in element 1. Execute_Command packs it as a single frame, or as a first frame
''' plus consecutive frames, and records the service ID in outgoing_sid. Read_Message then receives
''' into a caller buffer and labels the reply "Ack" or "Nak", decoding it with helpers chosen by the
''' reply SID and by marker text in Form1.UDS_sLastTxRdDataByIDDesc. State is shared through Form1
''' fields such as UDS_iRxDataLen, TxReplyStr and UDS_sNakExtraTxt, so a matching Ack depends on
''' Execute_Command running before Read_Message, as Tester_Present does.
''' </summary>
Public Class UDS_Process_Layer
    ''' <summary>
    ''' Set True at the start of Execute_Command and cleared after Transmit_Message returns on
    ''' either outcome; get_Busy_Flag reports it.
    ''' </summary>
    Dim isBusy As Boolean
    Private network_Layer As UDS_Network_Layer
    Private data_layer As UDS_Data_Layer
    ''' <summary>
    ''' Service ID of the last request sent other than tester present (0x3E). Read_Message treats a
    ''' reply whose SID equals this value Xor 0x40 as positive, so after a 0x22 request it expects
    ''' 0x62.
    ''' </summary>
    Private outgoing_sid As Byte
    ''' <summary>
    ''' The network layer is built over the same UDS_Data_Layer object kept in data_layer, which
    ''' Read_Message uses for DTC names and Get_NAK_Response for negative-response names.
    ''' </summary>
    Public Sub New(ByVal Diag_Data As UDS_Data_Layer)
        network_Layer = New UDS_Network_Layer(Diag_Data)
        data_layer = Diag_Data
    End Sub
    ''' <summary>
    ''' Sends tester present with sub-function 0 so the ECU answers, then reads the answer into
    ''' Form1.frm1_abRxBufTemp. Returns True, with the reply text in result, only when that text
    ''' starts with "Ack". Any other reply sets result to "" and returns False. A failed transmit
    ''' returns False without assigning result.
    ''' </summary>
    Function Tester_Present(ByRef result As String) As Boolean
        Dim message(2) As Integer
        message(0) = Convert.ToByte("02", 16)   'Data length
        message(1) = Convert.ToByte("3E", 16)   'Serv id
        message(2) = Convert.ToByte("00", 16)   'Subfunc + suppress resp serv id

        Kvaser_Functions.Flush_Receive_Queue()
        Kvaser_Functions.Flush_Transmit_Queue()

        If Execute_Command(message) Then
            ' The request length, message(0) = 2, is passed as TxDL; Read_Message uses it only to
            ' locate data in 0x62 and 0xFA replies.
            Dim temp As String = Read_Message(Form1.frm1_abRxBufTemp, message(0))
            If temp.StartsWith("Ack") Then
                result = temp
                Return True
            Else
                result = ""
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same request with sub-function 0x80, the suppress-positive-response bit of ISO 14229, so no
    ''' reply is read and the result only reflects whether the transmit succeeded.
    ''' </summary>
    Function Tester_Present_NoResp() As Boolean
        Dim message(2) As Integer
        message(0) = Convert.ToByte("02", 16)   'Data length
        message(1) = Convert.ToByte("3E", 16)   'Serv id
        message(2) = Convert.ToByte("80", 16)   'Subfunc + suppress resp serv id(80)
        If Execute_Command(message) Then Return True Else Return False
    End Function
    Function Security_Access(ByVal password() As Byte) As Boolean
    End Function

    ''' <summary>
    ''' Converts a length-prefixed request into the raw frame bytes and hands them to the network
    ''' layer, returning its success flag. Element 0 of UDS_msg is the payload length and elements 1
    ''' onward are the payload starting with the SID; each element is masked to a byte.
    ''' </summary>
    Function Execute_Command(ByVal UDS_msg() As Integer) As Boolean
        Kvaser_Functions.Flush_Receive_Queue()
        Kvaser_Functions.Flush_Transmit_Queue()

        Dim lTotalDL As Integer
        isBusy = True
        Dim boflowcontrol As Boolean = False
        ' Tester present is left out so keep-alives sent between a request and its reply don't
        ' change which positive SID Read_Message expects.
        If UDS_msg(1) <> &H3E Then
            outgoing_sid = UDS_msg(1)
        End If

        Dim lNum_extra_Bytes_Flow_Ctrl As Integer
        ' Example: length 20 gives Ceiling(21 / 7) = 3 frames and lTotalDL = 20 + 1 + 3 = 24
        ' bytes, three 8-byte frames carrying 6 + 7 + 7 payload bytes.
        If UDS_msg(0) > 7 Then 'Message longer than one frame's capacity
            lNum_extra_Bytes_Flow_Ctrl = Convert.ToInt32(Math.Ceiling((UDS_msg(0) + 1) / 7))
            lTotalDL = UDS_msg(0) + 1 + lNum_extra_Bytes_Flow_Ctrl
            boflowcontrol = True
            ' Form1.UDS_bTesterPresentTimer500ms is reset to 0 before any multi-frame send.
            Form1.UDS_bTesterPresentTimer500ms = 0
        Else                         'Message fits in one frame
            lTotalDL = UDS_msg(0) + 1
            boflowcontrol = False
            ' A single-frame send lowers the same timer by 2, but only when it is above 2.
            If Form1.UDS_bTesterPresentTimer500ms > 2 Then
                Form1.UDS_bTesterPresentTimer500ms -= 2
            End If
        End If
        Dim message_To_tx(lTotalDL - 1) As Byte
        If boflowcontrol Then
            Dim linner_index As Integer
            Dim loutside_index As Integer
            Dim lImax As Integer
            Dim li As Integer

            lImax = 8
            'first frame
            message_To_tx(0) = 16 Or UDS_msg(0) >> 8    'Byte 0 = 0001 ID3-0
            message_To_tx(1) = UDS_msg(0) And 255         'Byte 1 = ID7-0
            message_To_tx(2) = UDS_msg(1) And 255         'Byte 2 = SID
            message_To_tx(3) = UDS_msg(2) And 255
            message_To_tx(4) = UDS_msg(3) And 255
            message_To_tx(5) = UDS_msg(4) And 255
            message_To_tx(6) = UDS_msg(5) And 255
            message_To_tx(7) = UDS_msg(6) And 255 'first 7 bytes

            ' The first frame is one of the counted frames, so the loop writes only the
            ' consecutive frames. Each one starts at byte 8 + li * 8 and takes seven payload bytes
            ' from UDS_msg(7 + li * 7).
            lNum_extra_Bytes_Flow_Ctrl -= 1
            ' For length 20: li = 0 writes PCI 0x21 and UDS_msg(7..13), and li = 1 writes PCI 0x22
            ' and UDS_msg(14..20). After 0x2F the sequence number wraps to 0x20.
            For li = 0 To lNum_extra_Bytes_Flow_Ctrl - 1
                Try
                    loutside_index = li * 8
                    linner_index = li * 7
                    'Consecutive frame
                    message_To_tx(loutside_index + 8) = &H20 Or ((li + 1) And 15)    'Byte 0 = 0010 ID3-0
                    'Frame type consecutive frame, SN = Sequence Number from 1, Then rollover at 16.
                    message_To_tx(loutside_index + 9) = UDS_msg(linner_index + 7) And 255
                    message_To_tx(loutside_index + 10) = UDS_msg(linner_index + 8) And 255
                    message_To_tx(loutside_index + 11) = UDS_msg(linner_index + 9) And 255
                    message_To_tx(loutside_index + 12) = UDS_msg(linner_index + 10) And 255
                    message_To_tx(loutside_index + 13) = UDS_msg(linner_index + 11) And 255
                    message_To_tx(loutside_index + 14) = UDS_msg(linner_index + 12) And 255
                    message_To_tx(loutside_index + 15) = UDS_msg(linner_index + 13) And 255
                Catch ex As Exception
                    Exit For
                End Try
            Next
        Else 'Single Framed Msg
            ' Here UDS_msg(0) is at most 7 and is copied unchanged as the PCI byte, whose zero
            ' high nibble marks a single frame; for example 02 3E 00 sends three bytes.
            For li = 0 To UDS_msg(0)    'copy the remaining bytes
                message_To_tx(li) = UDS_msg(li)
            Next
        End If
        If network_Layer.Transmit_Message(message_To_tx) Then
            isBusy = False
            Return True
        Else
            isBusy = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' Receives one reply into receive_msg and returns it as text: "Ack" or "Nak" followed by the
    ''' hex dump from Get_Message_String and any decoded fields, or "Time Out". TxDL is the length
    ''' of the request just sent and locates the data bytes of 0x62 and 0xFA replies. The function
    ''' also updates Form1.TxReplyStr and Flash.Flash_sECUReplyRawData, and for some DTC replies it
    ''' writes straight to Form1.RichTextBox_Result.
    ''' </summary>
    Function Read_Message(ByRef receive_msg() As Byte, ByVal TxDL As Integer) As String
        Dim status_mask As Byte
        Dim str_receive_msg As String = ""
        Dim num_DTC As Integer = 0
        Dim dtc As String = ""
        Dim dtc_data As String = ""
        Dim extra_txt As String = ""
        Dim instruct As String = ""
        Dim tmp_index As Integer = 0
        Dim iRxDL As Integer = 0
        Dim li As Integer = 0
        ' The extra NAK text is copied and the shared field cleared before receiving, so text
        ' meant for one reply isn't reused for the next. The copy is appended only in the 7F 36 24
        ' case below.
        Dim lExtraTxtNak As String = Form1.UDS_sNakExtraTxt
        Form1.UDS_sNakExtraTxt = ""
        ' receive_msg is filled in place. Element 0 is the length byte and element 1 the response
        ' SID, and the data length is taken from Form1.UDS_iRxDataLen after the receive.
        If network_Layer.Receive_Message(receive_msg) Then
            iRxDL = Form1.UDS_iRxDataLen
            ' Get_Message_String also sets Form1.TxReplyStr to the plain hex form, which the Ack
            ' and Nak branches then prefix.
            str_receive_msg = str_receive_msg & Get_Message_String(receive_msg)
            ' Builds the raw copy: the length and each data byte as two hex digits followed by a
            ' space. For example, length 3 with 62 F1 90 gives "03 62 F1 90 ".
            instruct = iRxDL.ToString("X2") + Space(1)
            For li = 1 To iRxDL
                instruct = instruct & receive_msg(li).ToString("X2") + Space(1)
            Next
            Flash.Flash_sECUReplyRawData = instruct
            ' Cases are tested in order, so 0x59 and 0x7F go to their own branches before the
            ' outgoing_sid match is tried.
            Select Case receive_msg(1)
                ' 0x59 is the positive reply to ReadDTCInformation (0x19).
                Case &H59
                    ' For sub-function 1, byte 3 is the status availability mask, byte 4 the
                    ' format identifier, and bytes 5 and 6 the DTC count, high byte first; 00 0C
                    ' gives 12.
                    If receive_msg(2) = 1 Then
                        num_DTC = receive_msg(5) * 256 + receive_msg(6)
                        str_receive_msg = "Ack " + str_receive_msg
                        Form1.TxReplyStr = "Ack " + Form1.TxReplyStr
                        str_receive_msg = str_receive_msg + vbCrLf +
                                Space(9) & "Number of DTC : " & Str(num_DTC) & vbCrLf
                        str_receive_msg = str_receive_msg + Space(9) & "Status Mask (" & Trim(Str(receive_msg(3))) & "): "
                        instruct = ""
                        ' Each set bit of byte 3 adds one line, so mask 0x09 lists b0 and b3. A
                        ' mask of 0 leaves instruct empty and prints " Nil".
                        If (receive_msg(3) And 1) <> 0 Then
                            instruct = instruct + Space(12) + "- b0: Mature failure" + vbCrLf
                        End If
                        If (receive_msg(3) And 2) <> 0 Then
                            instruct = instruct + Space(12) + "- b1: Reported at least once during the current operation cycle" + vbCrLf
                        End If
                        If (receive_msg(3) And 4) <> 0 Then
                            instruct = instruct + Space(12) + "- b2: A malfunction is detected during the current operation cycle" + vbCrLf
                        End If
                        If (receive_msg(3) And 8) <> 0 Then
                            instruct = instruct + Space(12) + "- b3: Confirmed, but and aging criteria have not yet been satisfied " + vbCrLf
                        End If
                        If (receive_msg(3) And 16) <> 0 Then
                            instruct = instruct + Space(12) + "- b4: DTC test has not run to completion since was cleared" + vbCrLf
                        End If
                        If (receive_msg(3) And 32) <> 0 Then
                            instruct = instruct + Space(12) + "- b5: Test returned a failed result at least once since was cleared" + vbCrLf
                        End If

                        If (receive_msg(3) And 64) <> 0 Then
                            instruct = instruct + Space(12) + "- b6: DTC test has not run to completion this operation cycle" + vbCrLf
                        End If
                        If (receive_msg(3) And 128) <> 0 Then
                            instruct = instruct + Space(12) + "- b7: ECU is requesting warningIndicator to be active" + vbCrLf
                        End If
                        If instruct = "" Then
                            str_receive_msg = str_receive_msg + " Nil" + vbCrLf
                        Else
                            str_receive_msg = str_receive_msg + vbCrLf + instruct
                        End If

                        If receive_msg(4) = 0 Then
                            str_receive_msg = str_receive_msg & Space(9) + "Format type (0): ISO15031-6" & vbCrLf
                        ElseIf receive_msg(4) = 1 Then
                            str_receive_msg = str_receive_msg & Space(9) + "Format type (1): ISO14229-1" & vbCrLf
                        ElseIf receive_msg(4) = 2 Then
                            str_receive_msg = str_receive_msg & Space(9) + "Format type (2): J1939-73" & vbCrLf
                        ElseIf receive_msg(4) = 3 Then
                            str_receive_msg = str_receive_msg & Space(9) + "Format type (3): ISO11992-4" & vbCrLf
                        Else
                            str_receive_msg = str_receive_msg & Space(9) + "Format type (" & Trim(Str(receive_msg(4))) & "): Undefined DTC Format" & vbCrLf
                        End If

                        ' This reply goes straight to RichTextBox_Result, with DoEvents letting
                        ' the form repaint. The string is then emptied, so the caller receives ""
                        ' for it.
                        Form1.RichTextBox_Result.AppendText(str_receive_msg)
                        Application.DoEvents()
                        str_receive_msg = ""
                    Else
                        ' After the SID, sub-function and mask, each DTC takes 4 bytes, so length
                        ' 11 gives (11 - 3) / 4 = 2. The Double quotient is rounded to the nearest
                        ' integer when stored.
                        num_DTC = (Form1.UDS_iRxDataLen - 3) / 4
                        str_receive_msg = "Ack " + str_receive_msg
                        Form1.TxReplyStr = "Ack " + Form1.TxReplyStr
                        str_receive_msg = str_receive_msg + vbCrLf +
                                Space(9) & "Number of DTC : " & Str(num_DTC) & vbCrLf
                        ' The header is shown at once. The per-DTC lines are collected in
                        ' str_receive_msg and returned.
                        Form1.RichTextBox_Result.AppendText(str_receive_msg)
                        Application.DoEvents()
                        str_receive_msg = ""
                        status_mask = receive_msg(3) 'this is the Status Mask
                        ' Record li sits in bytes li * 4 to li * 4 + 3, so record 1 is bytes 4 to
                        ' 7. The first three bytes give the DTC as six hex digits and the fourth
                        ' gives its status.
                        For li = 1 To num_DTC
                            Dim b As Boolean = False
                            Dim pFirstByteR As String = "0" + Hex(receive_msg(li * 4))
                            Dim pSecBytR As String = "0" + Hex(receive_msg(li * 4 + 1))
                            Dim pThirBytR As String = "0" + Hex(receive_msg(li * 4 + 2))
                            Dim lFourthByteR As String = "0" + Hex(receive_msg(li * 4 + 3))
                            ' Prefixing "0" and keeping the last two characters pads each byte to
                            ' two hex digits: 0x5 becomes "05" and 0xAB stays "AB".
                            pFirstByteR = pFirstByteR.Substring(pFirstByteR.Length - 2)
                            pSecBytR = pSecBytR.Substring(pSecBytR.Length - 2)
                            pThirBytR = pThirBytR.Substring(pThirBytR.Length - 2)
                            dtc = pFirstByteR + pSecBytR + pThirBytR
                            lFourthByteR = lFourthByteR.Substring(lFourthByteR.Length - 2)
                            ' Every DTC entry is compared without stopping at a match, so a code
                            ' listed twice prints twice. b records whether any entry matched.
                            For tmp_index = 0 To data_layer.Get_DTC_Data.Count - 1
                                dtc_data = CStr(data_layer.Get_DTC_Data.Item(tmp_index).DTCD_Code)
                                If dtc = dtc_data Then
                                    extra_txt = "=> " + dtc + "-" + lFourthByteR + " : " +
                                            data_layer.Get_DTC_Data.Item(tmp_index).DTCD_Name

                                    str_receive_msg = str_receive_msg + extra_txt & vbCrLf
                                    ' Only status bits enabled in status_mask, the reply's mask, are
                                    ' listed.
                                    str_receive_msg = str_receive_msg + "   " + Check_DTC_Status(Convert.ToByte(lFourthByteR, 16), status_mask) & vbCrLf
                                    b = True
                                End If
                            Next
                            ' A code absent from the DTC list is still printed with its status.
                            If Not b Then
                                extra_txt = "=> " & dtc & "-" & lFourthByteR & " Un-defined DTC "
                                str_receive_msg = str_receive_msg + extra_txt & vbCrLf
                                str_receive_msg = str_receive_msg + "   " + Check_DTC_Status(Convert.ToByte(lFourthByteR, 16), status_mask) & vbCrLf
                            End If
                        Next
                    End If
                    Return str_receive_msg

                Case &H7F
                    str_receive_msg = "Nak " + str_receive_msg
                    Form1.TxReplyStr = "Nak " + Form1.TxReplyStr
                    ' Mid takes 11 characters from position 10 of "Nak >>   03 7F 36 24 ...". In
                    ' Get_Message_String's layout for lengths below 255, these are the length and
                    ' first three bytes. So this matches only a 3-byte reply 7F 36 24, a negative
                    ' response to 0x36 with code 0x24.
                    If Mid(str_receive_msg, 10, 11) = "03 7F 36 24" Then
                        str_receive_msg = str_receive_msg + lExtraTxtNak
                    End If
                    ' Get_NAK_Response names the response code held in byte 3.
                    str_receive_msg = str_receive_msg + Get_NAK_Response(receive_msg)
                    ' In script mode the reply gets no trailing line break.
                    If Not Form1.boScriptActive Then
                        str_receive_msg = str_receive_msg + vbCrLf
                    End If
                    Return str_receive_msg

                ' Positive reply: either the SID equals outgoing_sid Xor 0x40, or it is 0x7E, the
                ' reply to tester present, which outgoing_sid never holds. This branch has no
                ' Return of its own and ends at the shared Return after the Select.
                Case outgoing_sid Xor &H40, &H7E
                    str_receive_msg = "Ack " + str_receive_msg
                    Form1.TxReplyStr = "Ack " + Form1.TxReplyStr
                    ' 0x62 is the ReadDataByIdentifier reply. The decoder is chosen by the marker
                    ' text in the description of the last read sent.
                    If receive_msg(1) = &H62 Then
                        If InStr(Form1.UDS_sLastTxRdDataByIDDesc, "(ASCII)") Then
                            ' Data starts at TxDL + 1. After the 3-byte request 22 F1 90, the
                            ' reply 62 F1 90 puts its first data byte at index 4.
                            str_receive_msg = str_receive_msg + vbCrLf + UDS_sExtractAscii(receive_msg, TxDL + 1, iRxDL)
                        ElseIf InStr(Form1.UDS_sLastTxRdDataByIDDesc, "(BCD)") Then
                            str_receive_msg = str_receive_msg + vbCrLf + UDS_sExtractBCD(receive_msg, TxDL + 1, iRxDL)
                        Else
                            instruct = Form1.UDS_sLastTxRdDataByIDDesc
                            If InStr(instruct, "(F;") <> 0 _
                                Or InStr(instruct, "(V;") <> 0 _
                                Or InStr(instruct, "(B;") <> 0 Then

                                ' Formula offsets are counted from TxDL, so offset 1 names the
                                ' first data byte.
                                str_receive_msg = str_receive_msg + UDS_sExtractFormula(receive_msg, TxDL, Form1.UDS_sLastTxRdDataByIDDesc)
                            ElseIf Not Form1.boScriptActive Then
                                str_receive_msg = str_receive_msg + vbCrLf
                            End If
                        End If
                    ElseIf receive_msg(1) = &HFA Then
                        str_receive_msg = str_receive_msg + vbCrLf
                        instruct = Form1.UDS_sLastTxRdDataByIDDesc
                        ' For 0xFA replies the description text also selects the decoder. A
                        ' description with none of the three markers adds only the line break.
                        If InStr(Form1.UDS_sLastTxRdDataByIDDesc, "Read Software-EE Sts (Decode)") Then
                            str_receive_msg = str_receive_msg + UDS_sExtractSW_EESts(receive_msg)
                        ElseIf InStr(Form1.UDS_sLastTxRdDataByIDDesc, "(ASCII)") Then
                            str_receive_msg = str_receive_msg + UDS_sExtractAscii(receive_msg, TxDL + 1, iRxDL)
                        ElseIf InStr(Form1.UDS_sLastTxRdDataByIDDesc, "(F;") Then
                            str_receive_msg = str_receive_msg + vbCrLf + UDS_sExtractFormula(receive_msg, TxDL, Form1.UDS_sLastTxRdDataByIDDesc)
                        End If

                    ElseIf receive_msg(1) = &H71 Then
                        str_receive_msg = str_receive_msg + vbCrLf
                        str_receive_msg = str_receive_msg + UDS_sExtractRoutineControlPosRep(receive_msg)
                    ElseIf receive_msg(1) = &H74 Or receive_msg(1) = &H77 Then 'This could be a response to 34 or 36.
                        'we are processing for download binary file. no need display responses here
                    Else
                        If Not Form1.boScriptActive Then
                            str_receive_msg = str_receive_msg + vbCrLf
                        End If
                    End If

                ' Any other SID lands here, including a positive reply to a request other than the
                ' last one sent.
                Case Else
                    str_receive_msg = "Un-Known Message received " + str_receive_msg + vbCrLf
            End Select
            Return str_receive_msg
        Else
            ' On timeout, the SID byte is set to 0xFF so callers testing receive_msg(1) don't see
            ' the previous reply's SID.
            receive_msg(1) = &HFF
            Return "Time Out"
        End If
    End Function
    ''' <summary>
    ''' Renders bytes bStrtPos to DL inclusive as characters in braces; 41 42 gives "ASCII: {AB}".
    ''' Any byte with bit 7 set makes the whole result "".
    ''' </summary>
    Private Function UDS_sExtractAscii(ByRef receive_msg() As Byte, ByVal bStrtPos As Integer, ByVal DL As Integer) As String
        Dim li As Integer = 0
        Dim str0 As String = Space(7) + "ASCII: {"
        For li = bStrtPos To DL
            If (receive_msg(li) And &H80) Then
                Return "" 'this is not an ascii byte. Stop this reply extraction
            Else
                str0 = str0 & Chr(receive_msg(li))
            End If
        Next
        Return str0 & "}" + vbCrLf
    End Function
    ''' <summary>
    ''' Renders bytes bStrtPos to DL as two-digit hex joined by "-"; 20 23 12 gives "BCD:
    ''' {20-23-12}". The dash is left out only before index 4, the first data byte after a 3-byte
    ''' request.
    ''' </summary>
    Private Function UDS_sExtractBCD(ByRef receive_msg() As Byte, ByVal bStrtPos As Integer, ByVal DL As Integer) As String
        Dim li As Integer = 0
        Dim lBcd As Integer = 0
        Dim str0 As String = Space(7) + "BCD: {"
        Dim strTmp As String = ""
        For li = bStrtPos To DL
            If li <> 4 Then 'there's no '-' before the first byte.
                str0 = str0 & "-"
            End If
            strTmp = "00" + Trim(Hex(receive_msg(li)))
            strTmp = Right(strTmp, 2)
            str0 = str0 & strTmp 'convert bye to hex string
        Next
        Return str0 & "}" + vbCrLf
    End Function

    ''' <summary>
    ''' Decodes values from receive_msg according to the description text sF. Each colon-led segment
    ''' reads "Name (F;offset;bytes;formula;unit)", "Name (V;offset;bytes;{k=text|...}" or "Name
    ''' (B;offset;bytes;{bit=name|...}". Offsets count from bStrtPos. Each decoded segment adds one
    ''' indented line, or several for B.
    ''' </summary>
    Private Function UDS_sExtractFormula(ByRef receive_msg() As Byte, ByVal bStrtPos As Integer, ByVal sF As String) As String
        Dim lValid As Boolean
        Dim sTmp As String
        Dim lOpCodeIndx As Integer
        Dim lOpCodeIndxR As Integer
        Dim lOpCodeIndxV As Integer
        Dim lOpCodeIndxB As Integer
        Dim lLst1 As Integer = 0
        Dim lLst2 As Integer = 0
        Dim lRawValue As UInt32 = 0
        Dim lNumOfByte As Integer = 0
        Dim lEqPos As Integer
        Dim lBitCnt As Integer
        Dim lBitMask As Integer
        Dim lTmpStr As String
        Dim lTmpStr2 As String
        Dim lTmpStr3 As String
        Dim lTmpExtract As String
        Dim lTmpFormula As String = ""
        Dim lResult As Decimal = 1
        Dim lLoopIndx As Integer = 0
        Dim lvar() As String
        Dim lTerm() As String
        Dim lBitDef() As String

        Dim lTmpExtractAndConvert As String
        Dim lTmpVarName As String
        Dim lTmpVarStr2 As String
        lValid = False
        ' Narrows sF to the last segment without a marker plus the segments after it. The first
        ' segment is then skipped by starting at the first colon.
        sF = UDS_sExtractRawFormulaStr(sF)

        lTmpFormula = ""
        lOpCodeIndx = 0
        lTmpStr3 = ""
        'Exam each formular F;aa;bb;cc
        lOpCodeIndx = InStr(sF, ":")
        If lOpCodeIndx = 0 Then
            Return ""
        End If
        lTmpStr = Mid(sF, lOpCodeIndx)
        ' Each pass drops the leading character, expected to be the colon, and takes the text up
        ' to ")" as lTmpStr3. The text after ")" is kept for the next pass, and a missing ")"
        ' makes this the last pass.
        Do Until lTmpStr = ""
            lOpCodeIndx = InStr(lTmpStr, ":")
            If lOpCodeIndx = 0 Then Exit Do

            lTmpStr = Mid(lTmpStr, 2)

            lOpCodeIndx = InStr(lTmpStr, ")")
            If lOpCodeIndx = 0 Then
                lTmpStr3 = ""
                lTmpStr = ""
            Else
                lTmpStr3 = Mid(lTmpStr, 1, lOpCodeIndx - 1)
                lTmpStr = Mid(lTmpStr, lOpCodeIndx + 1)
            End If
            lOpCodeIndxR = InStr(lTmpStr3, "(F;")
            lOpCodeIndxV = InStr(lTmpStr3, "(V;")
            lOpCodeIndxB = InStr(lTmpStr3, "(B;")


            ' An F segment needs exactly four fields after "(F;". Otherwise the whole result is
            ' "", discarding lines already built for earlier segments.
            If lOpCodeIndxR Then
                lOpCodeIndx = lOpCodeIndxR
                lTmpVarStr2 = Trim(Mid(lTmpStr3, 1, lOpCodeIndx - 1))
                lTmpExtract = Mid(lTmpStr3, lOpCodeIndx + 3)
                lvar = lTmpExtract.Split(New Char() {";"c})
                If lvar.Length <> 4 Then
                    Return ""
                End If
                lOpCodeIndx = InStr(lTmpExtract, ";")
                lValid = True
                If lvar(0) = "" Or lvar(1) = "" Or lvar(2) = "" Then
                    lValid = False
                End If
                If lValid Then
                    lLst1 = Val(lvar(0))
                    lNumOfByte = Val(lvar(1))
                    lValid = True
                    ' Val reads the offset and byte count. Offset 0, byte count 0, or byte count
                    ' above 4 skips the segment without output. The 4-byte limit keeps the
                    ' combined value within the UInt32.
                    If lLst1 = 0 Or lNumOfByte = 0 Or lNumOfByte > 4 Then
                        lValid = False
                    End If
                    If lValid Then
                        lTmpExtract = ""
                        lRawValue = 0

                        For lLst2 = (bStrtPos + lLst1) To (bStrtPos + lLst1 + lNumOfByte - 1)
                            'get hex byte from buffer & convert byte to hex string
                            lTmpStr2 = "00" + Trim(Hex(receive_msg(lLst2)))
                            lTmpStr2 = Microsoft.VisualBasic.Right(lTmpStr2, 2)
                            lTmpExtract = lTmpExtract & lTmpStr2 'convert to hex string
                            ' Bytes are combined big-endian. Example: 2 bytes 01 2C give lRawValue =
                            ' 0x012C = 300.
                            lRawValue = (lRawValue * &H100&) + receive_msg(lLst2)
                        Next lLst2
                        lvar(2) = Trim(lvar(2))
                        lTmpStr2 = lvar(2).Replace(" ", "")
                        ' The formula "IEEE754", with spaces ignored, decodes the 4 bytes as a
                        ' single-precision float through DoIEEE754.
                        If lTmpStr2 = "IEEE754" Then
                            If lNumOfByte <> 4 Then
                                lTmpStr2 = "** IEEE-754: Supports 32 bits only 仅支持32位 **"
                                lTmpExtractAndConvert = vbCrLf & Space(7) & lTmpVarStr2 & " = " & lTmpStr2
                            Else
                                lTmpStr2 = DoIEEE754(lRawValue, 4 * 8)
                                lTmpExtractAndConvert = vbCrLf & Space(7) & lTmpVarStr2 & " = " & lTmpStr2 & " " & lvar(3)
                            End If
                            lTmpFormula = lTmpFormula & lTmpExtractAndConvert
                        Else
                            ReDim lTerm(0 To 10)
                            lValid = True
                            'check if first char of formula is D
                            If Mid(lvar(2), 1, 1) <> "D" Then
                                lValid = False
                            End If
                            If lValid Then
                                lTerm.Initialize()
                                lTmpExtract = Str(lRawValue)

                                lLoopIndx = 1
                                ' Splits the formula into numbers and operators. "D*0.5-40" with
                                ' raw 300 fills lTerm(1..5) with the raw value, "*", "0.5", "-"
                                ' and "40", and sets lTerm(0) = 5.
                                For lOpCodeIndx = 2 To Len(lvar(2))
                                    lTmpStr2 = Mid(lvar(2), lOpCodeIndx, 1)
                                    If (lTmpStr2 = "*" Or
                                        lTmpStr2 = "/" Or
                                        lTmpStr2 = "+" Or
                                        lTmpStr2 = "-") Then

                                        lTerm(lLoopIndx) = lTmpExtract
                                        lTmpExtract = ""
                                        lLoopIndx += 1
                                        lTerm(lLoopIndx) = lTmpStr2
                                        lLoopIndx += 1
                                    Else
                                        lTmpExtract = lTmpExtract & lTmpStr2
                                    End If
                                Next
                                If lTmpExtract <> "" Then
                                    lTerm(lLoopIndx) = lTmpExtract
                                End If
                                lTerm(0) = lLoopIndx
                                lResult = CDec(lTerm(1))
                                ' Terms are evaluated strictly left to right with no operator
                                ' precedence, so "D+10*2" with raw 5 gives (5 + 10) * 2 = 30.
                                ' Number positions match no Case and are skipped.
                                For lOpCodeIndx = 2 To CInt(lTerm(0))
                                    Select Case lTerm(lOpCodeIndx)
                                        Case "/"
                                            lResult = Convert.ToDecimal(lResult / Val(lTerm(lOpCodeIndx + 1)))
                                        Case "*"
                                            lResult = Convert.ToDecimal(lResult * Val(lTerm(lOpCodeIndx + 1)))
                                        Case "+"
                                            lResult = Convert.ToDecimal(lResult + Val(lTerm(lOpCodeIndx + 1)))
                                        Case "-"
                                            lResult = Convert.ToDecimal(lResult - Val(lTerm(lOpCodeIndx + 1)))
                                    End Select
                                Next lOpCodeIndx
                                lTmpStr2 = Trim(lResult.ToString)
                                ' When the formula has a decimal point and the result lacks one,
                                ' ".0" is added: "D*0.5-40" with raw 300 gives 110, shown as
                                ' "110.0".
                                If InStr(lvar(2), ".") <> 0 And InStr(lTmpStr2, ".") = 0 Then
                                    lTmpStr2 = lTmpStr2 & ".0"
                                End If
                                lTmpExtractAndConvert = vbCrLf & Space(7) & lTmpVarStr2 & " = " &
                                        lTmpStr2 & " " & lvar(3)
                                lTmpFormula = lTmpFormula & lTmpExtractAndConvert
                            End If
                        End If
                    End If
                End If
            ElseIf lOpCodeIndxV Then
                lOpCodeIndx = lOpCodeIndxV
                sTmp = Trim(Mid(lTmpStr3, 1, lOpCodeIndx - 1))
                lTmpExtract = Mid(lTmpStr3, lOpCodeIndx + 3)
                'check for proper formating
                lvar = lTmpExtract.Split(New Char() {";"c})
                If lvar.Length <> 3 Then
                    Return ""
                End If
                lOpCodeIndx = InStr(lTmpExtract, ";")
                lValid = True
                If lvar(0) = "" Or lvar(1) = "" Or lvar(2) = "" Then
                    lValid = False
                End If
                If lValid Then
                    lLst1 = Val(lvar(0))
                    lNumOfByte = Val(lvar(1))
                    lValid = True
                    If lLst1 = 0 Or lNumOfByte = 0 Or lNumOfByte > 4 Then
                        lValid = False
                    End If
                    If lValid Then
                        lTmpExtract = ""
                        lRawValue = 0

                        For lLst2 = (bStrtPos + lLst1) To (bStrtPos + lLst1 + lNumOfByte - 1)
                            'get hex byte from buffer & convert byte to hex string
                            lTmpStr2 = "00" + Trim(Hex(receive_msg(lLst2)))
                            lTmpStr2 = Microsoft.VisualBasic.Right(lTmpStr2, 2)
                            lTmpExtract = lTmpExtract & lTmpStr2 'convert to hex string
                            lRawValue = (lRawValue * &H100&) + receive_msg(lLst2)
                        Next lLst2
                        'found the Variable that equals to extracted value.
                        lTmpExtract = lvar(2)  '  {0=disable|1=enable}
                        lTmpExtract = lTmpExtract.Replace("{", "")
                        lTmpExtract = lTmpExtract.Replace("}", "")

                        lvar = lTmpExtract.Split(New Char() {"|"c})
                        lLst1 = UBound(lvar)
                        ' The raw value, as trimmed decimal text, is compared to each key as text.
                        ' With raw 1 and {0=disable|1=enable}, the line reads "Name = enable", and
                        ' the first matching key wins.
                        lTmpExtract = Trim(Str(lRawValue))
                        For lLst2 = 0 To lLst1
                            lTmpStr2 = lvar(lLst2)

                            'split string to varaible name and value
                            lEqPos = InStr(lTmpStr2, "=")
                            lTmpVarName = Trim(Mid(lTmpStr2, 1, lEqPos - 1))
                            lTmpVarStr2 = Trim(Mid(lTmpStr2, lEqPos + 1))

                            'find match value
                            If lTmpExtract = lTmpVarName Then
                                lTmpExtractAndConvert = vbCrLf + Space(7) + sTmp + " = " + lTmpVarStr2
                                lTmpFormula = lTmpFormula + lTmpExtractAndConvert
                                Exit For
                            End If
                        Next lLst2
                        ' The counter passes lLst1 only when the loop ran to the end without Exit
                        ' For, so no key matched.
                        If lLst2 > lLst1 Then
                            lTmpFormula += vbCrLf + Space(7) + sTmp + " = Undefine 未定义"
                        End If
                    End If
                End If
            ElseIf lOpCodeIndxB Then
                lOpCodeIndx = lOpCodeIndxB
                'get Variable Name
                lTmpVarName = Trim(Mid(lTmpStr3, 1, lOpCodeIndx - 1))
                'Bit Format
                lTmpExtract = Mid(lTmpStr3, lOpCodeIndx + 3)
                'check for proper formating
                lvar = lTmpExtract.Split(New Char() {";"c})
                If lvar.Length <> 3 Then
                    Return ""
                End If
                lOpCodeIndx = InStr(lTmpExtract, ";")
                lValid = True
                If lvar(0) = "" Or lvar(1) = "" Or lvar(2) = "" Then
                    lValid = False
                End If
                If lValid Then
                    lLst1 = Val(lvar(0))
                    lNumOfByte = Val(lvar(1))
                    lValid = True
                    If lLst1 = 0 Or lNumOfByte = 0 Or lNumOfByte > 4 Then
                        lValid = False
                    End If
                    If lValid Then
                        lTmpExtract = ""
                        lRawValue = 0

                        For lLst2 = (bStrtPos + lLst1) To (bStrtPos + lLst1 + lNumOfByte - 1)
                            'get hex byte from buffer & convert byte to hex string
                            lTmpStr2 = "00" + Trim(Hex(receive_msg(lLst2)))
                            lTmpStr2 = Microsoft.VisualBasic.Right(lTmpStr2, 2)
                            lTmpExtract = lTmpExtract & lTmpStr2 'convert to hex string
                            lRawValue = (lRawValue * &H100&) + receive_msg(lLst2)
                        Next lLst2
                        lTmpExtract = lvar(2)
                        lTmpExtract = lTmpExtract.Replace("{", "")
                        lTmpExtract = lTmpExtract.Replace("}", "")

                        lvar = lTmpExtract.Split(New Char() {"|"c})
                        lLst1 = UBound(lvar)
                        lTmpExtract = vbCrLf & Space(7) & lTmpVarName
                        For lLst2 = 0 To lLst1
                            lTmpStr2 = Trim(lvar(lLst2))
                            'split string to bit number and bit name
                            lBitDef = lTmpStr2.Split(New Char() {"="c})
                            lBitCnt = UBound(lBitDef)
                            If lBitCnt = 1 Then
                                ' The number before '=' is the bit position in the extracted
                                ' value, and the printed "bitN" names it. Example: "{15=Fault}"
                                ' tests 0x8000 and prints " - bit 15: Fault".
                                ' Entries without exactly one '=' are skipped.
                                lBitMask = Convert.ToInt32(lBitDef(0))
                                lBitMask = 1 << lBitMask
                                lTmpExtract = lTmpExtract & vbCrLf & Space(7) & " - bit" & Str(Convert.ToInt32(lBitDef(0))) & ": " & Trim(lBitDef(1))
                                If (lRawValue And lBitMask) <> 0 Then
                                    lTmpExtract = lTmpExtract & " = 1"
                                Else
                                    lTmpExtract = lTmpExtract & " = 0"
                                End If
                            End If
                        Next lLst2
                        lTmpFormula = lTmpFormula & lTmpExtract
                    End If
                End If
            End If
        Loop
        ' Returns every segment's lines plus a final line break. It returns "" only when there is
        ' no colon or a segment has the wrong field count.
        Return lTmpFormula + vbCrLf
    End Function
    ''' <summary>
    ''' Splits F on ":" and scans back from the last segment for the last one containing none of
    ''' "(F;", "(V;" or "(B;". That segment and all after it are rejoined with ":", so "A:B:Volt
    ''' (F;1;2;D;V)" becomes "B:Volt (F;1;2;D;V)".
    ''' </summary>
    Public Function UDS_sExtractRawFormulaStr(ByVal F As String) As String
        Dim lTmp_Str As String = ""
        Dim lvar As String() = F.Split(New Char() {":"c})
        Dim lOpCodeIndx As Integer
        Dim lLst1 As Integer
        Dim lValueB As String
        Dim lLst2 As Integer = UBound(lvar)
        For lOpCodeIndx = lLst2 To 0 Step -1
            lValueB = lvar(lOpCodeIndx)
            If InStr(lValueB, "(F;") = 0 And InStr(lValueB, "(V;") = 0 And InStr(lValueB, "(B;") = 0 Then
                Exit For
            End If
        Next
        For lLst1 = lOpCodeIndx To lLst2
            lValueB = lvar(lLst1)
            lTmp_Str = lTmp_Str & lValueB & ":"
        Next lLst1
        ' Removes the trailing colon left by the join.
        lTmp_Str = Mid(lTmp_Str, 1, Len(lTmp_Str) - 1)
        UDS_sExtractRawFormulaStr = lTmp_Str
    End Function
    ''' <summary>
    ''' Decodes a fixed layout starting at byte 3 into software version, EEPROM version, EEPROM
    ''' checksum and ROM checksum status, ending with a line break.
    ''' </summary>
    Private Function UDS_sExtractSW_EESts(ByRef receive_msg() As Byte) As String
        Dim lStr As String = ""
        Dim lTmp As String = ""
        lStr = "       SW: V"
        ' Software version: bytes 3 to 6 as eight hex digits, then "." and byte 7 in hex.
        lTmp = Microsoft.VisualBasic.Right("00" + Hex(receive_msg(3)), 2)
        lStr = lStr + lTmp
        lTmp = Microsoft.VisualBasic.Right("00" + Hex(receive_msg(4)), 2)
        lStr = lStr + lTmp
        lTmp = Microsoft.VisualBasic.Right("00" + Hex(receive_msg(5)), 2)
        lStr = lStr + lTmp
        lTmp = Microsoft.VisualBasic.Right("00" + Hex(receive_msg(6)), 2)
        lStr = lStr + lTmp + "."
        lTmp = Microsoft.VisualBasic.Right("00" + Hex(receive_msg(7)), 2)
        lStr = lStr + lTmp + ",  EE: V"
        ' EEPROM version is shown in decimal, with byte 9 padded to two digits: bytes 2 and 5 give
        ' "V2.05".
        lTmp = receive_msg(8).ToString
        lStr = lStr + lTmp + "."
        lTmp = receive_msg(9).ToString
        If Len(lTmp) = 1 Then lTmp = "0" + lTmp
        lStr = lStr + lTmp + ",  EE Chksums: "
        ' Byte 11 is printed before byte 10, and only "0000" counts as no error.
        lTmp = Microsoft.VisualBasic.Right("00" + Hex(receive_msg(11)), 2)
        lTmp = lTmp + Microsoft.VisualBasic.Right("00" + Hex(receive_msg(10)), 2)
        lStr = lStr + lTmp
        If lTmp = "0000" Then
            lStr = lStr + "(No Error)"
        Else
            lStr = lStr + "(Error)"
        End If
        lStr = lStr + ",  ROM Chksums: "
        ' The ROM status byte reads 00 as no error, 01 as scan in progress, and anything else as
        ' an error.
        lTmp = Microsoft.VisualBasic.Right("00" + Hex(receive_msg(12)), 2)
        lStr = lStr + lTmp
        If lTmp = "00" Then
            lStr = lStr + "(No Error)"
        ElseIf lTmp = "01" Then
            lStr = lStr + "(Scan in progress)"
        Else
            lStr = lStr + "(Error)"
        End If
        Return lStr + vbCrLf
    End Function

    ''' <summary>
    ''' Describes a RoutineControl reply. Byte 2 is the sub-function (1 start, 2 stop, 3 results),
    ''' bytes 3 and 4 the routine ID as four hex digits, and byte 5 the status, compared against the
    ''' Flash constants. Unlike the other decoders, the text ends without a line break.
    ''' </summary>
    Private Function UDS_sExtractRoutineControlPosRep(ByRef receive_msg() As Byte) As String
        Dim lStr As String = Space(7)
        Dim lTmp As String
        Dim lTmp2 As String
        lTmp = "00" & Hex(receive_msg(3))
        lTmp = Microsoft.VisualBasic.Right(lTmp, 2)
        lTmp2 = "00" & Hex(receive_msg(4))
        lTmp2 = Microsoft.VisualBasic.Right(lTmp2, 2)
        If receive_msg(2) = 1 Then
            lStr = lStr + "startRoutine status for ID "
        ElseIf receive_msg(2) = 2 Then
            lStr = lStr + "stopRoutine status for ID "
        ElseIf receive_msg(2) = 3 Then
            lStr = lStr + "requestRoutineResults status for ID "
        Else
            lStr = lStr + "Unknown subFunction for ID "
        End If
        lStr = lStr + lTmp + lTmp2 + " = "
        Select Case receive_msg(5)
            Case Flash.mFA_bRoutineStartResultOK
                lStr = lStr + "Routine Start Successfully"
            Case Flash.mFA_bRoutineCompleted
                lStr = lStr + "Routine Completed"
            Case Flash.mFA_bRoutineInProgress
                lStr = lStr + "Routine In Progress"
            Case Flash.mFA_bRoutineStopped
                lStr = lStr + "Routine Stopped"
            Case Flash.mFA_bRoutineFailureOrNotRun
                lStr = lStr + "Routine Failure or Routine Not Run"
            Case Else
                lStr = lStr + "Unknown Routine Status"
        End Select
        Return lStr
    End Function

    ''' <summary>
    ''' Builds two renderings of the reply. The returned one is a hex dump with an ASCII column,
    ''' wrapped every 16 columns. The plain hex one is stored in Form1.TxReplyStr. Both start with
    ''' "&gt;&gt;" and the length, taken from Form1.UDS_iRxDataLen.
    ''' </summary>
    Private Function Get_Message_String(ByVal msg_buffer() As Byte) As String
        Dim loop_index As Integer
        Dim char_string As String = Space(3)
        Dim tmp_string As String
        Dim return_string As String = ">>"
        Dim receive_msg_str As String = ">>"
        Dim iRxDL As Integer
        ' Lengths below 255 take two hex digits after two spaces, and longer ones take four, so
        ' both forms are four characters wide.
        If Form1.UDS_iRxDataLen < 255 Then
            tmp_string = Space(2) + Form1.UDS_iRxDataLen.ToString("X2")
        Else
            tmp_string = Form1.UDS_iRxDataLen.ToString("X4")
        End If
        return_string = return_string + " " + tmp_string
        receive_msg_str = receive_msg_str + " " + tmp_string

        ' iRxDL counts columns on the current row. It starts at 1 because the length fills the
        ' first column, so the first row holds 15 data bytes and later rows hold 16.
        iRxDL = 1
        For loop_index = 1 To Form1.UDS_iRxDataLen
            tmp_string = "00" + Hex(msg_buffer(loop_index))
            tmp_string = " " + tmp_string.Substring(tmp_string.Length - 2)
            receive_msg_str = receive_msg_str + tmp_string
            ' Bytes outside printable ASCII 32 to 126 appear as "." in the character column.
            If (msg_buffer(loop_index) < 32) Or (msg_buffer(loop_index) > 126) Then
                char_string = char_string & "."
            Else
                char_string = char_string & Chr(msg_buffer(loop_index))
            End If
            iRxDL = iRxDL + 1
            If iRxDL = 16 Then
                ' A full row gets its character column, a line break and an 8-space indent. Then
                ' the column count restarts.
                tmp_string = tmp_string + char_string + vbCrLf + Space(8)
                char_string = Space(3)
                iRxDL = 0
            End If
            return_string = return_string + tmp_string
        Next
        ' Pads the last partial row so its character column lines up. For example, 3 data bytes
        ' leave iRxDL = 4 and add 36 spaces.
        char_string = Space((16 - iRxDL) * 3) + char_string
        ' A reply with length byte below 8 and SID 0x7F gets no character column.
        If msg_buffer(0) < 8 And msg_buffer(1) = &H7F Then   'this is a potential NAK
            return_string = return_string + " "
        Else
            return_string = return_string + char_string + " "
        End If

        Form1.TxReplyStr = receive_msg_str
        Return return_string
    End Function
    ''' <summary>
    ''' Lists the name and state of each status bit enabled in bReportMask, using names 1 to 8 of
    ''' Form1.UDS_abDTCStatus for bits 0 to 7. For example, value 0x09 with mask 0x0B gives
    ''' name1=True, name2=False, name4=True. A status of 0 prints only name 0.
    ''' </summary>
    Private Function Check_DTC_Status(ByVal value As Byte, ByVal bReportMask As Byte) As String
        Dim selector As Byte
        Dim list_index As Integer
        Dim ReportBit As Integer
        Dim return_string As String = "DTC Status: "
        list_index = 0
        ReportBit = 0
        If value = 0 Then
            return_string = return_string + Form1.UDS_abDTCStatus(0)
            Return return_string
        End If
        selector = 1
        For list_index = 1 To 8
            If (bReportMask And selector) <> 0 Then
                return_string = return_string + Form1.UDS_abDTCStatus(list_index)
                If (value And selector) <> 0 Then
                    return_string = return_string + "=True, "
                Else
                    return_string = return_string + "=False, "
                End If
            End If
            ' Doubling stops at 128 because 256 doesn't fit in the Byte selector.
            If selector < 128 Then selector = selector * 2
        Next
        Return return_string
    End Function

    ''' <summary>
    ''' Looks up the response code in byte 3 among the options of the first NAK data entry. The loop
    ''' doesn't stop at a match, so the last matching name wins. Form1.UDS_sNakExtraTxt is appended
    ''' only when a name was found.
    ''' </summary>
    Private Function Get_NAK_Response(ByVal msg_buffer() As Byte) As String
        Dim boflag As Boolean = False
        Dim Current_NAK_code As String = ""
        Dim NRC_Order As Integer
        For NRC_Order = 0 To data_layer.Get_NAK_Data.Item(0).DSD_Options.Count - 1
            If msg_buffer(3) = data_layer.Get_NAK_Data.Item(0).DSD_Options(NRC_Order).DOD_Value Then
                Current_NAK_code = "(" + data_layer.Get_NAK_Data.Item(0).DSD_Options(NRC_Order).DOD_Name + ")"
                boflag = True
            End If
        Next
        If Not boflag Then
            Current_NAK_code = "(NAK Code Undefine)"
        Else
            Current_NAK_code = Current_NAK_code + Form1.UDS_sNakExtraTxt
        End If
        Return Current_NAK_code
    End Function
    Public Function get_Busy_Flag() As Boolean
        Return isBusy
    End Function
    ''' <summary>
    ''' Decodes a 32-bit single-precision pattern by hand: the sign from bit 31, the exponent from
    ''' bits 23 to 30 minus 127, and the fraction bits added to an implicit 1. For example,
    ''' 0x40A00000 has exponent 129 - 127 = 2 and only bit 21 set, giving 1.25 * 4 = 5, shown as
    ''' "5.0".
    ''' </summary>
    Function DoIEEE754(ByVal HexVal As Long, ByVal NumOfBit As Integer) As String
        Dim lWeight As Double
        Dim e As Double
        Dim b As Integer
        Dim temp As Double
        Dim x As Double
        Dim lMsgStr As String = ""
        temp = 0.0
        b = 0
        Dim n As Integer
        If (HexVal And &H80000000) = 0 Then
            n = 0
        Else
            n = 1
        End If
        e = (HexVal And &H7F800000) >> 23
        e = e - 127     'e-bias
        e = 2 ^ e

        x = 1.0
        lWeight = 0.5
        ' For 32 bits the scan starts at 2 ^ 22, the top fraction bit, with weight 0.5. Each lower
        ' bit adds half the previous weight.
        b = 2 ^ (NumOfBit - 10)
        Do While b <> 0
            If (HexVal And b) <> 0 Then
                x = x + lWeight
            End If
            b = b >> 1
            lWeight = lWeight / 2
        Loop
        x = x * e
        x = (1 - 2 * n) * x
        lMsgStr = Trim(x.ToString)
        ' Whole numbers get ".0" so the value always shows a decimal point.
        If InStr(lMsgStr, ".") = 0 Then
            lMsgStr = lMsgStr & ".0"
        End If
        DoIEEE754 = lMsgStr

    End Function
End Class
