' Handles the diagnostic side of the main form: bringing the CAN link online or offline, setting
' the tester's CAN IDs, running UDS commands once or across every combo-box option, the
' security-access seed and key exchange, EEPROM read windows and the EE data panel, and a supplier
' access code command. Going online passes the public bit-timing fields to ActivateCAN, sets the
' shared isOnline flag, starts the 50 ms download timer, and enables the command controls through
' EnableButton. The seed and key requests build their frame in frm1_abDirectCmdBuffer, with the
' length in byte 0 and service 27h in byte 1, set UDS_Diag_Button, and then call SendCmdString.
' GetObvavexKeyFromSeed turns the seed text into eight bytes and passes them to dllCalcKey, and
' the key it returns in txtKey is what UDS_vSendKey sends.
Option Strict Off
Option Explicit On

Imports canlibCLSNET
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Computes the key from the seed in GetObvavexKeyFromSeed, and is called there without any
    ''' null check.
    ''' </summary>
    Private dllCalcKey As Class_CalcKey
    ''' <summary>
    ''' Passed to ActivateCAN together with tseg1, tseg2, sjw, noOfSample and hardwareChannel when
    ''' the link goes online, so these fields must be set before then.
    ''' </summary>
    Public baudrate As Int32
    Public tseg1 As Int32
    Public tseg2 As Int32
    Public sjw As Int32
    Public noOfSample As Int32
    Public hardwareChannel As Int32
    Public sample As String
    Public BaudrateIdx As Integer
    Public SamplingPointIdx As Integer
    Public SJWIdx As Integer
    ''' <summary>
    ''' True only while UDS_vSendCmdStringInFile runs from btnExeCmdInFile.
    ''' </summary>
    Public boScriptIsActive As Boolean
    Private wCalcKey As Integer

#Region "TICK COUNT API STUFF"

    ''' <summary>
    ''' Holds the GetTickCount value taken at the moment the link went online.
    ''' </summary>
    Private lTickCountRef As Long

#End Region

#Region "Collision Detection Variables"

    Private Const INIT_VALUE = &HFFFE

#End Region

    'Automatic Key Generation

#Region "Diag Read Data - Define Control Variable in Data/Address Page EEPROM "

