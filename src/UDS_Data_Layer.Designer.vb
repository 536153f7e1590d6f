Imports System.IO

Partial Public Class UDS_Data_Layer
    Inherits System.Windows.Forms.Form

#Region "Initializing New Structure"
    '**************************************************************************************************************************************************
    'Routine Name:  Private Sub InitializeComponent

    'Function:      To structure the Data for Windows Display
    'Information Received (Parameter/Value): None

    'Information Send (Parameter/Value):     None
    '**************************************************************************************************************************************************

    Private Sub InitializeComponent()
        Dim iSyntaxErrNo As Integer
        Dim TmpIdx As Integer
        Dim service As String
        Dim bLineIdx As Integer
        Dim CurLine As String
        Dim uData As UDS_Data_Layer.Diagnostic_Service_Data
        Dim tmp As String
        Dim sData As String
        Dim intValue As Integer
        Dim boShowBootloader As Boolean
        Dim iTmp As Integer
        Dim Iw As Integer
        Dim Ib As Integer
        Dim i As Integer
        Dim File As New StreamReader(File_Name)
        Dim opts As ArrayList

        boShowBootloader = False
        CurLine = File.ReadLine
        bLineIdx = 1
        iSyntaxErrNo = 0
        Form1.comboSeedType.Items.Clear()
        '=============================================================================
        'Flash Programmer common invisible comma for all  (CmdStr + DID as def ToolTip)
        Flash.Flash_vSetDefaultDID()  'If no Txt Keywords in the *.uds defined, I need a default to avoid error
        Form1.CB_ReqCorrRxRespPendWaitTimeExt.Visible = False
