' Declares, as fields of the partial Form1 class, the controls of a diagnostic panel: option check
' boxes, command and diagnostic-session buttons, a tester-present timer, EE data-access controls,
' menu items and status-bar panels. Every field is declared WithEvents, so event handlers in Form1
' can attach to these controls with Handles clauses. No instance is created here, and each field
' holds Nothing until a control is assigned to it.
Imports System
Imports System.Threading
Imports canlibCLSNET
Imports System.Net.Sockets
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    'CheckBox
    Public WithEvents CB_Options30 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new control to it detaches any Handles-bound
    ''' handlers from the old control and attaches them to the new one.
    ''' </summary>
    Public WithEvents CB_Options31 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options32 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options25 As System.Windows.Forms.CheckBox
    Public WithEvents CB_Options26 As System.Windows.Forms.CheckBox
    'Button
    Public WithEvents BTN_Read_DTC_Current As System.Windows.Forms.Button
    Public WithEvents BTN_Read_DTC_ALL As System.Windows.Forms.Button
    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread unless its SynchronizingObject
    ''' is set, so a handler that updates these controls must marshal the call to the UI thread with
    ''' Invoke.
    ''' </summary>
    Public WithEvents Tester_Present_Timer As System.Timers.Timer
    Public WithEvents BTN_StartDiag1 As System.Windows.Forms.Button
    Public WithEvents BTN_StartDiag2 As System.Windows.Forms.Button
    Public WithEvents BTN_StartDiag3 As System.Windows.Forms.Button
    Public WithEvents BTN_StartDiag4 As System.Windows.Forms.Button
    ''' <summary>
    ''' These are classic MenuItem objects, so they appear only after being added to a MainMenu or
    ''' ContextMenu.
    ''' </summary>
    Public WithEvents Menu_Open_INIT As System.Windows.Forms.MenuItem
    Public WithEvents BTN_Save_Mess1 As System.Windows.Forms.Button
    Public WithEvents BTN_Clear_Mess1 As System.Windows.Forms.Button
    Public WithEvents Menu_Help As System.Windows.Forms.MenuItem
    Public WithEvents Menu_Exit As System.Windows.Forms.MenuItem
    Public WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    ''' <summary>
    ''' A StatusBarPanel is shown only when it is in its StatusBar's Panels collection and that
    ''' StatusBar has ShowPanels set to True.
    ''' </summary>
    Public WithEvents TSSL_Hardware_Type As System.Windows.Forms.StatusBarPanel
    Public WithEvents TSSL_Status As System.Windows.Forms.StatusBarPanel
    Public WithEvents TSSL_Baudrate As System.Windows.Forms.StatusBarPanel
    Public WithEvents TSSL_Sample As System.Windows.Forms.StatusBarPanel
    Public WithEvents TSSL_SJW As System.Windows.Forms.StatusBarPanel
    Public WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents Button2 As System.Windows.Forms.Button
    Public WithEvents CB_Show_CAN As System.Windows.Forms.CheckBox
    Public WithEvents MI_HardwareSetting As System.Windows.Forms.MenuItem
    Public WithEvents btnExeAllOption As System.Windows.Forms.Button
    ''' <summary>
    ''' Despite its name, this field is a classic MenuItem, not a ToolStripMenuItem, so ToolStrip
    ''' members do not apply to it.
    ''' </summary>
    Public WithEvents OnlineToolStripMenuItem As System.Windows.Forms.MenuItem
    Public WithEvents TB_TesterRxID As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Friend fields are reachable only inside this assembly, while the Public fields can also be
    ''' reached from other assemblies through a Form1 reference.
    ''' </summary>
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents btnGetSeed As System.Windows.Forms.Button
    Public WithEvents btnSendKey As System.Windows.Forms.Button
    Public WithEvents gboxCommand As System.Windows.Forms.GroupBox
    Public WithEvents gboxOptionsByte As System.Windows.Forms.GroupBox
    Public WithEvents gboxCommSession As System.Windows.Forms.GroupBox
    Public WithEvents gboxTesterPresent As System.Windows.Forms.GroupBox
    Public WithEvents gboxReadDTC As System.Windows.Forms.GroupBox
    Friend WithEvents gbEEDataAccess As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Radio buttons with AutoCheck that share one parent container uncheck one another. The order
    ''' of these declarations has no effect on layout or tab order.
    ''' </summary>
    Friend WithEvents optEEMap7 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap6 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap3 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap2 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap1 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap10 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap9 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap5 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap4 As System.Windows.Forms.RadioButton
    Friend WithEvents optEEMap8 As System.Windows.Forms.RadioButton
    Friend WithEvents btnEEExit As System.Windows.Forms.Button
    Friend WithEvents btnEEUpLoadFromServer As System.Windows.Forms.Button
    Friend WithEvents btnEEAbort As System.Windows.Forms.Button
    Friend WithEvents btnEEDownloadToServer As System.Windows.Forms.Button
    Friend WithEvents menuExtraFeatures As System.Windows.Forms.MenuItem
    Friend WithEvents menuLoadEEDataFile As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' FileName holds the chosen path only when ShowDialog returns DialogResult.OK.
    ''' </summary>
    Friend WithEvents OpenFileDialogEE As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnEEdebugShow As System.Windows.Forms.Button
    Friend WithEvents btnReadEE As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    ''' <summary>
    ''' The address and length arrive as text, so they must be parsed before they are used as
    ''' numbers.
    ''' </summary>
    Friend WithEvents txtEERdAddr As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtRdEELen As System.Windows.Forms.TextBox
    Friend WithEvents btnReadEERight As System.Windows.Forms.Button
    Friend WithEvents btnReadEELeft As System.Windows.Forms.Button
    Friend WithEvents btnCmpEE As System.Windows.Forms.Button
    Public WithEvents BTN_ResetKeyOffOn As System.Windows.Forms.Button
    Friend WithEvents gboxSupplierSecurityAccess As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
