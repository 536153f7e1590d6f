' Sets up the main form when it opens and saves its settings when it closes. On load, it checks
' that required files sit in the current directory, creates the work folders, and reads settings
' from a "Key: value" dat file under the user's work folder. It then builds helper objects and
' resets all six data tabs. On close, it rewrites the same dat file in the format the load routine
' parses. The flag boFormCloseWithoutSave links the two ends: CheckSystemEssential sets it when
' startup fails, so the settings file is not rewritten.
Option Explicit On

Imports MathsFormula

Imports canlibCLSNET
Imports Microsoft.Win32
Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public WithEvents BTN_ResetECU As System.Windows.Forms.Button
    ''' <summary>
    ''' Reset to False at the start of CheckSystemEssential and set to True only when a required
    ''' file is missing; Form1_FormClosed then skips saving, so a form closed before settings were
    ''' read cannot overwrite the dat file with unread defaults.
    ''' </summary>
    Private boFormCloseWithoutSave As Boolean

    ''' <summary>
    ''' Runs before FormClosed: it hides the bootloader group box and closes Form2 if it is open.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        gbBootloader.Visible = False

        ' Processes pending window messages so the hidden group box is repainted away before
        ' closing continues.
        Application.DoEvents()

        If Form2.Visible Then Form2.Close()

    End Sub

    ''' <summary>
    ''' Rewrites the dat file from scratch with one "Key: value" line per setting. Form1_Load splits
    ''' each line at its first colon and skips one character after it, so the space after each colon
    ''' here is part of the format.
    ''' </summary>
    Private Sub Form1_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If boFormCloseWithoutSave = True Then Exit Sub

        Dim b As String

        ' Dir returns an empty string when the file does not exist; an existing file is deleted,
        ' so the new file holds only the lines written below.
        If Dir(UDSDatFileName) <> "" Then
            System.IO.File.Delete(UDSDatFileName)
            Application.DoEvents()
        End If

        Dim fsDatFile = New System.IO.FileStream(UDSDatFileName, System.IO.FileMode.Create)
        Dim objWriter = New System.IO.StreamWriter(fsDatFile)

        objWriter.Write("InitFolder: " + InitFileOpenDirectory + ControlChars.CrLf)
        objWriter.Write("InitFileName: " + InitFileName + ControlChars.CrLf)
        objWriter.Write("EEFolder: " + EEFileOpenDirectory + ControlChars.CrLf)
        objWriter.Write("ScriptCmdStrOpenDirectory: " + ScriptCmdStrOpenDirectory + ControlChars.CrLf)
        objWriter.Write("ScriptCmdStrFileName: " + ScriptCmdStrFileName + ControlChars.CrLf)

        ' One folder line per data tab, indices 0 to 5, matching the six TabNHexFileFolder cases
        ' in Form1_Load.
        objWriter.Write("Tab0HexFileFolder: " + Form1_abTabLoadAscFileDir(0) + ControlChars.CrLf)
        objWriter.Write("Tab1HexFileFolder: " + Form1_abTabLoadAscFileDir(1) + ControlChars.CrLf)
        objWriter.Write("Tab2HexFileFolder: " + Form1_abTabLoadAscFileDir(2) + ControlChars.CrLf)
        objWriter.Write("Tab3HexFileFolder: " + Form1_abTabLoadAscFileDir(3) + ControlChars.CrLf)
        objWriter.Write("Tab4HexFileFolder: " + Form1_abTabLoadAscFileDir(4) + ControlChars.CrLf)
        objWriter.Write("Tab5HexFileFolder: " + Form1_abTabLoadAscFileDir(5) + ControlChars.CrLf)

        ' Str puts a leading space before non-negative numbers, so Str(3) gives " 3"; Trim removes
        ' it, and the line reads "DeviceBaudrateIdx: 3".
        b = Trim(Str(BaudrateIdx))
        objWriter.Write("DeviceBaudrateIdx: " + b + ControlChars.CrLf)

        b = Trim(Str(SamplingPointIdx))
        objWriter.Write("DeviceSamplingPointIdx: " + b + ControlChars.CrLf)

        b = Trim(Str(SJWIdx))
        objWriter.Write("DeviceSJWIdx: " + b + ControlChars.CrLf)

        ' Written only when a key DLL name is set; if the line is absent, the next load does not
        ' call LoadDLLKeyFile.
        If DLLKeyFileName <> "" Then
            objWriter.Write("DllKeyFile: " + DLLKeyFileName + ControlChars.CrLf)
        End If

        ' The literal text True or False is written because Form1_Load compares the value exactly
        ' with "True".
        If chkAutoGenKey.Checked Then
            objWriter.Write("AutoKeyGenOpt: True" + ControlChars.CrLf)
        Else
            objWriter.Write("AutoKeyGenOpt: False" + ControlChars.CrLf)
        End If

        ' Form1_Load treats any value other than "All" (here "1") as the current-segment option.
        If OptEraseAllSegment.Checked = True Then
            objWriter.Write("EraseMemoryOption: All" + ControlChars.CrLf)
        Else
            objWriter.Write("EraseMemoryOption: 1" + ControlChars.CrLf)
        End If

        objWriter.Write("BootloaderCmdSeqFileName: " + Trim(BootloaderCmdSeqFileName) + ControlChars.CrLf)
        objWriter.Write("ScriptFileSaveName: " + Trim(ScriptFileSaveName) + ControlChars.CrLf)

        ' Closing the writer flushes its buffered text and also closes the underlying FileStream;
        ' without it, the file may stay incomplete and locked.
        objWriter.Close()

    End Sub

    ''' <summary>
    ''' Startup order: check required files, fix folders and the dat path, read saved settings, show
    ''' the form, then build helper objects, CRC data, the init file, EEPROM buffers and tab data.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim tempBuf As String
        Dim sBuffer As String
        Dim sDLLKeyFileName As String
        Dim sTitle As String
        Dim found As Integer

        tempBuf = ""
        sBuffer = ""
        sDLLKeyFileName = ""
        sTitle = ""
        found = 0

        ' Close raises FormClosing and FormClosed; boFormCloseWithoutSave is already True here, so
        ' nothing is saved. Exit Sub stops the rest of the startup.
        If Not CheckSystemEssential() Then
            Close()
            Exit Sub
        End If

        RootDir = CurDir()

        ' Every path below is built from UDSWorkFolder, so this call has to run before them.
        UDS_GetWTWorkFolder()

        tempBuf = UDSWorkFolder + "\UDS-2018"

        ' Dir with the Directory attribute returns an empty string when the folder is absent, so
        ' the folder is only created when it is missing.
        If Dir(tempBuf, FileAttribute.Directory) = "" Then
            MkDir(tempBuf)
        End If

        If Dir(DLLFileOpenDirectory, FileAttribute.Directory) = "" Then
            MkDir(DLLFileOpenDirectory)
        End If

        UDSDatFileName = UDSWorkFolder + "\UDS-2018\OBRETIX-2018 UDS Utilities.dat"

        ' On first run, the dat file is seeded from a copy in the current directory, if there is
        ' one; otherwise no settings are read and the defaults set below remain.
        If System.IO.File.Exists(UDSDatFileName) = False Then
            'copy file from application folder to UDSWorkFolder    
            tempBuf = CurDir() + IO.Path.DirectorySeparatorChar + "OBRETIX-2018 UDS Utilities.dat"
            If System.IO.File.Exists(tempBuf) = True Then
                System.IO.File.Copy(tempBuf, UDSDatFileName)
            End If
        End If

        fileDeviceDataDir = UDSWorkFolder + "\Kvaser Device Data\Access Key"

        If Dir(fileDeviceDataDir, FileAttribute.Directory) = "" Then
            MkDir(fileDeviceDataDir)
        End If

        ' Defaults, replaced only if the dat file has InitFolder or EEFolder lines.
        InitFileOpenDirectory = "C:\"
        EEFileOpenDirectory = "C:\"

        InitFileSaveDirectory = UDSWorkFolder + "\UDS-2018"

        If System.IO.File.Exists(UDSDatFileName) Then

            Dim objReader = New System.IO.StreamReader(UDSDatFileName)

            Do While objReader.EndOfStream <> True
                tempBuf = objReader.ReadLine()

                ' InStr gives the 1-based position of the first colon, or 0 if there is none. A
                ' colon later in the value, as in a drive path, stays part of the value.
                found = InStr(1, tempBuf, ":", CompareMethod.Binary)

                ' The title keeps the colon. For "EEFolder: D:\x", found is 9 and sTitle is
                ' "EEFolder:".
                sTitle = Trim(Strings.Left(tempBuf, found))

                ' On an empty line, sBuffer keeps the previous value, but sTitle is then empty, so
                ' no case below uses it.
                If tempBuf = "" Then

                Else
                    ' Skips the colon and the one character after it, then trims. For "EEFolder:
                    ' D:\x" (length 14) this is Substring(10, 4), which gives "D:\x".
                    sBuffer = Trim(tempBuf.Substring(found + 1, tempBuf.Length - found - 1))
                End If

                Select Case sTitle
                    Case "InitFolder:"
                        InitFileOpenDirectory = sBuffer
                    Case "InitFileName:"
                        InitFileName = sBuffer
                    Case "EEFolder:"
                        EEFileOpenDirectory = sBuffer
                    Case "ScriptCmdStrOpenDirectory:"
                        ScriptCmdStrOpenDirectory = sBuffer
                    Case "ScriptCmdStrFileName:"
                        ScriptCmdStrFileName = sBuffer

                    Case "Tab0HexFileFolder:"
                        Form1_abTabLoadAscFileDir(0) = sBuffer
                    Case "Tab1HexFileFolder:"
                        Form1_abTabLoadAscFileDir(1) = sBuffer
                    Case "Tab2HexFileFolder:"
                        Form1_abTabLoadAscFileDir(2) = sBuffer
                    Case "Tab3HexFileFolder:"
                        Form1_abTabLoadAscFileDir(3) = sBuffer
                    Case "Tab4HexFileFolder:"
                        Form1_abTabLoadAscFileDir(4) = sBuffer
                    Case "Tab5HexFileFolder:"
                        Form1_abTabLoadAscFileDir(5) = sBuffer

                    Case "DeviceBaudrateIdx:"
                        ' Val reads leading numeric text; a value that is not numeric gives 0.
                        BaudrateIdx = Val(sBuffer)
                    Case "DeviceSamplingPointIdx:"
                        SamplingPointIdx = Val(sBuffer)
                    Case "DeviceSJWIdx:"
                        SJWIdx = Val(sBuffer)
                    Case "AutoKeyGenOpt:"

                        ' The comparison is exact, so any text other than "True" clears the
                        ' option; lblDebugAck mirrors the result.
                        If sBuffer = "True" Then
                            chkAutoGenKey.Checked = True
                            lblDebugAck.Text = "True"
                        Else
                            chkAutoGenKey.Checked = False
                            lblDebugAck.Text = "False"
                        End If

                    Case "DllKeyFile:"
                        sDLLKeyFileName = sBuffer

                        ' The key file is loaded only if it still exists and its path contains
                        ' DLLFileOpenDirectory somewhere in it.
                        If Dir(sDLLKeyFileName) <> "" Then

                            found = InStr(sDLLKeyFileName, DLLFileOpenDirectory)

                            If found <> 0 Then  'the vDLLKey is located in the same folder 
                                LoadDLLKeyFile(sDLLKeyFileName)
                            End If
                        End If

                    Case "EraseMemoryOption:"
                        ' Any value other than "All" selects the current-segment option.
                        If sBuffer = "All" Then
                            OptEraseAllSegment.Checked = True
                        Else
                            optEraseCurrentSeg.Checked = True
                        End If
                    Case "BootloaderCmdSeqFileName:"
                        BootloaderCmdSeqFileName = sBuffer

                    Case "ScriptFileSaveName:"
                        ScriptFileSaveName = sBuffer

                End Select

            Loop

            ' Closing the reader releases the file, so Form1_FormClosed can later delete and
            ' recreate it.
            objReader.Close()

        End If

        Application.DoEvents()

        ' Kvaser channels are assumed before CANCard_Setting is created below.
        isKvaserCAN = True ' as default, load kvaser channels

        AboutBox1 = New AboutBox(Me)

        ' The form is made visible before the remaining initialisation runs.
        Show()

        InitializeObject()

        frm_CanSetting = New CANCard_Setting(Me, data_layer)

        Form1_vInitCRCPolyInfo() 'first initialization

        ' Calls the menu handler directly, passing on Load's sender and event arguments.
        Menu_Open_INIT_Click(sender, e)

        ' Both EEPROM buffers start filled with FF bytes.
        frm1_vClearEEBuffer(frm1_abRdEEMemBuffer)
        frm1_vClearEEBuffer(frm1_abWrtEEMemBuffer)
        Form1_vResetallTabData()

        ' Any value other than "CRC8" or "CRC16", including an empty string, selects CRC32.
        If Form1_sCRCStartup = "CRC8" Then
            optCRC8.Checked = True
        ElseIf Form1_sCRCStartup = "CRC16" Then
            optCRC16.Checked = True
        Else
            optCRC32.Checked = True
        End If

        MenuBLExtra.Visible = False

    End Sub

    ''' <summary>
    ''' Looks for three files by relative name with Dir, so they are checked in the current
    ''' directory. The message is singular or plural by count: two missing files give "Following
    ''' files are missing...". Returns True only when none are missing; otherwise it shows the
    ''' message and sets boFormCloseWithoutSave.
    ''' </summary>
    Private Function CheckSystemEssential() As Boolean

        Dim InitFilePath As String = CurDir()
        Dim sFile As String
        Dim tempBuf As String = ""
        Dim count As Integer = 0
        boFormCloseWithoutSave = False

        sFile = "canlibCLSNET.dll"
        If Dir(sFile) = "" Then
            tempBuf = tempBuf + "... Missing system file: " + sFile + ControlChars.CrLf
            count = count + 1
        End If

        sFile = "MathsFormula.dll"
        If Dir(sFile) = "" Then
            tempBuf = tempBuf + "... Missing system file: " + sFile + ControlChars.CrLf
            count = count + 1
        End If

        sFile = "EULA Full 101101 General.rtf"
        If Dir(sFile) = "" Then
            tempBuf = tempBuf + "... Missing End User Licence Agreement: " + sFile + ControlChars.CrLf
            count = count + 1
        End If

        If tempBuf = "" Then
            Return True
        Else
            If count = 1 Then
                tempBuf = "Following file is missing from the root directory:" + ControlChars.CrLf + tempBuf + _
                  ControlChars.CrLf + ControlChars.CrLf
            Else
                tempBuf = "Following files are missing from the root directory:" + ControlChars.CrLf + tempBuf + _
                  ControlChars.CrLf + ControlChars.CrLf
            End If
            tempBuf += "Please reinstall the program or contact the supplier for assistance!"
            MsgBox(tempBuf, MsgBoxStyle.Critical, "Warning")
            boFormCloseWithoutSave = True
            Return False
        End If

    End Function

    Private Sub btnResetAllTabData_Click(sender As Object, e As EventArgs) Handles btnResetAllTabData.Click

        Form1_vResetallTabData()

    End Sub

    ''' <summary>
    ''' Returns every data tab to its starting state: it clears tab file names and flash buffer 0,
    ''' restores captions, resets each tab's data and combo box, forgets the loaded file name, and
    ''' disables the download group box.
    ''' </summary>
    Private Sub Form1_vResetallTabData()

        mFA_vClearAllTabFN()

        Flash_vResetBuffer(0)

        ' Tab 0
        TabControl1.TabPages(0).Text = "Data Tab 0"
        Form1_vDisplayTabPageInit(0)
        Form1_vTabDataReset(Form1_abTab0Data)
        Form1_vUpdateComboBoxTab(comboboxTab0, Form1_abTab0Data)
        Form1_abTabLoadAscFileName(0) = Nothing

        ' Tab 1
        TabControl1.TabPages(1).Text = "Data Tab 1"
        Form1_vDisplayTabPageInit(1)
        Form1_vTabDataReset(Form1_abTab1Data)
        Form1_vUpdateComboBoxTab(comboboxTab1, Form1_abTab1Data)
        Form1_abTabLoadAscFileName(1) = Nothing

        ' Tab 2
        TabControl1.TabPages(2).Text = "Data Tab 2"
        Form1_vDisplayTabPageInit(2)
        Form1_vTabDataReset(Form1_abTab2Data)
        Form1_vUpdateComboBoxTab(comboboxTab2, Form1_abTab2Data)
        Form1_abTabLoadAscFileName(2) = Nothing

        ' Tab 3
        TabControl1.TabPages(3).Text = "Data Tab 3"
        Form1_vDisplayTabPageInit(3)
        Form1_vTabDataReset(Form1_abTab3Data)
        Form1_vUpdateComboBoxTab(comboboxTab3, Form1_abTab3Data)
        Form1_abTabLoadAscFileName(3) = Nothing

        ' Tab 4
        TabControl1.TabPages(4).Text = "Data Tab 4"
        Form1_vDisplayTabPageInit(4)
        Form1_vTabDataReset(Form1_abTab4Data)
        Form1_vUpdateComboBoxTab(comboboxTab4, Form1_abTab4Data)
        Form1_abTabLoadAscFileName(4) = Nothing

        ' Tab 5
        TabControl1.TabPages(5).Text = "Data Tab 5"
        Form1_vDisplayTabPageInit(5)
        Form1_vTabDataReset(Form1_abTab5Data)
        Form1_vUpdateComboBoxTab(comboboxTab5, Form1_abTab5Data)
        Form1_abTabLoadAscFileName(5) = Nothing

        gbDownloadOperation.Enabled = False

    End Sub

    ''' <summary>
    ''' Row 0 is CRC8, row 1 is CRC16 and row 2 is CRC32. Column 0 holds the width in bits and
    ''' column 1 the polynomial in hex. The other columns follow the usual order of initial value,
    ''' final XOR, reflect input and reflect output; for example, CRC32 uses FFFFFFFF for both the
    ''' initial value and the final XOR and reflects both ways.
    ''' </summary>
    Private Sub Form1_vInitCRCPolyInfo()

        Form1_abCRCPolyInfo(0, 0) = "8"
        Form1_abCRCPolyInfo(0, 1) = "07"
        Form1_abCRCPolyInfo(0, 2) = "00"
        Form1_abCRCPolyInfo(0, 3) = "00"
        Form1_abCRCPolyInfo(0, 4) = "FALSE"
        Form1_abCRCPolyInfo(0, 5) = "FALSE"

        Form1_abCRCPolyInfo(1, 0) = "16"
        Form1_abCRCPolyInfo(1, 1) = "1021"
        Form1_abCRCPolyInfo(1, 2) = "FFFF"
        Form1_abCRCPolyInfo(1, 3) = "0000"
        Form1_abCRCPolyInfo(1, 4) = "FALSE"
        Form1_abCRCPolyInfo(1, 5) = "FALSE"

        Form1_abCRCPolyInfo(2, 0) = "32"
        Form1_abCRCPolyInfo(2, 1) = "04C11DB7"
        Form1_abCRCPolyInfo(2, 2) = "FFFFFFFF"
        Form1_abCRCPolyInfo(2, 3) = "FFFFFFFF"
        Form1_abCRCPolyInfo(2, 4) = "TRUE"
        Form1_abCRCPolyInfo(2, 5) = "TRUE"

    End Sub

    ''' <summary>
    ''' Collects numbered controls into lists so other code can reach them by index: 40 check boxes,
    ''' 20 text boxes, 6 combo boxes and 20 labels. Index 0 holds control number 1. Add appends, so
    ''' this is called once, from Form1_Load; a second call would add duplicates.
    ''' </summary>
    Private Sub InitializeObject()

        UDS_Diag_Comm_IsStarted = False
        UDS_Diag_CheckBox_Data.Add(CB_Options1)
        UDS_Diag_CheckBox_Data.Add(CB_Options2)
        UDS_Diag_CheckBox_Data.Add(CB_Options3)
        UDS_Diag_CheckBox_Data.Add(CB_Options4)
        UDS_Diag_CheckBox_Data.Add(CB_Options5)
        UDS_Diag_CheckBox_Data.Add(CB_Options6)
        UDS_Diag_CheckBox_Data.Add(CB_Options7)
        UDS_Diag_CheckBox_Data.Add(CB_Options8)
        UDS_Diag_CheckBox_Data.Add(CB_Options9)
        UDS_Diag_CheckBox_Data.Add(CB_Options10)
        UDS_Diag_CheckBox_Data.Add(CB_Options11)
        UDS_Diag_CheckBox_Data.Add(CB_Options12)
        UDS_Diag_CheckBox_Data.Add(CB_Options13)
        UDS_Diag_CheckBox_Data.Add(CB_Options14)
        UDS_Diag_CheckBox_Data.Add(CB_Options15)
        UDS_Diag_CheckBox_Data.Add(CB_Options16)
        UDS_Diag_CheckBox_Data.Add(CB_Options17)
        UDS_Diag_CheckBox_Data.Add(CB_Options18)
        UDS_Diag_CheckBox_Data.Add(CB_Options19)
        UDS_Diag_CheckBox_Data.Add(CB_Options20)
        UDS_Diag_CheckBox_Data.Add(CB_Options21)
        UDS_Diag_CheckBox_Data.Add(CB_Options22)
        UDS_Diag_CheckBox_Data.Add(CB_Options23)
        UDS_Diag_CheckBox_Data.Add(CB_Options24)
        UDS_Diag_CheckBox_Data.Add(CB_Options25)
        UDS_Diag_CheckBox_Data.Add(CB_Options26)
        UDS_Diag_CheckBox_Data.Add(CB_Options27)
        UDS_Diag_CheckBox_Data.Add(CB_Options28)
        UDS_Diag_CheckBox_Data.Add(CB_Options29)
        UDS_Diag_CheckBox_Data.Add(CB_Options30)
        UDS_Diag_CheckBox_Data.Add(CB_Options31)
        UDS_Diag_CheckBox_Data.Add(CB_Options32)
        UDS_Diag_CheckBox_Data.Add(CB_Options33)
        UDS_Diag_CheckBox_Data.Add(CB_Options34)
        UDS_Diag_CheckBox_Data.Add(CB_Options35)
        UDS_Diag_CheckBox_Data.Add(CB_Options36)
        UDS_Diag_CheckBox_Data.Add(CB_Options37)
        UDS_Diag_CheckBox_Data.Add(CB_Options38)
        UDS_Diag_CheckBox_Data.Add(CB_Options39)
        UDS_Diag_CheckBox_Data.Add(CB_Options40)

        UDS_Diag_Option_Data.Add(TB_Option1)
        UDS_Diag_Option_Data.Add(TB_Option2)
        UDS_Diag_Option_Data.Add(TB_Option3)
        UDS_Diag_Option_Data.Add(TB_Option4)
        UDS_Diag_Option_Data.Add(TB_Option5)
        UDS_Diag_Option_Data.Add(TB_Option6)
        UDS_Diag_Option_Data.Add(TB_Option7)
        UDS_Diag_Option_Data.Add(TB_Option8)
        UDS_Diag_Option_Data.Add(TB_Option9)
        UDS_Diag_Option_Data.Add(TB_Option10)
        UDS_Diag_Option_Data.Add(TB_Option11)
        UDS_Diag_Option_Data.Add(TB_Option12)
        UDS_Diag_Option_Data.Add(TB_Option13)
        UDS_Diag_Option_Data.Add(TB_Option14)
        UDS_Diag_Option_Data.Add(TB_Option15)
        UDS_Diag_Option_Data.Add(TB_Option16)
        UDS_Diag_Option_Data.Add(TB_Option17)
        UDS_Diag_Option_Data.Add(TB_Option18)
        UDS_Diag_Option_Data.Add(TB_Option19)
        UDS_Diag_Option_Data.Add(TB_Option20)

        UDS_Diag_ComboBox_Data.Add(ComboBox1)
        UDS_Diag_ComboBox_Data.Add(ComboBox2)
        UDS_Diag_ComboBox_Data.Add(ComboBox3)
        UDS_Diag_ComboBox_Data.Add(ComboBox4)
        UDS_Diag_ComboBox_Data.Add(ComboBox5)
        UDS_Diag_ComboBox_Data.Add(ComboBox6)

        UDS_Diag_Label.Add(LB_Data1)
        UDS_Diag_Label.Add(LB_Data2)
        UDS_Diag_Label.Add(LB_Data3)
        UDS_Diag_Label.Add(LB_Data4)
        UDS_Diag_Label.Add(LB_Data5)
        UDS_Diag_Label.Add(LB_Data6)
        UDS_Diag_Label.Add(LB_Data7)
        UDS_Diag_Label.Add(LB_Data8)
        UDS_Diag_Label.Add(LB_Data9)
        UDS_Diag_Label.Add(LB_Data10)
        UDS_Diag_Label.Add(LB_Data11)
        UDS_Diag_Label.Add(LB_Data12)
        UDS_Diag_Label.Add(LB_Data13)
        UDS_Diag_Label.Add(LB_Data14)
        UDS_Diag_Label.Add(LB_Data15)
        UDS_Diag_Label.Add(LB_Data16)
        UDS_Diag_Label.Add(LB_Data17)
        UDS_Diag_Label.Add(LB_Data18)
        UDS_Diag_Label.Add(LB_Data19)
        UDS_Diag_Label.Add(LB_Data20)

    End Sub

    ''' <summary>
    ''' Description:    Clear EEPROM buffer 
    ''' Parameter:      indicate EEPROM buffer to be cleared
    ''' Note:			None 
    ''' Date: 			2015-June-05
    ''' </summary>
    Sub frm1_vClearEEBuffer(ByVal EEBuf() As Byte)

        Dim index As Integer

        ' The array is a reference type, so although it is passed ByVal, the caller's buffer is
        ' filled with FF; an empty array leaves the loop without running.
        For index = 0 To EEBuf.Length - 1
            EEBuf(index) = &HFF
        Next

    End Sub

    ''' <summary>
    ''' Description: check if the device is online  
    ''' Parameter:   None 
    ''' Note: 		 report to RichTextBox_Result 
    ''' Date: 		 2018-April-25
    ''' </summary>
    Function frm1_boOnLineCheck() As Boolean

        'if comm channel is open with the ECUs
        If (isOnline = False) Then

            ' The offline notice goes to RichTextBox_Result before False is returned, so callers
            ' need not report it themselves.
            RichTextBox_Result.AppendText("This CAN Device is currently offline" + ControlChars.CrLf)

            ' The result is returned by assigning to the function name.
            frm1_boOnLineCheck = False
        Else
            frm1_boOnLineCheck = True
        End If

    End Function


End Class