#End Region

    ''' <summary>
    ''' Runs the current command once for each combination of the combo boxes, walking them in order
    ''' from UDS_Diag_ComboBox_Data(0) to (5). A level with items is walked in full, and a command
    ''' is sent on reaching a level whose combo is empty, or for each item of combo 5. If combo 0
    ''' is empty, the command is sent once with no wait afterwards.
    ''' </summary>
    Private Sub btnExeAllOption_Click(sender As Object, e As EventArgs) Handles btnExeAllOption.Click
        ' The check runs only once, before the loops, so the batch carries on even if the link
        ' drops partway through.
        If Not isOnline Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        ' Only levels with items multiply the count. Two items in combo 0 and three in combo 1,
        ' with combo 2 empty, give 2 × 3 = 6 commands, each followed by a wait.
        If UDS_Diag_ComboBox_Data(0).Items.Count > 0 Then
            For k As Int32 = 0 To UDS_Diag_ComboBox_Data(0).Items.Count - 1 Step 1
                UDS_Diag_ComboBox_Data(0).SelectedIndex = k
                If UDS_Diag_ComboBox_Data(1).Items.Count > 0 Then
                    For l As Int32 = 0 To UDS_Diag_ComboBox_Data(1).Items.Count - 1 Step 1
                        UDS_Diag_ComboBox_Data(1).SelectedIndex = l
                        If UDS_Diag_ComboBox_Data(2).Items.Count > 0 Then
                            For m As Int32 = 0 To UDS_Diag_ComboBox_Data(2).Items.Count - 1 Step 1
                                UDS_Diag_ComboBox_Data(2).SelectedIndex = m
                                If UDS_Diag_ComboBox_Data(3).Items.Count > 0 Then
                                    For n As Int32 = 0 To UDS_Diag_ComboBox_Data(3).Items.Count - 1 Step 1
                                        UDS_Diag_ComboBox_Data(3).SelectedIndex = n
                                        If UDS_Diag_ComboBox_Data(4).Items.Count > 0 Then
                                            For o As Int32 = 0 To UDS_Diag_ComboBox_Data(4).Items.Count - 1 Step 1
                                                UDS_Diag_ComboBox_Data(4).SelectedIndex = o
                                                If UDS_Diag_ComboBox_Data(5).Items.Count > 0 Then
                                                    For p As Int32 = 0 To UDS_Diag_ComboBox_Data(5).Items.Count - 1 Step 1
                                                        UDS_Diag_ComboBox_Data(5).SelectedIndex = p
                                                        BTN_ExecuteCommand_Click(sender, e)
                                                        ' The pause is Get_Seperate_Time ticks past the
                                                        ' current GetTickCount. DoEvents keeps the form
                                                        ' painting and taking input while it waits, so the
                                                        ' next selection and command do not start until the
                                                        ' pause ends.
                                                        Dim temp As Integer = GetTickCount + data_layer.Get_Seperate_Time()
                                                        While (GetTickCount() < temp)
                                                            Application.DoEvents()
                                                        End While
                                                    Next
                                                Else
                                                    BTN_ExecuteCommand_Click(sender, e)
                                                    Dim temp As Integer = GetTickCount + data_layer.Get_Seperate_Time()
                                                    While (GetTickCount() < temp)
                                                        Application.DoEvents()
                                                    End While

                                                End If
                                            Next
                                        Else
                                            BTN_ExecuteCommand_Click(sender, e)
                                            Dim temp As Integer = GetTickCount + data_layer.Get_Seperate_Time()
                                            While (GetTickCount() < temp)
                                                Application.DoEvents()
                                            End While

                                        End If
                                    Next
                                Else
                                    BTN_ExecuteCommand_Click(sender, e)
                                    Dim temp As Integer = GetTickCount + data_layer.Get_Seperate_Time()
                                    While (GetTickCount() < temp)
                                        Application.DoEvents()
                                    End While

                                End If
                            Next
                        Else
                            BTN_ExecuteCommand_Click(sender, e)
                            Dim temp As Integer = GetTickCount + data_layer.Get_Seperate_Time()
                            While (GetTickCount() < temp)
                                Application.DoEvents()
                            End While

                        End If
                    Next
                Else
                    BTN_ExecuteCommand_Click(sender, e)
                    Dim temp As Integer = GetTickCount + data_layer.Get_Seperate_Time()
                    While (GetTickCount() < temp)
                        Application.DoEvents()
                    End While
                End If
            Next
        Else
            ' With combo 0 empty the loops never run, so this single send has no pause after it.
            BTN_ExecuteCommand_Click(sender, e)
        End If
    End Sub

    Private Sub TB_TesterRxID_KeyDown(sender As Object, e As KeyEventArgs) Handles TB_TesterRxID.KeyDown
        ' On a bad hex string, the conversion below jumps to err, which resets the box to "0000"
        ' without calling UpdateTesterRxID.
        On Error GoTo err
        If e.KeyCode = Keys.Enter Then
            Dim sAddr As String
            Dim iAddr As UInt32
            ' Left-pads to four hex digits and keeps the rightmost four. "7E8" becomes "07E8",
            ' which is 2024, and "12345" becomes "2345".
            sAddr = "0000" & TB_TesterRxID.Text
            sAddr = Microsoft.VisualBasic.Right(sAddr, 4)
            ' Writing the padded text back fires TB_TesterRxID_TextChanged, so the receive filter
            ' is set to the same ID as well.
            TB_TesterRxID.Text = sAddr
            iAddr = CType(Int("&H" & sAddr), UInt32)

            data_layer.UpdateTesterRxID(iAddr)

        End If
        Exit Sub
