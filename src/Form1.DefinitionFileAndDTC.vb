' Loads a UDS definition (INI) file and rebuilds the diagnostic session around it. The same code
' also handles the DTC read and clear buttons, ECU reset, a periodic tester-present request and a
' text dump of outgoing requests split into CAN frames. Menu_Open_INIT_Click must run first: it
' rejects files without "%OBDServiceType=UDS", resets every per-file setting, builds data_layer
' and then process_layer from it, and labels up to four session buttons. The DTC handlers refuse
' to send until UDS_Diag_INI_File_Name is set, and every send path stops early while isOnline is
' false. Requests are built in frm1_abDirectCmdBuffer with the byte count first, then the service
' ID and sub-function, or as comma-separated hex strings passed through Flash_sAddDataLen.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Text
Imports System.Convert
Imports canlibCLSNET
Imports VB = Microsoft.VisualBasic
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set by the timer just before a no-response tester present is sent.
    ''' RichTextBox_Result_TextChanged clears it on the next text change and skips focusing the
    ''' result box that one time.
    ''' </summary>
    Public UDS_boTesterPresentNoRespCmdActive As Boolean
    ''' <summary>
    ''' Read after the INI dialog closes: a nonzero value enables the EE data file menu, zero
    ''' disables it.
    ''' </summary>
    Public UDS_iSubFnCodeEEAccess As Integer
    Private frm_CanSetting As CANCard_Setting

    ''' <summary>
    ''' These two prefill the INI open dialog. After a successful load they are split from the
    ''' chosen path, so the next dialog starts in the same folder with the same name.
    ''' </summary>
    Public InitFileOpenDirectory As String
    Public InitFileName As String
    Public EEFileOpenDirectory As String

    ''' <summary>
    ''' Suppress-positive-response bit of a UDS sub-function byte. For example, tester present 0x00
    ''' becomes 0x80, and hard reset 0x01 becomes 0x81.
    ''' </summary>
    Private Const BITMASK As Integer = &H80
    ''' <summary>
    ''' These four dialog settings are blanked by InitFileDataReset each time a new definition file
    ''' is accepted.
    ''' </summary>
    Private mFA_sDialogTitle As String
    Private mFA_sDialogFilter As String
    Private mFA_sDialogDefaultExt As String
    Private mFA_sDialogDefaultFileName As String
    ''' <summary>
    ''' Upper bound of the script variable tables (ScriptDataName, ScriptDataVal and
    ''' ScriptDataNameOriginal).
    ''' </summary>
    Private Const nVariableSize As Integer = 15

    ''' <summary>
    ''' Each tick counts one step of UDS_bTesterPresentTimer500ms, and the request goes out once the
    ''' count reaches UDS_bTesterPresentIntervalTime. For example, with an interval of 4 the request
    ''' goes out on every fourth non-busy tick. Going offline turns the timer off instead of
    ''' counting.
    ''' </summary>
    Private Sub Tester_Present_Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Tester_Present_Timer.Elapsed
        Dim abTX As Integer()

        If Not isOnline Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Tester_Present_Timer.Enabled = False
            Exit Sub
        End If

        Dim timeString As String = ""
        Dim text As String = ""
        abTX = New Integer(2) {}
        ' A tick that finds the process layer busy is not counted, so a busy bus stretches the
        ' real interval.
        If process_layer.Get_Busy_Flag Then
            Exit Sub
        End If

        UDS_bTesterPresentTimer500ms = UDS_bTesterPresentTimer500ms + 1
        If UDS_bTesterPresentTimer500ms >= UDS_bTesterPresentIntervalTime Then
            UDS_bTesterPresentTimer500ms = 0

            ' If the layer is busy at the moment the request falls due, the count restarts from
            ' zero, so the request waits a whole new interval.
            If process_layer.Get_Busy_Flag Then
                UDS_bTesterPresentTimer500ms = 0
                Exit Sub
            End If

            UDS_vCommandBtnControl(False)
            text = ""

            If optTesterPresentWithResp.Checked Then
                lblTesterPresentProgress.Visible = False

                ' SendCmdString shows the CAN frame itself when frame display is on.
                RichTextBox_Result.AppendText("Tester Present with Response")

                ' Layout: byte 0 is the number of bytes that follow (2), then service 0x3E, then
                ' sub-function 0x00, which asks for a response.
                frm1_abDirectCmdBuffer(0) = &H2
                frm1_abDirectCmdBuffer(1) = &H3E
                frm1_abDirectCmdBuffer(2) = &H0
                UDS_Diag_Button = True
                SendCmdString()

            ElseIf optTesterPresentNoResp.Checked Then
                lblTesterPresentProgress.Visible = True

                ' The no-response variant uses sub-function 0x80 and is sent straight through
                ' process_layer.Execute_Command rather than SendCmdString.
                frm1_abDirectCmdBuffer(0) = &H2
                frm1_abDirectCmdBuffer(1) = &H3E
                frm1_abDirectCmdBuffer(2) = BITMASK
                UDS_Diag_Button = True
                ' Set before sending, so the text change the send may cause does not pull focus to
                ' the result box.
                UDS_boTesterPresentNoRespCmdActive = True

                ' On success the progress label shows the send time in 12-hour hh:mm:ss. On
                ' failure the enable checkbox is unchecked and a message is logged.
                If process_layer.Execute_Command(frm1_abDirectCmdBuffer) = True Then
                    timeString = DateTime.Now.ToString("hh:mm:ss")
                    lblTesterPresentProgress.Text = timeString
                Else
                    chkboxTesterPresentEnable.Checked = False
                    RichTextBox_Result.AppendText(vbCrLf + ">>Fail to send Tester Present Request" + vbCrLf)

                End If
            End If
            UDS_vCommandBtnControl(True)

        End If
    End Sub


    Private Sub UDS_vCommandBtnControl(ByVal boSts As Boolean)


    End Sub

    ''' <summary>
    ''' Sums the first 3 + (GCS_Message(0) - 0x80) bytes and returns the low byte of the Integer
    ''' sum. For example, a first byte of 0x83 sums six bytes, and a total of 0x1F4 gives 0xF4 on a
    ''' little-endian machine. The count relies on the first byte being at least 0x80 and on the
    ''' array holding that many bytes.
    ''' </summary>
    Private Function Generate_CheckSum(ByVal GCS_Message() As Byte) As Byte
        Dim check_sum As Integer
        Dim CheckSumBytes As Integer
        Dim i As Integer
        CheckSumBytes = 3 + Int(GCS_Message(0) - System.Convert.ToByte("80", 16))
        check_sum = 0
        For i = 0 To CheckSumBytes - 1

            check_sum = check_sum + GCS_Message(i)
        Next

        Dim byteArray() As Byte
        byteArray = BitConverter.GetBytes(check_sum)

        Return byteArray(0)


    End Function

    Private Sub Menu_Open_INIT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Menu_Open_INIT.Click
        Dim OpenFileDialog1 As New OpenFileDialog
        With OpenFileDialog1
            .DefaultExt = "*.ini"
            .Filter = "Init File (*.*)|*.ini|All Files (*.*)|*.*"
            .InitialDirectory = InitFileOpenDirectory
            .FileName = InitFileName
        End With
        ' The start buttons are cleared and hidden before the dialog opens, so they stay hidden if
        ' the user cancels or picks a non-UDS file.
        BTN_StartDiag1.Enabled = False
        BTN_StartDiag1.Text = ""
        BTN_StartDiag1.Visible = False
        BTN_StartDiag2.Enabled = False
        BTN_StartDiag2.Text = ""
        BTN_StartDiag2.Visible = False
        BTN_StartDiag3.Enabled = False
        BTN_StartDiag3.Text = ""
        BTN_StartDiag3.Visible = False
        BTN_StartDiag4.Enabled = False
        BTN_StartDiag4.Text = ""
        BTN_StartDiag4.Visible = False
        gboxSupplierSecurityAccess.Enabled = False

        If (OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) And (OpenFileDialog1.FileName.Length > 0) Then

            ' This check runs before any reset, so a rejected file leaves data_layer,
            ' process_layer and the mFA_ settings as they were.
            If UDS_boUDSIniFileCheck(OpenFileDialog1.FileName) = False Then
                MsgBox("The selected file is not in UDS format", MsgBoxStyle.Exclamation, "Warning!")
                Exit Sub
            End If

            ' Order matters here: per-file settings go back to defaults, then the bootloader
            ' buttons are hidden, then any bootloader session is ended and its menu is locked.
            ' Only after that is the new file parsed.
            Call InitFileDataReset()

            Form1_vBootloaderCmdBtnInit()

            'force to exit bootloader session when back to main menu
            BootloaderOpExit()
            'disable Bootloader menu Item
            MenuShowBootloaderPanel.Enabled = False
            MenuShowBootloaderPanel.Visible = False

            TB_TesterTxIDAlt.Text = ""

            UDS_Diag_INI_File_Name = OpenFileDialog1.FileName
            ' Parsing happens in the constructor. Syntax errors are only logged by line number,
            ' and loading continues with whatever was read.
            data_layer = New UDS_Data_Layer(UDS_Diag_INI_File_Name)

            Dim cmdStr As String
            Dim DiagModeNum As Integer
            Dim PathLength As Integer
            Dim iIdx As Integer
            Dim list As ArrayList
            list = data_layer.Get_Syntax_Error
            For i = 0 To list.Count - 1
                RichTextBox_Result.AppendText("Init File Syntax Error on line: " & list(i).ToString & vbCrLf)
            Next

            TB_TesterTxID.Text = data_layer.Get_UDSTesterTx_ID
            TB_TesterTxIDAlt.Text = data_layer.Get_UDSTesterTx_IDAlt
            TB_TesterRxID.Text = data_layer.Get_UDSTesterRx_ID

            ' Called by hand so the newly loaded RX ID gets the same handling as an ID typed by
            ' the user.
            Call TB_TesterRxID_TextChanged(sender, e)

            'assign tester present interval: half the timeout in 500ms ticks, 4000ms = 4 ticks (2sec)
            UDS_bTesterPresentIntervalTime = CInt(data_layer.Get_Tester_Present() / 500 / 2)
            ' Must come after data_layer is replaced, because the process layer is built from it.
            process_layer = New UDS_Process_Layer(data_layer)
            ComBox_Service_ID.DataSource = data_layer.Get_Service_Data
            ComBox_Service_ID.DisplayMember = "DSD_Name"
            ComBox_Service_ID.ValueMember = "DSD_ID"
            ' Setting DataSource in code does not raise SelectionChangeCommitted, so the handler
            ' is called directly to refresh the controls for the first service.
            Call ComBox_Service_ID_SelectionChangeCommitted(sender, e)

            Me.Text = "OBRETIX ISO14229-UDS: " + data_layer.Get_Project_Title

            ' Only the first four diagnostic modes get a button, and any further modes are
            ' ignored. Each tooltip shows the session request as service 10 plus the mode in two
            ' hex digits; for example, mode 3 gives "10, 03".
            For iIdx = 0 To data_layer.Get_Diag_Mode_List().Count - 1
                If iIdx = 0 Then
                    BTN_StartDiag1.Text = data_layer.Get_Diag_Mode_List()(0).DM_Description
                    BTN_StartDiag1.Enabled = True
                    BTN_StartDiag1.Visible = True
                    DiagModeNum = data_layer.Get_Diag_Mode_List()(iIdx).DM_Mode
                    cmdStr = "10" + ", " + DiagModeNum.ToString("X2")
                    Me.ToolTipLoadHexFile.SetToolTip(BTN_StartDiag1, cmdStr)
                ElseIf iIdx = 1 Then
                    BTN_StartDiag2.Text = data_layer.Get_Diag_Mode_List()(1).DM_Description
                    BTN_StartDiag2.Enabled = True
                    BTN_StartDiag2.Visible = True
                    DiagModeNum = data_layer.Get_Diag_Mode_List()(iIdx).DM_Mode
                    cmdStr = "10" + ", " + DiagModeNum.ToString("X2")
                    Me.ToolTipLoadHexFile.SetToolTip(BTN_StartDiag2, cmdStr)
                ElseIf iIdx = 2 Then
                    BTN_StartDiag3.Text = data_layer.Get_Diag_Mode_List()(2).DM_Description
                    BTN_StartDiag3.Enabled = True
                    BTN_StartDiag3.Visible = True
                    DiagModeNum = data_layer.Get_Diag_Mode_List()(iIdx).DM_Mode
                    cmdStr = "10" + ", " + DiagModeNum.ToString("X2")
                    Me.ToolTipLoadHexFile.SetToolTip(BTN_StartDiag3, cmdStr)
                ElseIf iIdx = 3 Then
                    BTN_StartDiag4.Text = data_layer.Get_Diag_Mode_List()(3).DM_Description
                    BTN_StartDiag4.Enabled = True
                    BTN_StartDiag4.Visible = True
                    DiagModeNum = data_layer.Get_Diag_Mode_List()(iIdx).DM_Mode
                    cmdStr = "10" + ", " + DiagModeNum.ToString("X2")
                    Me.ToolTipLoadHexFile.SetToolTip(BTN_StartDiag4, cmdStr)
                End If
            Next

            cmdStr = OpenFileDialog1.FileName
            ' Mid is 1-based, so PathLength + 2 skips the separator. For "C:\cfg\a.ini" the last
            ' separator is at index 6, giving the folder "C:\cfg" and the name "a.ini".
            PathLength = cmdStr.LastIndexOf(IO.Path.DirectorySeparatorChar)
            InitFileOpenDirectory = VB.Mid(cmdStr, 1, PathLength)
            InitFileName = VB.Mid(cmdStr, PathLength + 2)

        End If

        ' This and the lines below also run when the dialog is cancelled.
        If UDS_iSubFnCodeEEAccess <> 0 Then
            menuLoadEEDataFile.Enabled = True
        Else
            menuLoadEEDataFile.Enabled = False
        End If

        If gbBootloader.Visible = True AndAlso Not MenuShowBootloaderPanel.Enabled = True Then
            gbBootloader.Visible = False
        End If

        ' The standard TX ID option is reselected on every pass, including a cancelled dialog.
        optTxIDStd.Checked = True
    End Sub

    ''' <summary>
    ''' Returns every mFA_ setting to blank, zero or False before a new definition file is read.
    ''' Only the four DTC command strings get non-empty defaults.
    ''' </summary>
    Private Sub InitFileDataReset()

        mFA_sDialogTitle = ""
        mFA_sDialogFilter = ""
        mFA_sDialogDefaultExt = ""
        mFA_sDialogDefaultFileName = ""

        mFA_sFmtFlashProgDateOEM = ""
        mFA_sDIDEraseMemory = ""
        mFA_sDIDMemoryBlankCheck = ""
        mFA_sDIDCheckPreCondition = ""
        mFA_sDIDCheckProgramIntegrity = ""
        mFA_sDIDGetAppDependency = ""
        mFA_sDIDGetBootloaderID = ""
        mFA_sDIDReadHardwareVerNum = ""
        mFA_sDIDReadSoftwareVerNum = ""
        mFA_sDIDUpdateFlashProgDateSupplier = ""
        mFA_sDIDUpdateFlashProgDateOEM = ""
        mFA_sDIDUpdateFlashProgDateOEMAlt = ""

        mFA_sProgTesterID = ""

        mFA_sDTCReadStatusCountMask = ""
        mFA_sDTCReadCurrentStatusMask = ""
        mFA_sDTCClearInfoByStatusMask = ""

        mFA_sCmdStrEraseMemory = ""
        mFA_sCmdStrMemoryBlankCheck = ""
        mFA_sCmdStrCheckPreCondition = ""
        mFA_sCmdStrCheckProgramIntegrity = ""
        mFA_sCmdStrGetAppDependency = ""
        mFA_sCmdStrGetBootloaderID = ""
        mFA_sCmdStrReadHardwareVerNum = ""
        mFA_sCmdStrReadSoftwareVerNum = ""

        mFA_sCmdStrUpdateFlashProgDateSupplier = ""
        mFA_sCmdStrUpdateFlashProgDateOEM = ""
        mFA_sCmdStrReadFlashProgDateOEM = ""
        mFA_sCmdStrUpdateFlashProgDateOEMAlt = ""
        mFA_sCmdStrManualEntryFingerPrintOEM = ""

        ' Defaults as comma-separated hex without a length byte; callers pass them through
        ' Flash_sAddDataLen before sending. 19 0A reports supported DTCs, 19 02 FF reads DTCs by
        ' status mask FF, 19 01 FF counts DTCs by mask FF, and 14 FF FF FF clears all DTC groups.
        mFA_sCmdStrGetAllDTC = "19,0A"
        mFA_sCmdStrGetCurrentDTC = "19,02,FF"
        mFA_sCmdStrGetDTCCount = "19,01,FF"
        mFA_sCmdStrClearAllDTC = "14,FF,FF,FF"

        mFA_sCmdStrDownloadRequest = ""
        mFA_sCmdStrDownloadDataXfer = ""
        mFA_sCmdStrDownloadXferExit = ""

        mFA_sCmdStrProgramModeAccessCode = ""
        mFA_sCmdStrExtendedModeAccessCode = ""
        mFA_sCmdStrSupplierAccessCode = ""

        mFA_bRoutineStartResultOK = &H0
        mFA_bRoutineCompleted = &H0
        mFA_bRoutineInProgress = &H0
        mFA_bRoutineStopped = &H0
        mFA_bRoutineFailureOrNotRun = &H0
        mFA_bRoutineFnResultOK = &H0
        mFA_bRoutineFnResultFail = &H0

        mFA_boTransferExit8bitSumCSum = False
        mFA_boTransferExit8bitSumCSumInvert = False

        mFA_boRoutineUseStartReplyAsResult = False
    End Sub

    ''' <summary>
    ''' Hides the bootloader step buttons and disables the security-access, DTC and version buttons.
    ''' Nothing in this method enables them again.
    ''' </summary>
    Private Sub Form1_vBootloaderCmdBtnInit()

        btnProgramUpdateDateSupplier.Visible = False
        btnProgramUpdateDateSupplier.Enabled = False

        btnProgramUpdateDateOEM.Visible = False
        btnProgramUpdateDateOEM.Enabled = False

        btnProgramUpdateDateOEMAlt.Visible = False
        btnProgramUpdateDateOEMAlt.Enabled = False

        btnFlashReadVersionMessage.Visible = False
        btnFlashReadVersionMessage.Enabled = False

        btnFlashcheckFlashPreCondition.Visible = False
        btnFlashcheckFlashPreCondition.Enabled = False

        btnAppROMBlankCheck.Visible = False
        btnAppROMBlankCheck.Enabled = False

        btnFlashEraseFlashMemory.Visible = False
        btnFlashEraseFlashMemory.Enabled = False

        btnGetProgramCRC.Visible = False
        btnGetProgramCRC.Enabled = False

        btnFlashCheckProgramIntegrity.Visible = False
        btnFlashCheckProgramIntegrity.Enabled = False

        btnProgramModeAccessType.Enabled = False
        btnExtendedModeAccessType.Enabled = False
        gboxSupplierSecurityAccess.Enabled = False

        BTN_Read_DTC_Count.Enabled = False
        BTN_Read_DTC_Current.Enabled = False
        btnDTCClear.Enabled = False

        btnReadVersionHW.Enabled = False
        btnReadVersionSW.Enabled = False
    End Sub

    ''' <summary>
    ''' Returns True at the first line that contains "%OBDServiceType=UDS" anywhere, matched without
    ''' regard to case. It returns False for a file with no such line, including an empty one. File
    ''' number 2 is fixed, so it must not already be open when this runs.
    ''' </summary>
    Private Function UDS_boUDSIniFileCheck(Fn As String) As Boolean

        Dim strData As String = ""

        FileOpen(2, Fn, OpenMode.Input, OpenAccess.Read)
        Do While Not EOF(2)               ' Loop until end of file.
            strData = LineInput(2)        ' Read line of data.
            If InStr(1, strData, "%OBDServiceType=UDS", CompareMethod.Text) Then
                UDS_boUDSIniFileCheck = True
                FileClose(2)
                Exit Function
            End If
        Loop

        FileClose(2)                          ' Close file.
        UDS_boUDSIniFileCheck = False
    End Function

    Private Sub BTN_Read_DTC_Count_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_Read_DTC_Count.Click
        If Not isOnline Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        If UDS_Diag_INI_File_Name.Equals("") Then
            MessageBox.Show("Please Choose a INI file before run the diagnostic session", "INI file required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim sDTCReadStatusCount As String
        ' The mask string is appended right after "01", so it must carry its own leading comma:
        ' ",FF" gives "19,01,FF". After a reset it is blank, so the request is just 19 01.
        sDTCReadStatusCount = "19,01" + mFA_sDTCReadStatusCountMask
        sDTCReadStatusCount = Flash_sAddDataLen(sDTCReadStatusCount)

        UDS_Diag_Button = True

        UDS_vSendCmdByDirectString("Read Current DTC Count ", sDTCReadStatusCount)

    End Sub

    Private Sub BTN_Read_DTC_Current_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_Read_DTC_Current.Click
        If Not isOnline Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        If UDS_Diag_INI_File_Name.Equals("") Then
            MessageBox.Show("Please Choose a INI file before run the diagnostic session", "INI file required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        BTN_ReadCurrentDTC("Read Current DTC By Status Mask ")

    End Sub

    Sub BTN_ReadCurrentDTC(ByVal Description As String)
        Dim sCurrentDTCReport As String
        ' Sends the 19 02 request held in mFA_sCmdStrGetCurrentDTC, which defaults to status mask
        ' FF.
        sCurrentDTCReport = mFA_sCmdStrGetCurrentDTC
        sCurrentDTCReport = Flash_sAddDataLen(sCurrentDTCReport)

        UDS_vSendCmdByDirectString(Description, sCurrentDTCReport)

    End Sub

    Private Sub BTN_Read_DTC_ALL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_Read_DTC_ALL.Click
        If Not isOnline Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        If UDS_Diag_INI_File_Name.Equals("") Then
            MessageBox.Show("Please Choose a INI file before run the diagnostic session", "INI file required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        UDS_Diag_Button = True

        BTN_ReadAllDTC("Read DTC By Supported DTC ")

    End Sub

    Sub BTN_ReadAllDTC(ByVal Description As String)
        Dim sCurrentDTCReport As String
        ' Sends the 19 0A request held in mFA_sCmdStrGetAllDTC.
        sCurrentDTCReport = mFA_sCmdStrGetAllDTC
        sCurrentDTCReport = Flash_sAddDataLen(sCurrentDTCReport)

        UDS_vSendCmdByDirectString(Description, sCurrentDTCReport)
    End Sub

    Private Sub btnDTCClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDTCClear.Click
        If Not isOnline Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        If UDS_Diag_INI_File_Name.Equals("") Then
            MessageBox.Show("Please Choose a INI file before run the diagnostic session", "INI file required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        BTN_ClearAllDTC("Clear DTC Information by Status Mask ")
    End Sub

    Sub BTN_ClearAllDTC(ByVal Description As String)
        Dim CmdStr As String
        ' Sends the 14 request held in mFA_sCmdStrClearAllDTC, which defaults to all groups (FF FF
        ' FF).
        CmdStr = mFA_sCmdStrClearAllDTC
        CmdStr = Flash_sAddDataLen(CmdStr)
        UDS_vSendCmdByDirectString(Description, CmdStr)
    End Sub

    ''' <summary>
    ''' Clears every dynamic checkbox, option textbox and label, then deselects the service. The
    ''' handler is called directly because setting SelectedIndex in code does not raise
    ''' SelectionChangeCommitted.
    ''' </summary>
    Private Sub Reset_Item(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Counter As Integer
        'checkbox
        For Counter = 0 To UDS_Diag_CheckBox_Data.Count - 1
            UDS_Diag_CheckBox_Data(Counter).Checked = False
        Next

        'textbox
        For Counter = 0 To UDS_Diag_Option_Data.Count - 1
            UDS_Diag_Option_Data(Counter).Text = ""
        Next

        'Label
        For Counter = 0 To UDS_Diag_Label.Count - 1
            UDS_Diag_Label(Counter).Text = ""
        Next

        ComBox_Service_ID.SelectedIndex = -1
        ComBox_Service_ID.SelectedIndex = -1
        Call ComBox_Service_ID_SelectionChangeCommitted(sender, e)

    End Sub

    ''' <summary>
    ''' Every text change moves focus to the result box. The one exception is the first change after
    ''' a no-response tester present, which only consumes the flag.
    ''' </summary>
    Private Sub RichTextBox_Result_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox_Result.TextChanged
        If UDS_boTesterPresentNoRespCmdActive = True Then
            UDS_boTesterPresentNoRespCmdActive = False
        Else
            RichTextBox_Result.Select()
        End If
    End Sub
    Private Sub BTN_ResetECU_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_ResetECU.Click

        If Not isOnline Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        RichTextBox_Result.AppendText("ECU Reset: Hard - Cold (KL30 Off-On)")

        ' Sends 11 01. When the suppress checkbox is set, BITMASK turns this into 11 81.
        frm1_abDirectCmdBuffer(0) = &H2
        frm1_abDirectCmdBuffer(1) = &H11
        frm1_abDirectCmdBuffer(2) = &H1
        If (CB_SubFnSuppressPosResp.Checked) Then
            frm1_abDirectCmdBuffer(2) = frm1_abDirectCmdBuffer(2) + BITMASK
        End If
        UDS_Diag_Button = True
        SendCmdString()

    End Sub



    Private Sub BTN_ResetKeyOffOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_ResetKeyOffOn.Click

        If Not isOnline Then
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + vbCrLf)
            Exit Sub
        End If

        RichTextBox_Result.AppendText("ECU Reset: Ignition Key Off-On ")

        ' Sends 11 02. This reset never sets the suppress bit.
        frm1_abDirectCmdBuffer(0) = &H2
        frm1_abDirectCmdBuffer(1) = &H11
        frm1_abDirectCmdBuffer(2) = &H2
        UDS_Diag_Button = True
        SendCmdString()

    End Sub

    ''' <summary>
    ''' Turns data into text showing the CAN frames that would be sent. data(0) is the payload
    ''' length and data(1) onward is the payload. Up to 7 bytes make one frame: the length byte plus
    ''' the payload, padded with 00 to eight bytes. Longer payloads become a first frame, with 0x1
    ''' plus the length in 12 bits and then 6 payload bytes, followed by frames headed 0x21, 0x22
    ''' and so on, each with 7 payload bytes.
    ''' </summary>
    Private Function Get_OutGoing_Can_Msg(ByVal data As Integer()) As String
        Dim byteSent() As Byte
        Dim Can_Msg As String = ""
        Dim i, j As Integer
        Dim HexData As String
        Dim idx As Integer
        Dim bIsMultiFrame As Boolean = False
        Dim iMultiFrameNumOfExtraByte As Integer
        Dim aryIdx As Integer


        bIsMultiFrame = False
        If data(0) > 7 Then
            ' For example, a length of 10 gives ceil(10/7) = 2 extra header bytes, so aryIdx is 12
            ' and byteSent holds 13 bytes: frame 0 in bytes 0 to 7 and frame 1 in bytes 8 to 12.
            iMultiFrameNumOfExtraByte = System.Convert.ToInt32(Math.Ceiling(data(0) / 7))
            aryIdx = data(0) + iMultiFrameNumOfExtraByte
            bIsMultiFrame = True
        Else
            aryIdx = data(0)
            bIsMultiFrame = False
        End If
        ReDim byteSent(aryIdx)

        If bIsMultiFrame = True Then

            Can_Msg = "(CAN Msg Format) >> Multi-Frame"

            'assign data to first frame
            idx = 8
            ' The first-frame length is split over two bytes. For a length of 10 the frame starts
            ' 10 0A.
            byteSent(0) = CByte(&H10 Or (data(0) >> 8))
            byteSent(1) = CByte(data(0) And &HFF)
            byteSent(2) = data(1)
            byteSent(3) = data(2)
            byteSent(4) = data(3)
            byteSent(5) = data(4)
            byteSent(6) = data(5)
            byteSent(7) = data(6)

            iMultiFrameNumOfExtraByte = iMultiFrameNumOfExtraByte - 1

            'assign data to remaining frames
            For i = 0 To iMultiFrameNumOfExtraByte - 1
                Try
                    ' The sequence nibble counts 1 to F and then wraps to 0. When a read or write
                    ' runs past the end of either array, the Catch ends the loop, so the last
                    ' frame holds only the remaining bytes.
                    byteSent(8 * i + 8) = CByte(&H20 + ((i + 1) And &HF))
                    byteSent(8 * i + 9) = data(7 + i * 7)
                    byteSent(8 * i + 10) = data(8 + i * 7)
                    byteSent(8 * i + 11) = data(9 + i * 7)
                    byteSent(8 * i + 12) = data(10 + i * 7)
                    byteSent(8 * i + 13) = data(11 + i * 7)
                    byteSent(8 * i + 14) = data(12 + i * 7)
                    byteSent(8 * i + 15) = data(13 + i * 7)
                Catch ex As Exception
                    Exit For
                End Try
            Next
        Else
            Can_Msg = ""
            byteSent(0) = data(0)
            For j = 1 To aryIdx
                byteSent(j) = data(j)
            Next
        End If

        For i = 0 To byteSent.Length - 1
            ' Prefixing "0" and keeping the last two characters always gives two hex digits: 0xA
            ' becomes "0A", and 0x3E becomes "3E".
            HexData = "0" + Conversion.Hex(byteSent(i))
            System.Math.DivRem(i, 8, idx)
            ' A new TXn header, using the standard or alternative tester ID, starts at every
            ' eighth byte. Because i is a multiple of 8 here, i / 8 is exact.
            If idx = 0 Then
                Dim IDstr As String = ""
                Dim msgNum As Integer
                msgNum = CInt(i / 8)
                If (optTxIDStd.Checked) Then
                    IDstr = TB_TesterTxID.Text
                Else
                    IDstr = TB_TesterTxIDAlt.Text
                End If
                Can_Msg = Can_Msg + "TX" + msgNum.ToString + " >> " & IDstr & ": "
            End If
            Can_Msg = Can_Msg + HexData.Substring(HexData.Length - 2, 2)
            If idx <> 7 Then
                Can_Msg = Can_Msg + ","
            End If
            ' After the last byte, the frame is padded with 00 up to its eighth byte. With the 13
            ' bytes from the example, the last index 12 is at position 4, so three 00 bytes are
            ' added.
            If i = byteSent.Length - 1 Then
                For j = 0 To 6 - idx
                    Can_Msg = Can_Msg + "00"
                    If j <> 6 - idx Then
                        Can_Msg = Can_Msg + ","
                    End If
                Next
            End If
        Next

        Get_OutGoing_Can_Msg = Can_Msg

    End Function

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        RichTextBox_Result.AppendText(GetQueueLevel().ToString + vbCrLf)

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim tmpCanMsg As can_msg
        Dim iRxID As UInt32
        ' The RX ID text is read as hex, e.g. 7E8 becomes 2024; text that is not hex reads no
        ' frame.
        If UInt32.TryParse(Trim(TB_TesterRxID.Text), Globalization.NumberStyles.HexNumber, Nothing, iRxID) AndAlso (ScanMsg(CInt(iRxID))) Then
            tmpCanMsg = RetrieveMessage()
            RichTextBox_Result.AppendText(tmpCanMsg.data(0).ToString + "," + tmpCanMsg.data(1).ToString + "," + tmpCanMsg.data(2).ToString + "," + tmpCanMsg.data(3).ToString + "," + tmpCanMsg.data(4).ToString + "," + tmpCanMsg.data(5).ToString + "," + tmpCanMsg.data(6).ToString + "," + tmpCanMsg.data(7).ToString + vbCrLf)
        End If
    End Sub

    Private Sub MI_HardwareSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_HardwareSetting.Click
        ' The settings dialog is modal, so the main form waits until it closes.
        frm_CanSetting.ShowDialog()
    End Sub
End Class
