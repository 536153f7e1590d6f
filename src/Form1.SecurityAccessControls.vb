Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets handlers bind to these fields through Handles clauses. Assigning a different
    ''' control to a field moves those handlers onto the new instance.
    ''' </summary>
    Friend WithEvents MenuHelpAbout As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Each field here has no initializer, so it stays Nothing until other code of Form1 assigns a
    ''' control to it; reading a property such as Text before that throws a NullReferenceException.
    ''' </summary>
    Friend WithEvents lblDLLKeyFile As System.Windows.Forms.Label
    ''' <summary>
    ''' Declared Public rather than Friend, so code outside this assembly can reach this button.
    ''' </summary>
    Public WithEvents btnLoadDLLKey As System.Windows.Forms.Button
    ''' <summary>
    ''' SaveFileDialog1 is a component rather than a control, yet WithEvents still applies, because
    ''' it only requires a type that raises events. ShowDialog returns DialogResult.OK only when the
    ''' user confirms, so FileName should be read only after that result.
    ''' </summary>
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' SelectedIndex of a ComboBox is -1 while no item is chosen, so code reading comboSeedType
    ''' must handle that case before it indexes into Items.
    ''' </summary>
    Friend WithEvents comboSeedType As System.Windows.Forms.ComboBox
    Friend WithEvents btnDLLTest As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    ''' <summary>
    ''' txtSeed and txtKey give their contents only as strings through Text. Any numeric or byte use
    ''' needs explicit parsing, which can fail on malformed input.
    ''' </summary>
    Friend WithEvents txtSeed As System.Windows.Forms.TextBox
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Public like btnLoadDLLKey, so it is reachable from outside this assembly.
    ''' </summary>
    Public WithEvents BTN_Read_DTC_Count As System.Windows.Forms.Button
    ''' <summary>
    ''' RadioButtons with the default AutoCheck clear each other only when they share one parent
    ''' container. Which parent optCRC32 and optCRC16 get is set where they are added to a Controls
    ''' collection, not by this declaration.
    ''' </summary>
    Friend WithEvents optCRC32 As System.Windows.Forms.RadioButton
    Friend WithEvents optCRC16 As System.Windows.Forms.RadioButton
    Friend WithEvents txtboxFinalCRCxxXor As System.Windows.Forms.TextBox
    Friend WithEvents txtboxInitValue As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    ''' <summary>
    ''' chkboxRevCRCResultB4Xor and chkboxReverseDataIn report their state through Checked, a
    ''' Boolean. CheckedChanged fires on every toggle, including changes made from code, so a
    ''' handler bound to it also runs during programmatic setup.
    ''' </summary>
    Friend WithEvents chkboxRevCRCResultB4Xor As System.Windows.Forms.CheckBox
    Friend WithEvents chkboxReverseDataIn As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtboxCRCxxPoly As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Because Form1 is Partial, every field here shares one member space with the other Form1
    ''' files, so a new control name must not clash with a member declared in any of them.
    ''' </summary>
    Friend WithEvents btnDebugDisplayInfo As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnDownloadAuto As System.Windows.Forms.Button
    ''' <summary>
    ''' Pages reach TabControl1 only through its TabPages collection, and SelectedIndex follows that
    ''' collection's order, not the order of these declarations.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    ''' <summary>
    ''' TabPage0 through TabPage5 each repeat one set of seven controls: a reset button, a combo
    ''' box, a load button, and four labels for data file, start address, CRC and byte sum. A new
    ''' tab should declare all seven with the same TabN naming to keep the pattern.
    ''' </summary>
    Friend WithEvents TabPage0 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' btnDebugCSum is declared among the tab 0 controls, but declaration order sets no parent. It
    ''' appears in whichever container's Controls collection it is added to.
    ''' </summary>
    Friend WithEvents btnDebugCSum As System.Windows.Forms.Button
    Friend WithEvents btnTab0Reset As System.Windows.Forms.Button
    Friend WithEvents comboboxTab0 As System.Windows.Forms.ComboBox
    Friend WithEvents btnTab0LoadAscHexFile As System.Windows.Forms.Button
    Friend WithEvents lblTab0S19DataFile As System.Windows.Forms.Label
    Friend WithEvents lblTab0S19StartAddr As System.Windows.Forms.Label
    Friend WithEvents lblTab0CRCHash As System.Windows.Forms.Label
    Friend WithEvents lblTab0ByteSumChksum As System.Windows.Forms.Label
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btnTab1Reset As System.Windows.Forms.Button
    Friend WithEvents comboboxTab1 As System.Windows.Forms.ComboBox
    Friend WithEvents btnTab1LoadAscHexFile As System.Windows.Forms.Button
    Friend WithEvents lblTab1S19DataFile As System.Windows.Forms.Label
    Friend WithEvents lblTab1S19StartAddr As System.Windows.Forms.Label
    Friend WithEvents lblTab1CRCHash As System.Windows.Forms.Label
    Friend WithEvents lblTab1ByteSumChksum As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnTab2Reset As System.Windows.Forms.Button
    Friend WithEvents comboboxTab2 As System.Windows.Forms.ComboBox
    Friend WithEvents btnTab2LoadAscHexFile As System.Windows.Forms.Button
    Friend WithEvents lblTab2S19DataFile As System.Windows.Forms.Label
    Friend WithEvents lblTab2S19StartAddr As System.Windows.Forms.Label
    Friend WithEvents lblTab2CRCHash As System.Windows.Forms.Label
    Friend WithEvents lblTab2ByteSumChksum As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents btnTab3Reset As System.Windows.Forms.Button
    Friend WithEvents comboboxTab3 As System.Windows.Forms.ComboBox
    Friend WithEvents btnTab3LoadAscHexFile As System.Windows.Forms.Button
    Friend WithEvents lblTab3S19DataFile As System.Windows.Forms.Label
    Friend WithEvents lblTab3S19StartAddr As System.Windows.Forms.Label
    Friend WithEvents lblTab3CRCHash As System.Windows.Forms.Label
    Friend WithEvents lblTab3ByteSumChksum As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents btnTab4Reset As System.Windows.Forms.Button
    Friend WithEvents comboboxTab4 As System.Windows.Forms.ComboBox
    Friend WithEvents btnTab4LoadAscHexFile As System.Windows.Forms.Button
    Friend WithEvents lblTab4S19DataFile As System.Windows.Forms.Label
    Friend WithEvents lblTab4S19StartAddr As System.Windows.Forms.Label
    Friend WithEvents lblTab4CRCHash As System.Windows.Forms.Label
    Friend WithEvents lblTab4ByteSumChksum As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents btnTab5Reset As System.Windows.Forms.Button
    Friend WithEvents comboboxTab5 As System.Windows.Forms.ComboBox
    Friend WithEvents btnTab5LoadAscHexFile As System.Windows.Forms.Button
    Friend WithEvents lblTab5S19DataFile As System.Windows.Forms.Label
    Friend WithEvents lblTab5S19StartAddr As System.Windows.Forms.Label
    Friend WithEvents lblTab5CRCHash As System.Windows.Forms.Label
    Friend WithEvents lblTab5ByteSumChksum As System.Windows.Forms.Label
    ''' <summary>
    ''' GroupBox3, like GroupBox2, is a container, so hiding or disabling it also hides or disables
    ''' every control added to its Controls collection.
    ''' </summary>
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
End Class
