' Holds the application's entry point, which starts the Windows Forms message loop on the default
' instance of this form, and the form's control fields for tester-present, options, transmit-ID
' and bootloader operations. Each field is WithEvents, so assigning a control to it attaches any
' method that names the field in a Handles clause, and replacing the control moves those handlers
' to the new one.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Windows Forms and the common file dialogs need a single-threaded apartment, and removing
    ''' this attribute can make OpenFileDialog calls fail at run time.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        ' My.Forms.Form1 returns the project's default instance and creates it on first access.
        ' Run blocks until that form closes, so the application ends when this window closes.
        Application.Run(My.Forms.Form1)
    End Sub

    Friend WithEvents chkAutoGenKey As System.Windows.Forms.CheckBox
    Public WithEvents btnExeCmdInFile As System.Windows.Forms.Button
    ''' <summary>
    ''' RadioButtons with the same parent container uncheck each other automatically, so this pair
    ''' gives an exclusive choice between a response and no response only while both stay in one
    ''' container.
    ''' </summary>
    Friend WithEvents optTesterPresentNoResp As System.Windows.Forms.RadioButton
    Friend WithEvents optTesterPresentWithResp As System.Windows.Forms.RadioButton
    Friend WithEvents chkboxTesterPresentEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblDebug As System.Windows.Forms.Label
    Friend WithEvents lblTesterPresentProgress As System.Windows.Forms.Label
    Friend WithEvents MenuIEF_SendCmdInFile As System.Windows.Forms.MenuItem
    Public WithEvents CB_Options35 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options36 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options37 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options38 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options39 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options40 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options33 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options34 As System.Windows.Forms.CheckBox
    Friend WithEvents MenuShowEEControlPanel As System.Windows.Forms.MenuItem
    Public WithEvents CB_SubFnSuppressPosResp As System.Windows.Forms.CheckBox
    Friend WithEvents MenuIEF_SendDataFrameInFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuShowBootloaderPanel As System.Windows.Forms.MenuItem
    Friend WithEvents gbBootloader As System.Windows.Forms.GroupBox
    Friend WithEvents btnFlashcheckFlashPreCondition As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblDownloadDebug As System.Windows.Forms.Label
    Friend WithEvents btnFlashCommCtrl03 As System.Windows.Forms.Button
    Friend WithEvents btnBootloaderOpExit As System.Windows.Forms.Button
    Friend WithEvents btnFlashSetExtendedSession As System.Windows.Forms.Button
    Friend WithEvents btnBootloaderOpAbort As System.Windows.Forms.Button
    Friend WithEvents btnFlashReadVersionMessage As System.Windows.Forms.Button
    Friend WithEvents gbDownloadOperation As System.Windows.Forms.GroupBox
    Friend WithEvents btnFlashSetProgrammingSession As System.Windows.Forms.Button
    Friend WithEvents btnLoadDownloadHexFile As System.Windows.Forms.Button
    Friend WithEvents btnExtendedModeAccessType As System.Windows.Forms.Button
    ''' <summary>
    ''' Two separate dialog fields let each dialog keep its own settings between uses, such as its
    ''' filter and last file name.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolTipLoadHexFile As System.Windows.Forms.ToolTip
    Friend WithEvents btnFlashDownloadXferExit As System.Windows.Forms.Button
    Friend WithEvents btnFlashDownloadDataXfer As System.Windows.Forms.Button
    Friend WithEvents btnFlashDownloadRequest As System.Windows.Forms.Button
    Friend WithEvents btnFlashEraseFlashMemory As System.Windows.Forms.Button
    Friend WithEvents btnFlashCheckProgramIntegrity As System.Windows.Forms.Button
    Friend WithEvents btnProgramModeAccessType As System.Windows.Forms.Button
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can update labels such as
    ''' lblDownloadDebug without marshalling. Tick only runs while the message loop is free, so a
    ''' long blocking step delays it.
    ''' </summary>
    Friend WithEvents TimerDownloadOp As System.Windows.Forms.Timer
    Friend WithEvents lblDebugAck As System.Windows.Forms.Label
    Friend WithEvents btnFlashCommCtrl00 As System.Windows.Forms.Button
    Friend WithEvents btnFlashSetDTCOn As System.Windows.Forms.Button
    Friend WithEvents btnFlashSetDTCOff As System.Windows.Forms.Button
    Friend WithEvents btnGetProgramCRC As System.Windows.Forms.Button
    Public WithEvents chkboxSuppressLongDispStr As System.Windows.Forms.CheckBox
    Friend WithEvents btnAppROMBlankCheck As System.Windows.Forms.Button
    ''' <summary>
    ''' Like the tester-present options, this pair is mutually exclusive only while both buttons
    ''' share one parent container.
    ''' </summary>
    Friend WithEvents optTxIDStd As System.Windows.Forms.RadioButton
    Public WithEvents TB_TesterTxIDAlt As System.Windows.Forms.TextBox
    Public WithEvents TB_TesterTxID As System.Windows.Forms.TextBox
    Friend WithEvents optTxIDAlt As System.Windows.Forms.RadioButton
    Friend WithEvents btnProgramUpdateDateSupplier As System.Windows.Forms.Button
    Public WithEvents BTN_Save_MessToClipboard As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuHelpEULA As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
End Class