' Setting "0000" also fires TextChanged, so the filter is moved to ID 0.
err:    TB_TesterRxID.Text = "0000"
    End Sub
    Private Sub TB_TesterTxID_KeyDown(sender As Object, e As KeyEventArgs) Handles TB_TesterTxID.KeyDown
        ' Works the same way as the Rx box: pads or trims to four hex digits, and on bad input
        ' resets to "0000" instead of updating the data layer.
        On Error GoTo err
        If e.KeyCode = Keys.Enter Then
            Dim sAddr As String
            Dim iAddr As UInt32
            sAddr = "0000" & TB_TesterTxID.Text
            sAddr = Microsoft.VisualBasic.Right(sAddr, 4)
            TB_TesterTxID.Text = sAddr
            iAddr = CType(Int("&H" & sAddr), UInt32)

            data_layer.UpdateTesterTxID(iAddr)

        End If
        Exit Sub
err:    TB_TesterTxID.Text = "0000"
    End Sub

    ''' <summary>
    ''' Same padding and error handling, but the result goes to the alternate transmit ID. This box
    ''' has no TextChanged filter update.
    ''' </summary>
    Private Sub TB_TesterTxIDAlt_KeyDown(sender As Object, e As KeyEventArgs) Handles TB_TesterTxIDAlt.KeyDown
        On Error GoTo err
        If e.KeyCode = Keys.Enter Then
            Dim sAddr As String
            Dim iAddr As UInt32
            sAddr = "0000" & TB_TesterTxIDAlt.Text
            sAddr = Microsoft.VisualBasic.Right(sAddr, 4)
            TB_TesterTxIDAlt.Text = sAddr
            iAddr = CType(Int("&H" & sAddr), UInt32)

            data_layer.UpdateTesterTxIDAlt(iAddr)

        End If
        Exit Sub