'===============================
'uds data file
        Do While CurLine IsNot Nothing
            CurLine = CurLine.Replace("//", "@")
            CurLine = CurLine.Split("@")(0).Trim
            Try
                Select Case CurLine.Split("=")(0).Trim
                    Case "%SeperateTime" 'For each service's requirement
                        SeperateTime = Convert.ToInt32(CurLine.Split("=")(1).Trim)

                    Case "%TesterPresentInterval"  'For setting Tester Present
                        Tester_Present = Convert.ToInt32(CurLine.Split("=")(1).Trim)
                        Form1.UDS_bTesterPresentIntervalTime = Tester_Present / 500 / 2

                    Case "%Title"
                        CurLine = CurLine.Replace("//", "@")
                        CurLine = CurLine.Split("@")(0)

                        Project_Title = CurLine.Split("=")(1)

                    Case "%SecurityFunction"
                        CurLine = CurLine.Replace("//", "@")
                        CurLine = CurLine.Split("@")(0)

                        If CurLine.Split("=")(1).Trim.ToLower.Equals("on") Then
                            SecurityFunction = True
                        Else
                            SecurityFunction = False
                        End If

                    Case "%EEAccessFnCode"
                        iTmp = Val("&H" & CurLine.Split("=")(1).Trim)
                        Form1.UDS_iSubFnCodeEEAccess = iTmp
                        Form1.MenuShowEEControlPanel.Visible = True
                        Form1.menuLoadEEDataFile.Visible = True
                        Form1.menuLoadEEDataFile.Enabled = True

                    Case "%Status"
                        Dim state As New DTC_Status_Byte
                        Dim strArray() As String
                        Dim statusValue As Double

                        strArray = CurLine.Substring(8).Split(",")

                        state.DTCSB_Description = strArray(0)
                        state.DTCSB_Status_Byte = Convert.ToByte(strArray(1).Trim, 16)
                        state.DTCSB_Check_Byte = Convert.ToByte(strArray(2).Trim, 16)
                        UDS_DTC_Status_Byte.Add(state)
                        statusValue = Val("&H" & strArray(1))
                        Select Case statusValue
                            Case &H0
                                Form1.UDS_abDTCStatus(0) = strArray(0)
                            Case &H1
                                Form1.UDS_abDTCStatus(1) = strArray(0)
                            Case &H2
                                Form1.UDS_abDTCStatus(2) = strArray(0)
                            Case &H4
                                Form1.UDS_abDTCStatus(3) = strArray(0)
                            Case &H8
                                Form1.UDS_abDTCStatus(4) = strArray(0)
                            Case &H10
                                Form1.UDS_abDTCStatus(5) = strArray(0)
                            Case &H20
                                Form1.UDS_abDTCStatus(6) = strArray(0)
                            Case &H40
                                Form1.UDS_abDTCStatus(7) = strArray(0)
                            Case &H80
                                Form1.UDS_abDTCStatus(8) = strArray(0)
                        End Select

                    Case "%Name"
                        Dim dtcData As New DTC_Data
                        dtcData.DTCD_Name = CurLine.Split("=")(1).Split(",")(0)
                        dtcData.DTCD_Code = CurLine.Split("=")(1).Split(",")(1).Trim
                        UDS_DTC_Data.Add(dtcData)

                    Case "%Source"
                        UDS_iTesterRxID = Convert.ToUInt32(CurLine.Substring(8).Trim, 16)

                    Case "%TesterRxID"
                        UDS_iTesterRxID = Convert.ToUInt32(CurLine.Substring(12).Trim, 16)

                    Case "%Target"
                        UDS_iTesterTxID = Convert.ToUInt32(CurLine.Substring(8).Trim, 16)

                    Case "%TesterTxID"
                        UDS_iTesterTxID = Convert.ToUInt32(CurLine.Substring(12).Trim, 16)

                    Case "%TesterTxIDAlt"	'New for CARB
                        UDS_iTesterTxIDAlt = Convert.ToUInt32(CurLine.Substring(15).Trim, 16)

                    Case "%DiagMode"
                        Dim diagMode As String() = CurLine.Substring(10).Split(",")
                        Dim mode As Byte = Convert.ToByte(diagMode(0), 16)
                        Dim tmpDM As New Diagnostic_Mode

                        Diag_Mode = mode
                        tmpDM.DM_Mode() = mode
                        tmpDM.DM_Description() = diagMode(1)
                        UDS_Diag_Mode.Add(tmpDM)

                    Case "%Service"
                        service = CurLine.Split("=")(1)
                        uData = New Diagnostic_Service_Data
                        opts = New ArrayList
                        uData.DSD_Name = service
                        CurLine = File.ReadLine
                        CurLine = CurLine.Replace("//", "@")
                        CurLine = CurLine.Split("@")(0).Trim
                        Do While CurLine IsNot Nothing
                            Select Case CurLine.Split("=")(0)
                                Case "%SID"
                                    uData.DSD_ID = Convert.ToByte(CurLine.Substring(5).Trim, 16)

                                Case "%option1", "%option2", "%option3", "%option4", "%option5", "%option6"
                                    Dim opt As New Diagnostic_Options_Data
                                    Dim tmp1() As String = CurLine.Split(",")

                                    opt.DOD_Flag = Convert.ToInt32(tmp1(0).Substring(7, 1))

                                    tmp = (tmp1(0).Substring(9, Len(tmp1(0)) - 9))
                                    tmp = ("00000000" & tmp)
                                    sData = Strings.Right(tmp, 8)
                                    tmp = Mid(sData, 1, 2)
                                    intValue = Val("&H" + tmp)
                                    tmp = Mid(sData, 3, 2)
                                    intValue = (intValue << 8) + Val("&H" + tmp)
                                    tmp = Mid(sData, 5, 2)
                                    intValue = (intValue << 8) + Val("&H" + tmp)
                                    tmp = Mid(sData, 7, 2)
                                    intValue = (intValue << 8) + Val("&H" + tmp)
                                    opt.DOD_Value = intValue

                                    opt.DOD_Name = tmp1(1)
                                    If (tmp1(2).Trim.Equals("Byte") Or tmp1(2).Trim.Equals("UInt8")) Then
                                        opt.DOD_Type = True
                                        opt.DOD_TypeDL = 8
                                    ElseIf (tmp1(2).Trim.Equals("Word") Or tmp1(2).Trim.Equals("UInt16")) Then
                                        opt.DOD_Type = True
                                        opt.DOD_TypeDL = 16
                                    ElseIf (tmp1(2).Trim.Equals("UInt24")) Then
                                        opt.DOD_Type = True
                                        opt.DOD_TypeDL = 24
                                    ElseIf (tmp1(2).Trim.Equals("Long") Or tmp1(2).Trim.Equals("UInt32")) Then
                                        opt.DOD_Type = True
                                        opt.DOD_TypeDL = 32
                                    Else
                                        opt.DOD_Type = False
                                        opt.DOD_TypeDL = 0
                                    End If

                                    opts.Add(opt)
                                Case "%Parameter"
                                    Dim parameters() As String = CurLine.Split("=")(1).Split(",")

                                    uData.DSD_Message = parameters

                                Case "%Descriptor"
                                    Dim descriptors() As String = CurLine.Split("=")(1).Split(",")

                                    uData.DSD_Descriptor = descriptors


                                Case "%End"
                                    Try
                                        TmpIdx = uData.DSD_Message.Length  'Preview for Exception in the PIC file do not have "%parameter" section.
                                    Catch ex As Exception
                                        uData.DSD_Message = New String() {}
                                    End Try
                                    Try
                                        TmpIdx = uData.DSD_Descriptor.Length  'Preview for Exception in the PIC file do not have "%parmaeter" section.
                                    Catch ex As Exception
                                        uData.DSD_Descriptor = New String() {}
                                    End Try
                                    uData.DSD_Options = opts
                                    UDS_Diag_Service_Data.Add(uData)
                                    GoTo UDSDataFile_End
                                Case Else
                            End Select
                            CurLine = File.ReadLine
                            bLineIdx = bLineIdx + 1
                            Try
                                'note:  Exception 8002 can be not taken for comment line that expected commented out by @//! @//! @//! @//!
                                CurLine = CurLine.Replace("//", "@")
                                CurLine = CurLine.Split("@")(0).Trim
                            Catch ex As Exception
                                Application.DoEvents()
                            End Try
                        Loop

                    Case "%NAK"
                        Dim nakData As New Diagnostic_Service_Data
                        Dim opt As New Diagnostic_Options_Data
                        Dim parameter() As String
                        Dim nakOpts As New ArrayList

                        CurLine = File.ReadLine
                        bLineIdx = bLineIdx + 1
                        CurLine = CurLine.Replace("//", "@")
                        CurLine = CurLine.Split("@")(0).Trim
                        Do While CurLine IsNot Nothing
                            Select Case CurLine.Split("=")(0)
                                Case "%SID"
                                    nakData.DSD_ID = Convert.ToByte(CurLine.Substring(5), 16)

                                Case "%NAKCode"
                                    opt = New Diagnostic_Options_Data
                                    parameter = CurLine.Split(",")
                                    opt.DOD_Value = Convert.ToByte(parameter(0).Substring(9, 2), 16)
                                    opt.DOD_Name = parameter(1)
                                    nakOpts.Add(opt)

                                Case "%End"
                                    nakData.DSD_Options = nakOpts
                                    UDS_Nak_Response.Add(nakData)
                                    GoTo UDSDataFile_End

                            End Select
                            CurLine = File.ReadLine
                            bLineIdx = bLineIdx + 1
                            Try
                                'note:  Exception 8002 can be not taken for comment line that expected commented out by @//! @//! @//! @//!
                                CurLine = CurLine.Replace("//", "@")
                                CurLine = CurLine.Split("@")(0).Trim
                            Catch ex As Exception
                                Application.DoEvents()
                            End Try
                        Loop
                    Case "%Key"
                        tmp = CurLine.Split("=")(1).Trim
                        Form1.chkAutoGenKey.Text = tmp

                    Case "%AutoKeyGenLabel"
                        tmp = CurLine.Split("=")(1).Trim
                        Form1.chkAutoGenKey.Text = tmp

                    Case "%RequestSeedType"
                        tmp = CurLine.Split("=")(1).Trim
                        Form1.comboSeedType.Items.Add(tmp)

                        '-------------------------------------
                    Case "%SupplierEOL"
                        'Ignore this Keyword

                    Case "%Bootloader"
                        Form1.MenuShowBootloaderPanel.Enabled = True
                        Form1.MenuShowBootloaderPanel.Visible = True

                        tmp = CurLine.Split("=")(1).Trim
                        If tmp = "" Then tmp = "Flash Programmer (Untitled)"
                        Form1.gbBootloader.Text = tmp

                    Case "%CmdStrGetBootloaderID"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrGetBootloaderID = tmp 'fix the DID Code, control by a checkBox
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashReadVersionMessage, Flash.mFA_sCmdStrGetBootloaderID + " (DID: " + Flash.mFA_sDIDGetBootloaderID.Replace(",", "") + ")")
                        Form1.btnFlashReadVersionMessage.Visible = True

                    Case "%DIDGetBootloaderID"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDGetBootloaderID = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashReadVersionMessage, Flash.mFA_sCmdStrGetBootloaderID + " (DID: " + Flash.mFA_sDIDGetBootloaderID.Replace(",", "") + ")")
                        Form1.btnFlashReadVersionMessage.Enabled = True

                    Case "%CmdStrReadHardwareVerNum"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrReadHardwareVerNum = tmp 'fix the DID Code, control by a checkBox
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnReadVersionHW, Flash.mFA_sCmdStrReadHardwareVerNum + " (DID: " + Flash.mFA_sDIDReadHardwareVerNum.Replace(",", "") + ")")
                        Form1.btnReadVersionHW.Visible = True

                    Case "%DIDReadHardwareVerNum"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDReadHardwareVerNum = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnReadVersionHW, Flash.mFA_sCmdStrReadHardwareVerNum + " (DID: " + Flash.mFA_sDIDReadHardwareVerNum.Replace(",", "") + ")")
                        Form1.btnReadVersionHW.Enabled = True

                    Case "%CmdStrReadSoftwareVerNum"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrReadSoftwareVerNum = tmp 'fix the DID Code, control by a checkBox
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnReadVersionSW, Flash.mFA_sCmdStrReadSoftwareVerNum + " (DID: " + Flash.mFA_sDIDReadSoftwareVerNum.Replace(",", "") + ")")
                        Form1.btnReadVersionSW.Visible = True

                    Case "%DIDReadSoftwareVerNum"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDReadSoftwareVerNum = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnReadVersionSW, Flash.mFA_sCmdStrReadSoftwareVerNum + " (DID: " + Flash.mFA_sDIDReadSoftwareVerNum.Replace(",", "") + ")")
                        Form1.btnReadVersionSW.Enabled = True

                    Case "%CmdStrMemoryBlankCheck"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrMemoryBlankCheck = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnAppROMBlankCheck, Flash.mFA_sCmdStrMemoryBlankCheck + " (DID: " + Flash.mFA_sDIDMemoryBlankCheck.Replace(",", "") + ")")
                        Form1.btnAppROMBlankCheck.Visible = True
                    Case "%DIDMemoryBlankCheck"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDMemoryBlankCheck = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnAppROMBlankCheck, Flash.mFA_sCmdStrMemoryBlankCheck + " (DID: " + Flash.mFA_sDIDMemoryBlankCheck.Replace(",", "") + ")")
                        Form1.btnAppROMBlankCheck.Enabled = True

                    Case "%CmdStrCheckPreCondition"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrCheckPreCondition = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashcheckFlashPreCondition, Flash.mFA_sCmdStrCheckPreCondition + " (DID: " + Flash.mFA_sDIDCheckPreCondition.Replace(",", "") + ")")
                        Form1.btnFlashcheckFlashPreCondition.Visible = True
                    Case "%DIDCheckPreCondition"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDCheckPreCondition = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashcheckFlashPreCondition, Flash.mFA_sCmdStrCheckPreCondition + " (DID: " + Flash.mFA_sDIDCheckPreCondition.Replace(",", "") + ")")
                        Form1.btnFlashcheckFlashPreCondition.Enabled = True

                    Case "%CmdStrEraseMemory"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrEraseMemory = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashEraseFlashMemory, Flash.mFA_sCmdStrEraseMemory + " (DID: " + Flash.mFA_sDIDEraseMemory.Replace(",", "") + ")")
                        Form1.btnFlashEraseFlashMemory.Visible = True
                    Case "%DIDEraseMemory"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDEraseMemory = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashEraseFlashMemory, Flash.mFA_sCmdStrEraseMemory + " (DID: " + Flash.mFA_sDIDEraseMemory.Replace(",", "") + ")")
                        Form1.btnFlashEraseFlashMemory.Enabled = True

                    Case "%CmdStrGetAppDependency"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrGetAppDependency = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnGetProgramCRC, Flash.mFA_sCmdStrGetAppDependency + " (DID: " + Flash.mFA_sDIDGetAppDependency.Replace(",", "") + ")")
                        Form1.btnGetProgramCRC.Visible = True
                    Case "%DIDGetAppDependency"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDGetAppDependency = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnGetProgramCRC, Flash.mFA_sCmdStrGetAppDependency + " (DID: " + Flash.mFA_sDIDGetAppDependency.Replace(",", "") + ")")
                        Form1.btnGetProgramCRC.Enabled = True

                    Case "%CmdStrCheckProgramIntegrity"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrCheckProgramIntegrity = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashCheckProgramIntegrity, Flash.mFA_sCmdStrCheckProgramIntegrity + " (DID: " + Flash.mFA_sDIDCheckProgramIntegrity.Replace(",", "") + ")")
                        Form1.btnFlashCheckProgramIntegrity.Visible = True
                    Case "%DIDCheckProgramIntegrity"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDCheckProgramIntegrity = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashCheckProgramIntegrity, Flash.mFA_sCmdStrCheckProgramIntegrity + " (DID: " + Flash.mFA_sDIDCheckProgramIntegrity.Replace(",", "") + ")")
                        Form1.btnFlashCheckProgramIntegrity.Enabled = True


                    Case "%CmdStrUpdateFlashProgDateSupplier"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrUpdateFlashProgDateSupplier = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnProgramUpdateDateSupplier, Flash.mFA_sCmdStrUpdateFlashProgDateSupplier + " (DID: " + Flash.mFA_sDIDUpdateFlashProgDateSupplier.Replace(",", "") + ")")
                        Form1.btnProgramUpdateDateSupplier.Visible = True
                    Case "%DIDUpdateFlashProgDateSupplier"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDUpdateFlashProgDateSupplier = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnProgramUpdateDateSupplier, Flash.mFA_sCmdStrUpdateFlashProgDateSupplier + " (DID: " + Flash.mFA_sDIDUpdateFlashProgDateSupplier.Replace(",", "") + ")")
                        Form1.btnProgramUpdateDateSupplier.Enabled = True

                    Case "%CmdStrUpdateFlashProgDateOEM"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrUpdateFlashProgDateOEM = tmp
                        Call HintUpdateOEMFPCmdStr()

                    Case "%DIDUpdateFlashProgDateOEM"
                        tmp = CurLine.Split("=")(1).Trim
                        tmp = Flash.Flash_sExtractDID(tmp)
                        Flash.mFA_sDIDUpdateFlashProgDateOEM = tmp
                        tmp = Flash.mFA_sCmdStrUpdateFlashProgDateOEM + vbCrLf + " (DID: " + Flash.mFA_sDIDUpdateFlashProgDateOEM.Replace(",", "") + " , Tester ID: " + Flash.mFA_sProgTesterID.Replace(",", "") + ")"
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnProgramUpdateDateOEM, tmp)
                        Form1.btnProgramUpdateDateOEM.Enabled = True

                    Case "%ProgTesterID"
                        tmp = "000000000000" & CurLine.Split("=")(1).Trim
                        tmp = Strings.Right(tmp, 12)
                        Flash.mFA_sProgTesterID = "," + Mid(tmp, 1, 2) + "," + Mid(tmp, 3, 2) + "," + Mid(tmp, 5, 2) + "," + Mid(tmp, 7, 2) + "," + Mid(tmp, 9, 2) + "," + Mid(tmp, 11, 2)

                        ' "12,34,56,78,90,AB"
                        tmp = Flash.mFA_sCmdStrUpdateFlashProgDateOEM + vbCrLf + " (DID: " + Flash.mFA_sDIDUpdateFlashProgDateOEM.Replace(",", "") + " , Tester ID: " + Flash.mFA_sProgTesterID.Replace(",", "") + ")"
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnProgramUpdateDateOEM, tmp)

                    Case "%CmdStrReadFlashProgDateOEM"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrReadFlashProgDateOEM = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnProgramUpdateDateOEMAlt, Flash.mFA_sCmdStrReadFlashProgDateOEM + " (DID: " + Flash.mFA_sDIDUpdateFlashProgDateOEM.Replace(",", "") + ")")
                        Form1.btnProgramUpdateDateOEMAlt.Visible = True
                        Form1.btnProgramUpdateDateOEMAlt.Enabled = True

                    Case "%CmdStrBtnDirGetAllDTC"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrGetAllDTC = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.BTN_Read_DTC_ALL, Flash.mFA_sCmdStrGetAllDTC)
                    Case "%CmdStrBtnDirGetDTCCount"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrGetDTCCount = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.BTN_Read_DTC_Count, Flash.mFA_sCmdStrGetDTCCount)
                    Case "%CmdStrBtnDirGetCurrentDTC"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrGetCurrentDTC = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.BTN_Read_DTC_Current, Flash.mFA_sCmdStrGetCurrentDTC)
                    Case "%CmdStrBtnDirClearDTC"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrClearAllDTC = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnDTCClear, Flash.mFA_sCmdStrClearAllDTC)

                    Case "%CmdStrDownloadRequest"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrDownloadRequest = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashDownloadRequest, Flash.mFA_sCmdStrDownloadRequest)
                        Form1.btnFlashDownloadRequest.Visible = True

                    Case "%CmdStrDownloadDataXfer"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrDownloadDataXfer = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashDownloadDataXfer, Flash.mFA_sCmdStrDownloadDataXfer)
                        Form1.btnFlashDownloadDataXfer.Visible = True

                    Case "%CmdStrDownloadXferExit"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrDownloadXferExit = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnFlashDownloadXferExit, Flash.mFA_sCmdStrDownloadXferExit)
                        Form1.btnFlashDownloadXferExit.Visible = True
                    Case "%DefaultDownloadDataXferSize"
                        tmp = CurLine.Split("=")(1).Trim
                        If (Mid(tmp, 1, 2) = "0x") Then
                            tmp = Mid(tmp, 3, Len(tmp) - 2)
                            UDS_iDefaultDownloadDataXferSize = Convert.ToInt32(tmp, 16)
                        Else
                            UDS_iDefaultDownloadDataXferSize = Convert.ToInt32(tmp)
                        End If

                    Case "%CmdStrProgramModeAccessType"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrProgramModeAccessCode = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnProgramModeAccessType, Flash.mFA_sCmdStrProgramModeAccessCode)
                        Form1.btnProgramModeAccessType.Enabled = True

                    Case "%CmdStrExtendedModeAccessType"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrExtendedModeAccessCode = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnExtendedModeAccessType, Flash.mFA_sCmdStrExtendedModeAccessCode)
                        Form1.btnExtendedModeAccessType.Enabled = True

                    Case "%CmdStrSupplierAccessCode"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sCmdStrSupplierAccessCode = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnSupplierAccessCodeSend, Flash.mFA_sCmdStrSupplierAccessCode)
                        Form1.btnSupplierAccessCodeSend.Visible = True
                        Form1.gboxSupplierSecurityAccess.Enabled = True

                    Case "%ReadFmtFlashProgDateOEM"  'used for UDS service 22 F15A (read F15A through DID 22 F15A)
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_sFmtFlashProgDateOEM = tmp

                    ' Tooltip message for Read DTC UDS Command string
                    Case "%DTCReadStatusCountMask"
                        tmp = "," + CurLine.Split("=")(1).Trim
                        Flash.mFA_sDTCReadStatusCountMask = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.BTN_Read_DTC_Count, "19,01" + tmp)
                        Form1.BTN_Read_DTC_Count.Enabled = True
                    Case "%DTCReadCurrentStatusMask"
                        tmp = "," + CurLine.Split("=")(1).Trim
                        Flash.mFA_sDTCReadCurrentStatusMask = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.BTN_Read_DTC_Current, "19,02" + tmp)
                        Form1.BTN_Read_DTC_Current.Enabled = True
                    ' Tooltip message for Clear DTC UDS Command string
                    Case "%DTCClearInfoByStatusMask"
                        tmp = "," + CurLine.Split("=")(1).Trim
                        Flash.mFA_sDTCClearInfoByStatusMask = tmp
                        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnDTCClear, "14" + tmp)
                        Form1.btnDTCClear.Enabled = True


                    Case "%RoutineStartResultOK"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_bRoutineStartResultOK = Convert.ToSByte(tmp)
                    Case "%RoutineCompleted"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_bRoutineCompleted = Convert.ToSByte(tmp)
                    Case "%RoutineInProgress"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_bRoutineInProgress = Convert.ToSByte(tmp)
                    Case "%RoutineStopped"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_bRoutineStopped = Convert.ToSByte(tmp)
                    Case "%RoutineFailureOrNotRun"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_bRoutineFailureOrNotRun = Convert.ToSByte(tmp)

                    Case "%RoutineFnResultOK"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_bRoutineFnResultOK = Convert.ToSByte(tmp)
                    Case "%RoutineFnResultFail"
                        tmp = CurLine.Split("=")(1).Trim
                        Flash.mFA_bRoutineFnResultFail = Convert.ToSByte(tmp)

                    Case "%TransferExit8bitSumCSum"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        If tmp = "ON" Then
                            Flash.mFA_boTransferExit8bitSumCSum = True
                        Else
                            Flash.mFA_boTransferExit8bitSumCSum = False
                        End If
                    Case "%TransferExit8bitSumCSumInvert"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        If tmp = "ON" Then
                            Flash.mFA_boTransferExit8bitSumCSumInvert = True
                        Else
                            Flash.mFA_boTransferExit8bitSumCSumInvert = False
                        End If
                    Case "%RoutineUseStartReplyAsResult"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        Flash.mFA_boRoutineUseStartReplyAsResult = False
                        If tmp = "TRUE" Then 'Support Only OR'ed command
                            Flash.mFA_boRoutineUseStartReplyAsResult = True
                        End If

                    Case "%CRC"
                        Dim crcOpts() As String
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        crcOpts = tmp.Split(",")
                        Select Case Trim(crcOpts(0))
                            Case "8"
                                Iw = 2
                                Ib = 0
                            Case "16"
                                Iw = 4
                                Ib = 1
                            Case Else
                                Iw = 8
                                Ib = 2
                        End Select
                        If UBound(crcOpts) <> 5 Then
                            MsgBox("Warning: CRC Data field elements is not = 6")
                        Else
                            tmp = ("00000000" & crcOpts(2))
                            crcOpts(2) = Strings.Right(tmp, Iw)
                            tmp = ("00000000" & crcOpts(3))
                            crcOpts(3) = Strings.Right(tmp, Iw)
                            For i = 0 To UBound(crcOpts)
                                Form1.Form1_abCRCPolyInfo(Ib, i) = crcOpts(i)
                            Next i
                        End If

                    Case "%CRCStartUp"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        Form1.Form1_sCRCStartup = tmp

                    Case "%BLDataSizeCountFrom1"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        If (tmp = "TRUE") Then
                            Form1.Form1_boBLDataSizeCountFrom1 = True
                            Form1.Form1_iBLDataSizeCountFrom0_1 = 1
                        Else
                            Form1.Form1_boBLDataSizeCountFrom1 = False
                            Form1.Form1_iBLDataSizeCountFrom0_1 = 0
                        End If
                    Case "%DLLTestButton"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        If (tmp = "TRUE") Or (tmp = "ENABLE") Then
                            Form1.btnDLLTest.Visible = True
                        Else
                            Form1.btnDLLTest.Visible = False
                        End If

                    Case "%ShowBootloaderPanel"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        If (tmp = "TRUE") Or (tmp = "YES") Then
                            boShowBootloader = True
                        Else
                            GoTo UDSDataFile_End
                        End If

                    Case "%ReqCorrRxRespPendWaitTimeStd"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        UDS_iReqCorrRxRespPendWaitTimeStd = Convert.ToUInt32(tmp)
                        If (UDS_iReqCorrRxRespPendWaitTimeStd < 500) Then
                            UDS_iReqCorrRxRespPendWaitTimeStd = 500
                            Form1.DisplayStr(">> Warning: setting for %ReqCorrRxRespPendWaitTimeStd is too low, default 500ms is used")
                        ElseIf (UDS_iReqCorrRxRespPendWaitTimeStd > 4000) Then
                            UDS_iReqCorrRxRespPendWaitTimeStd = 4000
                            Form1.DisplayStr(">> Warning: setting for %ReqCorrRxRespPendWaitTimeStd is too high, default 4 second is used")
                        End If
                        UDS_iReqCorrRxRespPendWaitTime = UDS_iReqCorrRxRespPendWaitTimeStd
                    Case "%ReqCorrRxRespPendWaitTimeExt"
                        tmp = UCase(CurLine.Split("=")(1).Trim)
                        Form1.CB_ReqCorrRxRespPendWaitTimeExt.Visible = True
                        Form1.CB_ReqCorrRxRespPendWaitTimeExt.Text = "ReqCorrRxRespPendWaitTimeExt=" + tmp
                        UDS_iReqCorrRxRespPendWaitTimeExt = Convert.ToUInt32(tmp)
                        If (UDS_iReqCorrRxRespPendWaitTimeExt < 2500) Then
                            UDS_iReqCorrRxRespPendWaitTimeExt = 2500
                            Form1.DisplayStr(">> Warning: setting for %ReqCorrRxRespPendWaitTimeExt is too low, default 2500ms is used")
                        ElseIf (UDS_iReqCorrRxRespPendWaitTimeExt > 15000) Then
                            UDS_iReqCorrRxRespPendWaitTimeExt = 15000
                            Form1.DisplayStr(">> Warning: setting for %ReqCorrRxRespPendWaitTimeExt is too high, default 15 second is used")
                        End If
                    Case Else
                End Select
            Catch ex As Exception
                syntaxError.Add(bLineIdx)
            End Try
UDSDataFile_End:
            Application.DoEvents()

            CurLine = File.ReadLine
            bLineIdx = bLineIdx + 1

            If bLineIdx = 146 Then
                iSyntaxErrNo = iSyntaxErrNo + 1
            End If
        Loop

        UDS_abDiag_Mode = UDS_Diag_Mode
        Call bkupDataToForm1()
        iTmp = Form1.comboSeedType.Items.Count
        If iTmp = 0 Then
            Form1.comboSeedType.Items.Add("01")
        End If
        Form1.comboSeedType.SelectedIndex = 0
        File.Close()
        If boShowBootloader Then
            Form1.ShowBootloaderPanel()
        End If
    End Sub
#End Region

End Class
