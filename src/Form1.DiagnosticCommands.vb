' Builds UDS diagnostic requests from the form's controls, sends them through process_layer and
' prints each request and reply in RichTextBox_Result. ExecuteCommand packs the length byte, the
' service ID and the non-empty option boxes into frm1_abDirectCmdBuffer, then calls SendCmdString.
' The session start and stop buttons fill that buffer directly and call SendCmdString without
' going through ExecuteCommand. Option bytes are typed in or toggled bit by bit through forty
' checkboxes, and any option box edit recomputes the length byte. A positive reply that carries a
' seed for the selected seed type is copied to txtSeed and passed to GetObvavexKeyFromSeed.
Imports canlibCLSNET
Imports System
Imports System.IO
Imports System.Windows.Forms

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the service name plus option description from the last ExecuteCommand. It is cleared
    ''' before each ExecuteCommand send and left empty when UDS_Diag_Button was set.
    ''' </summary>
    Public UDS_sLastTxRdDataByIDDesc As String
    ''' <summary>
    ''' Tester-present counter. Enabling tester present resets it to 0, and SendCmdString raises it
    ''' to at least half of UDS_bTesterPresentIntervalTime on every send.
    ''' </summary>
    Public UDS_bTesterPresentTimer500ms As Integer
    Public UDS_bTesterPresentIntervalTime As Integer

    ''' <summary>
    ''' Sends the request buffer with Execute_Command and returns reply text with Read_Message,
    ''' which SendCmdString shows.
    ''' </summary>
    Private process_layer As UDS_Process_Layer

    ''' <summary>
    ''' An empty name blocks ExecuteCommand and Start_Diagnostic with a message box.
    ''' </summary>
    Dim UDS_Diag_INI_File_Name As String
    ''' <summary>
    ''' When true, ExecuteCommand skips the service-selection check and the description logging,
    ''' then clears the flag. The session buttons and Stop set it.
    ''' </summary>
    Dim UDS_Diag_Button As Boolean
    Private UDS_Diag_Command As ArrayList
    Private UDS_Diag_Is_5Baud As Boolean
    Private UDS_Diag_Is_Fast As Boolean
    Private UDS_Diag_Comm_IsStarted As Boolean

    ''' <summary>
    ''' Every send path here checks this first and only writes an offline notice when it is false.
    ''' </summary>
    Public isOnline As Boolean

    Public AboutBox1 As AboutBox
    ''' <summary>
    ''' Request layout: element 0 is the count of bytes that follow, element 1 is the service ID,
    ''' and data bytes start at element 2. SendCmdString prints elements 0 through the value of
    ''' element 0.
    ''' </summary>
    Public frm1_abDirectCmdBuffer() As Integer
    Public frm1_abRxBufTemp As Byte()
    Public frm1_abRdEEMemBuffer As Byte()
    Public frm1_abWrtEEMemBuffer As Byte()
    Public UDS_abSupplierAccessCode As Byte()
    Public UDS_abDTCStatus As String()
    Public UDS_iRxDataLen As Integer
    Public InitFileSaveDirectory As String
    Public UDSWorkFolder As String
    Public UDS_nVersion As String
    Public RootDir As String
    Public UDSDatFileName As String
    Public fileDeviceDataDir As String

    Public TxReplyStr As String
    Public TxReplyStrLast As String = ""
    Public UDS_sNakExtraTxt As String = ""
    Private Strip_Command As String

    ' ~~~~ Entry for UDS Basic Option Label ~~~~
    Private Sub UDS_vFillOptionData(ByVal p As Integer, ByVal Data As String, ByVal DL As Integer)
        ' Writes a hex value into consecutive option boxes starting at index p, using as many
        ' two-digit boxes as DL bits need (8 to 32). For example, Data "1A2B" is padded to
        ' "00000000001A2B" and cut to "00001A2B". With DL=16 the first two checks fail, box p gets
        ' "1A" and box p+1 gets "2B". With DL=8 only box p is written, with "2B".
        Dim DLFlag As Integer = 0
        Dim i As Integer = 0
        Dim UDS_DT_Str As String = ""

        UDS_DT_Str = "0000000000" + Data
        UDS_DT_Str = Strings.Right(UDS_DT_Str, 8)

        If (DL = 32) Then
            UDS_Diag_Option_Data(p).Text = Mid(UDS_DT_Str, 1, 2)
            p = p + 1
        End If
        If (DL >= 24) Then
            UDS_Diag_Option_Data(p).Text = Mid(UDS_DT_Str, 3, 2)
            p = p + 1
        End If
        If (DL >= 16) Then
            UDS_Diag_Option_Data(p).Text = Mid(UDS_DT_Str, 5, 2)
            p = p + 1
        End If
        UDS_Diag_Option_Data(p).Text = Mid(UDS_DT_Str, 7, 2)

    End Sub

    ''' <summary>
    ''' Each of the forty option checkboxes flips one bit of one option byte. Boxes 1-8 act on
    ''' %option1, 9-16 on %option2, and so on up to %option5. Within a group the masks run &amp;H1
    ''' to &amp;H40 and then BITMASK. Only this first box also hides the EEPROM data panel.
    ''' </summary>
    Private Sub CB_Options1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options1.CheckedChanged
        gbEEDataAccess.Visible = False
        CB_OptionsBitPosSet("%option1", &H1)
    End Sub
    Private Sub CB_Options2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options2.CheckedChanged
        CB_OptionsBitPosSet("%option1", &H2)
    End Sub
    Private Sub CB_Options3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options3.CheckedChanged
        CB_OptionsBitPosSet("%option1", &H4)
    End Sub
    Private Sub CB_Options4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options4.CheckedChanged
        CB_OptionsBitPosSet("%option1", &H8)
    End Sub
    Private Sub CB_Options5_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options5.CheckedChanged
        CB_OptionsBitPosSet("%option1", &H10)
    End Sub
    Private Sub CB_Options6_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options6.CheckedChanged
        CB_OptionsBitPosSet("%option1", &H20)
    End Sub
    Private Sub CB_Options7_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options7.CheckedChanged
        CB_OptionsBitPosSet("%option1", &H40)
    End Sub
    Private Sub CB_Options8_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options8.CheckedChanged
        CB_OptionsBitPosSet("%option1", BITMASK)
    End Sub
    Private Sub CB_Options9_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options9.CheckedChanged
        CB_OptionsBitPosSet("%option2", &H1)
    End Sub
    Private Sub CB_Options10_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options10.CheckedChanged
        CB_OptionsBitPosSet("%option2", &H2)
    End Sub
    Private Sub CB_Options11_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options11.CheckedChanged
        CB_OptionsBitPosSet("%option2", &H4)
    End Sub
    Private Sub CB_Options12_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options12.CheckedChanged
        CB_OptionsBitPosSet("%option2", &H8)
    End Sub
    Private Sub CB_Options13_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options13.CheckedChanged
        CB_OptionsBitPosSet("%option2", &H10)
    End Sub
    Private Sub CB_Options14_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options14.CheckedChanged
        CB_OptionsBitPosSet("%option2", &H20)
    End Sub
    Private Sub CB_Options15_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options15.CheckedChanged
        CB_OptionsBitPosSet("%option2", &H40)
    End Sub
    Private Sub CB_Options16_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options16.CheckedChanged
        CB_OptionsBitPosSet("%option2", BITMASK)
    End Sub
    Private Sub CB_Options17_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options17.CheckedChanged
        CB_OptionsBitPosSet("%option3", &H1)
    End Sub
    Private Sub CB_Options18_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options18.CheckedChanged
        CB_OptionsBitPosSet("%option3", &H2)
    End Sub
    Private Sub CB_Options19_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options19.CheckedChanged
        CB_OptionsBitPosSet("%option3", &H4)
    End Sub
    Private Sub CB_Options20_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options20.CheckedChanged
        CB_OptionsBitPosSet("%option3", &H8)
    End Sub
    Private Sub CB_Options21_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options21.CheckedChanged
        CB_OptionsBitPosSet("%option3", &H10)
    End Sub
    Private Sub CB_Options22_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options22.CheckedChanged
        CB_OptionsBitPosSet("%option3", &H20)
    End Sub
    Private Sub CB_Options23_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options23.CheckedChanged
        CB_OptionsBitPosSet("%option3", &H40)
    End Sub
    Private Sub CB_Options24_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options24.CheckedChanged
        CB_OptionsBitPosSet("%option3", BITMASK)
    End Sub
    Private Sub CB_Options25_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options25.CheckedChanged
        CB_OptionsBitPosSet("%option4", &H1)
    End Sub
    Private Sub CB_Options26_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options26.CheckedChanged
        CB_OptionsBitPosSet("%option4", &H2)
    End Sub
    Private Sub CB_Options27_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options27.CheckedChanged
        CB_OptionsBitPosSet("%option4", &H4)
    End Sub
    Private Sub CB_Options28_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options28.CheckedChanged
        CB_OptionsBitPosSet("%option4", &H8)
    End Sub
    Private Sub CB_Options29_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options29.CheckedChanged
        CB_OptionsBitPosSet("%option4", &H10)
    End Sub
    Private Sub CB_Options30_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options30.CheckedChanged
        CB_OptionsBitPosSet("%option4", &H20)
    End Sub
    Private Sub CB_Options31_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options31.CheckedChanged
        CB_OptionsBitPosSet("%option4", &H40)
    End Sub
    Private Sub CB_Options32_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options32.CheckedChanged
        CB_OptionsBitPosSet("%option4", BITMASK)
    End Sub
    Private Sub CB_Options33_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options33.CheckedChanged
        CB_OptionsBitPosSet("%option5", &H1)
    End Sub
    Private Sub CB_Options34_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options34.CheckedChanged
        CB_OptionsBitPosSet("%option5", &H2)
    End Sub
    Private Sub CB_Options35_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options35.CheckedChanged
        CB_OptionsBitPosSet("%option5", &H4)
    End Sub
    Private Sub CB_Options36_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options36.CheckedChanged
        CB_OptionsBitPosSet("%option5", &H8)
    End Sub
    Private Sub CB_Options37_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options37.CheckedChanged
        CB_OptionsBitPosSet("%option5", &H10)
    End Sub
    Private Sub CB_Options38_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options38.CheckedChanged
        CB_OptionsBitPosSet("%option5", &H20)
    End Sub
    Private Sub CB_Options39_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options39.CheckedChanged
        CB_OptionsBitPosSet("%option5", &H40)
    End Sub
    Private Sub CB_Options40_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CB_Options40.CheckedChanged
        CB_OptionsBitPosSet("%option5", BITMASK)
    End Sub

    ''' <summary>
    ''' Finds which option box holds the byte named sOptStr by scanning the selected service's
    ''' DSD_Message list. The last matching index wins, and with no match the index stays 0. The bit
    ''' is XOR-toggled, so checking and unchecking both flip it.
    ''' </summary>
    Private Sub CB_OptionsBitPosSet(ByVal sOptStr As String, ByVal bBit As Byte)
        Dim i As Integer = 0
        Dim tmp As String = ""
        Dim byteValue As Integer
        Dim strCBValue As String

        For i = 0 To ComBox_Service_ID.SelectedItem.DSD_Message.Length - 1
            If ComBox_Service_ID.SelectedItem.DSD_Message(i).Equals(sOptStr) Then
                byteValue = i
            End If
        Next

        strCBValue = UDS_Diag_Option_Data(byteValue).Text
        ' An empty box counts as 00 so the toggle still yields a byte.
        If strCBValue = "" Then
            strCBValue = "0"
        End If
        ' Example: "0F" Xor &H20 = &H2F, so Hex gives "2F", tmp is "02F" and the last two
        ' characters "2F" are kept. For "05" Xor &H4 = 1, tmp is "01". The leading "0" pads
        ' single-digit results. Non-hex text makes Convert.ToByte throw.
        tmp = "0" + Hex((System.Convert.ToByte(strCBValue, 16) Xor bBit))

        UDS_Diag_Option_Data(byteValue).Text = tmp.Substring(tmp.Length - 2, 2)

    End Sub

    ''' <summary>
    ''' Clears the flag so ExecuteCommand performs its selection check and logs the service
    ''' description.
    ''' </summary>
    Private Sub BTN_ExecuteCommand_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_ExecuteCommand.Click
        UDS_Diag_Button = False
        ExecuteCommand()

    End Sub


    ''' <summary>
    ''' Packs the request from the form and hands it to SendCmdString. The format byte comes from
    ''' TB_FormatByte, which Calculate_Data_Length keeps equal to the filled option count plus one
    ''' for the service ID.
    ''' </summary>
    Public Sub ExecuteCommand()
        Dim i As Integer
        Dim sSendMess As String
        Dim byteIndex As Integer

        If isOnline = False Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        If UDS_Diag_INI_File_Name.Equals("") Then
            MessageBox.Show("Please Choose a INI file before run the diagnostic session", "INI file required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The selection check only applies to user-driven sends. Callers that set UDS_Diag_Button
        ' bypass it.
        If UDS_Diag_Button = False Then
            If ComBox_Service_ID.SelectedIndex = -1 Then                        ' Checking bef transmit
                Exit Sub
            End If
        End If

        byteIndex = 2
        frm1_abDirectCmdBuffer(0) = System.Convert.ToByte(TB_FormatByte.Text, 16)
        frm1_abDirectCmdBuffer(1) = System.Convert.ToByte(TB_ServiceID.Text, 16)

        ' Empty option boxes are skipped and later ones shift down. Boxes "01", "" and "FF" become
        ' buffer(2)=01 and buffer(3)=FF. Any non-hex text makes Convert.ToByte throw.
        For i = 0 To UDS_Diag_Option_Data.Count - 1
            If Not UDS_Diag_Option_Data.Item(i).Text.Equals("") Then
                frm1_abDirectCmdBuffer(byteIndex) = System.Convert.ToByte(UDS_Diag_Option_Data.Item(i).Text, 16)
                byteIndex = byteIndex + 1
            End If
        Next i

        UDS_sLastTxRdDataByIDDesc = ""
        If UDS_Diag_Button = True Then
            UDS_Diag_Button = False
        Else
            sSendMess = ComBox_Service_ID.SelectedItem.DSD_Name.ToString()       ' Obtain the DSD name
            UDS_sLastTxRdDataByIDDesc = sSendMess
            ' A length byte above 7 cannot fit a single CAN frame under ISO-TP, so the log marks
            ' it as multi-frame.
            If (frm1_abDirectCmdBuffer(0) > 7) Then
                sSendMess = sSendMess + " (Multi-Frame)"
            End If

            RichTextBox_Result.AppendText(sSendMess)

            ' Logs one line per visible data-option combo box with the DOD_Name of its selected
            ' item. A visible combo with no selection would fail on SelectedItem.
            For i = 0 To UDS_Diag_ComboBox_Data.Count - 1
                If (UDS_Diag_ComboBox_Data(i).Visible) Then
                    sSendMess = " -" + UDS_Diag_ComboBox_Data.Item(i).SelectedItem.DOD_Name.ToString()
                    RichTextBox_Result.AppendText(sSendMess + vbCrLf)
                End If
            Next i
            ' Appends whatever sSendMess last held. That is the last visible combo's " -name"
            ' text, or the service name with any multi-frame suffix when no combo is visible.
            If UDS_sLastTxRdDataByIDDesc <> "" Then
                UDS_sLastTxRdDataByIDDesc = UDS_sLastTxRdDataByIDDesc + sSendMess
            End If
        End If

        SendCmdString()

    End Sub


    ''' <summary>
    ''' Echoes the request, nudges the tester-present counter, transmits through process_layer and
    ''' reads replies until one is not a 0x78 response-pending NAK. Flash_vUpdateECUReplyStr
    ''' receives each final reply, and a seed reply also feeds the key calculation.
    ''' </summary>
    Public Sub SendCmdString()
        Dim i As Integer
        Dim iFrameLen As Integer
        Dim iNumOfBytes As Integer
        Dim Status As Boolean
        Dim sResp As String
        Dim abTmp As String
        Dim abOutgoingData As String
        Dim message As String
        Dim caption As String
        Dim seedtypestr As String
        Dim seedstr As String
        Dim iIndex As Integer


        'Display the hex output value based on the user's selection.
        If CB_Show_CAN.Checked = True Then          'User request to see the CAN ID
            ' Get_OutGoing_Can_Msg formats the whole buffer as CAN frames, and its text is
            ' appended as-is.
            abOutgoingData = Get_OutGoing_Can_Msg(frm1_abDirectCmdBuffer)
            RichTextBox_Result.AppendText(abOutgoingData)
        Else
            RichTextBox_Result.AppendText("Req >>   ")
            abOutgoingData = ""
            ' Prints buffer(0)+1 bytes as comma-separated hex. iFrameLen starts at 1 and reaches
            ' 17 after 16 bytes, when a line break and 10 spaces are inserted and the count
            ' restarts.
            iFrameLen = 1
            For i = 0 To frm1_abDirectCmdBuffer(0)
                abTmp = frm1_abDirectCmdBuffer(i).ToString("X2")
                abOutgoingData = abOutgoingData + abTmp
                If i <> frm1_abDirectCmdBuffer(0) Then
                    abOutgoingData = abOutgoingData + ","
                End If
                iFrameLen = iFrameLen + 1
                If iFrameLen = 17 Then
                    iFrameLen = 1
                    abOutgoingData = abOutgoingData + vbCrLf + Space(10)
                End If
            Next
            ' The truncation applies only in the plain hex view and counts characters, not bytes.
            If (chkboxSuppressLongDispStr.Checked = True) AndAlso (Len(abOutgoingData) > 200) Then
                abOutgoingData = Mid(abOutgoingData, 1, 200) + " " + "....." 'if user request to display less than one frame
            End If
            RichTextBox_Result.AppendText(abOutgoingData)
        End If

        ' Raises the counter to half the interval when it is lower. With an interval of 20, a
        ' counter of 3 becomes 10 while a counter of 15 is left alone. Because the division yields
        ' a Double, odd intervals are rounded when stored into the Integer.
        If (UDS_bTesterPresentTimer500ms < (UDS_bTesterPresentIntervalTime / 2)) Then     ' User is sending data so keep the tester present in last 500msec of timeout
            UDS_bTesterPresentTimer500ms = (UDS_bTesterPresentIntervalTime / 2)
        End If


        RichTextBox_Result.AppendText(vbCrLf)
        ' TxReplyStr is cleared before each transmit.
        TxReplyStr = ""
        If (process_layer.Execute_Command(frm1_abDirectCmdBuffer) = True) Then
            Do
                Status = False                                                              ' if reply with 0x78 set true and read again
                ' Reloaded on each pass because the seed branch reuses iNumOfBytes as a seed
                ' count.
                iNumOfBytes = frm1_abDirectCmdBuffer(0)

                sResp = process_layer.Read_Message(frm1_abRxBufTemp, iNumOfBytes)           ' 7 Bytes of telegram is already stripped
                ' Only this exact prefix, a response-pending NAK to service 36, repeats the read.
                ' Any other NAK falls through and is shown like a normal reply.
                If Mid$(sResp, 1, 18) = "Nak >> 03 7F 36 78" Then
                    Status = True
                Else
                    ' put the UDS response to string for flash ECU reply
                    Call Flash_vUpdateECUReplyStr(sResp)

                    RichTextBox_Result.AppendText(sResp + vbCrLf)

                    ' After "Ack >> " is stripped, the reply starts with a length byte, then 67
                    ' and the seed type. A reply whose length byte is 06 gives 06 - 2 = 4 seed
                    ' bytes, because 67 and the seed type are not seed bytes.
                    If (Mid$(sResp, 1, 7) = "Ack >> ") Then
                        seedtypestr = Trim(CStr(comboSeedType.SelectedItem))
                        sResp = Trim(Mid(sResp, 7, Len(sResp) - 7))
                        abTmp = Mid(sResp, 4, 5)
                        If abTmp = "67 " + seedtypestr Then ' Satisfy this, we know this has seed for key 
                            iNumOfBytes = ("&H" + Mid(sResp, 1, 2)) - 2
                            ' More than 8 seed bytes aborts the whole send before txtSeed is
                            ' touched.
                            If iNumOfBytes > 8 Then
                                message = "Error: The number of Seed bytes is more than 8, please contact administration for help!"
                                message = message + vbCrLf + vbCrLf + "Operation aborted"
                                caption = "Warning"
                                MsgBox(message, MsgBoxStyle.Critical, caption)
                                Exit Sub
                            End If
                            abTmp = ""
                            ' Seed bytes are read as two-character groups every three characters
                            ' and joined without spaces, so "AA BB" becomes "AABB".
                            seedstr = Trim(Mid(sResp, 10, Len(sResp) - 10))
                            For iIndex = 0 To iNumOfBytes - 1
                                abTmp = abTmp + Mid(seedstr, (iIndex * 3) + 1, 2)
                            Next
                            txtSeed.Text = abTmp
                            GetObvavexKeyFromSeed()

                        End If
                    End If
                End If
            Loop While Status                                                               ' if reply with 0x78 set true and read again
        Else
            ' A false return from Execute_Command means no reply is read at all.
            RichTextBox_Result.AppendText("Fail to transmit message" + vbCrLf)
        End If

    End Sub

    ''' <summary>
    ''' Forces txtSeed to exactly 16 hex characters before computing a key. An empty box gets a
    ''' fixed seed, and shorter input is right-padded with zeros, so "1234" becomes
    ''' "1234000000000000". Longer input is cut to 16 characters.
    ''' </summary>
    Public Sub DLLKeyTest32()
        Dim bSeedType As Byte
        Dim seedstr As String

        'This one is to generate the Cyclic Key after the vehicle is granted security access with the summer key
        bSeedType = CByte("&H" + Trim(CStr(comboSeedType.SelectedItem)))
        If txtSeed.Text = "" Then
            seedstr = "1234567890ABCDEF"                                        ' Set up is to generate seed for cyclic key
        Else
            seedstr = txtSeed.Text & "0000000000000000" 'Redundent to ensure at least 8 reocrds existed.
            seedstr = Strings.Left(seedstr, 16)
        End If
        txtSeed.Text = seedstr

        GetObvavexKeyFromSeed()
    End Sub


    Private Sub Menu_Exit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Menu_Exit.Click
        Me.Close()
    End Sub
    Private Sub Menu_Help_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Menu_Help.Click

    End Sub

    ''' <summary>
    ''' Checks isOnline here because Start_Diagnostic itself only checks the INI file.
    ''' </summary>
    Private Sub BTN_StartDiag1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_StartDiag1.Click
        If isOnline = False Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If
        Call Start_Diagnostic(eventSender, eventArgs)
    End Sub
    Private Sub BTN_StartDiag2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_StartDiag2.Click
        If isOnline = False Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If
        ' Unlike button 1, this sets the flag again afterwards. It is therefore true even when
        ' Start_Diagnostic returned early at the INI check.
        Call Start_Diagnostic(eventSender, eventArgs)
        UDS_Diag_Button = True
    End Sub
    Private Sub BTN_StartDiag3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_StartDiag3.Click
        If isOnline = False Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If
        Call Start_Diagnostic(eventSender, eventArgs)
        UDS_Diag_Button = True
    End Sub
    Private Sub BTN_StartDiag4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_StartDiag4.Click
        If isOnline = False Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If
        Call Start_Diagnostic(eventSender, eventArgs)
        UDS_Diag_Button = True
    End Sub


    ''' <summary>
    ''' Sends a one-byte request, length 01 and service 20. It does not check for an INI file.
    ''' </summary>
    Private Sub BTN_Stop_Diagnostic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Stop_Diagnostic.Click

        If isOnline = False Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        RichTextBox_Result.AppendText("Stop Diag Session ")
        frm1_abDirectCmdBuffer(0) = &H1
        frm1_abDirectCmdBuffer(1) = &H20
        UDS_Diag_Button = True
        SendCmdString()

    End Sub

    ''' <summary>
    ''' Builds a DiagnosticSessionControl request, 02 10 mode. The mode is looked up by matching the
    ''' clicked button's text against DM_Description. A session label is shown for modes 01, 02, 03
    ''' and 61. If no description matches, buffer(2) keeps its previous value.
    ''' </summary>
    Private Sub Start_Diagnostic(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim i As Integer
        Dim sSendMess As String

        If UDS_Diag_INI_File_Name.Equals("") Then
            MessageBox.Show("Please Choose a INI file before run the diagnostic session", "INI file required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        RichTextBox_Result.AppendText("Start Diagnostic Session: " + eventSender.Text)

        frm1_abDirectCmdBuffer(0) = &H2
        frm1_abDirectCmdBuffer(1) = &H10

        For i = 0 To data_layer.Get_Diag_Mode_List.Count - 1
            If eventSender.Text = data_layer.Get_Diag_Mode_List().Item(i).DM_Description Then
                frm1_abDirectCmdBuffer(2) = data_layer.Get_Diag_Mode_List().Item(i).DM_Mode
                If (frm1_abDirectCmdBuffer(2) = &H1) Then
                    sSendMess = " 进入默认诊断会话"
                ElseIf (frm1_abDirectCmdBuffer(2) = &H2) Then
                    sSendMess = " 进入编程诊断会话"
                ElseIf (frm1_abDirectCmdBuffer(2) = &H3) Then
                    sSendMess = " 进入扩展诊断会话"
                ElseIf (frm1_abDirectCmdBuffer(2) = &H61) Then
                    sSendMess = " 进入ECU供应商自定义诊断会话"
                Else
                    sSendMess = " N/A"
                End If
                DisplayStr(sSendMess)
                Exit For
            End If
        Next i
        ' Adds BITMASK to the sub-function byte when the suppress-positive-response box is
        ' checked.
        If (CB_SubFnSuppressPosResp.Checked = True) Then
            frm1_abDirectCmdBuffer(2) = frm1_abDirectCmdBuffer(2) + BITMASK
        End If
        UDS_Diag_Button = True
        SendCmdString()

    End Sub

    ''' <summary>
    ''' Case-insensitive lookup of a diagnostic mode by description, returned as two hex digits.
    ''' Mode 3 gives "03", and the result is "" when nothing matches.
    ''' </summary>
    Public Function GetDiagCmdCode(ByVal DiagType As String) As String
        Dim i As Integer
        Dim sDF_DT As String
        Dim sDFCmdID As Integer
        Dim sDFCmdIDCode As String

        sDF_DT = UCase(DiagType)

        sDFCmdIDCode = ""
        For i = 0 To data_layer.Get_Diag_Mode_List.Count - 1
            If sDF_DT = UCase(data_layer.Get_Diag_Mode_List().Item(i).DM_Description) Then
                sDFCmdID = data_layer.Get_Diag_Mode_List().Item(i).DM_Mode
                sDFCmdIDCode = sDFCmdID.ToString("X2")
                Exit For
            End If
        Next i
        GetDiagCmdCode = sDFCmdIDCode

    End Function

    Private Sub BTN_Clear_Mess1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Clear_Mess1.Click
        RichTextBox_Result.Text = ""
    End Sub

    ''' <summary>
    ''' Writes a header with tool version, unpadded day-month-year date, hour:minute time and
    ''' project title (when data_layer exists), followed by every line of the result box. It then
    ''' stores the chosen folder in UDS-2018\lastsavedirectory_UDS.txt under UDSWorkFolder, creating
    ''' the folder first if needed.
    ''' </summary>
    Private Sub BTN_Save_Mess1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Save_Mess1.Click
        Dim oSaveFileDialog As New SaveFileDialog()
        Dim Myfilestream As FileStream
        Dim sFileText As String
        Dim iModelLine As Integer
        Dim MyStreamWriter As StreamWriter 'The writer that we will use to write data to our file

        oSaveFileDialog.DefaultExt = "*.txt"
        oSaveFileDialog.Filter = "Text File (*.*)|*.txt|All Files (*.*)|*.*"
        oSaveFileDialog.InitialDirectory = InitFileSaveDirectory
        If (oSaveFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK And oSaveFileDialog.FileName.Length > 0) Then
            sFileText = ""
            sFileText = sFileText & "OBRETIX UDS Diagnostic Tool Version " & AboutBox1.Get_Version_Number() & vbCrLf
            sFileText = sFileText & "Date: " & Date.Today.Day.ToString & "-" & Date.Today.Month.ToString & "-" & Date.Today.Year.ToString & "  Time: " & Date.Now.Hour.ToString & ":" & Date.Now.Minute.ToString & vbCrLf
            If Not data_layer Is Nothing Then
                sFileText = sFileText & "Project: " & data_layer.Get_Project_Title & vbCrLf
                sFileText = sFileText & "-------------------------------------------------------------------------------------------------------------------" & vbCrLf
            End If
            For iModelLine = 0 To RichTextBox_Result.Lines.Length - 1
                sFileText = sFileText & RichTextBox_Result.Lines(iModelLine) & vbCrLf
            Next
            MyStreamWriter = New StreamWriter(oSaveFileDialog.FileName)
            MyStreamWriter.Write(sFileText)
            MyStreamWriter.Close()
            ' Keeps everything before the last path separator, so the next save dialog opens in
            ' the same folder.
            InitFileSaveDirectory = oSaveFileDialog.FileName.Substring(0, oSaveFileDialog.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar))
            If Directory.Exists(UDSWorkFolder + "\UDS-2018") = False Then
                Directory.CreateDirectory(UDSWorkFolder + "\UDS-2018")
            End If
            Myfilestream = New FileStream(UDSWorkFolder + "\UDS-2018\lastsavedirectory_UDS.txt", FileMode.Create)
            MyStreamWriter = New StreamWriter(Myfilestream)
            MyStreamWriter.Write(InitFileSaveDirectory)
            MyStreamWriter.Close()
        End If

    End Sub

    ''' <summary>
    ''' Runs for each of the twenty option boxes so the length byte always tracks the filled boxes.
    ''' </summary>
    Private Sub Update_Data_Length(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TB_Option19.TextChanged, TB_Option18.TextChanged, TB_Option16.TextChanged, TB_Option15.TextChanged, TB_Option17.TextChanged, TB_Option14.TextChanged, TB_Option13.TextChanged, TB_Option12.TextChanged, TB_Option4.TextChanged, TB_Option3.TextChanged, TB_Option5.TextChanged, TB_Option10.TextChanged, TB_Option9.TextChanged, TB_Option11.TextChanged, TB_Option8.TextChanged, TB_Option7.TextChanged, TB_Option6.TextChanged, TB_Option20.TextChanged, TB_Option1.TextChanged, TB_Option2.TextChanged
        Calculate_Data_Length()

    End Sub

    ''' <summary>
    ''' Counts non-empty option boxes plus one for a non-empty service ID and writes the count as
    ''' two hex digits. Three filled boxes and a service ID give 4, so "004" is cut to "04".
    ''' </summary>
    Private Sub Calculate_Data_Length()
        Dim dl As Integer = 0
        Dim dl_str As String = ""
        Dim i As Integer

        For i = 0 To UDS_Diag_Option_Data.Count - 1
            If Not UDS_Diag_Option_Data(i).Text.Equals("") Then
                dl = dl + 1
            End If
        Next i
        If Not TB_ServiceID.Text.Equals("") Then    ' Add the service id into the data length
            dl = dl + 1
        End If
        dl_str = "00" + Hex(dl)
        TB_FormatByte.Text = Strings.Right(dl_str, 2)
    End Sub

    Private Sub chkboxTesterPresentEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkboxTesterPresentEnable.CheckedChanged
        ' DoEvents lets pending UI messages run before the timer state changes.
        Application.DoEvents()
        If (chkboxTesterPresentEnable.Checked = True) Then
            Me.Tester_Present_Timer.Enabled = True

            If optTesterPresentNoResp.Checked Then      ' using the noresponse base timer
                Me.lblTesterPresentProgress.Visible = True
            Else
                Me.lblTesterPresentProgress.Visible = False
            End If

            ' Resetting to 0 starts each enabled period with a fresh count.
            UDS_bTesterPresentTimer500ms = 0

        Else
            Me.Tester_Present_Timer.Enabled = False
            Me.lblTesterPresentProgress.Visible = False
        End If
        Me.lblTesterPresentProgress.Text = ""
    End Sub

End Class
