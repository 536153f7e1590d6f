Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.Menu_Open_INIT = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.Menu_Exit = New System.Windows.Forms.MenuItem()
        Me.MI_HardwareSetting = New System.Windows.Forms.MenuItem()
        Me.OnlineToolStripMenuItem = New System.Windows.Forms.MenuItem()
        Me.menuExtraFeatures = New System.Windows.Forms.MenuItem()
        Me.MenuShowEEControlPanel = New System.Windows.Forms.MenuItem()
        Me.menuLoadEEDataFile = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuIEF_SendCmdInFile = New System.Windows.Forms.MenuItem()
        Me.MenuIEF_SendDataFrameInFile = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuShowBootloaderPanel = New System.Windows.Forms.MenuItem()
        Me.MenuBLExtra = New System.Windows.Forms.MenuItem()
        Me.MenuBLShowBootloaderPanel = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuBLSendAllSegments = New System.Windows.Forms.MenuItem()
        Me.Menu_Help = New System.Windows.Forms.MenuItem()
        Me.MenuHelpEULA = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuHelpAbout = New System.Windows.Forms.MenuItem()
        Me.BTN_ResetECU = New System.Windows.Forms.Button()
        Me.gboxCommSession = New System.Windows.Forms.GroupBox()
        Me.panelTesterTxID = New System.Windows.Forms.Panel()
        Me.optTxIDAlt = New System.Windows.Forms.RadioButton()
        Me.optTxIDStd = New System.Windows.Forms.RadioButton()
        Me.TB_TesterTxID = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TB_TesterTxIDAlt = New System.Windows.Forms.TextBox()
        Me.TB_TesterRxID = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BTN_ResetKeyOffOn = New System.Windows.Forms.Button()
        Me.BTN_StartDiag4 = New System.Windows.Forms.Button()
        Me.BTN_Stop_Diagnostic = New System.Windows.Forms.Button()
        Me.BTN_StartDiag1 = New System.Windows.Forms.Button()
        Me.BTN_StartDiag2 = New System.Windows.Forms.Button()
        Me.BTN_StartDiag3 = New System.Windows.Forms.Button()
        Me.RichTextBox_Result = New System.Windows.Forms.RichTextBox()
        Me.BTN_Save_Mess1 = New System.Windows.Forms.Button()
        Me.BTN_Clear_Mess1 = New System.Windows.Forms.Button()
        Me.gboxTesterPresent = New System.Windows.Forms.GroupBox()
        Me.lblTesterPresentProgress = New System.Windows.Forms.Label()
        Me.chkboxTesterPresentEnable = New System.Windows.Forms.CheckBox()
        Me.optTesterPresentNoResp = New System.Windows.Forms.RadioButton()
        Me.optTesterPresentWithResp = New System.Windows.Forms.RadioButton()
        Me.Tester_Present_Timer = New System.Timers.Timer()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.gbEEDataAccess = New System.Windows.Forms.GroupBox()
        Me.btnCmpEE = New System.Windows.Forms.Button()
        Me.btnReadEELeft = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtRdEELen = New System.Windows.Forms.TextBox()
        Me.txtEERdAddr = New System.Windows.Forms.TextBox()
        Me.btnReadEE = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnEEdebugShow = New System.Windows.Forms.Button()
        Me.btnEEExit = New System.Windows.Forms.Button()
        Me.btnEEUpLoadFromServer = New System.Windows.Forms.Button()
        Me.btnEEAbort = New System.Windows.Forms.Button()
        Me.btnEEDownloadToServer = New System.Windows.Forms.Button()
        Me.optEEMap10 = New System.Windows.Forms.RadioButton()
        Me.optEEMap9 = New System.Windows.Forms.RadioButton()
        Me.optEEMap5 = New System.Windows.Forms.RadioButton()
        Me.optEEMap4 = New System.Windows.Forms.RadioButton()
        Me.optEEMap8 = New System.Windows.Forms.RadioButton()
        Me.optEEMap7 = New System.Windows.Forms.RadioButton()
        Me.optEEMap6 = New System.Windows.Forms.RadioButton()
        Me.optEEMap3 = New System.Windows.Forms.RadioButton()
        Me.optEEMap2 = New System.Windows.Forms.RadioButton()
        Me.optEEMap1 = New System.Windows.Forms.RadioButton()
        Me.btnReadEERight = New System.Windows.Forms.Button()
        Me.GB_OptionsBit = New System.Windows.Forms.GroupBox()
        Me.CB_Options35 = New System.Windows.Forms.CheckBox()
        Me.CB_Options36 = New System.Windows.Forms.CheckBox()
        Me.CB_Options37 = New System.Windows.Forms.CheckBox()
        Me.CB_Options38 = New System.Windows.Forms.CheckBox()
        Me.CB_Options39 = New System.Windows.Forms.CheckBox()
        Me.CB_Options40 = New System.Windows.Forms.CheckBox()
        Me.CB_Options33 = New System.Windows.Forms.CheckBox()
        Me.CB_Options34 = New System.Windows.Forms.CheckBox()
        Me.CB_Options27 = New System.Windows.Forms.CheckBox()
        Me.CB_Options28 = New System.Windows.Forms.CheckBox()
        Me.CB_Options29 = New System.Windows.Forms.CheckBox()
        Me.CB_Options30 = New System.Windows.Forms.CheckBox()
        Me.CB_Options31 = New System.Windows.Forms.CheckBox()
        Me.CB_Options32 = New System.Windows.Forms.CheckBox()
        Me.CB_Options25 = New System.Windows.Forms.CheckBox()
        Me.CB_Options26 = New System.Windows.Forms.CheckBox()
        Me.CB_Options19 = New System.Windows.Forms.CheckBox()
        Me.CB_Options20 = New System.Windows.Forms.CheckBox()
        Me.CB_Options21 = New System.Windows.Forms.CheckBox()
        Me.CB_Options22 = New System.Windows.Forms.CheckBox()
        Me.CB_Options23 = New System.Windows.Forms.CheckBox()
        Me.CB_Options24 = New System.Windows.Forms.CheckBox()
        Me.CB_Options17 = New System.Windows.Forms.CheckBox()
        Me.CB_Options18 = New System.Windows.Forms.CheckBox()
        Me.CB_Options3 = New System.Windows.Forms.CheckBox()
        Me.CB_Options4 = New System.Windows.Forms.CheckBox()
        Me.CB_Options5 = New System.Windows.Forms.CheckBox()
        Me.CB_Options6 = New System.Windows.Forms.CheckBox()
        Me.CB_Options16 = New System.Windows.Forms.CheckBox()
        Me.CB_Options15 = New System.Windows.Forms.CheckBox()
        Me.CB_Options14 = New System.Windows.Forms.CheckBox()
        Me.CB_Options13 = New System.Windows.Forms.CheckBox()
        Me.CB_Options12 = New System.Windows.Forms.CheckBox()
        Me.CB_Options11 = New System.Windows.Forms.CheckBox()
        Me.CB_Options7 = New System.Windows.Forms.CheckBox()
        Me.CB_Options10 = New System.Windows.Forms.CheckBox()
        Me.CB_Options8 = New System.Windows.Forms.CheckBox()
        Me.CB_Options9 = New System.Windows.Forms.CheckBox()
        Me.CB_Options1 = New System.Windows.Forms.CheckBox()
        Me.CB_Options2 = New System.Windows.Forms.CheckBox()
        Me.gboxOptionsByte = New System.Windows.Forms.GroupBox()
        Me.ComboBox5 = New System.Windows.Forms.ComboBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.ComboBox6 = New System.Windows.Forms.ComboBox()
        Me.GBOX_MesssagePreview = New System.Windows.Forms.GroupBox()
        Me.lblDebug = New System.Windows.Forms.Label()
        Me.lblDownloadDebug = New System.Windows.Forms.Label()
        Me.TB_Option20 = New System.Windows.Forms.TextBox()
        Me.TB_Option19 = New System.Windows.Forms.TextBox()
        Me.TB_Option18 = New System.Windows.Forms.TextBox()
        Me.TB_Option17 = New System.Windows.Forms.TextBox()
        Me.TB_Option16 = New System.Windows.Forms.TextBox()
        Me.TB_Option15 = New System.Windows.Forms.TextBox()
        Me.TB_Option14 = New System.Windows.Forms.TextBox()
        Me.TB_Option13 = New System.Windows.Forms.TextBox()
        Me.TB_Option12 = New System.Windows.Forms.TextBox()
        Me.TB_Option11 = New System.Windows.Forms.TextBox()
        Me.TB_Option10 = New System.Windows.Forms.TextBox()
        Me.TB_Option9 = New System.Windows.Forms.TextBox()
        Me.TB_Option8 = New System.Windows.Forms.TextBox()
        Me.TB_Option7 = New System.Windows.Forms.TextBox()
        Me.TB_Option6 = New System.Windows.Forms.TextBox()
        Me.TB_Option5 = New System.Windows.Forms.TextBox()
        Me.TB_Option4 = New System.Windows.Forms.TextBox()
        Me.TB_Option3 = New System.Windows.Forms.TextBox()
        Me.TB_Option2 = New System.Windows.Forms.TextBox()
        Me.TB_Option1 = New System.Windows.Forms.TextBox()
        Me.LB_Data20 = New System.Windows.Forms.Label()
        Me.LB_Data19 = New System.Windows.Forms.Label()
        Me.LB_Data18 = New System.Windows.Forms.Label()
        Me.LB_Data17 = New System.Windows.Forms.Label()
        Me.LB_Data16 = New System.Windows.Forms.Label()
        Me.LB_Data15 = New System.Windows.Forms.Label()
        Me.LB_Data14 = New System.Windows.Forms.Label()
        Me.LB_Data13 = New System.Windows.Forms.Label()
        Me.LB_Data12 = New System.Windows.Forms.Label()
        Me.LB_Data11 = New System.Windows.Forms.Label()
        Me.LB_Data10 = New System.Windows.Forms.Label()
        Me.LB_Data9 = New System.Windows.Forms.Label()
        Me.LB_Data8 = New System.Windows.Forms.Label()
        Me.LB_Data7 = New System.Windows.Forms.Label()
        Me.LB_Data6 = New System.Windows.Forms.Label()
        Me.LB_Data5 = New System.Windows.Forms.Label()
        Me.LB_Data4 = New System.Windows.Forms.Label()
        Me.LB_Data3 = New System.Windows.Forms.Label()
        Me.LB_Data2 = New System.Windows.Forms.Label()
        Me.LB_Data1 = New System.Windows.Forms.Label()
        Me.TB_FormatByte = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TB_ServiceID = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.gboxCommand = New System.Windows.Forms.GroupBox()
        Me.BTN_ExecuteCommand = New System.Windows.Forms.Button()
        Me.ComBox_Service_ID = New System.Windows.Forms.ComboBox()
        Me.btnExeAllOption = New System.Windows.Forms.Button()
        Me.gboxReadDTC = New System.Windows.Forms.GroupBox()
        Me.btnDTCClear = New System.Windows.Forms.Button()
        Me.BTN_Read_DTC_Count = New System.Windows.Forms.Button()
        Me.BTN_Read_DTC_Current = New System.Windows.Forms.Button()
        Me.BTN_Read_DTC_ALL = New System.Windows.Forms.Button()
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.TSSL_Hardware_Type = New System.Windows.Forms.StatusBarPanel()
        Me.TSSL_Status = New System.Windows.Forms.StatusBarPanel()
        Me.TSSL_Baudrate = New System.Windows.Forms.StatusBarPanel()
        Me.TSSL_Sample = New System.Windows.Forms.StatusBarPanel()
        Me.TSSL_SJW = New System.Windows.Forms.StatusBarPanel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.CB_Show_CAN = New System.Windows.Forms.CheckBox()
        Me.gboxSecurityAccess = New System.Windows.Forms.GroupBox()
        Me.txtKey = New System.Windows.Forms.TextBox()
        Me.txtSeed = New System.Windows.Forms.TextBox()
        Me.comboSeedType = New System.Windows.Forms.ComboBox()
        Me.btnDLLTest = New System.Windows.Forms.Button()
        Me.lblDLLKeyFile = New System.Windows.Forms.Label()
        Me.btnLoadDLLKey = New System.Windows.Forms.Button()
        Me.btnSendKey = New System.Windows.Forms.Button()
        Me.btnGetSeed = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkAutoGenKey = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.OpenFileDialogEE = New System.Windows.Forms.OpenFileDialog()
        Me.gboxSupplierSecurityAccess = New System.Windows.Forms.GroupBox()
        Me.lblSupplierAccessCodeView = New System.Windows.Forms.Label()
        Me.btnSupplierAccessCodeSend = New System.Windows.Forms.Button()
        Me.txtSupplierAccessCode = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnExeCmdInFile = New System.Windows.Forms.Button()
        Me.CB_SubFnSuppressPosResp = New System.Windows.Forms.CheckBox()
        Me.gbBootloader = New System.Windows.Forms.GroupBox()
        Me.btnProgramUpdateDateOEMAlt = New System.Windows.Forms.Button()
        Me.btnProgramUpdateDateOEM = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnReadVersionSW = New System.Windows.Forms.Button()
        Me.btnReadVersionHW = New System.Windows.Forms.Button()
        Me.btnFlashSetDTCOn = New System.Windows.Forms.Button()
        Me.btnFlashSetDTCOff = New System.Windows.Forms.Button()
        Me.btnFlashCommCtrl00 = New System.Windows.Forms.Button()
        Me.btnExtendedModeAccessType = New System.Windows.Forms.Button()
        Me.btnFlashcheckFlashPreCondition = New System.Windows.Forms.Button()
        Me.btnFlashCommCtrl03 = New System.Windows.Forms.Button()
        Me.btnFlashSetExtendedSession = New System.Windows.Forms.Button()
        Me.btnFlashReadVersionMessage = New System.Windows.Forms.Button()
        Me.gbDownloadOperation = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optEraseCurrentSeg = New System.Windows.Forms.RadioButton()
        Me.OptEraseAllSegment = New System.Windows.Forms.RadioButton()
        Me.btnFlashEraseFlashMemory = New System.Windows.Forms.Button()
        Me.btnAppROMBlankCheck = New System.Windows.Forms.Button()
        Me.btnFlashDownloadAutoXferAll = New System.Windows.Forms.Button()
        Me.btnDownloadAuto = New System.Windows.Forms.Button()
        Me.btnFlashDownloadDataXfer = New System.Windows.Forms.Button()
        Me.btnFlashDownloadRequest = New System.Windows.Forms.Button()
        Me.btnFlashDownloadXferExit = New System.Windows.Forms.Button()
        Me.btnFlashCheckProgramIntegrity = New System.Windows.Forms.Button()
        Me.btnGetProgramCRC = New System.Windows.Forms.Button()
        Me.btnProgramModeAccessType = New System.Windows.Forms.Button()
        Me.btnFlashSetProgrammingSession = New System.Windows.Forms.Button()
        Me.btnProgramUpdateDateSupplier = New System.Windows.Forms.Button()
        Me.btnBootloaderOpExit = New System.Windows.Forms.Button()
        Me.btnBootloaderOpAbort = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnResetAllTabData = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage0 = New System.Windows.Forms.TabPage()
        Me.lblTab0CRCHashTotal = New System.Windows.Forms.Label()
        Me.btnDebugCSum = New System.Windows.Forms.Button()
        Me.btnTab0Reset = New System.Windows.Forms.Button()
        Me.comboboxTab0 = New System.Windows.Forms.ComboBox()
        Me.btnTab0LoadAscHexFile = New System.Windows.Forms.Button()
        Me.lblTab0S19DataFile = New System.Windows.Forms.Label()
        Me.lblTab0S19StartAddr = New System.Windows.Forms.Label()
        Me.lblTab0CRCHash = New System.Windows.Forms.Label()
        Me.lblTab0ByteSumChksum = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblTab1CRCHashTotal = New System.Windows.Forms.Label()
        Me.btnTab1Reset = New System.Windows.Forms.Button()
        Me.comboboxTab1 = New System.Windows.Forms.ComboBox()
        Me.btnTab1LoadAscHexFile = New System.Windows.Forms.Button()
        Me.lblTab1S19DataFile = New System.Windows.Forms.Label()
        Me.lblTab1S19StartAddr = New System.Windows.Forms.Label()
        Me.lblTab1CRCHash = New System.Windows.Forms.Label()
        Me.lblTab1ByteSumChksum = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblTab2CRCHashTotal = New System.Windows.Forms.Label()
        Me.btnTab2Reset = New System.Windows.Forms.Button()
        Me.comboboxTab2 = New System.Windows.Forms.ComboBox()
        Me.btnTab2LoadAscHexFile = New System.Windows.Forms.Button()
        Me.lblTab2S19DataFile = New System.Windows.Forms.Label()
        Me.lblTab2S19StartAddr = New System.Windows.Forms.Label()
        Me.lblTab2CRCHash = New System.Windows.Forms.Label()
        Me.lblTab2ByteSumChksum = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.lblTab3CRCHashTotal = New System.Windows.Forms.Label()
        Me.btnTab3Reset = New System.Windows.Forms.Button()
        Me.comboboxTab3 = New System.Windows.Forms.ComboBox()
        Me.btnTab3LoadAscHexFile = New System.Windows.Forms.Button()
        Me.lblTab3S19DataFile = New System.Windows.Forms.Label()
        Me.lblTab3S19StartAddr = New System.Windows.Forms.Label()
        Me.lblTab3CRCHash = New System.Windows.Forms.Label()
        Me.lblTab3ByteSumChksum = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.lblTab4CRCHashTotal = New System.Windows.Forms.Label()
        Me.btnTab4Reset = New System.Windows.Forms.Button()
        Me.comboboxTab4 = New System.Windows.Forms.ComboBox()
        Me.btnTab4LoadAscHexFile = New System.Windows.Forms.Button()
        Me.lblTab4S19DataFile = New System.Windows.Forms.Label()
        Me.lblTab4S19StartAddr = New System.Windows.Forms.Label()
        Me.lblTab4CRCHash = New System.Windows.Forms.Label()
        Me.lblTab4ByteSumChksum = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.lblTab5CRCHashTotal = New System.Windows.Forms.Label()
        Me.btnTab5Reset = New System.Windows.Forms.Button()
        Me.comboboxTab5 = New System.Windows.Forms.ComboBox()
        Me.btnTab5LoadAscHexFile = New System.Windows.Forms.Button()
        Me.lblTab5S19DataFile = New System.Windows.Forms.Label()
        Me.lblTab5S19StartAddr = New System.Windows.Forms.Label()
        Me.lblTab5CRCHash = New System.Windows.Forms.Label()
        Me.lblTab5ByteSumChksum = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btnShowCRCTable = New System.Windows.Forms.Button()
        Me.optCRC8 = New System.Windows.Forms.RadioButton()
        Me.chkboxRevCRCResultB4Xor = New System.Windows.Forms.CheckBox()
        Me.chkboxReverseDataIn = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtboxCRCxxPoly = New System.Windows.Forms.TextBox()
        Me.txtboxFinalCRCxxXor = New System.Windows.Forms.TextBox()
        Me.txtboxInitValue = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.optCRC32 = New System.Windows.Forms.RadioButton()
        Me.optCRC16 = New System.Windows.Forms.RadioButton()
        Me.btnLoadDownloadHexFile = New System.Windows.Forms.Button()
        Me.lblDebugAck = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.btnDebugDisplayInfo = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTipLoadHexFile = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkboxSuppressLongDispStr = New System.Windows.Forms.CheckBox()
        Me.BTN_Save_MessToClipboard = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.TimerDownloadOp = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.CB_ReqCorrRxRespPendWaitTimeExt = New System.Windows.Forms.CheckBox()
        Me.btnScriptAbort = New System.Windows.Forms.Button()
        Me.gboxCommSession.SuspendLayout()
        Me.panelTesterTxID.SuspendLayout()
        Me.gboxTesterPresent.SuspendLayout()
        CType(Me.Tester_Present_Timer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.gbEEDataAccess.SuspendLayout()
        Me.GB_OptionsBit.SuspendLayout()
        Me.gboxOptionsByte.SuspendLayout()
        Me.GBOX_MesssagePreview.SuspendLayout()
        Me.gboxCommand.SuspendLayout()
        Me.gboxReadDTC.SuspendLayout()
        CType(Me.TSSL_Hardware_Type, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSSL_Status, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSSL_Baudrate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSSL_Sample, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSSL_SJW, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gboxSecurityAccess.SuspendLayout()
        Me.gboxSupplierSecurityAccess.SuspendLayout()
        Me.gbBootloader.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.gbDownloadOperation.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage0.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MI_HardwareSetting, Me.OnlineToolStripMenuItem, Me.menuExtraFeatures, Me.MenuBLExtra, Me.Menu_Help})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Menu_Open_INIT, Me.MenuItem6, Me.Menu_Exit})
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'Menu_Open_INIT
        '
        Me.Menu_Open_INIT.Index = 0
        resources.ApplyResources(Me.Menu_Open_INIT, "Menu_Open_INIT")
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        resources.ApplyResources(Me.MenuItem6, "MenuItem6")
        '
        'Menu_Exit
        '
        Me.Menu_Exit.Index = 2
        resources.ApplyResources(Me.Menu_Exit, "Menu_Exit")
        '
        'MI_HardwareSetting
        '
        Me.MI_HardwareSetting.Index = 1
        resources.ApplyResources(Me.MI_HardwareSetting, "MI_HardwareSetting")
        '
        'OnlineToolStripMenuItem
        '
        Me.OnlineToolStripMenuItem.Index = 2
        resources.ApplyResources(Me.OnlineToolStripMenuItem, "OnlineToolStripMenuItem")
        '
        'menuExtraFeatures
        '
        Me.menuExtraFeatures.Index = 3
        Me.menuExtraFeatures.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuShowEEControlPanel, Me.menuLoadEEDataFile, Me.MenuItem3, Me.MenuIEF_SendCmdInFile, Me.MenuIEF_SendDataFrameInFile, Me.MenuItem4, Me.MenuShowBootloaderPanel})
        resources.ApplyResources(Me.menuExtraFeatures, "menuExtraFeatures")
        '
        'MenuShowEEControlPanel
        '
        Me.MenuShowEEControlPanel.Index = 0
        resources.ApplyResources(Me.MenuShowEEControlPanel, "MenuShowEEControlPanel")
        '
        'menuLoadEEDataFile
        '
        resources.ApplyResources(Me.menuLoadEEDataFile, "menuLoadEEDataFile")
        Me.menuLoadEEDataFile.Index = 1
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        resources.ApplyResources(Me.MenuItem3, "MenuItem3")
        '
        'MenuIEF_SendCmdInFile
        '
        resources.ApplyResources(Me.MenuIEF_SendCmdInFile, "MenuIEF_SendCmdInFile")
        Me.MenuIEF_SendCmdInFile.Index = 3
        '
        'MenuIEF_SendDataFrameInFile
        '
        resources.ApplyResources(Me.MenuIEF_SendDataFrameInFile, "MenuIEF_SendDataFrameInFile")
        Me.MenuIEF_SendDataFrameInFile.Index = 4
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 5
        resources.ApplyResources(Me.MenuItem4, "MenuItem4")
        '
        'MenuShowBootloaderPanel
        '
        Me.MenuShowBootloaderPanel.Index = 6
        resources.ApplyResources(Me.MenuShowBootloaderPanel, "MenuShowBootloaderPanel")
        '
        'MenuBLExtra
        '
        Me.MenuBLExtra.Index = 4
        Me.MenuBLExtra.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuBLShowBootloaderPanel, Me.MenuItem5, Me.MenuBLSendAllSegments})
        resources.ApplyResources(Me.MenuBLExtra, "MenuBLExtra")
        '
        'MenuBLShowBootloaderPanel
        '
        Me.MenuBLShowBootloaderPanel.Index = 0
        resources.ApplyResources(Me.MenuBLShowBootloaderPanel, "MenuBLShowBootloaderPanel")
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        resources.ApplyResources(Me.MenuItem5, "MenuItem5")
        '
        'MenuBLSendAllSegments
        '
        Me.MenuBLSendAllSegments.Index = 2
        resources.ApplyResources(Me.MenuBLSendAllSegments, "MenuBLSendAllSegments")
        '
        'Menu_Help
        '
        Me.Menu_Help.Index = 5
        Me.Menu_Help.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHelpEULA, Me.MenuItem2, Me.MenuHelpAbout})
        resources.ApplyResources(Me.Menu_Help, "Menu_Help")
        '
        'MenuHelpEULA
        '
        Me.MenuHelpEULA.Index = 0
        resources.ApplyResources(Me.MenuHelpEULA, "MenuHelpEULA")
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        '
        'MenuHelpAbout
        '
        Me.MenuHelpAbout.Index = 2
        resources.ApplyResources(Me.MenuHelpAbout, "MenuHelpAbout")
        '
        'BTN_ResetECU
        '
        Me.BTN_ResetECU.BackColor = System.Drawing.Color.MistyRose
        resources.ApplyResources(Me.BTN_ResetECU, "BTN_ResetECU")
        Me.BTN_ResetECU.ForeColor = System.Drawing.Color.Red
        Me.BTN_ResetECU.Name = "BTN_ResetECU"
        Me.ToolTipLoadHexFile.SetToolTip(Me.BTN_ResetECU, resources.GetString("BTN_ResetECU.ToolTip"))
        Me.BTN_ResetECU.UseVisualStyleBackColor = False
        '
        'gboxCommSession
        '
        Me.gboxCommSession.BackColor = System.Drawing.Color.Silver
        Me.gboxCommSession.Controls.Add(Me.panelTesterTxID)
        Me.gboxCommSession.Controls.Add(Me.TB_TesterRxID)
        Me.gboxCommSession.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.gboxCommSession, "gboxCommSession")
        Me.gboxCommSession.Name = "gboxCommSession"
        Me.gboxCommSession.TabStop = False
        '
        'panelTesterTxID
        '
        Me.panelTesterTxID.BackColor = System.Drawing.Color.DarkGray
        Me.panelTesterTxID.Controls.Add(Me.optTxIDAlt)
        Me.panelTesterTxID.Controls.Add(Me.optTxIDStd)
        Me.panelTesterTxID.Controls.Add(Me.TB_TesterTxID)
        Me.panelTesterTxID.Controls.Add(Me.Label17)
        Me.panelTesterTxID.Controls.Add(Me.TB_TesterTxIDAlt)
        resources.ApplyResources(Me.panelTesterTxID, "panelTesterTxID")
        Me.panelTesterTxID.Name = "panelTesterTxID"
        '
        'optTxIDAlt
        '
        resources.ApplyResources(Me.optTxIDAlt, "optTxIDAlt")
        Me.optTxIDAlt.Name = "optTxIDAlt"
        Me.optTxIDAlt.UseVisualStyleBackColor = True
        '
        'optTxIDStd
        '
        resources.ApplyResources(Me.optTxIDStd, "optTxIDStd")
        Me.optTxIDStd.Checked = True
        Me.optTxIDStd.Name = "optTxIDStd"
        Me.optTxIDStd.TabStop = True
        Me.optTxIDStd.UseVisualStyleBackColor = True
        '
        'TB_TesterTxID
        '
        Me.TB_TesterTxID.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_TesterTxID, "TB_TesterTxID")
        Me.TB_TesterTxID.ForeColor = System.Drawing.Color.Black
        Me.TB_TesterTxID.Name = "TB_TesterTxID"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.ForeColor = System.Drawing.Color.Black
        Me.Label17.Name = "Label17"
        '
        'TB_TesterTxIDAlt
        '
        Me.TB_TesterTxIDAlt.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_TesterTxIDAlt, "TB_TesterTxIDAlt")
        Me.TB_TesterTxIDAlt.ForeColor = System.Drawing.Color.Black
        Me.TB_TesterTxIDAlt.Name = "TB_TesterTxIDAlt"
        '
        'TB_TesterRxID
        '
        Me.TB_TesterRxID.AcceptsReturn = True
        Me.TB_TesterRxID.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_TesterRxID, "TB_TesterRxID")
        Me.TB_TesterRxID.ForeColor = System.Drawing.Color.Black
        Me.TB_TesterRxID.Name = "TB_TesterRxID"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Name = "Label1"
        '
        'BTN_ResetKeyOffOn
        '
        Me.BTN_ResetKeyOffOn.BackColor = System.Drawing.Color.PaleGreen
        resources.ApplyResources(Me.BTN_ResetKeyOffOn, "BTN_ResetKeyOffOn")
        Me.BTN_ResetKeyOffOn.ForeColor = System.Drawing.Color.DarkGreen
        Me.BTN_ResetKeyOffOn.Name = "BTN_ResetKeyOffOn"
        Me.ToolTipLoadHexFile.SetToolTip(Me.BTN_ResetKeyOffOn, resources.GetString("BTN_ResetKeyOffOn.ToolTip"))
        Me.BTN_ResetKeyOffOn.UseVisualStyleBackColor = False
        '
        'BTN_StartDiag4
        '
        Me.BTN_StartDiag4.BackColor = System.Drawing.Color.RoyalBlue
        resources.ApplyResources(Me.BTN_StartDiag4, "BTN_StartDiag4")
        Me.BTN_StartDiag4.ForeColor = System.Drawing.Color.LightCyan
        Me.BTN_StartDiag4.Name = "BTN_StartDiag4"
        Me.BTN_StartDiag4.UseVisualStyleBackColor = False
        '
        'BTN_Stop_Diagnostic
        '
        Me.BTN_Stop_Diagnostic.BackColor = System.Drawing.Color.DarkGray
        resources.ApplyResources(Me.BTN_Stop_Diagnostic, "BTN_Stop_Diagnostic")
        Me.BTN_Stop_Diagnostic.ForeColor = System.Drawing.Color.White
        Me.BTN_Stop_Diagnostic.Name = "BTN_Stop_Diagnostic"
        Me.BTN_Stop_Diagnostic.UseVisualStyleBackColor = False
        '
        'BTN_StartDiag1
        '
        Me.BTN_StartDiag1.BackColor = System.Drawing.Color.LightSeaGreen
        resources.ApplyResources(Me.BTN_StartDiag1, "BTN_StartDiag1")
        Me.BTN_StartDiag1.ForeColor = System.Drawing.Color.LightCyan
        Me.BTN_StartDiag1.Name = "BTN_StartDiag1"
        Me.BTN_StartDiag1.UseVisualStyleBackColor = False
        '
        'BTN_StartDiag2
        '
        Me.BTN_StartDiag2.BackColor = System.Drawing.Color.LightGreen
        resources.ApplyResources(Me.BTN_StartDiag2, "BTN_StartDiag2")
        Me.BTN_StartDiag2.ForeColor = System.Drawing.Color.DarkGreen
        Me.BTN_StartDiag2.Name = "BTN_StartDiag2"
        Me.BTN_StartDiag2.UseVisualStyleBackColor = False
        '
        'BTN_StartDiag3
        '
        Me.BTN_StartDiag3.BackColor = System.Drawing.Color.LightGreen
        resources.ApplyResources(Me.BTN_StartDiag3, "BTN_StartDiag3")
        Me.BTN_StartDiag3.ForeColor = System.Drawing.Color.DarkGreen
        Me.BTN_StartDiag3.Name = "BTN_StartDiag3"
        Me.BTN_StartDiag3.UseVisualStyleBackColor = False
        '
        'RichTextBox_Result
        '
        resources.ApplyResources(Me.RichTextBox_Result, "RichTextBox_Result")
        Me.RichTextBox_Result.BackColor = System.Drawing.Color.WhiteSmoke
        Me.RichTextBox_Result.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RichTextBox_Result.CausesValidation = False
        Me.RichTextBox_Result.Name = "RichTextBox_Result"
        Me.RichTextBox_Result.ReadOnly = True
        '
        'BTN_Save_Mess1
        '
        resources.ApplyResources(Me.BTN_Save_Mess1, "BTN_Save_Mess1")
        Me.BTN_Save_Mess1.BackColor = System.Drawing.Color.DarkGray
        Me.BTN_Save_Mess1.ForeColor = System.Drawing.Color.Black
        Me.BTN_Save_Mess1.Name = "BTN_Save_Mess1"
        Me.BTN_Save_Mess1.UseVisualStyleBackColor = False
        '
        'BTN_Clear_Mess1
        '
        resources.ApplyResources(Me.BTN_Clear_Mess1, "BTN_Clear_Mess1")
        Me.BTN_Clear_Mess1.BackColor = System.Drawing.Color.DarkGray
        Me.BTN_Clear_Mess1.ForeColor = System.Drawing.Color.Black
        Me.BTN_Clear_Mess1.Name = "BTN_Clear_Mess1"
        Me.BTN_Clear_Mess1.UseVisualStyleBackColor = False
        '
        'gboxTesterPresent
        '
        Me.gboxTesterPresent.BackColor = System.Drawing.Color.Gainsboro
        Me.gboxTesterPresent.Controls.Add(Me.lblTesterPresentProgress)
        Me.gboxTesterPresent.Controls.Add(Me.chkboxTesterPresentEnable)
        Me.gboxTesterPresent.Controls.Add(Me.optTesterPresentNoResp)
        Me.gboxTesterPresent.Controls.Add(Me.optTesterPresentWithResp)
        resources.ApplyResources(Me.gboxTesterPresent, "gboxTesterPresent")
        Me.gboxTesterPresent.ForeColor = System.Drawing.Color.Black
        Me.gboxTesterPresent.Name = "gboxTesterPresent"
        Me.gboxTesterPresent.TabStop = False
        '
        'lblTesterPresentProgress
        '
        resources.ApplyResources(Me.lblTesterPresentProgress, "lblTesterPresentProgress")
        Me.lblTesterPresentProgress.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTesterPresentProgress.Name = "lblTesterPresentProgress"
        '
        'chkboxTesterPresentEnable
        '
        resources.ApplyResources(Me.chkboxTesterPresentEnable, "chkboxTesterPresentEnable")
        Me.chkboxTesterPresentEnable.Name = "chkboxTesterPresentEnable"
        Me.chkboxTesterPresentEnable.UseVisualStyleBackColor = True
        '
        'optTesterPresentNoResp
        '
        resources.ApplyResources(Me.optTesterPresentNoResp, "optTesterPresentNoResp")
        Me.optTesterPresentNoResp.Checked = True
        Me.optTesterPresentNoResp.Name = "optTesterPresentNoResp"
        Me.optTesterPresentNoResp.TabStop = True
        Me.optTesterPresentNoResp.UseVisualStyleBackColor = True
        '
        'optTesterPresentWithResp
        '
        resources.ApplyResources(Me.optTesterPresentWithResp, "optTesterPresentWithResp")
        Me.optTesterPresentWithResp.Name = "optTesterPresentWithResp"
        Me.optTesterPresentWithResp.UseVisualStyleBackColor = True
        '
        'Tester_Present_Timer
        '
        Me.Tester_Present_Timer.Interval = 500.0R
        Me.Tester_Present_Timer.SynchronizingObject = Me
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackColor = System.Drawing.Color.Gainsboro
        Me.GroupBox1.Controls.Add(Me.gbEEDataAccess)
        Me.GroupBox1.Controls.Add(Me.GB_OptionsBit)
        Me.GroupBox1.Controls.Add(Me.gboxOptionsByte)
        Me.GroupBox1.Controls.Add(Me.GBOX_MesssagePreview)
        Me.GroupBox1.Controls.Add(Me.gboxCommand)
        Me.GroupBox1.ForeColor = System.Drawing.Color.Black
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'gbEEDataAccess
        '
        Me.gbEEDataAccess.BackColor = System.Drawing.Color.LightGray
        Me.gbEEDataAccess.Controls.Add(Me.btnCmpEE)
        Me.gbEEDataAccess.Controls.Add(Me.btnReadEELeft)
        Me.gbEEDataAccess.Controls.Add(Me.Label12)
        Me.gbEEDataAccess.Controls.Add(Me.txtRdEELen)
        Me.gbEEDataAccess.Controls.Add(Me.txtEERdAddr)
        Me.gbEEDataAccess.Controls.Add(Me.btnReadEE)
        Me.gbEEDataAccess.Controls.Add(Me.Label11)
        Me.gbEEDataAccess.Controls.Add(Me.btnEEdebugShow)
        Me.gbEEDataAccess.Controls.Add(Me.btnEEExit)
        Me.gbEEDataAccess.Controls.Add(Me.btnEEUpLoadFromServer)
        Me.gbEEDataAccess.Controls.Add(Me.btnEEAbort)
        Me.gbEEDataAccess.Controls.Add(Me.btnEEDownloadToServer)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap10)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap9)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap5)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap4)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap8)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap7)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap6)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap3)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap2)
        Me.gbEEDataAccess.Controls.Add(Me.optEEMap1)
        Me.gbEEDataAccess.Controls.Add(Me.btnReadEERight)
        resources.ApplyResources(Me.gbEEDataAccess, "gbEEDataAccess")
        Me.gbEEDataAccess.Name = "gbEEDataAccess"
        Me.gbEEDataAccess.TabStop = False
        '
        'btnCmpEE
        '
        resources.ApplyResources(Me.btnCmpEE, "btnCmpEE")
        Me.btnCmpEE.Name = "btnCmpEE"
        Me.btnCmpEE.UseVisualStyleBackColor = True
        '
        'btnReadEELeft
        '
        resources.ApplyResources(Me.btnReadEELeft, "btnReadEELeft")
        Me.btnReadEELeft.Name = "btnReadEELeft"
        Me.btnReadEELeft.UseVisualStyleBackColor = True
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'txtRdEELen
        '
        resources.ApplyResources(Me.txtRdEELen, "txtRdEELen")
        Me.txtRdEELen.Name = "txtRdEELen"
        '
        'txtEERdAddr
        '
        resources.ApplyResources(Me.txtEERdAddr, "txtEERdAddr")
        Me.txtEERdAddr.Name = "txtEERdAddr"
        '
        'btnReadEE
        '
        resources.ApplyResources(Me.btnReadEE, "btnReadEE")
        Me.btnReadEE.Name = "btnReadEE"
        Me.btnReadEE.UseVisualStyleBackColor = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'btnEEdebugShow
        '
        resources.ApplyResources(Me.btnEEdebugShow, "btnEEdebugShow")
        Me.btnEEdebugShow.Name = "btnEEdebugShow"
        Me.btnEEdebugShow.UseVisualStyleBackColor = True
        '
        'btnEEExit
        '
        Me.btnEEExit.BackColor = System.Drawing.Color.Lime
        resources.ApplyResources(Me.btnEEExit, "btnEEExit")
        Me.btnEEExit.Name = "btnEEExit"
        Me.btnEEExit.UseVisualStyleBackColor = False
        '
        'btnEEUpLoadFromServer
        '
        resources.ApplyResources(Me.btnEEUpLoadFromServer, "btnEEUpLoadFromServer")
        Me.btnEEUpLoadFromServer.Name = "btnEEUpLoadFromServer"
        Me.btnEEUpLoadFromServer.UseVisualStyleBackColor = True
        '
        'btnEEAbort
        '
        Me.btnEEAbort.BackColor = System.Drawing.Color.OrangeRed
        resources.ApplyResources(Me.btnEEAbort, "btnEEAbort")
        Me.btnEEAbort.Name = "btnEEAbort"
        Me.btnEEAbort.UseVisualStyleBackColor = False
        '
        'btnEEDownloadToServer
        '
        resources.ApplyResources(Me.btnEEDownloadToServer, "btnEEDownloadToServer")
        Me.btnEEDownloadToServer.Name = "btnEEDownloadToServer"
        Me.btnEEDownloadToServer.UseVisualStyleBackColor = True
        '
        'optEEMap10
        '
        resources.ApplyResources(Me.optEEMap10, "optEEMap10")
        Me.optEEMap10.Name = "optEEMap10"
        Me.optEEMap10.TabStop = True
        Me.optEEMap10.UseVisualStyleBackColor = True
        '
        'optEEMap9
        '
        resources.ApplyResources(Me.optEEMap9, "optEEMap9")
        Me.optEEMap9.Name = "optEEMap9"
        Me.optEEMap9.TabStop = True
        Me.optEEMap9.UseVisualStyleBackColor = True
        '
        'optEEMap5
        '
        resources.ApplyResources(Me.optEEMap5, "optEEMap5")
        Me.optEEMap5.Name = "optEEMap5"
        Me.optEEMap5.TabStop = True
        Me.optEEMap5.UseVisualStyleBackColor = True
        '
        'optEEMap4
        '
        resources.ApplyResources(Me.optEEMap4, "optEEMap4")
        Me.optEEMap4.Name = "optEEMap4"
        Me.optEEMap4.TabStop = True
        Me.optEEMap4.UseVisualStyleBackColor = True
        '
        'optEEMap8
        '
        resources.ApplyResources(Me.optEEMap8, "optEEMap8")
        Me.optEEMap8.Name = "optEEMap8"
        Me.optEEMap8.TabStop = True
        Me.optEEMap8.UseVisualStyleBackColor = True
        '
        'optEEMap7
        '
        resources.ApplyResources(Me.optEEMap7, "optEEMap7")
        Me.optEEMap7.Name = "optEEMap7"
        Me.optEEMap7.TabStop = True
        Me.optEEMap7.UseVisualStyleBackColor = True
        '
        'optEEMap6
        '
        resources.ApplyResources(Me.optEEMap6, "optEEMap6")
        Me.optEEMap6.Name = "optEEMap6"
        Me.optEEMap6.TabStop = True
        Me.optEEMap6.UseVisualStyleBackColor = True
        '
        'optEEMap3
        '
        resources.ApplyResources(Me.optEEMap3, "optEEMap3")
        Me.optEEMap3.Name = "optEEMap3"
        Me.optEEMap3.TabStop = True
        Me.optEEMap3.UseVisualStyleBackColor = True
        '
        'optEEMap2
        '
        resources.ApplyResources(Me.optEEMap2, "optEEMap2")
        Me.optEEMap2.Name = "optEEMap2"
        Me.optEEMap2.TabStop = True
        Me.optEEMap2.UseVisualStyleBackColor = True
        '
        'optEEMap1
        '
        resources.ApplyResources(Me.optEEMap1, "optEEMap1")
        Me.optEEMap1.Name = "optEEMap1"
        Me.optEEMap1.TabStop = True
        Me.optEEMap1.UseVisualStyleBackColor = True
        '
        'btnReadEERight
        '
        resources.ApplyResources(Me.btnReadEERight, "btnReadEERight")
        Me.btnReadEERight.Name = "btnReadEERight"
        Me.btnReadEERight.UseVisualStyleBackColor = True
        '
        'GB_OptionsBit
        '
        resources.ApplyResources(Me.GB_OptionsBit, "GB_OptionsBit")
        Me.GB_OptionsBit.BackColor = System.Drawing.Color.LightGray
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options35)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options36)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options37)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options38)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options39)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options40)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options33)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options34)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options27)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options28)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options29)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options30)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options31)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options32)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options25)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options26)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options19)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options20)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options21)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options22)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options23)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options24)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options17)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options18)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options3)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options4)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options5)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options6)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options16)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options15)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options14)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options13)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options12)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options11)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options7)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options10)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options8)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options9)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options1)
        Me.GB_OptionsBit.Controls.Add(Me.CB_Options2)
        Me.GB_OptionsBit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GB_OptionsBit.Name = "GB_OptionsBit"
        Me.GB_OptionsBit.TabStop = False
        '
        'CB_Options35
        '
        Me.CB_Options35.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options35, "CB_Options35")
        Me.CB_Options35.Name = "CB_Options35"
        Me.CB_Options35.UseVisualStyleBackColor = False
        '
        'CB_Options36
        '
        Me.CB_Options36.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options36, "CB_Options36")
        Me.CB_Options36.Name = "CB_Options36"
        Me.CB_Options36.UseVisualStyleBackColor = False
        '
        'CB_Options37
        '
        Me.CB_Options37.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options37, "CB_Options37")
        Me.CB_Options37.Name = "CB_Options37"
        Me.CB_Options37.UseVisualStyleBackColor = False
        '
        'CB_Options38
        '
        Me.CB_Options38.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options38, "CB_Options38")
        Me.CB_Options38.Name = "CB_Options38"
        Me.CB_Options38.UseVisualStyleBackColor = False
        '
        'CB_Options39
        '
        Me.CB_Options39.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options39, "CB_Options39")
        Me.CB_Options39.Name = "CB_Options39"
        Me.CB_Options39.UseVisualStyleBackColor = False
        '
        'CB_Options40
        '
        Me.CB_Options40.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options40, "CB_Options40")
        Me.CB_Options40.Name = "CB_Options40"
        Me.CB_Options40.UseVisualStyleBackColor = False
        '
        'CB_Options33
        '
        Me.CB_Options33.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options33, "CB_Options33")
        Me.CB_Options33.Name = "CB_Options33"
        Me.CB_Options33.UseVisualStyleBackColor = False
        '
        'CB_Options34
        '
        Me.CB_Options34.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options34, "CB_Options34")
        Me.CB_Options34.Name = "CB_Options34"
        Me.CB_Options34.UseVisualStyleBackColor = False
        '
        'CB_Options27
        '
        Me.CB_Options27.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options27, "CB_Options27")
        Me.CB_Options27.Name = "CB_Options27"
        Me.CB_Options27.UseVisualStyleBackColor = False
        '
        'CB_Options28
        '
        Me.CB_Options28.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options28, "CB_Options28")
        Me.CB_Options28.Name = "CB_Options28"
        Me.CB_Options28.UseVisualStyleBackColor = False
        '
        'CB_Options29
        '
        Me.CB_Options29.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options29, "CB_Options29")
        Me.CB_Options29.Name = "CB_Options29"
        Me.CB_Options29.UseVisualStyleBackColor = False
        '
        'CB_Options30
        '
        Me.CB_Options30.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options30, "CB_Options30")
        Me.CB_Options30.Name = "CB_Options30"
        Me.CB_Options30.UseVisualStyleBackColor = False
        '
        'CB_Options31
        '
        Me.CB_Options31.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options31, "CB_Options31")
        Me.CB_Options31.Name = "CB_Options31"
        Me.CB_Options31.UseVisualStyleBackColor = False
        '
        'CB_Options32
        '
        Me.CB_Options32.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options32, "CB_Options32")
        Me.CB_Options32.Name = "CB_Options32"
        Me.CB_Options32.UseVisualStyleBackColor = False
        '
        'CB_Options25
        '
        Me.CB_Options25.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options25, "CB_Options25")
        Me.CB_Options25.Name = "CB_Options25"
        Me.CB_Options25.UseVisualStyleBackColor = False
        '
        'CB_Options26
        '
        Me.CB_Options26.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options26, "CB_Options26")
        Me.CB_Options26.Name = "CB_Options26"
        Me.CB_Options26.UseVisualStyleBackColor = False
        '
        'CB_Options19
        '
        Me.CB_Options19.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options19, "CB_Options19")
        Me.CB_Options19.Name = "CB_Options19"
        Me.CB_Options19.UseVisualStyleBackColor = False
        '
        'CB_Options20
        '
        Me.CB_Options20.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options20, "CB_Options20")
        Me.CB_Options20.Name = "CB_Options20"
        Me.CB_Options20.UseVisualStyleBackColor = False
        '
        'CB_Options21
        '
        Me.CB_Options21.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options21, "CB_Options21")
        Me.CB_Options21.Name = "CB_Options21"
        Me.CB_Options21.UseVisualStyleBackColor = False
        '
        'CB_Options22
        '
        Me.CB_Options22.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options22, "CB_Options22")
        Me.CB_Options22.Name = "CB_Options22"
        Me.CB_Options22.UseVisualStyleBackColor = False
        '
        'CB_Options23
        '
        Me.CB_Options23.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options23, "CB_Options23")
        Me.CB_Options23.Name = "CB_Options23"
        Me.CB_Options23.UseVisualStyleBackColor = False
        '
        'CB_Options24
        '
        Me.CB_Options24.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options24, "CB_Options24")
        Me.CB_Options24.Name = "CB_Options24"
        Me.CB_Options24.UseVisualStyleBackColor = False
        '
        'CB_Options17
        '
        Me.CB_Options17.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options17, "CB_Options17")
        Me.CB_Options17.Name = "CB_Options17"
        Me.CB_Options17.UseVisualStyleBackColor = False
        '
        'CB_Options18
        '
        Me.CB_Options18.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options18, "CB_Options18")
        Me.CB_Options18.Name = "CB_Options18"
        Me.CB_Options18.UseVisualStyleBackColor = False
        '
        'CB_Options3
        '
        Me.CB_Options3.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options3, "CB_Options3")
        Me.CB_Options3.Name = "CB_Options3"
        Me.CB_Options3.UseVisualStyleBackColor = False
        '
        'CB_Options4
        '
        Me.CB_Options4.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options4, "CB_Options4")
        Me.CB_Options4.Name = "CB_Options4"
        Me.CB_Options4.UseVisualStyleBackColor = False
        '
        'CB_Options5
        '
        Me.CB_Options5.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options5, "CB_Options5")
        Me.CB_Options5.Name = "CB_Options5"
        Me.CB_Options5.UseVisualStyleBackColor = False
        '
        'CB_Options6
        '
        Me.CB_Options6.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options6, "CB_Options6")
        Me.CB_Options6.Name = "CB_Options6"
        Me.CB_Options6.UseVisualStyleBackColor = False
        '
        'CB_Options16
        '
        Me.CB_Options16.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options16, "CB_Options16")
        Me.CB_Options16.Name = "CB_Options16"
        Me.CB_Options16.UseVisualStyleBackColor = False
        '
        'CB_Options15
        '
        Me.CB_Options15.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options15, "CB_Options15")
        Me.CB_Options15.Name = "CB_Options15"
        Me.CB_Options15.UseVisualStyleBackColor = False
        '
        'CB_Options14
        '
        Me.CB_Options14.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options14, "CB_Options14")
        Me.CB_Options14.Name = "CB_Options14"
        Me.CB_Options14.UseVisualStyleBackColor = False
        '
        'CB_Options13
        '
        Me.CB_Options13.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options13, "CB_Options13")
        Me.CB_Options13.Name = "CB_Options13"
        Me.CB_Options13.UseVisualStyleBackColor = False
        '
        'CB_Options12
        '
        Me.CB_Options12.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options12, "CB_Options12")
        Me.CB_Options12.Name = "CB_Options12"
        Me.CB_Options12.UseVisualStyleBackColor = False
        '
        'CB_Options11
        '
        Me.CB_Options11.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options11, "CB_Options11")
        Me.CB_Options11.Name = "CB_Options11"
        Me.CB_Options11.UseVisualStyleBackColor = False
        '
        'CB_Options7
        '
        Me.CB_Options7.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options7, "CB_Options7")
        Me.CB_Options7.Name = "CB_Options7"
        Me.CB_Options7.UseVisualStyleBackColor = False
        '
        'CB_Options10
        '
        Me.CB_Options10.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options10, "CB_Options10")
        Me.CB_Options10.Name = "CB_Options10"
        Me.CB_Options10.UseVisualStyleBackColor = False
        '
        'CB_Options8
        '
        Me.CB_Options8.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options8, "CB_Options8")
        Me.CB_Options8.Name = "CB_Options8"
        Me.CB_Options8.UseVisualStyleBackColor = False
        '
        'CB_Options9
        '
        Me.CB_Options9.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options9, "CB_Options9")
        Me.CB_Options9.Name = "CB_Options9"
        Me.CB_Options9.UseVisualStyleBackColor = False
        '
        'CB_Options1
        '
        Me.CB_Options1.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options1, "CB_Options1")
        Me.CB_Options1.Name = "CB_Options1"
        Me.CB_Options1.UseVisualStyleBackColor = False
        '
        'CB_Options2
        '
        Me.CB_Options2.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.CB_Options2, "CB_Options2")
        Me.CB_Options2.Name = "CB_Options2"
        Me.CB_Options2.UseVisualStyleBackColor = False
        '
        'gboxOptionsByte
        '
        Me.gboxOptionsByte.BackColor = System.Drawing.Color.LightGray
        Me.gboxOptionsByte.Controls.Add(Me.ComboBox5)
        Me.gboxOptionsByte.Controls.Add(Me.ComboBox1)
        Me.gboxOptionsByte.Controls.Add(Me.ComboBox2)
        Me.gboxOptionsByte.Controls.Add(Me.ComboBox3)
        Me.gboxOptionsByte.Controls.Add(Me.ComboBox4)
        Me.gboxOptionsByte.Controls.Add(Me.ComboBox6)
        resources.ApplyResources(Me.gboxOptionsByte, "gboxOptionsByte")
        Me.gboxOptionsByte.ForeColor = System.Drawing.SystemColors.ControlText
        Me.gboxOptionsByte.Name = "gboxOptionsByte"
        Me.gboxOptionsByte.TabStop = False
        '
        'ComboBox5
        '
        Me.ComboBox5.BackColor = System.Drawing.Color.Lavender
        Me.ComboBox5.DropDownWidth = 200
        resources.ApplyResources(Me.ComboBox5, "ComboBox5")
        Me.ComboBox5.Name = "ComboBox5"
        '
        'ComboBox1
        '
        Me.ComboBox1.BackColor = System.Drawing.Color.Lavender
        Me.ComboBox1.DropDownWidth = 200
        resources.ApplyResources(Me.ComboBox1, "ComboBox1")
        Me.ComboBox1.Name = "ComboBox1"
        '
        'ComboBox2
        '
        Me.ComboBox2.BackColor = System.Drawing.Color.Lavender
        Me.ComboBox2.DropDownWidth = 200
        resources.ApplyResources(Me.ComboBox2, "ComboBox2")
        Me.ComboBox2.Name = "ComboBox2"
        '
        'ComboBox3
        '
        Me.ComboBox3.BackColor = System.Drawing.Color.Lavender
        Me.ComboBox3.DropDownWidth = 200
        resources.ApplyResources(Me.ComboBox3, "ComboBox3")
        Me.ComboBox3.Name = "ComboBox3"
        '
        'ComboBox4
        '
        Me.ComboBox4.BackColor = System.Drawing.Color.Lavender
        Me.ComboBox4.DropDownWidth = 200
        resources.ApplyResources(Me.ComboBox4, "ComboBox4")
        Me.ComboBox4.Name = "ComboBox4"
        '
        'ComboBox6
        '
        Me.ComboBox6.BackColor = System.Drawing.Color.Lavender
        Me.ComboBox6.DropDownWidth = 200
        resources.ApplyResources(Me.ComboBox6, "ComboBox6")
        Me.ComboBox6.Name = "ComboBox6"
        '
        'GBOX_MesssagePreview
        '
        resources.ApplyResources(Me.GBOX_MesssagePreview, "GBOX_MesssagePreview")
        Me.GBOX_MesssagePreview.BackColor = System.Drawing.Color.LightGray
        Me.GBOX_MesssagePreview.Controls.Add(Me.lblDebug)
        Me.GBOX_MesssagePreview.Controls.Add(Me.lblDownloadDebug)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option20)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option19)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option18)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option17)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option16)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option15)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option14)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option13)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option12)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option11)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option10)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option9)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option8)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option7)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option6)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option5)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option4)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option3)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option2)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_Option1)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data20)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data19)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data18)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data17)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data16)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data15)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data14)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data13)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data12)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data11)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data10)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data9)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data8)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data7)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data6)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data5)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data4)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data3)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data2)
        Me.GBOX_MesssagePreview.Controls.Add(Me.LB_Data1)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_FormatByte)
        Me.GBOX_MesssagePreview.Controls.Add(Me.Label9)
        Me.GBOX_MesssagePreview.Controls.Add(Me.TB_ServiceID)
        Me.GBOX_MesssagePreview.Controls.Add(Me.Label18)
        Me.GBOX_MesssagePreview.Controls.Add(Me.Label10)
        Me.GBOX_MesssagePreview.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GBOX_MesssagePreview.Name = "GBOX_MesssagePreview"
        Me.GBOX_MesssagePreview.TabStop = False
        '
        'lblDebug
        '
        resources.ApplyResources(Me.lblDebug, "lblDebug")
        Me.lblDebug.Name = "lblDebug"
        '
        'lblDownloadDebug
        '
        resources.ApplyResources(Me.lblDownloadDebug, "lblDownloadDebug")
        Me.lblDownloadDebug.Name = "lblDownloadDebug"
        '
        'TB_Option20
        '
        Me.TB_Option20.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option20, "TB_Option20")
        Me.TB_Option20.Name = "TB_Option20"
        '
        'TB_Option19
        '
        Me.TB_Option19.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option19, "TB_Option19")
        Me.TB_Option19.Name = "TB_Option19"
        '
        'TB_Option18
        '
        Me.TB_Option18.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option18, "TB_Option18")
        Me.TB_Option18.Name = "TB_Option18"
        '
        'TB_Option17
        '
        Me.TB_Option17.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option17, "TB_Option17")
        Me.TB_Option17.Name = "TB_Option17"
        '
        'TB_Option16
        '
        Me.TB_Option16.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option16, "TB_Option16")
        Me.TB_Option16.Name = "TB_Option16"
        '
        'TB_Option15
        '
        Me.TB_Option15.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option15, "TB_Option15")
        Me.TB_Option15.Name = "TB_Option15"
        '
        'TB_Option14
        '
        Me.TB_Option14.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option14, "TB_Option14")
        Me.TB_Option14.Name = "TB_Option14"
        '
        'TB_Option13
        '
        Me.TB_Option13.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option13, "TB_Option13")
        Me.TB_Option13.Name = "TB_Option13"
        '
        'TB_Option12
        '
        Me.TB_Option12.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option12, "TB_Option12")
        Me.TB_Option12.Name = "TB_Option12"
        '
        'TB_Option11
        '
        Me.TB_Option11.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option11, "TB_Option11")
        Me.TB_Option11.Name = "TB_Option11"
        '
        'TB_Option10
        '
        Me.TB_Option10.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option10, "TB_Option10")
        Me.TB_Option10.Name = "TB_Option10"
        '
        'TB_Option9
        '
        Me.TB_Option9.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option9, "TB_Option9")
        Me.TB_Option9.Name = "TB_Option9"
        '
        'TB_Option8
        '
        Me.TB_Option8.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option8, "TB_Option8")
        Me.TB_Option8.Name = "TB_Option8"
        '
        'TB_Option7
        '
        Me.TB_Option7.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option7, "TB_Option7")
        Me.TB_Option7.Name = "TB_Option7"
        '
        'TB_Option6
        '
        Me.TB_Option6.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option6, "TB_Option6")
        Me.TB_Option6.Name = "TB_Option6"
        '
        'TB_Option5
        '
        Me.TB_Option5.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option5, "TB_Option5")
        Me.TB_Option5.Name = "TB_Option5"
        '
        'TB_Option4
        '
        Me.TB_Option4.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option4, "TB_Option4")
        Me.TB_Option4.Name = "TB_Option4"
        '
        'TB_Option3
        '
        Me.TB_Option3.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option3, "TB_Option3")
        Me.TB_Option3.Name = "TB_Option3"
        '
        'TB_Option2
        '
        Me.TB_Option2.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option2, "TB_Option2")
        Me.TB_Option2.Name = "TB_Option2"
        '
        'TB_Option1
        '
        Me.TB_Option1.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_Option1, "TB_Option1")
        Me.TB_Option1.Name = "TB_Option1"
        '
        'LB_Data20
        '
        resources.ApplyResources(Me.LB_Data20, "LB_Data20")
        Me.LB_Data20.Name = "LB_Data20"
        '
        'LB_Data19
        '
        resources.ApplyResources(Me.LB_Data19, "LB_Data19")
        Me.LB_Data19.Name = "LB_Data19"
        '
        'LB_Data18
        '
        resources.ApplyResources(Me.LB_Data18, "LB_Data18")
        Me.LB_Data18.Name = "LB_Data18"
        '
        'LB_Data17
        '
        resources.ApplyResources(Me.LB_Data17, "LB_Data17")
        Me.LB_Data17.Name = "LB_Data17"
        '
        'LB_Data16
        '
        resources.ApplyResources(Me.LB_Data16, "LB_Data16")
        Me.LB_Data16.Name = "LB_Data16"
        '
        'LB_Data15
        '
        resources.ApplyResources(Me.LB_Data15, "LB_Data15")
        Me.LB_Data15.Name = "LB_Data15"
        '
        'LB_Data14
        '
        resources.ApplyResources(Me.LB_Data14, "LB_Data14")
        Me.LB_Data14.Name = "LB_Data14"
        '
        'LB_Data13
        '
        resources.ApplyResources(Me.LB_Data13, "LB_Data13")
        Me.LB_Data13.Name = "LB_Data13"
        '
        'LB_Data12
        '
        resources.ApplyResources(Me.LB_Data12, "LB_Data12")
        Me.LB_Data12.Name = "LB_Data12"
        '
        'LB_Data11
        '
        resources.ApplyResources(Me.LB_Data11, "LB_Data11")
        Me.LB_Data11.Name = "LB_Data11"
        '
        'LB_Data10
        '
        resources.ApplyResources(Me.LB_Data10, "LB_Data10")
        Me.LB_Data10.Name = "LB_Data10"
        '
        'LB_Data9
        '
        resources.ApplyResources(Me.LB_Data9, "LB_Data9")
        Me.LB_Data9.Name = "LB_Data9"
        '
        'LB_Data8
        '
        resources.ApplyResources(Me.LB_Data8, "LB_Data8")
        Me.LB_Data8.Name = "LB_Data8"
        '
        'LB_Data7
        '
        resources.ApplyResources(Me.LB_Data7, "LB_Data7")
        Me.LB_Data7.Name = "LB_Data7"
        '
        'LB_Data6
        '
        resources.ApplyResources(Me.LB_Data6, "LB_Data6")
        Me.LB_Data6.Name = "LB_Data6"
        '
        'LB_Data5
        '
        resources.ApplyResources(Me.LB_Data5, "LB_Data5")
        Me.LB_Data5.Name = "LB_Data5"
        '
        'LB_Data4
        '
        resources.ApplyResources(Me.LB_Data4, "LB_Data4")
        Me.LB_Data4.Name = "LB_Data4"
        '
        'LB_Data3
        '
        resources.ApplyResources(Me.LB_Data3, "LB_Data3")
        Me.LB_Data3.Name = "LB_Data3"
        '
        'LB_Data2
        '
        resources.ApplyResources(Me.LB_Data2, "LB_Data2")
        Me.LB_Data2.Name = "LB_Data2"
        '
        'LB_Data1
        '
        resources.ApplyResources(Me.LB_Data1, "LB_Data1")
        Me.LB_Data1.Name = "LB_Data1"
        '
        'TB_FormatByte
        '
        Me.TB_FormatByte.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_FormatByte, "TB_FormatByte")
        Me.TB_FormatByte.Name = "TB_FormatByte"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'TB_ServiceID
        '
        Me.TB_ServiceID.BackColor = System.Drawing.Color.Lavender
        resources.ApplyResources(Me.TB_ServiceID, "TB_ServiceID")
        Me.TB_ServiceID.Name = "TB_ServiceID"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'gboxCommand
        '
        Me.gboxCommand.BackColor = System.Drawing.Color.LightGray
        Me.gboxCommand.Controls.Add(Me.BTN_ExecuteCommand)
        Me.gboxCommand.Controls.Add(Me.ComBox_Service_ID)
        Me.gboxCommand.Controls.Add(Me.btnExeAllOption)
        resources.ApplyResources(Me.gboxCommand, "gboxCommand")
        Me.gboxCommand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.gboxCommand.Name = "gboxCommand"
        Me.gboxCommand.TabStop = False
        '
        'BTN_ExecuteCommand
        '
        Me.BTN_ExecuteCommand.BackColor = System.Drawing.Color.LightSteelBlue
        Me.BTN_ExecuteCommand.ForeColor = System.Drawing.Color.MidnightBlue
        resources.ApplyResources(Me.BTN_ExecuteCommand, "BTN_ExecuteCommand")
        Me.BTN_ExecuteCommand.Name = "BTN_ExecuteCommand"
        Me.BTN_ExecuteCommand.UseVisualStyleBackColor = False
        '
        'ComBox_Service_ID
        '
        Me.ComBox_Service_ID.BackColor = System.Drawing.Color.Lavender
        Me.ComBox_Service_ID.DropDownWidth = 200
        resources.ApplyResources(Me.ComBox_Service_ID, "ComBox_Service_ID")
        Me.ComBox_Service_ID.Name = "ComBox_Service_ID"
        '
        'btnExeAllOption
        '
        Me.btnExeAllOption.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnExeAllOption.ForeColor = System.Drawing.Color.MidnightBlue
        resources.ApplyResources(Me.btnExeAllOption, "btnExeAllOption")
        Me.btnExeAllOption.Name = "btnExeAllOption"
        Me.btnExeAllOption.UseVisualStyleBackColor = False
        '
        'gboxReadDTC
        '
        Me.gboxReadDTC.BackColor = System.Drawing.Color.Gainsboro
        Me.gboxReadDTC.Controls.Add(Me.btnDTCClear)
        Me.gboxReadDTC.Controls.Add(Me.BTN_Read_DTC_Count)
        Me.gboxReadDTC.Controls.Add(Me.BTN_Read_DTC_Current)
        Me.gboxReadDTC.Controls.Add(Me.BTN_Read_DTC_ALL)
        resources.ApplyResources(Me.gboxReadDTC, "gboxReadDTC")
        Me.gboxReadDTC.ForeColor = System.Drawing.Color.Black
        Me.gboxReadDTC.Name = "gboxReadDTC"
        Me.gboxReadDTC.TabStop = False
        '
        'btnDTCClear
        '
        Me.btnDTCClear.BackColor = System.Drawing.Color.Crimson
        resources.ApplyResources(Me.btnDTCClear, "btnDTCClear")
        Me.btnDTCClear.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.btnDTCClear.Name = "btnDTCClear"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnDTCClear, resources.GetString("btnDTCClear.ToolTip"))
        Me.btnDTCClear.UseVisualStyleBackColor = False
        '
        'BTN_Read_DTC_Count
        '
        Me.BTN_Read_DTC_Count.BackColor = System.Drawing.Color.LightGreen
        resources.ApplyResources(Me.BTN_Read_DTC_Count, "BTN_Read_DTC_Count")
        Me.BTN_Read_DTC_Count.Name = "BTN_Read_DTC_Count"
        Me.ToolTipLoadHexFile.SetToolTip(Me.BTN_Read_DTC_Count, resources.GetString("BTN_Read_DTC_Count.ToolTip"))
        Me.BTN_Read_DTC_Count.UseVisualStyleBackColor = False
        '
        'BTN_Read_DTC_Current
        '
        Me.BTN_Read_DTC_Current.BackColor = System.Drawing.Color.LightGreen
        resources.ApplyResources(Me.BTN_Read_DTC_Current, "BTN_Read_DTC_Current")
        Me.BTN_Read_DTC_Current.Name = "BTN_Read_DTC_Current"
        Me.ToolTipLoadHexFile.SetToolTip(Me.BTN_Read_DTC_Current, resources.GetString("BTN_Read_DTC_Current.ToolTip"))
        Me.BTN_Read_DTC_Current.UseVisualStyleBackColor = False
        '
        'BTN_Read_DTC_ALL
        '
        Me.BTN_Read_DTC_ALL.BackColor = System.Drawing.Color.LightGreen
        resources.ApplyResources(Me.BTN_Read_DTC_ALL, "BTN_Read_DTC_ALL")
        Me.BTN_Read_DTC_ALL.Name = "BTN_Read_DTC_ALL"
        Me.ToolTipLoadHexFile.SetToolTip(Me.BTN_Read_DTC_ALL, resources.GetString("BTN_Read_DTC_ALL.ToolTip"))
        Me.BTN_Read_DTC_ALL.UseVisualStyleBackColor = False
        '
        'StatusBar1
        '
        resources.ApplyResources(Me.StatusBar1, "StatusBar1")
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.TSSL_Hardware_Type, Me.TSSL_Status, Me.TSSL_Baudrate, Me.TSSL_Sample, Me.TSSL_SJW})
        Me.StatusBar1.ShowPanels = True
        '
        'TSSL_Hardware_Type
        '
        resources.ApplyResources(Me.TSSL_Hardware_Type, "TSSL_Hardware_Type")
        '
        'TSSL_Status
        '
        resources.ApplyResources(Me.TSSL_Status, "TSSL_Status")
        '
        'TSSL_Baudrate
        '
        resources.ApplyResources(Me.TSSL_Baudrate, "TSSL_Baudrate")
        '
        'TSSL_Sample
        '
        resources.ApplyResources(Me.TSSL_Sample, "TSSL_Sample")
        '
        'TSSL_SJW
        '
        resources.ApplyResources(Me.TSSL_SJW, "TSSL_SJW")
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.ForeColor = System.Drawing.Color.White
        Me.Button1.Name = "Button1"
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.ForeColor = System.Drawing.Color.White
        Me.Button2.Name = "Button2"
        '
        'CB_Show_CAN
        '
        resources.ApplyResources(Me.CB_Show_CAN, "CB_Show_CAN")
        Me.CB_Show_CAN.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CB_Show_CAN.Name = "CB_Show_CAN"
        Me.CB_Show_CAN.UseVisualStyleBackColor = False
        '
        'gboxSecurityAccess
        '
        Me.gboxSecurityAccess.BackColor = System.Drawing.Color.Gainsboro
        Me.gboxSecurityAccess.Controls.Add(Me.txtKey)
        Me.gboxSecurityAccess.Controls.Add(Me.txtSeed)
        Me.gboxSecurityAccess.Controls.Add(Me.comboSeedType)
        Me.gboxSecurityAccess.Controls.Add(Me.btnDLLTest)
        Me.gboxSecurityAccess.Controls.Add(Me.lblDLLKeyFile)
        Me.gboxSecurityAccess.Controls.Add(Me.btnLoadDLLKey)
        Me.gboxSecurityAccess.Controls.Add(Me.btnSendKey)
        Me.gboxSecurityAccess.Controls.Add(Me.btnGetSeed)
        Me.gboxSecurityAccess.Controls.Add(Me.Label4)
        Me.gboxSecurityAccess.Controls.Add(Me.Label3)
        Me.gboxSecurityAccess.Controls.Add(Me.chkAutoGenKey)
        Me.gboxSecurityAccess.Controls.Add(Me.Label6)
        resources.ApplyResources(Me.gboxSecurityAccess, "gboxSecurityAccess")
        Me.gboxSecurityAccess.Name = "gboxSecurityAccess"
        Me.gboxSecurityAccess.TabStop = False
        '
        'txtKey
        '
        resources.ApplyResources(Me.txtKey, "txtKey")
        Me.txtKey.Name = "txtKey"
        '
        'txtSeed
        '
        resources.ApplyResources(Me.txtSeed, "txtSeed")
        Me.txtSeed.Name = "txtSeed"
        '
        'comboSeedType
        '
        resources.ApplyResources(Me.comboSeedType, "comboSeedType")
        Me.comboSeedType.FormattingEnabled = True
        Me.comboSeedType.Items.AddRange(New Object() {resources.GetString("comboSeedType.Items"), resources.GetString("comboSeedType.Items1")})
        Me.comboSeedType.Name = "comboSeedType"
        '
        'btnDLLTest
        '
        resources.ApplyResources(Me.btnDLLTest, "btnDLLTest")
        Me.btnDLLTest.Name = "btnDLLTest"
        Me.btnDLLTest.UseVisualStyleBackColor = True
        '
        'lblDLLKeyFile
        '
        resources.ApplyResources(Me.lblDLLKeyFile, "lblDLLKeyFile")
        Me.lblDLLKeyFile.ForeColor = System.Drawing.Color.Maroon
        Me.lblDLLKeyFile.Name = "lblDLLKeyFile"
        '
        'btnLoadDLLKey
        '
        Me.btnLoadDLLKey.BackColor = System.Drawing.Color.DodgerBlue
        resources.ApplyResources(Me.btnLoadDLLKey, "btnLoadDLLKey")
        Me.btnLoadDLLKey.ForeColor = System.Drawing.Color.Black
        Me.btnLoadDLLKey.Name = "btnLoadDLLKey"
        Me.btnLoadDLLKey.UseVisualStyleBackColor = False
        '
        'btnSendKey
        '
        Me.btnSendKey.BackColor = System.Drawing.Color.LightSteelBlue
        resources.ApplyResources(Me.btnSendKey, "btnSendKey")
        Me.btnSendKey.ForeColor = System.Drawing.Color.Black
        Me.btnSendKey.Name = "btnSendKey"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnSendKey, resources.GetString("btnSendKey.ToolTip"))
        Me.btnSendKey.UseVisualStyleBackColor = False
        '
        'btnGetSeed
        '
        Me.btnGetSeed.BackColor = System.Drawing.Color.LightSteelBlue
        resources.ApplyResources(Me.btnGetSeed, "btnGetSeed")
        Me.btnGetSeed.ForeColor = System.Drawing.Color.Black
        Me.btnGetSeed.Name = "btnGetSeed"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnGetSeed, resources.GetString("btnGetSeed.ToolTip"))
        Me.btnGetSeed.UseVisualStyleBackColor = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'chkAutoGenKey
        '
        resources.ApplyResources(Me.chkAutoGenKey, "chkAutoGenKey")
        Me.chkAutoGenKey.Name = "chkAutoGenKey"
        Me.chkAutoGenKey.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'OpenFileDialogEE
        '
        Me.OpenFileDialogEE.Tag = ""
        Me.OpenFileDialogEE.ValidateNames = False
        '
        'gboxSupplierSecurityAccess
        '
        Me.gboxSupplierSecurityAccess.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.gboxSupplierSecurityAccess.Controls.Add(Me.lblSupplierAccessCodeView)
        Me.gboxSupplierSecurityAccess.Controls.Add(Me.btnSupplierAccessCodeSend)
        Me.gboxSupplierSecurityAccess.Controls.Add(Me.txtSupplierAccessCode)
        Me.gboxSupplierSecurityAccess.Controls.Add(Me.Label7)
        resources.ApplyResources(Me.gboxSupplierSecurityAccess, "gboxSupplierSecurityAccess")
        Me.gboxSupplierSecurityAccess.Name = "gboxSupplierSecurityAccess"
        Me.gboxSupplierSecurityAccess.TabStop = False
        '
        'lblSupplierAccessCodeView
        '
        Me.lblSupplierAccessCodeView.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lblSupplierAccessCodeView, "lblSupplierAccessCodeView")
        Me.lblSupplierAccessCodeView.Image = My.Resources.Resources.Eye_Image4
        Me.lblSupplierAccessCodeView.Name = "lblSupplierAccessCodeView"
        '
        'btnSupplierAccessCodeSend
        '
        resources.ApplyResources(Me.btnSupplierAccessCodeSend, "btnSupplierAccessCodeSend")
        Me.btnSupplierAccessCodeSend.Name = "btnSupplierAccessCodeSend"
        Me.btnSupplierAccessCodeSend.UseVisualStyleBackColor = True
        '
        'txtSupplierAccessCode
        '
        Me.txtSupplierAccessCode.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        resources.ApplyResources(Me.txtSupplierAccessCode, "txtSupplierAccessCode")
        Me.txtSupplierAccessCode.Name = "txtSupplierAccessCode"
        '
        'Label7
        '
        Me.Label7.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'btnExeCmdInFile
        '
        resources.ApplyResources(Me.btnExeCmdInFile, "btnExeCmdInFile")
        Me.btnExeCmdInFile.BackColor = System.Drawing.Color.Navy
        Me.btnExeCmdInFile.ForeColor = System.Drawing.Color.White
        Me.btnExeCmdInFile.Name = "btnExeCmdInFile"
        Me.btnExeCmdInFile.UseVisualStyleBackColor = False
        '
        'CB_SubFnSuppressPosResp
        '
        resources.ApplyResources(Me.CB_SubFnSuppressPosResp, "CB_SubFnSuppressPosResp")
        Me.CB_SubFnSuppressPosResp.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CB_SubFnSuppressPosResp.Name = "CB_SubFnSuppressPosResp"
        Me.CB_SubFnSuppressPosResp.UseVisualStyleBackColor = False
        '
        'gbBootloader
        '
        Me.gbBootloader.BackColor = System.Drawing.Color.LightGray
        Me.gbBootloader.Controls.Add(Me.btnProgramUpdateDateOEMAlt)
        Me.gbBootloader.Controls.Add(Me.btnProgramUpdateDateOEM)
        Me.gbBootloader.Controls.Add(Me.GroupBox2)
        Me.gbBootloader.Controls.Add(Me.gbDownloadOperation)
        Me.gbBootloader.Controls.Add(Me.btnProgramUpdateDateSupplier)
        Me.gbBootloader.Controls.Add(Me.btnBootloaderOpExit)
        Me.gbBootloader.Controls.Add(Me.btnBootloaderOpAbort)
        Me.gbBootloader.Controls.Add(Me.GroupBox3)
        Me.gbBootloader.Controls.Add(Me.GroupBox4)
        resources.ApplyResources(Me.gbBootloader, "gbBootloader")
        Me.gbBootloader.Name = "gbBootloader"
        Me.gbBootloader.TabStop = False
        '
        'btnProgramUpdateDateOEMAlt
        '
        Me.btnProgramUpdateDateOEMAlt.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnProgramUpdateDateOEMAlt, "btnProgramUpdateDateOEMAlt")
        Me.btnProgramUpdateDateOEMAlt.Name = "btnProgramUpdateDateOEMAlt"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnProgramUpdateDateOEMAlt, resources.GetString("btnProgramUpdateDateOEMAlt.ToolTip"))
        Me.btnProgramUpdateDateOEMAlt.UseVisualStyleBackColor = False
        '
        'btnProgramUpdateDateOEM
        '
        Me.btnProgramUpdateDateOEM.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnProgramUpdateDateOEM, "btnProgramUpdateDateOEM")
        Me.btnProgramUpdateDateOEM.Name = "btnProgramUpdateDateOEM"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnProgramUpdateDateOEM, resources.GetString("btnProgramUpdateDateOEM.ToolTip"))
        Me.btnProgramUpdateDateOEM.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Moccasin
        Me.GroupBox2.Controls.Add(Me.btnReadVersionSW)
        Me.GroupBox2.Controls.Add(Me.btnReadVersionHW)
        Me.GroupBox2.Controls.Add(Me.btnFlashSetDTCOn)
        Me.GroupBox2.Controls.Add(Me.btnFlashSetDTCOff)
        Me.GroupBox2.Controls.Add(Me.btnFlashCommCtrl00)
        Me.GroupBox2.Controls.Add(Me.btnExtendedModeAccessType)
        Me.GroupBox2.Controls.Add(Me.btnFlashcheckFlashPreCondition)
        Me.GroupBox2.Controls.Add(Me.btnFlashCommCtrl03)
        Me.GroupBox2.Controls.Add(Me.btnFlashSetExtendedSession)
        Me.GroupBox2.Controls.Add(Me.btnFlashReadVersionMessage)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'btnReadVersionSW
        '
        Me.btnReadVersionSW.BackColor = System.Drawing.Color.PaleTurquoise
        resources.ApplyResources(Me.btnReadVersionSW, "btnReadVersionSW")
        Me.btnReadVersionSW.Name = "btnReadVersionSW"
        Me.btnReadVersionSW.UseVisualStyleBackColor = False
        '
        'btnReadVersionHW
        '
        Me.btnReadVersionHW.BackColor = System.Drawing.Color.PaleTurquoise
        resources.ApplyResources(Me.btnReadVersionHW, "btnReadVersionHW")
        Me.btnReadVersionHW.Name = "btnReadVersionHW"
        Me.btnReadVersionHW.UseVisualStyleBackColor = False
        '
        'btnFlashSetDTCOn
        '
        Me.btnFlashSetDTCOn.BackColor = System.Drawing.Color.SeaShell
        resources.ApplyResources(Me.btnFlashSetDTCOn, "btnFlashSetDTCOn")
        Me.btnFlashSetDTCOn.Name = "btnFlashSetDTCOn"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnFlashSetDTCOn, resources.GetString("btnFlashSetDTCOn.ToolTip"))
        Me.btnFlashSetDTCOn.UseVisualStyleBackColor = False
        '
        'btnFlashSetDTCOff
        '
        Me.btnFlashSetDTCOff.BackColor = System.Drawing.Color.SeaShell
        resources.ApplyResources(Me.btnFlashSetDTCOff, "btnFlashSetDTCOff")
        Me.btnFlashSetDTCOff.Name = "btnFlashSetDTCOff"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnFlashSetDTCOff, resources.GetString("btnFlashSetDTCOff.ToolTip"))
        Me.btnFlashSetDTCOff.UseVisualStyleBackColor = False
        '
        'btnFlashCommCtrl00
        '
        Me.btnFlashCommCtrl00.BackColor = System.Drawing.Color.SeaShell
        resources.ApplyResources(Me.btnFlashCommCtrl00, "btnFlashCommCtrl00")
        Me.btnFlashCommCtrl00.Name = "btnFlashCommCtrl00"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnFlashCommCtrl00, resources.GetString("btnFlashCommCtrl00.ToolTip"))
        Me.btnFlashCommCtrl00.UseVisualStyleBackColor = False
        '
        'btnExtendedModeAccessType
        '
        Me.btnExtendedModeAccessType.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        resources.ApplyResources(Me.btnExtendedModeAccessType, "btnExtendedModeAccessType")
        Me.btnExtendedModeAccessType.Name = "btnExtendedModeAccessType"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnExtendedModeAccessType, resources.GetString("btnExtendedModeAccessType.ToolTip"))
        Me.btnExtendedModeAccessType.UseVisualStyleBackColor = False
        '
        'btnFlashcheckFlashPreCondition
        '
        Me.btnFlashcheckFlashPreCondition.BackColor = System.Drawing.Color.PaleTurquoise
        resources.ApplyResources(Me.btnFlashcheckFlashPreCondition, "btnFlashcheckFlashPreCondition")
        Me.btnFlashcheckFlashPreCondition.Name = "btnFlashcheckFlashPreCondition"
        Me.btnFlashcheckFlashPreCondition.UseVisualStyleBackColor = False
        '
        'btnFlashCommCtrl03
        '
        Me.btnFlashCommCtrl03.BackColor = System.Drawing.Color.SeaShell
        resources.ApplyResources(Me.btnFlashCommCtrl03, "btnFlashCommCtrl03")
        Me.btnFlashCommCtrl03.Name = "btnFlashCommCtrl03"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnFlashCommCtrl03, resources.GetString("btnFlashCommCtrl03.ToolTip"))
        Me.btnFlashCommCtrl03.UseVisualStyleBackColor = False
        '
        'btnFlashSetExtendedSession
        '
        Me.btnFlashSetExtendedSession.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        resources.ApplyResources(Me.btnFlashSetExtendedSession, "btnFlashSetExtendedSession")
        Me.btnFlashSetExtendedSession.Name = "btnFlashSetExtendedSession"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnFlashSetExtendedSession, resources.GetString("btnFlashSetExtendedSession.ToolTip"))
        Me.btnFlashSetExtendedSession.UseVisualStyleBackColor = False
        '
        'btnFlashReadVersionMessage
        '
        Me.btnFlashReadVersionMessage.BackColor = System.Drawing.Color.PaleTurquoise
        resources.ApplyResources(Me.btnFlashReadVersionMessage, "btnFlashReadVersionMessage")
        Me.btnFlashReadVersionMessage.Name = "btnFlashReadVersionMessage"
        Me.btnFlashReadVersionMessage.UseVisualStyleBackColor = False
        '
        'gbDownloadOperation
        '
        Me.gbDownloadOperation.BackColor = System.Drawing.Color.YellowGreen
        Me.gbDownloadOperation.Controls.Add(Me.Panel1)
        Me.gbDownloadOperation.Controls.Add(Me.btnFlashDownloadAutoXferAll)
        Me.gbDownloadOperation.Controls.Add(Me.btnDownloadAuto)
        Me.gbDownloadOperation.Controls.Add(Me.btnFlashDownloadDataXfer)
        Me.gbDownloadOperation.Controls.Add(Me.btnFlashDownloadRequest)
        Me.gbDownloadOperation.Controls.Add(Me.btnFlashDownloadXferExit)
        Me.gbDownloadOperation.Controls.Add(Me.btnFlashCheckProgramIntegrity)
        Me.gbDownloadOperation.Controls.Add(Me.btnGetProgramCRC)
        Me.gbDownloadOperation.Controls.Add(Me.btnProgramModeAccessType)
        Me.gbDownloadOperation.Controls.Add(Me.btnFlashSetProgrammingSession)
        resources.ApplyResources(Me.gbDownloadOperation, "gbDownloadOperation")
        Me.gbDownloadOperation.Name = "gbDownloadOperation"
        Me.gbDownloadOperation.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.optEraseCurrentSeg)
        Me.Panel1.Controls.Add(Me.OptEraseAllSegment)
        Me.Panel1.Controls.Add(Me.btnFlashEraseFlashMemory)
        Me.Panel1.Controls.Add(Me.btnAppROMBlankCheck)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'optEraseCurrentSeg
        '
        resources.ApplyResources(Me.optEraseCurrentSeg, "optEraseCurrentSeg")
        Me.optEraseCurrentSeg.Checked = True
        Me.optEraseCurrentSeg.Name = "optEraseCurrentSeg"
        Me.optEraseCurrentSeg.TabStop = True
        Me.optEraseCurrentSeg.UseVisualStyleBackColor = True
        '
        'OptEraseAllSegment
        '
        resources.ApplyResources(Me.OptEraseAllSegment, "OptEraseAllSegment")
        Me.OptEraseAllSegment.Name = "OptEraseAllSegment"
        Me.OptEraseAllSegment.UseVisualStyleBackColor = True
        '
        'btnFlashEraseFlashMemory
        '
        Me.btnFlashEraseFlashMemory.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.btnFlashEraseFlashMemory, "btnFlashEraseFlashMemory")
        Me.btnFlashEraseFlashMemory.Name = "btnFlashEraseFlashMemory"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnFlashEraseFlashMemory, resources.GetString("btnFlashEraseFlashMemory.ToolTip"))
        Me.btnFlashEraseFlashMemory.UseVisualStyleBackColor = False
        '
        'btnAppROMBlankCheck
        '
        Me.btnAppROMBlankCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.btnAppROMBlankCheck, "btnAppROMBlankCheck")
        Me.btnAppROMBlankCheck.Name = "btnAppROMBlankCheck"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnAppROMBlankCheck, resources.GetString("btnAppROMBlankCheck.ToolTip"))
        Me.btnAppROMBlankCheck.UseVisualStyleBackColor = False
        '
        'btnFlashDownloadAutoXferAll
        '
        Me.btnFlashDownloadAutoXferAll.BackColor = System.Drawing.Color.SpringGreen
        resources.ApplyResources(Me.btnFlashDownloadAutoXferAll, "btnFlashDownloadAutoXferAll")
        Me.btnFlashDownloadAutoXferAll.Name = "btnFlashDownloadAutoXferAll"
        Me.btnFlashDownloadAutoXferAll.UseVisualStyleBackColor = False
        '
        'btnDownloadAuto
        '
        Me.btnDownloadAuto.BackColor = System.Drawing.Color.Lime
        Me.btnDownloadAuto.FlatAppearance.BorderSize = 3
        resources.ApplyResources(Me.btnDownloadAuto, "btnDownloadAuto")
        Me.btnDownloadAuto.Name = "btnDownloadAuto"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnDownloadAuto, resources.GetString("btnDownloadAuto.ToolTip"))
        Me.btnDownloadAuto.UseCompatibleTextRendering = True
        Me.btnDownloadAuto.UseVisualStyleBackColor = False
        '
        'btnFlashDownloadDataXfer
        '
        Me.btnFlashDownloadDataXfer.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.btnFlashDownloadDataXfer, "btnFlashDownloadDataXfer")
        Me.btnFlashDownloadDataXfer.Name = "btnFlashDownloadDataXfer"
        Me.btnFlashDownloadDataXfer.UseVisualStyleBackColor = False
        '
        'btnFlashDownloadRequest
        '
        Me.btnFlashDownloadRequest.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.btnFlashDownloadRequest, "btnFlashDownloadRequest")
        Me.btnFlashDownloadRequest.Name = "btnFlashDownloadRequest"
        Me.btnFlashDownloadRequest.UseVisualStyleBackColor = False
        '
        'btnFlashDownloadXferExit
        '
        Me.btnFlashDownloadXferExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.btnFlashDownloadXferExit, "btnFlashDownloadXferExit")
        Me.btnFlashDownloadXferExit.Name = "btnFlashDownloadXferExit"
        Me.btnFlashDownloadXferExit.UseVisualStyleBackColor = False
        '
        'btnFlashCheckProgramIntegrity
        '
        Me.btnFlashCheckProgramIntegrity.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        resources.ApplyResources(Me.btnFlashCheckProgramIntegrity, "btnFlashCheckProgramIntegrity")
        Me.btnFlashCheckProgramIntegrity.Name = "btnFlashCheckProgramIntegrity"
        Me.btnFlashCheckProgramIntegrity.UseVisualStyleBackColor = False
        '
        'btnGetProgramCRC
        '
        Me.btnGetProgramCRC.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        resources.ApplyResources(Me.btnGetProgramCRC, "btnGetProgramCRC")
        Me.btnGetProgramCRC.Name = "btnGetProgramCRC"
        Me.btnGetProgramCRC.UseVisualStyleBackColor = False
        '
        'btnProgramModeAccessType
        '
        Me.btnProgramModeAccessType.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        resources.ApplyResources(Me.btnProgramModeAccessType, "btnProgramModeAccessType")
        Me.btnProgramModeAccessType.Name = "btnProgramModeAccessType"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnProgramModeAccessType, resources.GetString("btnProgramModeAccessType.ToolTip"))
        Me.btnProgramModeAccessType.UseVisualStyleBackColor = False
        '
        'btnFlashSetProgrammingSession
        '
        Me.btnFlashSetProgrammingSession.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        resources.ApplyResources(Me.btnFlashSetProgrammingSession, "btnFlashSetProgrammingSession")
        Me.btnFlashSetProgrammingSession.Name = "btnFlashSetProgrammingSession"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnFlashSetProgrammingSession, resources.GetString("btnFlashSetProgrammingSession.ToolTip"))
        Me.btnFlashSetProgrammingSession.UseVisualStyleBackColor = False
        '
        'btnProgramUpdateDateSupplier
        '
        Me.btnProgramUpdateDateSupplier.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnProgramUpdateDateSupplier, "btnProgramUpdateDateSupplier")
        Me.btnProgramUpdateDateSupplier.Name = "btnProgramUpdateDateSupplier"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnProgramUpdateDateSupplier, resources.GetString("btnProgramUpdateDateSupplier.ToolTip"))
        Me.btnProgramUpdateDateSupplier.UseVisualStyleBackColor = False
        '
        'btnBootloaderOpExit
        '
        Me.btnBootloaderOpExit.BackColor = System.Drawing.Color.Lime
        resources.ApplyResources(Me.btnBootloaderOpExit, "btnBootloaderOpExit")
        Me.btnBootloaderOpExit.Name = "btnBootloaderOpExit"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnBootloaderOpExit, resources.GetString("btnBootloaderOpExit.ToolTip"))
        Me.btnBootloaderOpExit.UseVisualStyleBackColor = False
        '
        'btnBootloaderOpAbort
        '
        Me.btnBootloaderOpAbort.BackColor = System.Drawing.Color.OrangeRed
        resources.ApplyResources(Me.btnBootloaderOpAbort, "btnBootloaderOpAbort")
        Me.btnBootloaderOpAbort.Name = "btnBootloaderOpAbort"
        Me.btnBootloaderOpAbort.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnResetAllTabData)
        Me.GroupBox3.Controls.Add(Me.TabControl1)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'btnResetAllTabData
        '
        Me.btnResetAllTabData.BackColor = System.Drawing.Color.Crimson
        resources.ApplyResources(Me.btnResetAllTabData, "btnResetAllTabData")
        Me.btnResetAllTabData.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.btnResetAllTabData.Name = "btnResetAllTabData"
        Me.btnResetAllTabData.UseVisualStyleBackColor = False
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage0)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage0
        '
        resources.ApplyResources(Me.TabPage0, "TabPage0")
        Me.TabPage0.BackColor = System.Drawing.Color.YellowGreen
        Me.TabPage0.Controls.Add(Me.lblTab0CRCHashTotal)
        Me.TabPage0.Controls.Add(Me.btnDebugCSum)
        Me.TabPage0.Controls.Add(Me.btnTab0Reset)
        Me.TabPage0.Controls.Add(Me.comboboxTab0)
        Me.TabPage0.Controls.Add(Me.btnTab0LoadAscHexFile)
        Me.TabPage0.Controls.Add(Me.lblTab0S19DataFile)
        Me.TabPage0.Controls.Add(Me.lblTab0S19StartAddr)
        Me.TabPage0.Controls.Add(Me.lblTab0CRCHash)
        Me.TabPage0.Controls.Add(Me.lblTab0ByteSumChksum)
        Me.TabPage0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TabPage0.Name = "TabPage0"
        Me.TabPage0.UseVisualStyleBackColor = True
        '
        'lblTab0CRCHashTotal
        '
        resources.ApplyResources(Me.lblTab0CRCHashTotal, "lblTab0CRCHashTotal")
        Me.lblTab0CRCHashTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab0CRCHashTotal.Name = "lblTab0CRCHashTotal"
        '
        'btnDebugCSum
        '
        Me.btnDebugCSum.BackColor = System.Drawing.Color.Firebrick
        resources.ApplyResources(Me.btnDebugCSum, "btnDebugCSum")
        Me.btnDebugCSum.ForeColor = System.Drawing.Color.White
        Me.btnDebugCSum.Name = "btnDebugCSum"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnDebugCSum, resources.GetString("btnDebugCSum.ToolTip"))
        Me.btnDebugCSum.UseVisualStyleBackColor = False
        '
        'btnTab0Reset
        '
        Me.btnTab0Reset.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab0Reset, "btnTab0Reset")
        Me.btnTab0Reset.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab0Reset.Name = "btnTab0Reset"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab0Reset, resources.GetString("btnTab0Reset.ToolTip"))
        Me.btnTab0Reset.UseVisualStyleBackColor = False
        '
        'comboboxTab0
        '
        Me.comboboxTab0.FormattingEnabled = True
        resources.ApplyResources(Me.comboboxTab0, "comboboxTab0")
        Me.comboboxTab0.Name = "comboboxTab0"
        '
        'btnTab0LoadAscHexFile
        '
        Me.btnTab0LoadAscHexFile.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab0LoadAscHexFile, "btnTab0LoadAscHexFile")
        Me.btnTab0LoadAscHexFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab0LoadAscHexFile.Name = "btnTab0LoadAscHexFile"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab0LoadAscHexFile, resources.GetString("btnTab0LoadAscHexFile.ToolTip"))
        Me.btnTab0LoadAscHexFile.UseVisualStyleBackColor = False
        '
        'lblTab0S19DataFile
        '
        resources.ApplyResources(Me.lblTab0S19DataFile, "lblTab0S19DataFile")
        Me.lblTab0S19DataFile.Name = "lblTab0S19DataFile"
        '
        'lblTab0S19StartAddr
        '
        resources.ApplyResources(Me.lblTab0S19StartAddr, "lblTab0S19StartAddr")
        Me.lblTab0S19StartAddr.Name = "lblTab0S19StartAddr"
        '
        'lblTab0CRCHash
        '
        resources.ApplyResources(Me.lblTab0CRCHash, "lblTab0CRCHash")
        Me.lblTab0CRCHash.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab0CRCHash.Name = "lblTab0CRCHash"
        '
        'lblTab0ByteSumChksum
        '
        resources.ApplyResources(Me.lblTab0ByteSumChksum, "lblTab0ByteSumChksum")
        Me.lblTab0ByteSumChksum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab0ByteSumChksum.Name = "lblTab0ByteSumChksum"
        '
        'TabPage1
        '
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.BackColor = System.Drawing.Color.Gold
        Me.TabPage1.Controls.Add(Me.lblTab1CRCHashTotal)
        Me.TabPage1.Controls.Add(Me.btnTab1Reset)
        Me.TabPage1.Controls.Add(Me.comboboxTab1)
        Me.TabPage1.Controls.Add(Me.btnTab1LoadAscHexFile)
        Me.TabPage1.Controls.Add(Me.lblTab1S19DataFile)
        Me.TabPage1.Controls.Add(Me.lblTab1S19StartAddr)
        Me.TabPage1.Controls.Add(Me.lblTab1CRCHash)
        Me.TabPage1.Controls.Add(Me.lblTab1ByteSumChksum)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lblTab1CRCHashTotal
        '
        resources.ApplyResources(Me.lblTab1CRCHashTotal, "lblTab1CRCHashTotal")
        Me.lblTab1CRCHashTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab1CRCHashTotal.Name = "lblTab1CRCHashTotal"
        '
        'btnTab1Reset
        '
        Me.btnTab1Reset.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab1Reset, "btnTab1Reset")
        Me.btnTab1Reset.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab1Reset.Name = "btnTab1Reset"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab1Reset, resources.GetString("btnTab1Reset.ToolTip"))
        Me.btnTab1Reset.UseVisualStyleBackColor = False
        '
        'comboboxTab1
        '
        Me.comboboxTab1.FormattingEnabled = True
        resources.ApplyResources(Me.comboboxTab1, "comboboxTab1")
        Me.comboboxTab1.Name = "comboboxTab1"
        '
        'btnTab1LoadAscHexFile
        '
        Me.btnTab1LoadAscHexFile.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab1LoadAscHexFile, "btnTab1LoadAscHexFile")
        Me.btnTab1LoadAscHexFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab1LoadAscHexFile.Name = "btnTab1LoadAscHexFile"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab1LoadAscHexFile, resources.GetString("btnTab1LoadAscHexFile.ToolTip"))
        Me.btnTab1LoadAscHexFile.UseVisualStyleBackColor = False
        '
        'lblTab1S19DataFile
        '
        resources.ApplyResources(Me.lblTab1S19DataFile, "lblTab1S19DataFile")
        Me.lblTab1S19DataFile.Name = "lblTab1S19DataFile"
        '
        'lblTab1S19StartAddr
        '
        resources.ApplyResources(Me.lblTab1S19StartAddr, "lblTab1S19StartAddr")
        Me.lblTab1S19StartAddr.Name = "lblTab1S19StartAddr"
        '
        'lblTab1CRCHash
        '
        resources.ApplyResources(Me.lblTab1CRCHash, "lblTab1CRCHash")
        Me.lblTab1CRCHash.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab1CRCHash.Name = "lblTab1CRCHash"
        '
        'lblTab1ByteSumChksum
        '
        resources.ApplyResources(Me.lblTab1ByteSumChksum, "lblTab1ByteSumChksum")
        Me.lblTab1ByteSumChksum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab1ByteSumChksum.Name = "lblTab1ByteSumChksum"
        '
        'TabPage2
        '
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.BackColor = System.Drawing.Color.DarkTurquoise
        Me.TabPage2.Controls.Add(Me.lblTab2CRCHashTotal)
        Me.TabPage2.Controls.Add(Me.btnTab2Reset)
        Me.TabPage2.Controls.Add(Me.comboboxTab2)
        Me.TabPage2.Controls.Add(Me.btnTab2LoadAscHexFile)
        Me.TabPage2.Controls.Add(Me.lblTab2S19DataFile)
        Me.TabPage2.Controls.Add(Me.lblTab2S19StartAddr)
        Me.TabPage2.Controls.Add(Me.lblTab2CRCHash)
        Me.TabPage2.Controls.Add(Me.lblTab2ByteSumChksum)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblTab2CRCHashTotal
        '
        resources.ApplyResources(Me.lblTab2CRCHashTotal, "lblTab2CRCHashTotal")
        Me.lblTab2CRCHashTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab2CRCHashTotal.Name = "lblTab2CRCHashTotal"
        '
        'btnTab2Reset
        '
        Me.btnTab2Reset.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab2Reset, "btnTab2Reset")
        Me.btnTab2Reset.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab2Reset.Name = "btnTab2Reset"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab2Reset, resources.GetString("btnTab2Reset.ToolTip"))
        Me.btnTab2Reset.UseVisualStyleBackColor = False
        '
        'comboboxTab2
        '
        Me.comboboxTab2.FormattingEnabled = True
        resources.ApplyResources(Me.comboboxTab2, "comboboxTab2")
        Me.comboboxTab2.Name = "comboboxTab2"
        '
        'btnTab2LoadAscHexFile
        '
        Me.btnTab2LoadAscHexFile.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab2LoadAscHexFile, "btnTab2LoadAscHexFile")
        Me.btnTab2LoadAscHexFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab2LoadAscHexFile.Name = "btnTab2LoadAscHexFile"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab2LoadAscHexFile, resources.GetString("btnTab2LoadAscHexFile.ToolTip"))
        Me.btnTab2LoadAscHexFile.UseVisualStyleBackColor = False
        '
        'lblTab2S19DataFile
        '
        resources.ApplyResources(Me.lblTab2S19DataFile, "lblTab2S19DataFile")
        Me.lblTab2S19DataFile.Name = "lblTab2S19DataFile"
        '
        'lblTab2S19StartAddr
        '
        resources.ApplyResources(Me.lblTab2S19StartAddr, "lblTab2S19StartAddr")
        Me.lblTab2S19StartAddr.Name = "lblTab2S19StartAddr"
        '
        'lblTab2CRCHash
        '
        resources.ApplyResources(Me.lblTab2CRCHash, "lblTab2CRCHash")
        Me.lblTab2CRCHash.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab2CRCHash.Name = "lblTab2CRCHash"
        '
        'lblTab2ByteSumChksum
        '
        resources.ApplyResources(Me.lblTab2ByteSumChksum, "lblTab2ByteSumChksum")
        Me.lblTab2ByteSumChksum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab2ByteSumChksum.Name = "lblTab2ByteSumChksum"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.LightSkyBlue
        Me.TabPage3.Controls.Add(Me.lblTab3CRCHashTotal)
        Me.TabPage3.Controls.Add(Me.btnTab3Reset)
        Me.TabPage3.Controls.Add(Me.comboboxTab3)
        Me.TabPage3.Controls.Add(Me.btnTab3LoadAscHexFile)
        Me.TabPage3.Controls.Add(Me.lblTab3S19DataFile)
        Me.TabPage3.Controls.Add(Me.lblTab3S19StartAddr)
        Me.TabPage3.Controls.Add(Me.lblTab3CRCHash)
        Me.TabPage3.Controls.Add(Me.lblTab3ByteSumChksum)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'lblTab3CRCHashTotal
        '
        resources.ApplyResources(Me.lblTab3CRCHashTotal, "lblTab3CRCHashTotal")
        Me.lblTab3CRCHashTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab3CRCHashTotal.Name = "lblTab3CRCHashTotal"
        '
        'btnTab3Reset
        '
        Me.btnTab3Reset.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab3Reset, "btnTab3Reset")
        Me.btnTab3Reset.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab3Reset.Name = "btnTab3Reset"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab3Reset, resources.GetString("btnTab3Reset.ToolTip"))
        Me.btnTab3Reset.UseVisualStyleBackColor = False
        '
        'comboboxTab3
        '
        Me.comboboxTab3.FormattingEnabled = True
        resources.ApplyResources(Me.comboboxTab3, "comboboxTab3")
        Me.comboboxTab3.Name = "comboboxTab3"
        '
        'btnTab3LoadAscHexFile
        '
        Me.btnTab3LoadAscHexFile.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab3LoadAscHexFile, "btnTab3LoadAscHexFile")
        Me.btnTab3LoadAscHexFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab3LoadAscHexFile.Name = "btnTab3LoadAscHexFile"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab3LoadAscHexFile, resources.GetString("btnTab3LoadAscHexFile.ToolTip"))
        Me.btnTab3LoadAscHexFile.UseVisualStyleBackColor = False
        '
        'lblTab3S19DataFile
        '
        resources.ApplyResources(Me.lblTab3S19DataFile, "lblTab3S19DataFile")
        Me.lblTab3S19DataFile.Name = "lblTab3S19DataFile"
        '
        'lblTab3S19StartAddr
        '
        resources.ApplyResources(Me.lblTab3S19StartAddr, "lblTab3S19StartAddr")
        Me.lblTab3S19StartAddr.Name = "lblTab3S19StartAddr"
        '
        'lblTab3CRCHash
        '
        resources.ApplyResources(Me.lblTab3CRCHash, "lblTab3CRCHash")
        Me.lblTab3CRCHash.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab3CRCHash.Name = "lblTab3CRCHash"
        '
        'lblTab3ByteSumChksum
        '
        resources.ApplyResources(Me.lblTab3ByteSumChksum, "lblTab3ByteSumChksum")
        Me.lblTab3ByteSumChksum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab3ByteSumChksum.Name = "lblTab3ByteSumChksum"
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.BurlyWood
        Me.TabPage4.Controls.Add(Me.lblTab4CRCHashTotal)
        Me.TabPage4.Controls.Add(Me.btnTab4Reset)
        Me.TabPage4.Controls.Add(Me.comboboxTab4)
        Me.TabPage4.Controls.Add(Me.btnTab4LoadAscHexFile)
        Me.TabPage4.Controls.Add(Me.lblTab4S19DataFile)
        Me.TabPage4.Controls.Add(Me.lblTab4S19StartAddr)
        Me.TabPage4.Controls.Add(Me.lblTab4CRCHash)
        Me.TabPage4.Controls.Add(Me.lblTab4ByteSumChksum)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'lblTab4CRCHashTotal
        '
        resources.ApplyResources(Me.lblTab4CRCHashTotal, "lblTab4CRCHashTotal")
        Me.lblTab4CRCHashTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab4CRCHashTotal.Name = "lblTab4CRCHashTotal"
        '
        'btnTab4Reset
        '
        Me.btnTab4Reset.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab4Reset, "btnTab4Reset")
        Me.btnTab4Reset.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab4Reset.Name = "btnTab4Reset"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab4Reset, resources.GetString("btnTab4Reset.ToolTip"))
        Me.btnTab4Reset.UseVisualStyleBackColor = False
        '
        'comboboxTab4
        '
        Me.comboboxTab4.FormattingEnabled = True
        resources.ApplyResources(Me.comboboxTab4, "comboboxTab4")
        Me.comboboxTab4.Name = "comboboxTab4"
        '
        'btnTab4LoadAscHexFile
        '
        Me.btnTab4LoadAscHexFile.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab4LoadAscHexFile, "btnTab4LoadAscHexFile")
        Me.btnTab4LoadAscHexFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab4LoadAscHexFile.Name = "btnTab4LoadAscHexFile"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab4LoadAscHexFile, resources.GetString("btnTab4LoadAscHexFile.ToolTip"))
        Me.btnTab4LoadAscHexFile.UseVisualStyleBackColor = False
        '
        'lblTab4S19DataFile
        '
        resources.ApplyResources(Me.lblTab4S19DataFile, "lblTab4S19DataFile")
        Me.lblTab4S19DataFile.Name = "lblTab4S19DataFile"
        '
        'lblTab4S19StartAddr
        '
        resources.ApplyResources(Me.lblTab4S19StartAddr, "lblTab4S19StartAddr")
        Me.lblTab4S19StartAddr.Name = "lblTab4S19StartAddr"
        '
        'lblTab4CRCHash
        '
        resources.ApplyResources(Me.lblTab4CRCHash, "lblTab4CRCHash")
        Me.lblTab4CRCHash.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab4CRCHash.Name = "lblTab4CRCHash"
        '
        'lblTab4ByteSumChksum
        '
        resources.ApplyResources(Me.lblTab4ByteSumChksum, "lblTab4ByteSumChksum")
        Me.lblTab4ByteSumChksum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab4ByteSumChksum.Name = "lblTab4ByteSumChksum"
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.MediumAquamarine
        Me.TabPage5.Controls.Add(Me.lblTab5CRCHashTotal)
        Me.TabPage5.Controls.Add(Me.btnTab5Reset)
        Me.TabPage5.Controls.Add(Me.comboboxTab5)
        Me.TabPage5.Controls.Add(Me.btnTab5LoadAscHexFile)
        Me.TabPage5.Controls.Add(Me.lblTab5S19DataFile)
        Me.TabPage5.Controls.Add(Me.lblTab5S19StartAddr)
        Me.TabPage5.Controls.Add(Me.lblTab5CRCHash)
        Me.TabPage5.Controls.Add(Me.lblTab5ByteSumChksum)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'lblTab5CRCHashTotal
        '
        resources.ApplyResources(Me.lblTab5CRCHashTotal, "lblTab5CRCHashTotal")
        Me.lblTab5CRCHashTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab5CRCHashTotal.Name = "lblTab5CRCHashTotal"
        '
        'btnTab5Reset
        '
        Me.btnTab5Reset.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab5Reset, "btnTab5Reset")
        Me.btnTab5Reset.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab5Reset.Name = "btnTab5Reset"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab5Reset, resources.GetString("btnTab5Reset.ToolTip"))
        Me.btnTab5Reset.UseVisualStyleBackColor = False
        '
        'comboboxTab5
        '
        Me.comboboxTab5.FormattingEnabled = True
        resources.ApplyResources(Me.comboboxTab5, "comboboxTab5")
        Me.comboboxTab5.Name = "comboboxTab5"
        '
        'btnTab5LoadAscHexFile
        '
        Me.btnTab5LoadAscHexFile.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnTab5LoadAscHexFile, "btnTab5LoadAscHexFile")
        Me.btnTab5LoadAscHexFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnTab5LoadAscHexFile.Name = "btnTab5LoadAscHexFile"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnTab5LoadAscHexFile, resources.GetString("btnTab5LoadAscHexFile.ToolTip"))
        Me.btnTab5LoadAscHexFile.UseVisualStyleBackColor = False
        '
        'lblTab5S19DataFile
        '
        resources.ApplyResources(Me.lblTab5S19DataFile, "lblTab5S19DataFile")
        Me.lblTab5S19DataFile.Name = "lblTab5S19DataFile"
        '
        'lblTab5S19StartAddr
        '
        resources.ApplyResources(Me.lblTab5S19StartAddr, "lblTab5S19StartAddr")
        Me.lblTab5S19StartAddr.Name = "lblTab5S19StartAddr"
        '
        'lblTab5CRCHash
        '
        resources.ApplyResources(Me.lblTab5CRCHash, "lblTab5CRCHash")
        Me.lblTab5CRCHash.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab5CRCHash.Name = "lblTab5CRCHash"
        '
        'lblTab5ByteSumChksum
        '
        resources.ApplyResources(Me.lblTab5ByteSumChksum, "lblTab5ByteSumChksum")
        Me.lblTab5ByteSumChksum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTab5ByteSumChksum.Name = "lblTab5ByteSumChksum"
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.Silver
        Me.GroupBox4.Controls.Add(Me.btnShowCRCTable)
        Me.GroupBox4.Controls.Add(Me.optCRC8)
        Me.GroupBox4.Controls.Add(Me.chkboxRevCRCResultB4Xor)
        Me.GroupBox4.Controls.Add(Me.chkboxReverseDataIn)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.txtboxCRCxxPoly)
        Me.GroupBox4.Controls.Add(Me.txtboxFinalCRCxxXor)
        Me.GroupBox4.Controls.Add(Me.txtboxInitValue)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.optCRC32)
        Me.GroupBox4.Controls.Add(Me.optCRC16)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'btnShowCRCTable
        '
        Me.btnShowCRCTable.BackColor = System.Drawing.Color.Gray
        resources.ApplyResources(Me.btnShowCRCTable, "btnShowCRCTable")
        Me.btnShowCRCTable.ForeColor = System.Drawing.Color.Snow
        Me.btnShowCRCTable.Name = "btnShowCRCTable"
        Me.btnShowCRCTable.UseVisualStyleBackColor = False
        '
        'optCRC8
        '
        resources.ApplyResources(Me.optCRC8, "optCRC8")
        Me.optCRC8.Name = "optCRC8"
        Me.optCRC8.UseVisualStyleBackColor = True
        '
        'chkboxRevCRCResultB4Xor
        '
        resources.ApplyResources(Me.chkboxRevCRCResultB4Xor, "chkboxRevCRCResultB4Xor")
        Me.chkboxRevCRCResultB4Xor.Checked = True
        Me.chkboxRevCRCResultB4Xor.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkboxRevCRCResultB4Xor.Name = "chkboxRevCRCResultB4Xor"
        Me.chkboxRevCRCResultB4Xor.UseVisualStyleBackColor = True
        '
        'chkboxReverseDataIn
        '
        resources.ApplyResources(Me.chkboxReverseDataIn, "chkboxReverseDataIn")
        Me.chkboxReverseDataIn.Checked = True
        Me.chkboxReverseDataIn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkboxReverseDataIn.Name = "chkboxReverseDataIn"
        Me.chkboxReverseDataIn.UseVisualStyleBackColor = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtboxCRCxxPoly
        '
        Me.txtboxCRCxxPoly.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.txtboxCRCxxPoly, "txtboxCRCxxPoly")
        Me.txtboxCRCxxPoly.Name = "txtboxCRCxxPoly"
        '
        'txtboxFinalCRCxxXor
        '
        Me.txtboxFinalCRCxxXor.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.txtboxFinalCRCxxXor, "txtboxFinalCRCxxXor")
        Me.txtboxFinalCRCxxXor.Name = "txtboxFinalCRCxxXor"
        '
        'txtboxInitValue
        '
        Me.txtboxInitValue.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.txtboxInitValue, "txtboxInitValue")
        Me.txtboxInitValue.Name = "txtboxInitValue"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'optCRC32
        '
        resources.ApplyResources(Me.optCRC32, "optCRC32")
        Me.optCRC32.Name = "optCRC32"
        Me.optCRC32.UseVisualStyleBackColor = True
        '
        'optCRC16
        '
        resources.ApplyResources(Me.optCRC16, "optCRC16")
        Me.optCRC16.Name = "optCRC16"
        Me.optCRC16.UseVisualStyleBackColor = True
        '
        'btnLoadDownloadHexFile
        '
        Me.btnLoadDownloadHexFile.BackColor = System.Drawing.Color.MediumSpringGreen
        resources.ApplyResources(Me.btnLoadDownloadHexFile, "btnLoadDownloadHexFile")
        Me.btnLoadDownloadHexFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnLoadDownloadHexFile.Name = "btnLoadDownloadHexFile"
        Me.ToolTipLoadHexFile.SetToolTip(Me.btnLoadDownloadHexFile, resources.GetString("btnLoadDownloadHexFile.ToolTip"))
        Me.btnLoadDownloadHexFile.UseVisualStyleBackColor = False
        '
        'lblDebugAck
        '
        resources.ApplyResources(Me.lblDebugAck, "lblDebugAck")
        Me.lblDebugAck.Name = "lblDebugAck"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'btnDebugDisplayInfo
        '
        resources.ApplyResources(Me.btnDebugDisplayInfo, "btnDebugDisplayInfo")
        Me.btnDebugDisplayInfo.Name = "btnDebugDisplayInfo"
        Me.btnDebugDisplayInfo.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ToolTipLoadHexFile
        '
        Me.ToolTipLoadHexFile.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'chkboxSuppressLongDispStr
        '
        resources.ApplyResources(Me.chkboxSuppressLongDispStr, "chkboxSuppressLongDispStr")
        Me.chkboxSuppressLongDispStr.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.chkboxSuppressLongDispStr.Checked = True
        Me.chkboxSuppressLongDispStr.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkboxSuppressLongDispStr.Name = "chkboxSuppressLongDispStr"
        Me.chkboxSuppressLongDispStr.UseVisualStyleBackColor = False
        '
        'BTN_Save_MessToClipboard
        '
        resources.ApplyResources(Me.BTN_Save_MessToClipboard, "BTN_Save_MessToClipboard")
        Me.BTN_Save_MessToClipboard.BackColor = System.Drawing.Color.DarkGray
        Me.BTN_Save_MessToClipboard.ForeColor = System.Drawing.Color.Black
        Me.BTN_Save_MessToClipboard.Name = "BTN_Save_MessToClipboard"
        Me.BTN_Save_MessToClipboard.UseVisualStyleBackColor = False
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.Silver
        Me.GroupBox5.Controls.Add(Me.BTN_StartDiag1)
        Me.GroupBox5.Controls.Add(Me.BTN_StartDiag2)
        Me.GroupBox5.Controls.Add(Me.BTN_StartDiag3)
        Me.GroupBox5.Controls.Add(Me.BTN_StartDiag4)
        Me.GroupBox5.Controls.Add(Me.BTN_Stop_Diagnostic)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'GroupBox6
        '
        Me.GroupBox6.BackColor = System.Drawing.Color.Gainsboro
        Me.GroupBox6.Controls.Add(Me.BTN_ResetKeyOffOn)
        Me.GroupBox6.Controls.Add(Me.BTN_ResetECU)
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        '
        'TimerDownloadOp
        '
        Me.TimerDownloadOp.Interval = 500
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.FileName = "OpenFileDialog2"
        '
        'CB_ReqCorrRxRespPendWaitTimeExt
        '
        resources.ApplyResources(Me.CB_ReqCorrRxRespPendWaitTimeExt, "CB_ReqCorrRxRespPendWaitTimeExt")
        Me.CB_ReqCorrRxRespPendWaitTimeExt.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CB_ReqCorrRxRespPendWaitTimeExt.Name = "CB_ReqCorrRxRespPendWaitTimeExt"
        Me.CB_ReqCorrRxRespPendWaitTimeExt.UseVisualStyleBackColor = False
        '
        'btnScriptAbort
        '
        resources.ApplyResources(Me.btnScriptAbort, "btnScriptAbort")
        Me.btnScriptAbort.BackColor = System.Drawing.Color.Red
        Me.btnScriptAbort.ForeColor = System.Drawing.Color.Black
        Me.btnScriptAbort.Name = "btnScriptAbort"
        Me.btnScriptAbort.UseVisualStyleBackColor = False
        '
        'Form1
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Controls.Add(Me.btnScriptAbort)
        Me.Controls.Add(Me.CB_ReqCorrRxRespPendWaitTimeExt)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.gbBootloader)
        Me.Controls.Add(Me.btnDebugDisplayInfo)
        Me.Controls.Add(Me.BTN_Save_MessToClipboard)
        Me.Controls.Add(Me.chkboxSuppressLongDispStr)
        Me.Controls.Add(Me.gboxCommSession)
        Me.Controls.Add(Me.CB_SubFnSuppressPosResp)
        Me.Controls.Add(Me.btnExeCmdInFile)
        Me.Controls.Add(Me.gboxSupplierSecurityAccess)
        Me.Controls.Add(Me.gboxSecurityAccess)
        Me.Controls.Add(Me.btnLoadDownloadHexFile)
        Me.Controls.Add(Me.CB_Show_CAN)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.gboxTesterPresent)
        Me.Controls.Add(Me.gboxReadDTC)
        Me.Controls.Add(Me.BTN_Clear_Mess1)
        Me.Controls.Add(Me.BTN_Save_Mess1)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lblDebugAck)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.RichTextBox_Result)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.gboxCommSession.ResumeLayout(False)
        Me.gboxCommSession.PerformLayout()
        Me.panelTesterTxID.ResumeLayout(False)
        Me.panelTesterTxID.PerformLayout()
        Me.gboxTesterPresent.ResumeLayout(False)
        Me.gboxTesterPresent.PerformLayout()
        CType(Me.Tester_Present_Timer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.gbEEDataAccess.ResumeLayout(False)
        Me.gbEEDataAccess.PerformLayout()
        Me.GB_OptionsBit.ResumeLayout(False)
        Me.gboxOptionsByte.ResumeLayout(False)
        Me.GBOX_MesssagePreview.ResumeLayout(False)
        Me.GBOX_MesssagePreview.PerformLayout()
        Me.gboxCommand.ResumeLayout(False)
        Me.gboxReadDTC.ResumeLayout(False)
        CType(Me.TSSL_Hardware_Type, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSSL_Status, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSSL_Baudrate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSSL_Sample, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSSL_SJW, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gboxSecurityAccess.ResumeLayout(False)
        Me.gboxSecurityAccess.PerformLayout()
        Me.gboxSupplierSecurityAccess.ResumeLayout(False)
        Me.gboxSupplierSecurityAccess.PerformLayout()
        Me.gbBootloader.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.gbDownloadOperation.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage0.ResumeLayout(False)
        Me.TabPage0.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
