Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Collections
Imports System.IO 'For files
Imports System.Runtime.InteropServices  'DLL function calls

Partial Public Class Form1

    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Indexed by tab 0 to 4. The Tab4 handler uses index 4, so both arrays need at least five
    ''' elements.
    ''' </summary>
    Public Form1_abTabLoadAscFileDir() As String  'Flash file folder on each tab
    Public Form1_abTabLoadAscFileName() As String 'Flash file name on each tab

    Public DLLFileOpenDirectory As String
    Public DLLKeyFileName As String
    Public FlashHexFileFolder As String
    Public BootLoaderCmdSeqFolder As String
    Public BootloaderCmdSeqFileName As String
    Public Form1_boBLDataSizeCountFrom1 As Boolean
    Public Form1_iBLDataSizeCountFrom0_1 As Integer
    Public S19Folder As String
  
    Public TabControlTabIdx As Integer 'Tab Control Tab index (0 to 4) on Tab Leader. i.e. Bootloader, Calibration, ... for tab name and related data sets..
    Public Form1_abTab0Data(,) As Integer  'Segments' File data for up to x segments
    Public Form1_abTab1Data(,) As Integer  'Segments' File data for up to x segments
    Public Form1_abTab2Data(,) As Integer  'Segments' File data for up to x segments
    Public Form1_abTab3Data(,) As Integer  'Segments' File data for up to x segments

    Public Form1_u32NewCRC As UInt32 'New segment address data CRC
    Public Form1_u32NewSumCSum As UInt32 'New segment address data CSum

    ''' <summary>
    ''' Upper bound of the script constant tables (ScriptConstantName, ScriptConstantVal and
    ''' ScriptConstantNameOriginal).
    ''' </summary>
    Private Const nConstantSize As Integer = 31

    
#Region " Windows Form Designer generated code "

#End Region

    Private Sub btnFlashDownloadAutoXferAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFlashDownloadAutoXferAll.Click
        ' Automatic transfer always starts at segment 0. The selected tab's segment data must be
        ' copied before the command is set, so the download uses the tab on screen.
        Flash_iAutoXferAllSegmentIdx = 0 'Download to Section 0
        Form1_vCopySelectedTabData(TabControl1.SelectedIndex)
        ' 31 is the download command for the automatic transfer of all segments. The manual
        ' request, transfer and exit buttons pass 28, 29 and 30.
        Flash_vSetDownloadCmd(31)
    End Sub


    Private Sub btnFlashDownloadRequest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFlashDownloadRequest.Click
        ' Clearing this flag makes each download step wait for its own button.
        Flash_boAutoSeqDataXfer = False 'Then, flash downloading manual control is enabled..
        Flash_vSetDownloadCmd(28)
    End Sub

    Private Sub btnFlashDownloadDataXfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFlashDownloadDataXfer.Click
        Flash_boAutoSeqDataXfer = False 'Then, flash downloading manual control is enabled..
        Flash_vSetDownloadCmd(29)
        ' GetTickCount counts milliseconds since boot. Declared as Integer here, it turns negative
        ' after about 24.9 days of uptime.
        Flash_dwXferTimeStart = GetTickCount  'Start procedure one time of retry counter reset here once only..  It only resets when first time entering DataXfer procedure
    End Sub

    Private Sub btnFlashDownloadXferExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFlashDownloadXferExit.Click
        Flash_vSetDownloadCmd(30)
    End Sub

    Private Sub btnAppROMBlankCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAppROMBlankCheck.Click
        ' Blank check works on the segments of the tab shown, so they are copied first.
        Form1_vCopySelectedTabData(TabControl1.SelectedIndex)
        Flash_vSetDownloadCmd(19)
    End Sub

    Private Sub optTxIDAlt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTxIDAlt.CheckedChanged
        ' The alternate tester ID cannot stay selected while its text box is empty, so the choice
        ' falls back to the standard ID.
        If (TB_TesterTxIDAlt.Text = "") Then

            optTxIDStd.Checked = True
            Exit Sub

        End If
    End Sub

    Private Sub BTN_Save_MessToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Save_MessToClipboard.Click

    End Sub


    Private Sub UDS_GetWTWorkFolder()
        'Set up a folder to store intermediate files for building current flash file, saving temporary data files, and/or OBRETIX customer info. updating files..

        Dim sDirName As String = ""
        sDirName = "C:\ProgramData\OBRETIX"
        ' Dir returns "" when the folder is missing. MkDir creates only the last level, so the
        ' parent must already exist.
        If Dir(sDirName, FileAttribute.Directory) = "" Then
            MkDir(sDirName)           ' Make new folder.
        End If


        UDSWorkFolder = sDirName

    End Sub

    Private Function UDS_sExtractFolderName(ByVal sFN As String) As String
        'Extract last folder name in a text string..
        Dim sFolder As String
        'Extract S19 file actual folder name from dialog file name (in case the selected S19 file name has path name but we read it directly)
        Dim nIdx As Integer = Len(sFN)
        For nIdx = nIdx To 1 Step -1      'Read one character data at a time, from bottom (the file name) and trace backward to the top..
            If (Mid(sFN, nIdx, 1) = IO.Path.DirectorySeparatorChar) Then
                Exit For
            End If
        Next
        ' This keeps everything before the last backslash found by the backward scan. Example:
        ' "C:\fw\a.s19" stops at position 6 and returns "C:\fw", without the trailing backslash.
        sFolder = Mid(sFN, 1, nIdx - 1)
        UDS_sExtractFolderName = sFolder
    End Function

    Private Sub MenuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpAbout.Click
        AboutBox1.ShowDialog()
    End Sub


    Private Sub MenuHelpEULA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpEULA.Click
        License_Agreement_Dialog.ShowDialog()
    End Sub


    Private Sub btnLoadDLLKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadDLLKey.Click
        Dim sNewDLLFN As String = ""
        Dim sDLLFNOriginal As String = ""
        Dim sDLLFN As String
        Dim nPos As Integer

        OpenFileDialog1.Filter = "DLL Key file (*.DLL)|*.DLL|All file (*.*)|*.*"
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.Title = "Load UDS DLL Seed-Key Algorithm file"
        OpenFileDialog1.DefaultExt = "DLL"
        OpenFileDialog1.InitialDirectory = DLLFileOpenDirectory
        sDLLFNOriginal = DLLFileOpenDirectory
        OpenFileDialog1.FileName = ""  'Clear file name
        OpenFileDialog1.ShowDialog()

        sDLLFNOriginal = OpenFileDialog1.FileName
        If (sDLLFNOriginal = "") Then

            FileClose()
            Exit Sub

        End If

        nPos = sDLLFNOriginal.LastIndexOf(IO.Path.DirectorySeparatorChar)
        ' LastIndexOf returns -1 when there is no backslash, and Substring(0, Len) then keeps the
        ' whole name. So the Else branch is reached only for a backslash at index 0. Example:
        ' "C:\a\k.dll" gives nPos 4 and Substring(5, 5) = "k.dll".
        If (nPos <> 0) Then
            sDLLFN = sDLLFNOriginal.Substring(nPos + 1, Len(sDLLFNOriginal) - nPos - 1)
        Else
            sDLLFN = sDLLFNOriginal
        End If

        'Check if 'DLL Key File' folder exist or not..
        Dim sMessage As String
        Dim bLoop As Boolean
        bLoop = True
        ' The body runs at most once, because every branch either leaves the loop, clears bLoop or
        ' exits the Sub.
        While (bLoop)
            ' InStr returns the 1-based position, or 0 when not found. Under Option Strict Off,
            ' False compares as 0, so this branch runs when the directory text occurs nowhere in
            ' the selected path.
            If (InStr(sDLLFNOriginal, DLLFileOpenDirectory) = False) Then 'Folder path is not matching app related DLL file path

                sMessage = "Please select a folder or create a folder to save this DLL Key file !" + vbNewLine + vbNewLine

                sMessage = sMessage + "Note: Save in the path of 'C:\ProgramData\OBRETIX\UDS-2018\dll Key Files' !!"
                MsgBox(sMessage, MsgBoxStyle.Information, ".. Saving a new DLL Key File")
                'Give a pop-up dialog to ask user if create a new folder..to keep this file..
                SaveFileDialog1.Title = "... Save file to ?"
                SaveFileDialog1.DefaultExt = "DLL"
                SaveFileDialog1.FileName = sDLLFN
                SaveFileDialog1.InitialDirectory = DLLFileOpenDirectory
                SaveFileDialog1.ShowDialog()
                sNewDLLFN = SaveFileDialog1.FileName
                ' Any non-zero position counts as a match. A save target outside the key folder
                ' aborts the import without copying anything.
                If (InStr(sNewDLLFN, DLLFileOpenDirectory) <> False) Then 'Folder path is matching

                    bLoop = False
                    Exit While

                Else

                    MsgBox("Load DLL Key file operation has aborted !", MsgBoxStyle.Exclamation, "Warning")
                    Exit Sub

                End If

            Else

                sNewDLLFN = sDLLFNOriginal
                bLoop = False

            End If

        End While

        ' The name is taken again from the source path, so messages name the source file even if a
        ' different name was chosen in the save dialog.
        nPos = sDLLFNOriginal.LastIndexOf(IO.Path.DirectorySeparatorChar)
        If (nPos <> 0) Then

            sDLLFN = sDLLFNOriginal.Substring(nPos + 1, Len(sDLLFNOriginal) - nPos - 1)

        Else

            sDLLFN = sDLLFNOriginal

        End If

        ' A loaded DLL keeps its file mapped, so Windows refuses to delete or overwrite it. The
        ' current key DLL must be released before the Kill and FileCopy below, even when the same
        ' file is then reloaded.
        dllCalcKey.CalcKey_vCloseDLL() 'Inveitably, we need to close current DLL file in the app. so target file can be updated..

        Application.DoEvents()

        If InStr(sDLLFNOriginal, DLLFileOpenDirectory) = False Then
            'This file is not stored in the right UDS DLL files folder
            'Copy it to UDS DLL folder..
            If (Dir(sNewDLLFN, FileAttribute.Normal) <> "") Then

                ' Only an existing destination is tested. One that is held open stops the import
                ' so the user can delete it by hand.
                Dim Result As Boolean = IsFileOpen(New FileInfo(sNewDLLFN))

                If (Result = True) Then

                    sMessage = "File: " + sDLLFN + " is already exsit in the destination folder" + vbNewLine + vbNewLine
                    sMessage = sMessage + "Please manually delete the file in the destination folder and repeat importing this DLL Key file !"
                    nPos = MsgBox(sMessage, MsgBoxStyle.Information, "Warning")
                    Exit Sub

                Else
                    'File can delete and then replaced by a new file ?
                    Try

                        ' The old destination is removed before the copy. If this fails with an
                        ' IOException, the import stops with a message before FileCopy, leaving
                        ' the key DLL closed by the earlier call.
                        Kill(sNewDLLFN) ' Delete the destination file

                    Catch ex As System.IO.IOException
                        System.Console.WriteLine("{0}: The delete target file operation could " _
                                                 & "not be performed because the specified part of the file is locked.", ex.GetType().Name)
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Warning")

                        Exit Sub

                    End Try

                End If

            End If

            ' A file already inside the key folder is loaded in place and never copied.
            FileCopy(sDLLFNOriginal, sNewDLLFN)

        End If

        LoadDLLKeyFile(sNewDLLFN)

    End Sub

    Private Function IsFileOpen(ByVal file As FileInfo) As Boolean

        Dim stream As FileStream = Nothing
        IsFileOpen = False
        Try
            ' FileShare.None with ReadWrite succeeds only when no other handle, in this or another
            ' process, has the file open. That is what separates an in-use file from a free one.
            stream = file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            stream.Close()
        Catch ex As Exception


            If (TypeOf ex Is System.IO.IOException) AndAlso (IsFileLocked(ex) = True) Then
                'the file is unavailable because it is:
                'still being written to
                'or being processed by another thread
                'or does not exist
                IsFileOpen = True
            End If
            ' This assignment runs for every exception. So any failure to open the file
            ' exclusively, including a missing file or denied access, makes the function return
            ' True. Only a successful exclusive open returns False.
            IsFileOpen = True

        End Try

    End Function

    Private Shared Function IsFileLocked(ByVal exception As Exception) As Boolean
        ' Only the low 16 bits of the HRESULT hold the Win32 error code. For example, 0x80070020
        ' masks to 0x0020 = 32, which is a sharing violation, and 33 is a lock violation. Any
        ' other IO error returns False here.
        Dim errorCode As Integer = Marshal.GetHRForException(exception) And ((1 << 16) - 1)
        Return errorCode = 32 OrElse errorCode = 33
    End Function
    Private Sub LoadDLLKeyFile(ByVal FN As String)
        Dim nPos As Integer

        nPos = FN.LastIndexOf(IO.Path.DirectorySeparatorChar)

        If (nPos <> 0) Then

            DLLKeyFileName = FN.Substring(nPos + 1, Len(FN) - nPos - 1)

        Else

            DLLKeyFileName = FN

        End If

        'Check if DLL key file existing in 'DLL Key File' folder in App related path or not
        If (InStr(FN, DLLFileOpenDirectory) = False) Then 'no matching directory
            ' Files whose path lacks the key folder return here after DLLKeyFileName has been set
            ' to the bare name, with the label and checkbox unchanged.
            Exit Sub
        End If


        If (dllCalcKey.CalcKey_boLoadDLL(FN) = True) Then

            lblDLLKeyFile.Text = "Key File: " + DLLKeyFileName
            ' The label gets the bare name first, and after this line DLLKeyFileName holds the
            ' full path, so these two assignments must stay in this order.
            DLLKeyFileName = FN
            chkAutoGenKey.Visible = True
            Application.DoEvents()

        Else

            ' On a failed load both the folder and the file name are cleared, and automatic key
            ' generation is unchecked and hidden.
            DLLFileOpenDirectory = Nothing
            DLLKeyFileName = Nothing
            lblDLLKeyFile.Text = "Key File:  Not Loaded"
            chkAutoGenKey.Checked = False
            chkAutoGenKey.Visible = False

        End If
    End Sub

    Private Sub btnDLLTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDLLTest.Click
        DLLKeyTest32()
    End Sub

    Public Sub DisplayStr(ByVal T As String)

        RichTextBox_Result.AppendText(T + vbCrLf) 'scroll the window down - updated to append text 
        ' DoEvents repaints the log so messages show during long flash steps. Setting Font after
        ' every append keeps the whole box at 7 pt Courier New.
        Application.DoEvents() 'refresh the window 
        RichTextBox_Result.Font = New Font("Courier New", 7, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

    End Sub

    'Get a Hex data or S19 file
    Public Function mFA_sGetFileName(ByVal WinObject As Object) As String
        ' Generic file attachment dialog function.
        ' The calling routine should specify the form's FileName
        ' and FileFilter to allow the user to look for the correct file.
        ' This routine returns a string with the file name (with path).

        WinObject.Filter = mFA_sDialogFilter
        ' WinObject is late bound under Option Strict Off. The object passed in must expose
        ' Filter, Multiselect, Title, FileName and InitialDirectory at run time, as OpenFileDialog
        ' does.
        WinObject.Multiselect = False
        WinObject.Title = mFA_sDialogTitle

        ' Default settings
        WinObject.Filename = mFA_sDialogDefaultFileName  'Enter default file OR Clear default filename for saveAs dialog to destroy default
        ' The start folder is read from mFA_sDialogDefaultExt, so callers must put a folder there,
        ' not an extension.
        WinObject.InitialDirectory = mFA_sDialogDefaultExt 'Start diaglog in project folder

        ' Display the form to the user.
        WinObject.ShowDialog()
        ' With the default file name cleared, a cancelled dialog leaves FileName empty, and every
        ' caller treats "" as a cancel.
        mFA_sGetFileName = WinObject.FileName

    End Function

    Public Function Form1_sGetHexFN(ByVal S19Folder As String) As String
        Dim sHexFN As String
        Dim sFolder As String

        sFolder = S19Folder

        ' ChDir is attempted only for a folder that exists, so a stale saved folder leaves the
        ' current directory unchanged.
        If sFolder <> "" Then
            If Dir(sFolder, FileAttribute.Directory) <> "" Then
                ChDir(sFolder)
            End If
        End If

        Dim sCurrentFolder As String = CurDir()

        'Get S19 file full path and name from user selection
        mFA_sDialogTitle = "OBRETIX CRC-32 Calculator"
        mFA_sDialogFilter = "Motorola Data file (*.S19)|*.S19|Intel Hex Data file (*.Hex)|*.Hex|All file (*.*)|*.*"
        mFA_sDialogDefaultExt = "S19"
        mFA_sDialogDefaultFileName = ""
        ' This overwrites the "S19" set above. mFA_sGetFileName passes mFA_sDialogDefaultExt as
        ' the dialog's InitialDirectory, so this field must carry the start folder when the dialog
        ' opens.
        mFA_sDialogDefaultExt = S19Folder
        sHexFN = mFA_sGetFileName(OpenFileDialog1)

        Form1_sGetHexFN = sHexFN
    End Function


    Private Sub btnTab0LoadAscHexFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTab0LoadAscHexFile.Click

        '***********************************************************
        Dim S19Folder As String = Form1_abTabLoadAscFileDir(0)  'Tab0 Hex/S19 file folder
        Dim sHexFN As String
        sHexFN = Form1_sGetHexFN(S19Folder)

        ' A cancelled dialog returns "" and leaves this tab's saved folder and file name
        ' unchanged.
        If (sHexFN = "") Then
            Exit Sub
        Else
            ' The folder is remembered so the next dialog for this tab opens there.
            Form1_abTabLoadAscFileDir(0) = UDS_sExtractFolderName(sHexFN)
            Form1_abTabLoadAscFileName(0) = sHexFN
            Call Tab0LoadAscHexFile()
        End If

    End Sub


    Public Sub Tab0LoadAscHexFile()

        Dim HexFN As String = Form1_abTabLoadAscFileName(0)  'Tab0 Hex/S19 file name
        ' Comparing with vbNullString also matches "", so both an unset slot and an empty slot
        ' return here.
        If (HexFN = vbNullString) Then  'No Hex/S19 file loaded..
            Exit Sub  'Do nothing if no Hex/S19 file is selected..
        Else
            ' A file moved since it was selected returns before Tab0Reset, so the tab keeps its
            ' previous data. Past this check the reset runs before parsing, so a rejected
            ' extension or a failed load leaves the tab cleared.
            If (Dir(HexFN, FileAttribute.Normal) = "") Then 'No such file exist in the assigned folder..the file must be moved to different folder...
                Exit Sub  'Skip while loop if there is no Hex/S19 file is loaded..
            Else
                'Reset all values and checkBoxes on Tab0..
                Tab0Reset()
            End If
        End If


        Form1_abTabLoadAscFileName(0) = HexFN 'Load Combo box - File dropdown list..

        Dim nSegIdx As Integer
        Dim nSegDataSize As Integer

        Dim sDisplay As String

        Dim nSegStartAddr As Integer

        Dim nAddrRangeStart As Integer
        Dim nAddrRangeEnd As Integer
        Dim sTotalAddrRangeHashNum As String

        Dim sExtension As String

        ' Dispatch is on the last four characters, upper-cased. "fw.s19" gives ".S19" and "fw.hex"
        ' gives ".HEX", while ".s28" or a name without an extension is rejected.
        sExtension = UCase(VB.Right(HexFN, 4))

        If sExtension = ".S19" Then

            If Flash_boLoadS19File(TabControlTabIdx, HexFN) = False Then
                Exit Sub

            End If

        ElseIf sExtension = ".HEX" Then

            If Flash_boLoadIntelHexFile(TabControlTabIdx, HexFN) = False Then
                Exit Sub

            End If

        Else

            DisplayStr("Warning: Unknown file extension loaded. Operation aborted!" & vbNewLine)
            Exit Sub

        End If

        ' Rows are read as start address in column 0 and size in column 1. The first row whose
        ' start is -1 ends the list.
        Dim nMaxNumOfSegment As Integer = UBound(Flash_abScanSubSegTemp, 1)

        For nSegIdx = 0 To nMaxNumOfSegment

            If (Flash_abScanSubSegTemp(nSegIdx, 0) = -1) Then
                Exit For

            End If

            nSegStartAddr = Flash_abScanSubSegTemp(nSegIdx, 0)
            nSegDataSize = Flash_abScanSubSegTemp(nSegIdx, 1)

            ' The next line passes Form1_u32NewCRC and Form1_u32NewSumCSum, so this call must run
            ' first for each segment.
            Flash_vUpdateCSumValues(nSegStartAddr, nSegDataSize) 'Retrieve segment CRC/ChkSum data for each transmitting frame..

            Form1_vAddDataToTabBuf(Form1_abTab0Data, nSegStartAddr, nSegDataSize, Form1_u32NewCRC, Form1_u32NewSumCSum)

        Next

        ' After the loop, nSegIdx is the segment count. It is the index of the -1 row, or
        ' nMaxNumOfSegment + 1 if no terminator was found. Example: two segments followed by -1
        ' gives 2, while -1 in the first row gives 0 and nothing is shown.
        If nSegIdx <> 0 Then 'Data showing up

            ' Str puts a leading space before positive numbers, so 2 prints as " 2".
            sDisplay = "Number of segment loaded: " & Str(nSegIdx)
            DisplayStr(sDisplay)

            'Get the address range of the Hex/S19 file
            Form1_vGetCompleteAddrRange(Form1_abTab0Data, nAddrRangeStart, nAddrRangeEnd) 'nAddrRangeStart = lowest 'nAddrRangeEnd = highest address


            'Get total CRC/ChkSum for the entire address range on display
            sTotalAddrRangeHashNum = Flash_sGetTotalCRCxxCSum(nAddrRangeStart, nAddrRangeEnd)

            'Tab0 0x000000h - 0x007F09h, Total number of bytes: 32265
            If (optCRC8.Checked = True) Then

                ' The checks run in the order CRC8, CRC16, CRC32. If none of the three is checked,
                ' the label keeps its previous text.
                lblTab0CRCHashTotal.Text = "CRC8  Hash Total: " & sTotalAddrRangeHashNum & "h"

            ElseIf (optCRC16.Checked = True) Then

                lblTab0CRCHashTotal.Text = "CRC16 Hash Total: " & sTotalAddrRangeHashNum & "h"

            ElseIf (optCRC32.Checked = True) Then

                lblTab0CRCHashTotal.Text = "CRC32 Hash Total: " & sTotalAddrRangeHashNum & "h"

            End If

            'Show hex/S19 file name loaded
            Form1_vDisplayTabPageFN(0, "File: " & HexFN)
            Form1_vDisplayTabPageStartAddr(0, "Start Addr: " & nAddrRangeStart.ToString("X6") & "h")

            sDisplay = "Total Segments Range: " & nAddrRangeStart.ToString("X6") & "h - " & nAddrRangeEnd.ToString("X6") & "h"
            ' X6 pads to six hex digits, so 0x7F09 shows as "007F09h". Addresses above 0xFFFFFF
            ' print with more digits.
            ToolTipLoadHexFile.SetToolTip(Me.lblTab0CRCHashTotal, sDisplay)
            DisplayStr(sDisplay & " | " & lblTab0CRCHashTotal.Text)
            Form1_vUpdateComboBoxTab(Me.comboboxTab0, Form1_abTab0Data)  'Update comboBox on Tab0


        End If

        If (Form2.Visible = True) Then
            ' Form2 nodes are numbered from 1, so tab 0 is node 1 and tab 3 is node 4.
            Form2.Form2_vAddNodeTitle(1, HexFN)
        End If

        ' This is reached on every successful load, even when no segment was found.
        gbDownloadOperation.Enabled = True

    End Sub

    Private Sub btnTab1LoadAscHexFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTab1LoadAscHexFile.Click


        Dim S19Folder As String = Form1_abTabLoadAscFileDir(1)  'Tab1 Hex/S19 file folder
        Dim sHexFN As String
        sHexFN = Form1_sGetHexFN(S19Folder)

        If (sHexFN = "") Then
            Exit Sub
        Else
            Form1_abTabLoadAscFileDir(1) = UDS_sExtractFolderName(sHexFN)
            Form1_abTabLoadAscFileName(1) = sHexFN
            Call Tab1LoadAscHexFile()
        End If

    End Sub
    ''' <summary>
    ''' These are the same steps as Tab0LoadAscHexFile, writing to Form1_abTab1Data, comboboxTab1
    ''' and Form2 node 2.
    ''' </summary>
    Private Sub Tab1LoadAscHexFile()

        Dim HexFN As String = Form1_abTabLoadAscFileName(1) 'Tab1 Hex/S19 file name

        If (HexFN = vbNullString) Then  'No Hex/S19 file loaded..
            Exit Sub  'Do nothing if no Hex/S19 file is selected..
        Else
            If (Dir(HexFN, FileAttribute.Normal) = "") Then 'No such file exist in the assigned folder..the file must be moved to different folder...
                Exit Sub  'Skip while loop if there is no Hex/S19 file is loaded..
            Else
                'Reset all values and checkBoxes on Tab1..
                Tab1Reset()
            End If
        End If


        Form1_abTabLoadAscFileName(1) = HexFN 'Load Combo box - File dropdown list..


        Dim nSegIdx As Integer
        Dim nSegDataSize As Integer

        Dim sDisplay As String

        Dim nSegStartAddr As Integer

        Dim nAddrRangeStart As Integer
        Dim nAddrRangeEnd As Integer
        Dim sTotalAddrRangeHashNum As String

        Dim sExtension As String

        sExtension = UCase(VB.Right(HexFN, 4))

        If sExtension = ".S19" Then

            If Flash_boLoadS19File(TabControlTabIdx, HexFN) = False Then
                Exit Sub

            End If

        ElseIf sExtension = ".HEX" Then

            If Flash_boLoadIntelHexFile(TabControlTabIdx, HexFN) = False Then
                Exit Sub

            End If

        Else

            DisplayStr("Warning: Unknown file extension loaded. Operation aborted!" & vbNewLine)
            Exit Sub

        End If

        Dim nMaxNumOfSegment As Integer = UBound(Flash_abScanSubSegTemp, 1)

        For nSegIdx = 0 To nMaxNumOfSegment

            If (Flash_abScanSubSegTemp(nSegIdx, 0) = -1) Then
                Exit For

            End If

            nSegStartAddr = Flash_abScanSubSegTemp(nSegIdx, 0)
            nSegDataSize = Flash_abScanSubSegTemp(nSegIdx, 1)
            Flash_vUpdateCSumValues(nSegStartAddr, nSegDataSize) 'Retrieve segment CRC/ChkSum data for each transmitting frame..

            Form1_vAddDataToTabBuf(Form1_abTab1Data, nSegStartAddr, nSegDataSize, Form1_u32NewCRC, Form1_u32NewSumCSum)

        Next

        If nSegIdx <> 0 Then

            sDisplay = "Number of segment loaded: " & Str(nSegIdx)
            DisplayStr(sDisplay)

            'Get the address range of the Hex/S19 file
            Form1_vGetCompleteAddrRange(Form1_abTab1Data, nAddrRangeStart, nAddrRangeEnd)

            'Get total CRC/ChkSum for the entire address range on display
            sTotalAddrRangeHashNum = Flash_sGetTotalCRCxxCSum(nAddrRangeStart, nAddrRangeEnd)

            'Tab1 0x000000h - 0x007F09h, Total number of bytes: 32265
            If (optCRC8.Checked = True) Then

                lblTab1CRCHashTotal.Text = "CRC8  Hash Total: " & sTotalAddrRangeHashNum & "h"

            ElseIf (optCRC16.Checked = True) Then

                lblTab1CRCHashTotal.Text = "CRC16 Hash Total: " & sTotalAddrRangeHashNum & "h"

            ElseIf (optCRC32.Checked = True) Then

                lblTab1CRCHashTotal.Text = "CRC32 Hash Total: " & sTotalAddrRangeHashNum & "h"

            End If

            'Show hex/S19 file name loaded
            Form1_vDisplayTabPageFN(1, "File: " & HexFN)
            Form1_vDisplayTabPageStartAddr(1, "Start Addr: " & nAddrRangeStart.ToString("X6") & "h")

            sDisplay = "Segment Total Range: " & nAddrRangeStart.ToString("X6") & "h - " & nAddrRangeEnd.ToString("X6") & "h"
            ToolTipLoadHexFile.SetToolTip(Me.lblTab1CRCHashTotal, sDisplay)
            DisplayStr(sDisplay & " | " & lblTab1CRCHashTotal.Text)
            Form1_vUpdateComboBoxTab(Me.comboboxTab1, Form1_abTab1Data)  'Update comboBox on Tab1

        End If

        If (Form2.Visible = True) Then
            Form2.Form2_vAddNodeTitle(2, HexFN)
        End If

        gbDownloadOperation.Enabled = True

    End Sub

    Private Sub btnTab2LoadAscHexFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTab2LoadAscHexFile.Click

        Dim S19Folder As String = Form1_abTabLoadAscFileDir(2)  'Tab2 Hex/S19 file folder
        Dim sHexFN As String
        sHexFN = Form1_sGetHexFN(S19Folder)

        If (sHexFN = "") Then
            Exit Sub
        Else
            Form1_abTabLoadAscFileDir(2) = UDS_sExtractFolderName(sHexFN)
            Form1_abTabLoadAscFileName(2) = sHexFN
            Call Tab2LoadAscHexFile()
        End If

    End Sub
    ''' <summary>
    ''' These are the same steps as Tab0LoadAscHexFile, writing to Form1_abTab2Data, comboboxTab2
    ''' and Form2 node 3.
    ''' </summary>
    Private Sub Tab2LoadAscHexFile()

        Dim HexFN As String = Form1_abTabLoadAscFileName(2)  'Tab2 Hex/S19 file name
        If (HexFN = vbNullString) Then  'No Hex/S19 file loaded..
            Exit Sub  'Do nothing if no Hex/S19 file is selected..
        Else
            If (Dir(HexFN, FileAttribute.Normal) = "") Then 'No such file exist in the assigned folder..the file must be moved to different folder...
                Exit Sub  'Skip while loop if there is no Hex/S19 file is loaded..
            Else
                'Reset all values and checkBoxes on Tab2..
                Tab2Reset()
            End If
        End If


        Form1_abTabLoadAscFileName(2) = HexFN 'Load Combo box - File dropdown list..


        Dim nSegIdx As Integer
        Dim nSegDataSize As Integer

        Dim sDisplay As String

        Dim nSegStartAddr As Integer

        Dim nAddrRangeStart As Integer
        Dim nAddrRangeEnd As Integer
        Dim sTotalAddrRangeHashNum As String

        Dim sExtension As String


        sExtension = UCase(VB.Right(HexFN, 4))

        If sExtension = ".S19" Then

            If Flash_boLoadS19File(TabControlTabIdx, HexFN) = False Then
                Exit Sub

            End If

        ElseIf sExtension = ".HEX" Then

            If Flash_boLoadIntelHexFile(TabControlTabIdx, HexFN) = False Then
                Exit Sub

            End If

        Else

            DisplayStr("Warning: Unknown file extension loaded. Operation aborted!" & vbNewLine)
            Exit Sub

        End If

        Dim nMaxNumOfSegment As Integer = UBound(Flash_abScanSubSegTemp, 1)

        For nSegIdx = 0 To nMaxNumOfSegment

            If (Flash_abScanSubSegTemp(nSegIdx, 0) = -1) Then
                Exit For

            End If

            nSegStartAddr = Flash_abScanSubSegTemp(nSegIdx, 0)
            nSegDataSize = Flash_abScanSubSegTemp(nSegIdx, 1)
            Flash_vUpdateCSumValues(nSegStartAddr, nSegDataSize) 'Retrieve segment CRC/ChkSum data for each transmitting frame..

            Form1_vAddDataToTabBuf(Form1_abTab2Data, nSegStartAddr, nSegDataSize, Form1_u32NewCRC, Form1_u32NewSumCSum)

        Next

        If nSegIdx <> 0 Then 'Data showing up

            sDisplay = "Number of segment loaded: " & Str(nSegIdx)
            DisplayStr(sDisplay)

            'Get the address range of the Hex/S19 file
            Form1_vGetCompleteAddrRange(Form1_abTab2Data, nAddrRangeStart, nAddrRangeEnd)

            'Get total CRC/ChkSum for the entire address range on display
            sTotalAddrRangeHashNum = Flash_sGetTotalCRCxxCSum(nAddrRangeStart, nAddrRangeEnd)

            'Tab2 0x000000h - 0x007F09h, Total number of bytes: 32265
            If (optCRC8.Checked = True) Then

                lblTab2CRCHashTotal.Text = "CRC8  Hash Total: " & sTotalAddrRangeHashNum & "h"

            ElseIf (optCRC16.Checked = True) Then

                lblTab2CRCHashTotal.Text = "CRC16 Hash Total: " & sTotalAddrRangeHashNum & "h"

            ElseIf (optCRC32.Checked = True) Then

                lblTab2CRCHashTotal.Text = "CRC32 Hash Total: " & sTotalAddrRangeHashNum & "h"

            End If

            'Show hex/S19 file name loaded
            Form1_vDisplayTabPageFN(2, "File: " & HexFN)
            Form1_vDisplayTabPageStartAddr(2, "Start Addr: " & nAddrRangeStart.ToString("X6") & "h")
            sDisplay = "Segment Total Range: " & nAddrRangeStart.ToString("X6") & "h - " & nAddrRangeEnd.ToString("X6") & "h"
            ToolTipLoadHexFile.SetToolTip(Me.lblTab2CRCHashTotal, sDisplay)
            DisplayStr(sDisplay & " | " & lblTab2CRCHashTotal.Text)

            Form1_vUpdateComboBoxTab(Me.comboboxTab2, Form1_abTab2Data)  'Update comboBox on Tab2


        End If

        If (Form2.Visible = True) Then
            Form2.Form2_vAddNodeTitle(3, HexFN)
        End If

        gbDownloadOperation.Enabled = True

    End Sub

    Private Sub btnTab3LoadAscHexFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTab3LoadAscHexFile.Click

        Dim S19Folder As String = Form1_abTabLoadAscFileDir(3)  'Tab3 Hex/S19 file folder
        Dim sHexFN As String
        sHexFN = Form1_sGetHexFN(S19Folder)

        If (sHexFN = "") Then
            Exit Sub
        Else
            Form1_abTabLoadAscFileDir(3) = UDS_sExtractFolderName(sHexFN)
            Form1_abTabLoadAscFileName(3) = sHexFN
            Call Tab3LoadAscHexFile()
        End If

    End Sub
    ''' <summary>
    ''' These are the same steps as Tab0LoadAscHexFile, writing to Form1_abTab3Data, comboboxTab3
    ''' and Form2 node 4.
    ''' </summary>
    Private Sub Tab3LoadAscHexFile()


        Dim HexFN As String = Form1_abTabLoadAscFileName(3)  'Tab3 Hex/S19 file name
        If (HexFN = vbNullString) Then  'No Hex/S19 file loaded..
            Exit Sub  'Do nothing if no Hex/S19 file is selected..
        Else
            If (Dir(HexFN, FileAttribute.Normal) = "") Then 'No such file exist in the assigned folder..the file must be moved to different folder...
                Exit Sub  'Skip while loop if there is no Hex/S19 file is loaded..
            Else
                'Reset all values and checkBoxes on Tab3..
                Tab3Reset()
            End If
        End If


        Form1_abTabLoadAscFileName(3) = HexFN 'Load Combo box - File dropdown list..

        Dim nSegIdx As Integer
        Dim nSegDataSize As Integer

        Dim sDisplay As String

        Dim nSegStartAddr As Integer

        Dim nAddrRangeStart As Integer
        Dim nAddrRangeEnd As Integer
        Dim sTotalAddrRangeHashNum As String

        Dim sExtension As String


        sExtension = UCase(VB.Right(HexFN, 4))

        If sExtension = ".S19" Then

            If Flash_boLoadS19File(TabControlTabIdx, HexFN) = False Then
                Exit Sub

            End If

        ElseIf sExtension = ".HEX" Then

            If Flash_boLoadIntelHexFile(TabControlTabIdx, HexFN) = False Then
                Exit Sub

            End If

        Else

            DisplayStr("Warning: Unknown file extension loaded. Operation aborted!" & vbNewLine)
            Exit Sub

        End If

        Dim nMaxNumOfSegment As Integer

        nMaxNumOfSegment = UBound(Flash_abScanSubSegTemp, 1)

        For nSegIdx = 0 To nMaxNumOfSegment

            If (Flash_abScanSubSegTemp(nSegIdx, 0) = -1) Then
                Exit For

            End If

            nSegStartAddr = Flash_abScanSubSegTemp(nSegIdx, 0)
            nSegDataSize = Flash_abScanSubSegTemp(nSegIdx, 1)
            Flash_vUpdateCSumValues(nSegStartAddr, nSegDataSize) 'Retrieve segment CRC/ChkSum data for each transmitting frame..

            Form1_vAddDataToTabBuf(Form1_abTab3Data, nSegStartAddr, nSegDataSize, Form1_u32NewCRC, Form1_u32NewSumCSum)

        Next

        If nSegIdx <> 0 Then 'Data showing up

            sDisplay = "Number of segment(s) loaded: " & Str(nSegIdx)
            DisplayStr(sDisplay)

            'Get the address range of the Hex/S19 file
            Form1_vGetCompleteAddrRange(Form1_abTab3Data, nAddrRangeStart, nAddrRangeEnd)

            'Get total CRC/ChkSum for the entire address range on display
            sTotalAddrRangeHashNum = Flash_sGetTotalCRCxxCSum(nAddrRangeStart, nAddrRangeEnd)

            'Tab3 0x000000h - 0x007F09h, Total number of bytes: 32265
            If (optCRC8.Checked = True) Then

                lblTab3CRCHashTotal.Text = "CRC8  Hash Total: " & sTotalAddrRangeHashNum & "h"

            ElseIf (optCRC16.Checked = True) Then

                lblTab3CRCHashTotal.Text = "CRC16 Hash Total: " & sTotalAddrRangeHashNum & "h"

            ElseIf (optCRC32.Checked = True) Then

                lblTab3CRCHashTotal.Text = "CRC32 Hash Total: " & sTotalAddrRangeHashNum & "h"

            End If

            'Show hex/S19 file name loaded
            Form1_vDisplayTabPageFN(3, "File: " & HexFN)
            Form1_vDisplayTabPageStartAddr(3, "Start Addr: " & nAddrRangeStart.ToString("X6") & "h")

            sDisplay = "Total Segment Range: " & nAddrRangeStart.ToString("X6") & "h - " & nAddrRangeEnd.ToString("X6") & "h"
            ToolTipLoadHexFile.SetToolTip(Me.lblTab3CRCHashTotal, sDisplay)
            DisplayStr(sDisplay & " | " & lblTab3CRCHashTotal.Text)

            Form1_vUpdateComboBoxTab(Me.comboboxTab3, Form1_abTab3Data)  'Update comboBox on Tab3

        End If

        If (Form2.Visible = True) Then
            Form2.Form2_vAddNodeTitle(4, HexFN)
        End If

        gbDownloadOperation.Enabled = True

    End Sub

    Private Sub btnTab4LoadAscHexFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTab4LoadAscHexFile.Click

        Dim S19Folder As String = Form1_abTabLoadAscFileDir(4)  'Tab4 Hex/S19 file folder
        Dim sHexFN As String
        sHexFN = Form1_sGetHexFN(S19Folder)

        ' Comparing with vbNullString also matches "", so a cancelled dialog returns here.
        If (sHexFN = vbNullString) Then
            Exit Sub
        Else
            Form1_abTabLoadAscFileDir(4) = UDS_sExtractFolderName(sHexFN)
            Form1_abTabLoadAscFileName(4) = sHexFN
            Call Tab4LoadAscHexFile()
        End If



    End Sub

End Class
