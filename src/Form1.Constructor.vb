' Partial Form1 holds the form's constructor, which sets default values for the UDS diagnostics,
' CAN bit timing, flash, tab, CRC and script state, then calls InitializeComponent to build the
' controls. It also declares the Bkup_ settings fields, the Dispose override, and the designer
' control fields that are wired with WithEvents. Because the defaults are set before
' InitializeComponent, any handler fired while the controls are being built sees filled-in fields
' rather than Nothing.
Imports canlibCLSNET
Imports System.IO.Ports

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        UDS_nVersion = "2.1.5.220826"
        ' VB array bounds are upper bounds, so String(9) gives ten slots (0 to 9) and Byte(4)
        ' gives five; the same rule applies to every array sized below.
        UDS_abDTCStatus = New String(9) {}
        UDS_abSupplierAccessCode = New Byte(4) {}
        UDS_sLastTxRdDataByIDDesc = ""
        UDS_boTesterPresentNoRespCmdActive = False
        UDS_iSubFnCodeEEAccess = 0
        dllCalcKey = New Class_CalcKey()
        ' The ArrayLists are created empty here so that later Add or Count calls never run against
        ' Nothing.
        UDS_Diag_Command = New ArrayList()
        UDS_Diag_Label = New ArrayList()
        UDS_Diag_CheckBox_Data = New ArrayList()
        UDS_Diag_Option_Data = New ArrayList()
        UDS_Diag_ComboBox_Data = New ArrayList()
        UDS_Diag_INI_File_Name = ""
        UDS_Diag_Is_5Baud = False
        UDS_Diag_Is_Fast = False
        UDS_Diag_Button = False
        Strip_Command = ""
        baudrate = -2
        ' tseg1, tseg2 and sample must agree: one sync quantum plus tseg1 4 plus tseg2 3 gives 8
        ' quanta per bit, and the sample point after 1+4 = 5 quanta is 5/8 = 62.5%, the value
        ' stored in sample. Change them together.
        tseg1 = 4
        tseg2 = 3
        sample = "62.5%"
        sjw = 1
        BaudrateIdx = 6
        SamplingPointIdx = 2
        SJWIdx = 0
        noOfSample = 3
        hardwareChannel = 0
        isOnline = False
        ' Integer(4096) holds 4097 entries, and the Byte(1024) buffers below hold 1025 bytes each,
        ' one more than the bound suggests.
        frm1_abDirectCmdBuffer = New Integer(4096) {}
        frm1_abRdEEMemBuffer = New Byte(1024) {}
        frm1_abWrtEEMemBuffer = New Byte(1024) {}
        ' Byte(4100) gives 4101 bytes, a larger receive scratch area than the 1025-byte EE
        ' buffers.
        frm1_abRxBufTemp = New Byte(4100) {}
        frm1_iFlashTabTitleIdx = 0
        frm1_iFlashTabCmdIdx = 0
        frm1_boFlashAutoCmdActive = False
        ' Each file dialog starts from its own folder variable, so changing one default does not
        ' move the others.
        InitFileOpenDirectory = "C:\"
        InitFileName = ""
        EEFileOpenDirectory = "C:\"
        InitFileSaveDirectory = "C:\"
        ScriptCmdStrOpenDirectory = "C:\"
        ScriptCmdStrFileName = ""
        FlashHexFileFolder = "C:\"
        BootLoaderCmdSeqFolder = "C:\"
        BootloaderCmdSeqFileName = ""
        ' Bound 5 gives six slots, one for each of the six tab data arrays Tab0 to Tab5 declared
        ' below.
        Form1_abTabLoadAscFileDir = New String(5) {}
        Form1_abTabLoadAscFileName = New String(5) {}
        DLLFileOpenDirectory = "C:\ProgramData\OBRETIX\UDS-2018\dll Key Files"
        ScriptFileSaveName = ""
        boScriptFileSaveReady = False
        boScriptIsActive = False
        TabControlTabIdx = 0
        ' Integer(20, 5) is a 21 by 6 grid of 126 cells, and the selected-tab grid has the same
        ' shape as each per-tab grid.
        Form1_abTabDataSelected = New Integer(20, 5) {}
        Form1_abTab0Data = New Integer(20, 5) {}
        Form1_abTab1Data = New Integer(20, 5) {}
        Form1_abTab2Data = New Integer(20, 5) {}
        Form1_abTab3Data = New Integer(20, 5) {}
        Form1_abTab4Data = New Integer(20, 5) {}
        Form1_abTab5Data = New Integer(20, 5) {}
        Form1_boBLDataSizeCountFrom1 = False
        Form1_iBLDataSizeCountFrom0_1 = 0
        Form1_sCRCStartup = "CRC32"
        ' String(3, 5) is a 4 by 6 table of CRC polynomial info entries.
        Form1_abCRCPolyInfo = New String(3, 5) {}
        ' Only these Bkup_ fields get starting values. The Tx/Rx ID backups are left at 0 and
        ' Bkup_UDS_abDiag_Mode at Nothing until assigned elsewhere.
        Bkup_Tester_Present = 5000
        Bkup_SecurityFunction = False
        Bkup_SeperateTime = 500
        Bkup_UDS_iReqCorrRxRespPendWaitTime = 2500
        Bkup_UDS_iReqCorrRxRespPendWaitTimeStd = 3000
        Bkup_UDS_iReqCorrRxRespPendWaitTimeExt = 3000
        Bkup_UDS_iDefaultDownloadDataXferSize = 514
        ReplyDataMatchCount = 0
        ReplyDataNotMatchCount = 0
        ' The Name, Val and NameOriginal arrays share a bound, so they act as parallel tables:
        ' index i in one matches index i in the other two. The same holds for the constant set
        ' (nConstantSize) and the ECU address set, which has 32 slots.
        ScriptDataName = New String(nVariableSize) {}
        ScriptDataVal = New Integer(nVariableSize) {}
        ScriptDataNameOriginal = New String(nVariableSize) {}
        ScriptConstantName = New String(nConstantSize) {}
        ScriptConstantVal = New Integer(nConstantSize) {}
        ScriptConstantNameOriginal = New String(nConstantSize) {}
        ScriptECUAddrName = New String(31) {}
        ScriptECUAddrVal = New Integer(31) {}
        ScriptECUAddrNameOriginal = New String(31) {}
        boShowCommandStrAll = False
        boShowCommandStrTx = False
        boShowCommandStrRx = False
        boScriptActive = False
        boFormCloseWithoutSave = False

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Backup of the data layer's settings, kept by UDS_Data_Layer while another definition is in use.
    Public Bkup_UDS_iTesterTxID As UInt32
    ''' <summary>
    ''' The constructor does not set these UInt32 IDs, so they start at 0.
    ''' </summary>
    Public Bkup_UDS_iTesterTxIDAlt As UInt32
    Public Bkup_UDS_iTesterRxID As UInt32
    Public Bkup_Tester_Present As Integer
    Public Bkup_SeperateTime As Integer
    Public Bkup_UDS_iReqCorrRxRespPendWaitTime As Integer
    Public Bkup_UDS_iReqCorrRxRespPendWaitTimeStd As Integer
    Public Bkup_UDS_iReqCorrRxRespPendWaitTimeExt As Integer
    Public Bkup_UDS_iDefaultDownloadDataXferSize As Integer
    Public Bkup_SecurityFunction As Boolean
    ''' <summary>
    ''' The constructor never creates this field, so code that reads it before it is assigned gets
    ''' Nothing.
    ''' </summary>
    Public Bkup_UDS_abDiag_Mode As ArrayList

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose (disposing True), not when
        ' called from finalization.
        If disposing Then
            Try

            Catch ex As Exception
                System.Windows.Forms.Application.DoEvents()
            End Try
            ' components is Nothing when the designer added nothing that needs it, so it is
            ' checked before being disposed.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Form disposes its own handle and controls on both paths, so this call comes
        ' last and runs whether or not disposing is True.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' WithEvents lets Handles clauses in the rest of the class attach to these controls once
    ''' InitializeComponent assigns them.
    ''' </summary>
    Public WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Public WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents RichTextBox_Result As System.Windows.Forms.RichTextBox
    Public WithEvents BTN_Stop_Diagnostic As System.Windows.Forms.Button
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents GB_OptionsBit As System.Windows.Forms.GroupBox
    Public WithEvents CB_Options3 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options4 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options5 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options6 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options16 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options15 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options14 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options13 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options12 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options11 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options7 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options10 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options8 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options9 As System.Windows.Forms.CheckBox
    Friend WithEvents btnResetAllTabData As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblSupplierAccessCodeView As System.Windows.Forms.Label
    Friend WithEvents btnProgramUpdateDateOEMAlt As System.Windows.Forms.Button
    Friend WithEvents btnProgramUpdateDateOEM As System.Windows.Forms.Button
    Friend WithEvents lblTab0CRCHashTotal As System.Windows.Forms.Label
    Friend WithEvents lblTab1CRCHashTotal As System.Windows.Forms.Label
    Friend WithEvents lblTab2CRCHashTotal As System.Windows.Forms.Label
    Friend WithEvents lblTab3CRCHashTotal As System.Windows.Forms.Label
    Friend WithEvents lblTab4CRCHashTotal As System.Windows.Forms.Label
    Friend WithEvents lblTab5CRCHashTotal As System.Windows.Forms.Label
    Public WithEvents btnDTCClear As System.Windows.Forms.Button
    Public WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents btnShowCRCTable As System.Windows.Forms.Button
    Friend WithEvents panelTesterTxID As System.Windows.Forms.Panel
    Friend WithEvents optCRC8 As System.Windows.Forms.RadioButton
    Friend WithEvents MenuBLExtra As System.Windows.Forms.MenuItem
    Friend WithEvents MenuBLSendAllSegments As System.Windows.Forms.MenuItem
    Friend WithEvents MenuBLShowBootloaderPanel As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents btnFlashDownloadAutoXferAll As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents optEraseCurrentSeg As RadioButton
    Friend WithEvents OptEraseAllSegment As RadioButton
    Friend WithEvents btnReadVersionSW As Button
    Friend WithEvents btnReadVersionHW As Button
    Public WithEvents CB_ReqCorrRxRespPendWaitTimeExt As CheckBox
    Friend WithEvents MenuItem3 As MenuItem
    Friend WithEvents MenuItem4 As MenuItem
    Public WithEvents btnScriptAbort As Button
#End Region

End Class