err:    TB_TesterTxIDAlt.Text = "0000"
    End Sub

    Private Sub TB_TesterRxID_TextChanged(sender As Object, e As EventArgs) Handles TB_TesterRxID.TextChanged
        ' Runs on every edit of the box, including each keystroke and the rewrite in the KeyDown
        ' handler. The same ID is passed as both setFilter arguments. Text that is not yet a hex
        ' ID (an empty box, a typo) leaves the filter as it was.
        Dim iAddr As UInt32
        If UInt32.TryParse(TB_TesterRxID.Text, Globalization.NumberStyles.HexNumber, Nothing, iAddr) Then
            Call setFilter(iAddr, iAddr)
        End If
    End Sub

    Private Sub OnlineToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OnlineToolStripMenuItem.Click
        ' The menu caption itself records the state. The "Online" caption means the link is down,
        ' and the click toggles it.
        If Me.OnlineToolStripMenuItem.Text.Equals("Online 在线") = True Then
            'Validate Key
            If Not Check_Device() Then
                ' A device that fails the check leaves the menu item disabled, so going online
                ' cannot be tried again from here. This exit also skips EnableButton.
                OnlineToolStripMenuItem.Enabled = False
                TSSL_Hardware_Type.Text = "Invalid customer ID on selected device"
                Exit Sub
            End If

            If ActivateCAN(Me.hardwareChannel, Me.baudrate, Me.tseg1, Me.tseg2, Me.sjw, Me.noOfSample) = True Then
                ' Stale frames are cleared before isOnline is set, so the first command does not
                ' read old responses.
                Flush_Receive_Queue()
                Application.DoEvents()
                Me.OnlineToolStripMenuItem.Text = "Offline 离线"
                Me.MI_HardwareSetting.Enabled = False
                Me.TSSL_Status.Text = "Connection status : ON LINE 在线"

                isOnline = True

                'add 50ms periodic in Online when downloading
                Flash.Flash_vDownloadInit()
                ' The reference tick and Flash_vDownloadInit are set before the 50 ms timer is
                ' enabled, so its first tick starts from a reset download state.
                lTickCountRef = GetTickCount()
                TimerDownloadOp.Interval = 50
                TimerDownloadOp.Enabled = True
                lblDownloadDebug.Visible = True
            Else
                Me.MI_HardwareSetting.Enabled = True
                Me.TSSL_Status.Text = "Connection status : OFF LINE 离线"
                isOnline = False
            End If
        Else
            'stop 50ms periodic download operation
            TimerDownloadOp.Enabled = False
            lblDownloadDebug.Visible = False

            DeActivateCAN()
            Me.MI_HardwareSetting.Enabled = True

            Me.OnlineToolStripMenuItem.Text = "Online 在线"
            Me.TSSL_Status.Text = "Connection status : OFF LINE 离线"
            isOnline = False
        End If

        ' Runs on both the online and offline paths, so the command controls always match isOnline
        ' after a toggle.
        EnableButton(isOnline)
    End Sub

    ''' <summary>
    ''' Turns the command buttons, the session and service group boxes, and the file-command menu on
    ''' or off together. Only OnlineToolStripMenuItem_Click calls it here.
    ''' </summary>
    Private Sub EnableButton(boSts As Boolean)

        BTN_ExecuteCommand.Enabled = boSts
        btnExeAllOption.Enabled = boSts

        'Diag Session/Service
        gboxOptionsByte.Enabled = boSts
        gboxCommSession.Enabled = boSts
        gboxSecurityAccess.Enabled = boSts
        gboxTesterPresent.Enabled = boSts
        gboxReadDTC.Enabled = boSts

        btnExeCmdInFile.Enabled = boSts
        MenuIEF_SendCmdInFile.Enabled = boSts
    End Sub

    Public Sub GetObvavexKeyFromSeed()
        Dim wSeedType As Byte
        Dim bError As Boolean

        ' Any case of "Not Loaded" in the label counts as the key DLL being absent. InStr returns
        ' its position, which is taken as True when it is not zero.
        If InStr(lblDLLKeyFile.Text, "Not Loaded", CompareMethod.Text) Then
            bError = True
        Else
            bError = False
        End If

        'Check: if automatic key generation is selected
        If (chkAutoGenKey.Checked = False) Or (txtSeed.Text = "") Or (bError = True) Then
            ' Automatic generation off, an empty seed or no DLL clears txtKey, so UDS_vSendKey
            ' would then send a frame with no key bytes.
            txtKey.Text = ""
            Exit Sub
        End If

        'init value for key
        wCalcKey = INIT_VALUE

        '0.Seed type (byte)
        wSeedType = CByte("&H" & Trim(comboSeedType.SelectedItem))

        Application.DoEvents()

        '1.Calc value of 8 bytes of SEED
        Dim ByteBuf(7) As Byte
        Dim ByteBufStr As String

        ' Zero-pads and truncates to exactly 16 hex characters, which is eight bytes. A seed of
        ' "1234" becomes bytes 12 34 00 00 00 00 00 00.
        ByteBufStr = txtSeed.Text + "0000000000000000"
        ByteBufStr = Mid(ByteBufStr, 1, 16)

        'Get each data byte
        ByteBuf(0) = Val("&H" & Mid(ByteBufStr, 1, 2))

        ByteBuf(1) = Val("&H" & Mid(ByteBufStr, 3, 2))
        ByteBuf(2) = Val("&H" & Mid(ByteBufStr, 5, 2))
        ByteBuf(3) = Val("&H" & Mid(ByteBufStr, 7, 2))
        ByteBuf(4) = Val("&H" & Mid(ByteBufStr, 9, 2))
        ByteBuf(5) = Val("&H" & Mid(ByteBufStr, 11, 2))
        ByteBuf(6) = Val("&H" & Mid(ByteBufStr, 13, 2))
        ByteBuf(7) = Val("&H" & Mid(ByteBufStr, 15, 2))

        ' The seed type and all eight bytes always go to the DLL, whatever the seed's real length.
        ' The string it returns is shown as the key.
        ByteBufStr = dllCalcKey.CalcKey_sInitiateKeyRequest(wSeedType,
                                                            ByteBuf(0), ByteBuf(1), ByteBuf(2), ByteBuf(3),
                                                            ByteBuf(4), ByteBuf(5), ByteBuf(6), ByteBuf(7))

        txtKey.Text = ByteBufStr
    End Sub

    Private Sub btnGetSeed_Click(sender As Object, e As EventArgs) Handles btnGetSeed.Click
        UDS_vGetSeed()
    End Sub

    ''' <summary>
    ''' Builds the request-seed frame: length 2 (service and sub-function), 27h, then the seed type.
    ''' For type "01" the buffer starts 02 27 01.
    ''' </summary>
    Public Sub UDS_vGetSeed()
        Dim sSeedType As String
        Dim iVal As Integer

        ' Only the first three buffer entries are written, so SendCmdString must rely on the
        ' length in byte 0 to ignore anything left over.
        frm1_abDirectCmdBuffer(0) = &H2
        frm1_abDirectCmdBuffer(1) = &H27

        sSeedType = Trim(comboSeedType.SelectedItem)
        iVal = CInt("&H" & sSeedType)
        frm1_abDirectCmdBuffer(2) = iVal

        DisplayStr("Request Security Seed 请求种子:类型 " & sSeedType & "h")

        UDS_Diag_Button = True
        SendCmdString()
    End Sub

    Private Sub btnSendKey_Click(sender As Object, e As EventArgs) Handles btnSendKey.Click
        UDS_vSendKey()
    End Sub

    ''' <summary>
    ''' Builds the send-key frame: length, 27h, sub-function, then the key bytes parsed two hex
    ''' characters at a time from txtKey.
    ''' </summary>
    Public Sub UDS_vSendKey()
        Dim iStrLen As Integer
        Dim iByteCnt As Integer
        Dim i As Integer
        Dim sKey As String

        sKey = txtKey.Text
        ' Length is half the key's characters plus two for the service and sub-function bytes.
        ' "A1B2C3D4" gives 8 / 2 + 2 = 6.
        iStrLen = Len(sKey) / 2 + 2
        frm1_abDirectCmdBuffer(0) = iStrLen
        frm1_abDirectCmdBuffer(1) = &H27

        ' The send-key sub-function is the seed type plus one. Seed type 01 gives 02, and seed
        ' type 03 gives 04.
        iByteCnt = CInt(CDbl("&H" & Trim(comboSeedType.SelectedItem)) + 1)
        DisplayStr("Request Access Key 发送密钥:类型" & iByteCnt.ToString("X2") & "h")

        frm1_abDirectCmdBuffer(2) = iByteCnt
        i = 3
        ' The key bytes start at index 3, right after the sub-function. A key with an odd number
        ' of characters ends with a one-digit byte.
        For iByteCnt = 1 To Len(sKey) Step 2
            frm1_abDirectCmdBuffer(i) = Val("&H" & Mid(sKey, iByteCnt, 2))
            i = i + 1
        Next

        'check the bit if user want to suppress the positive response
        If CB_SubFnSuppressPosResp.Checked = True Then
            'Bit 7 in Sub-function byte is set to suppress response
            frm1_abDirectCmdBuffer(2) += BITMASK
        End If

        ' The flag is set just before sending, in the same order as UDS_vGetSeed.
        UDS_Diag_Button = True
        SendCmdString()

    End Sub

    Private Sub menuLoadEEDataFile_Click(sender As Object, e As EventArgs) Handles menuLoadEEDataFile.Click
        ' The EE panel is placed exactly over GB_OptionsBit and swapped in for it. btnEEExit_Click
        ' swaps them back.
        gbEEDataAccess.Left = GB_OptionsBit.Left
        gbEEDataAccess.Top = GB_OptionsBit.Top

        GB_OptionsBit.Visible = False
        gbEEDataAccess.Visible = True
        gbEEDataAccess.BringToFront()
        gbEEDataAccess.Show()

        ' The file is opened after the panel is visible, and the control panel is shown last.
        OpenEEDataFile()
        ShowEEControlPanel()
    End Sub

    Private Sub btnEEDownloadToServer_Click(sender As Object, e As EventArgs) Handles btnEEDownloadToServer.Click
        EE_vDownLoadEEToServerMap()
    End Sub

    Private Sub btnEEAbort_Click(sender As Object, e As EventArgs) Handles btnEEAbort.Click
        ' Only raises EE_boAbort. No transfer is stopped from here.
        EE_boAbort = True
    End Sub


    Private Sub btnEEUpLoadFromServer_Click(sender As Object, e As EventArgs) Handles btnEEUpLoadFromServer.Click
        EE_vEEUploadFromServerAll()
    End Sub

    Private Sub btnEEExit_Click(sender As Object, e As EventArgs) Handles btnEEExit.Click
        gbEEDataAccess.Visible = False
        GB_OptionsBit.Visible = True
    End Sub

    Private Sub btnEEdebugShow_Click(sender As Object, e As EventArgs) Handles btnEEdebugShow.Click
        EE_vDiagDisplaySelectedMap()
    End Sub

    Private Sub TB_FormatByte_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_FormatByte.TextChanged

    End Sub

    Private Sub btnReadEE_Click(sender As Object, e As EventArgs) Handles btnReadEE.Click
        Dim sAddr As String = ""
        Dim iAddr As Int32 = 0, iLen As Int32 = 0

        ' Val reads the length as decimal and yields 0 for text that is not a number, which the
        ' 1-to-16 range check then rejects.
        iLen = CInt(Val(txtRdEELen.Text))
        If iLen < 1 Or iLen > 16 Then
            MsgBox("Invalid length, please enter 1 to 16 in decimal number")
            Exit Sub
        End If

        If Not IsNumeric("&H" & txtEERdAddr.Text) Then EE_vReadEEByAddr() : Exit Sub ' it shows the message for bad hex
        iAddr = CInt("&H" & txtEERdAddr.Text)
        ' Keeps the read window inside 000h–1FFh by pulling the start back. Address 1FAh with
        ' length 8 gives 202h, which is past the end, so the start becomes 200h − 8 = 1F8h.
        If (iAddr + iLen) > &H1FF Then
            iAddr = &H200 - iLen
        End If

        ' Hex gives the minimum number of digits, so the result is padded back to four. 1F8h is
        ' shown as "01F8".
        sAddr = "0000" & Trim(Hex(iAddr))
        txtEERdAddr.Text = Microsoft.VisualBasic.Right(sAddr, 4)

        EE_vReadEEByAddr()
    End Sub

    Private Sub btnReadEELeft_Click(sender As Object, e As EventArgs) Handles btnReadEELeft.Click
        Dim sAddr As String = ""
        Dim iAddr As Int32 = 0, iLen As Int32 = 0

        iLen = CInt(Val(txtRdEELen.Text))
        If iLen < 1 Or iLen > 16 Then
            MsgBox("Invalid length, please enter 1 to 16 in decimal number")
            Exit Sub
        End If

        If Not IsNumeric("&H" & txtEERdAddr.Text) Then EE_vReadEEByAddr() : Exit Sub ' it shows the message for bad hex
        iAddr = CInt("&H" & txtEERdAddr.Text)
        ' Steps back one window length. If the start is below the length it stops at 0000 instead
        ' of going negative. From 20h with length 10h the new start is 10h.
        If iAddr < iLen Then
            txtEERdAddr.Text = "0000"
        Else
            iAddr = iAddr - iLen
            sAddr = "0000" & Trim(Hex(iAddr))
            txtEERdAddr.Text = Microsoft.VisualBasic.Right(sAddr, 4)
        End If
        EE_vReadEEByAddr()
    End Sub

    Private Sub btnReadEERight_Click(sender As Object, e As EventArgs) Handles btnReadEERight.Click
        Dim sAddr As String = ""
        Dim iAddr As Int32 = 0, iLen As Int32 = 0

        iLen = CInt(Val(txtRdEELen.Text))
        If iLen < 1 Or iLen > 16 Then
            MsgBox("Invalid length, please enter 1 to 16 in decimal number")
            Exit Sub
        End If

        If Not IsNumeric("&H" & txtEERdAddr.Text) Then EE_vReadEEByAddr() : Exit Sub ' it shows the message for bad hex
        iAddr = CInt("&H" & txtEERdAddr.Text)
        ' Tests whether a whole further window would fit after the next step. From 1F0h with
        ' length 8, 1F0h + 10h = 200h is past the end, so the start pins to 1F8h. From 100h with
        ' length 10h it moves to 110h.
        If (iAddr + 2 * iLen) > &H1FF Then
            iAddr = &H200 - iLen
        Else
            iAddr = iAddr + iLen
        End If

        sAddr = "0000" & Trim(Hex(iAddr))
        txtEERdAddr.Text = Microsoft.VisualBasic.Right(sAddr, 4)

        EE_vReadEEByAddr()
    End Sub

    Private Sub btnCmpEE_Click(sender As Object, e As EventArgs) Handles btnCmpEE.Click
        EE_vCompareData()
    End Sub

    Private Sub btnSupplierAccessCodeSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSupplierAccessCodeSend.Click

        Dim SupplierAccessCode As String

        Dim a_byteToSend As String
        Dim b_byteToSend As String
        Dim c_byteToSend As String
        Dim d_byteToSend As String

        Dim nReturnInASCII As Integer
        Dim sOutputByteStr As String

        nReturnInASCII = 0
        sOutputByteStr = ""


        'make sure the user enter 4 bytes in Hex
        SupplierAccessCode = txtSupplierAccessCode.Text
        ' Only the length is checked. Non-hex characters pass through into the command string
        ' unchanged.
        If Len(SupplierAccessCode) <> 8 Then
            MsgBox("Supplier Access code is 8 Hex characters long !", MsgBoxStyle.Exclamation, "Warning")
            Exit Sub
        End If

        'make sure not the 2xFF character issue
        sOutputByteStr = mFA_sCmdStrSupplierAccessCode

        ' The first typed pair goes to the B3 tag and the last to B0. "11223344" fills B3=11,
        ' B2=22, B1=33, B0=44, because String.Format's argument 0 is a_byteToSend.
        d_byteToSend = Mid(SupplierAccessCode, 1, 2)
        c_byteToSend = Mid(SupplierAccessCode, 3, 2)
        b_byteToSend = Mid(SupplierAccessCode, 5, 2)
        a_byteToSend = Mid(SupplierAccessCode, 7, 2)

        ' The tags become placeholders first, so a code byte such as B1 is not replaced again.
        sOutputByteStr = sOutputByteStr.Replace("B3", "{3}")
        sOutputByteStr = sOutputByteStr.Replace("B2", "{2}")
        sOutputByteStr = sOutputByteStr.Replace("B1", "{1}")
        sOutputByteStr = sOutputByteStr.Replace("B0", "{0}")
        sOutputByteStr = String.Format(sOutputByteStr, a_byteToSend, b_byteToSend, c_byteToSend, d_byteToSend)

        'Add Length to Byte String - Note terminator
        sOutputByteStr = Flash_sAddDataLen(sOutputByteStr)

        UDS_vSendCmdByDirectString("Set Supplier Access Code/Key ", sOutputByteStr)
    End Sub

    Private Sub btnExeCmdInFile_Click(sender As Object, e As EventArgs) Handles btnExeCmdInFile.Click
        ' The flag is True only for the length of the synchronous call into
        ' UDS_vSendCmdStringInFile.
        boScriptIsActive = True
        UDS_vSendCmdStringInFile()
        boScriptIsActive = False
    End Sub
End Class
