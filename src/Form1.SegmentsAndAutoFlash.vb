' Handles segment display and CRC setup for the download tabs, and drives an automatic flash
' sequence. Form1_vCopySelectedTabData picks a tab's segment table, which holds up to 20 rows and
' ends at a -1 in column 0. It also parses that tab's total-CRC label and fills the address span
' through Form1_vGetTabTotalRange. For auto-flash, frm1_vInitAutoCmdBuffer must run first. Each
' later frm1_iGetAutoCmd call then walks the command titles tab by tab, skips titles whose node in
' Form2's tree is unchecked, and maps the title found to a download command code. The remaining
' helpers turn a space-separated hex response into text according to a V$>, N$> or D$> format
' string, and start a log file with a descriptive header.
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '2022AUG27 - script auto debug mode
    Dim frm1_abFlashAutoCommands(,) As String 'command title
    ''' <summary>
    ''' Both arrays are set by frm1_vInitAutoCmdBuffer. The command array is indexed (title index,
    ''' command index): title 0 is startup, 1 to 6 map to download tabs 0 to 5, and 7 is the ending
    ''' tab. An empty title ends that tab's list.
    ''' </summary>
    Dim frm1_abFlashAutoTabTitle(,) As String 'tab title
    Public frm1_iFlashTabTitleIdx As Integer
    ''' <summary>
    ''' Index of the command last returned within the current title. The &amp;HFF set at init makes
    ''' the next frm1_iGetAutoCmd call restart at 0.
    ''' </summary>
    Public frm1_iFlashTabCmdIdx As Integer
    ''' <summary>
    ''' Set True by frm1_vInitAutoCmdBuffer; nothing in this file clears it.
    ''' </summary>
    Public frm1_boFlashAutoCmdActive As Boolean
    ''' <summary>
    ''' This field and ScriptCmdStrFileName are only written into the log header here.
    ''' </summary>
    Public ScriptCmdStrOpenDirectory As String 'CL tab
    Public ScriptCmdStrFileName As String 'CL tab
    ''' <summary>
    ''' Full path of the last log file chosen in the save dialog; it seeds that dialog's folder and
    ''' name next time, and the current directory is used while it is empty.
    ''' </summary>
    Public ScriptFileSaveName As String '2022FEB02 - for log file saving
    ''' <summary>
    ''' Shares one of the per-tab tables, since array assignment copies the reference. Per row:
    ''' column 0 is -1 to end the list, column 1 is the start address, column 2 the end address,
    ''' column 3 is shown as X4 and column 4 is the CRC. Row 0 column 0 is also read as the CRC
    ''' type.
    ''' </summary>
    Public Form1_abTabDataSelected(,) As Integer 'selected tab data
    'download tab 1 data
    'download tab 2 data
    'download tab 3 data
    'download tab 4 data
    Public Form1_abTab4Data(,) As Integer '2022MAR30
    'download tab 5 data
    Public Form1_abTab5Data(,) As Integer '2022MAR30
    ''' <summary>
    ''' Written by Form1_vGetTabTotalRange; with an empty table they stay -1 and 0.
    ''' </summary>
    Public Form1_iTabPageAddrStart As Integer
    Public Form1_iTabPageAddrEnd As Integer
    ''' <summary>
    ''' Parsed as hex from the selected tab's CRC total label.
    ''' </summary>
    Public Form1_iTabPageTotalCRC As Integer
    Public Form1_iTabPageCRCType As Integer
    ''' <summary>
    ''' Rows 0, 1 and 2 serve the CRC8, CRC16 and CRC32 options. Columns 1 to 3 hold the polynomial,
    ''' initial value and final XOR text, and columns 4 and 5 hold flags compared with the exact
    ''' text "TRUE".
    ''' </summary>
    Public Form1_abCRCPolyInfo(,) As String
    Public Form1_sCRCStartup As String

    ''' <summary>
    ''' The code is readable only while the label is held down; MouseUp masks it again with '*'.
    ''' </summary>
    Private Sub lblSupplierAccessCodeView_MouseDown(sender As Object, e As MouseEventArgs) Handles lblSupplierAccessCodeView.MouseDown
        txtSupplierAccessCode.PasswordChar = ""
    End Sub

    Private Sub lblSupplierAccessCodeView_MouseUp(sender As Object, e As MouseEventArgs) Handles lblSupplierAccessCodeView.MouseUp
        txtSupplierAccessCode.PasswordChar = "*"
    End Sub
    ''' <summary>
    ''' CheckedChanged also fires on the option being cleared, so only the newly checked one loads
    ''' its row. Any flag text other than upper-case "TRUE", even "true", unchecks the box.
    ''' </summary>
    Private Sub optCRC8_CheckedChanged(sender As Object, e As EventArgs) Handles optCRC8.CheckedChanged
        '2022AUG06
        If optCRC8.Checked Then
            txtboxCRCxxPoly.Text = Form1_abCRCPolyInfo(0, 1)
            txtboxInitValue.Text = Form1_abCRCPolyInfo(0, 2)
            txtboxFinalCRCxxXor.Text = Form1_abCRCPolyInfo(0, 3)
            If Form1_abCRCPolyInfo(0, 4) = "TRUE" Then
                chkboxReverseDataIn.Checked = True
            Else
                chkboxReverseDataIn.Checked = False
            End If
            If Form1_abCRCPolyInfo(0, 5) = "TRUE" Then
                chkboxRevCRCResultB4Xor.Checked = True
            Else
                chkboxRevCRCResultB4Xor.Checked = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same loading as the CRC8 handler, from row 1.
    ''' </summary>
    Private Sub optCRC16_CheckedChanged(sender As Object, e As EventArgs) Handles optCRC16.CheckedChanged
        '2022AUG06
        If optCRC16.Checked Then
            txtboxCRCxxPoly.Text = Form1_abCRCPolyInfo(1, 1)
            txtboxInitValue.Text = Form1_abCRCPolyInfo(1, 2)
            txtboxFinalCRCxxXor.Text = Form1_abCRCPolyInfo(1, 3)
            If Form1_abCRCPolyInfo(1, 4) = "TRUE" Then
                chkboxReverseDataIn.Checked = True
            Else
                chkboxReverseDataIn.Checked = False
            End If
            If Form1_abCRCPolyInfo(1, 5) = "TRUE" Then
                chkboxRevCRCResultB4Xor.Checked = True
            Else
                chkboxRevCRCResultB4Xor.Checked = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same loading as the CRC8 handler, from row 2.
    ''' </summary>
    Private Sub optCRC32_CheckedChanged(sender As Object, e As EventArgs) Handles optCRC32.CheckedChanged
        '2022AUG06
        If optCRC32.Checked Then
            txtboxCRCxxPoly.Text = Form1_abCRCPolyInfo(2, 1)
            txtboxInitValue.Text = Form1_abCRCPolyInfo(2, 2)
            txtboxFinalCRCxxXor.Text = Form1_abCRCPolyInfo(2, 3)
            If Form1_abCRCPolyInfo(2, 4) = "TRUE" Then
                chkboxReverseDataIn.Checked = True
            Else
                chkboxReverseDataIn.Checked = False
            End If
            If Form1_abCRCPolyInfo(2, 5) = "TRUE" Then
                chkboxRevCRCResultB4Xor.Checked = True
            Else
                chkboxRevCRCResultB4Xor.Checked = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Pads to 8 digits, keeps the rightmost 8, then drops one leading "0000" or else one "00".
    ''' "1A2B" becomes "00001A2B" and then "1A2B", while "12345" becomes "00012345" and then
    ''' "012345". Input longer than 8 characters loses its left part, and the result is never
    ''' shorter than 4 characters.
    ''' </summary>
    Public Sub Form1_vRemoveLeading00(ByRef T As String)
        '2022jun04 - remove multiple leading 00s
        T = "00000000" + T
        T = Microsoft.VisualBasic.Right(T, 8)
        If Microsoft.VisualBasic.Mid(T, 1, 4) = "0000" Then
            'remove 1 more leading 00
            T = Microsoft.VisualBasic.Mid(T, 5, Len(T) - 4)
        ElseIf Microsoft.VisualBasic.Mid(T, 1, 2) = "00" Then
            'remove 1 more 
            T = Microsoft.VisualBasic.Mid(T, 3, Len(T) - 2)
        End If
    End Sub
    ''' <summary>
    ''' Picks a format width from the value: &amp;HFFFF gives X4, &amp;H12345 gives X6 and
    ''' &amp;H1000000 gives X8. Negative values take the X4 branch.
    ''' </summary>
    Public Function Form1_sGetHexLenFormat(ByVal v As Integer) As String
        Dim s As String
        If v < &H10000 Then
            s = "X4"
        ElseIf v < &H1000000 Then
            s = "X6"
        Else
            s = "X8"
        End If
        Return s
    End Function
    Private Sub MenuBLShowBootloaderPanel_Click(sender As Object, e As EventArgs) Handles MenuBLShowBootloaderPanel.Click
        ShowBootloaderPanel()
        Form2.Activate()
        Form2.Show()
    End Sub
    ''' <summary>
    ''' Calls the segment refresh with first argument 1, then 0, then refreshes the selected combo's
    ''' data, then 1 again. x1 and x2 start at 0 and are passed ByRef, so later calls see any values
    ''' earlier calls leave.
    ''' </summary>
    Private Sub MenuBLSendAllSegments_Click(sender As Object, e As EventArgs) Handles MenuBLSendAllSegments.Click
        '2021jan15 - menu button 
        Dim x1 As Integer
        Dim x2 As Integer
        Flash_vDebugRefreshSeg(1, x1, x2)
        Flash_vDebugRefreshSeg(0, x1, x2)
        Form1_vRefreshSelectedSegData()
        Flash_vDebugRefreshSeg(1, x1, x2)
    End Sub
    ''' <summary>
    ''' Prints one line per row until a -1 marker, e.g. row {1, &amp;H10000, &amp;H1FFFF, &amp;H10,
    ''' &amp;H12345678} gives "Seg 0: 1, 010000-01FFFF (0010), CRC=12345678".
    ''' </summary>
    Private Sub ListSegInfo(ByVal abTabData(,) As Integer, ByVal CRCTotal As String)
        '2022mar29 - create this sub
        Dim i As Integer
        Dim k As Integer
        Dim sTemp As String
        Dim s As String
        Dim cSplitter() As Char
        ReDim cSplitter(0)
        cSplitter(0) = ":"
        ' CRCTotal must contain a colon, because the text after the first one is taken as the
        ' total.
        s = Trim(CRCTotal.Split(cSplitter)(1))
        For i = 0 To 19
            k = abTabData(i, 0)
            If k = -1 Then
                Exit For
            End If
            sTemp = "Seg " + Trim(Str(i)) + ":" + Str(k) + ", "
            sTemp = sTemp + abTabData(i, 1).ToString("X6") + "-"
            sTemp = sTemp + abTabData(i, 2).ToString("X6") + " ("
            sTemp = sTemp + abTabData(i, 3).ToString("X4") + "), CRC="
            sTemp = sTemp + abTabData(i, 4).ToString("X8")
            DisplayStr(sTemp)
        Next
        ' After the loop, i is the row count: the marker's index when found, or 20 when all rows
        ' are used.
        If i <> 0 Then
            sTemp = "CRC for all segment=" + s
            DisplayStr(sTemp)
        End If
        DisplayStr("Number of Segment: " + Str(i))
    End Sub
    ''' <summary>
    ''' Points Form1_abTabDataSelected at tab TabIdx's table and reads its CRC label.
    ''' Frm1_iGetAutoCmd calls it with the title index minus 1, and the selected table's row 0 feeds
    ''' the CRC type.
    ''' </summary>
    Public Sub Form1_vCopySelectedTabData(ByVal TabIdx As Integer)
        '2022MAR29 - created
        Dim sCRCInfo As String
        Dim sCRCValue As String
        sCRCInfo = ""
        sCRCValue = ""
        Select Case TabIdx
            Case 0
                Form1_abTabDataSelected = Form1_abTab0Data
                sCRCInfo = lblTab0CRCHashTotal.Text
            Case 1
                Form1_abTabDataSelected = Form1_abTab1Data
                sCRCInfo = lblTab1CRCHashTotal.Text
            Case 2
                Form1_abTabDataSelected = Form1_abTab2Data
                sCRCInfo = lblTab2CRCHashTotal.Text
            Case 3
                Form1_abTabDataSelected = Form1_abTab3Data
                sCRCInfo = lblTab3CRCHashTotal.Text
            Case 4
                Form1_abTabDataSelected = Form1_abTab4Data
                sCRCInfo = lblTab4CRCHashTotal.Text
            Case 5
                Form1_abTabDataSelected = Form1_abTab5Data
                sCRCInfo = lblTab5CRCHashTotal.Text
        End Select
        ' An empty label stops here after the table is already switched, so the CRC type, total
        ' and range keep their earlier values.
        If sCRCInfo = "" Then
            Exit Sub
        End If
        Dim cSplitter() As Char
        ReDim cSplitter(0)
        cSplitter(0) = ":"
        ' The label needs a colon here; a non-empty label without one makes the index 1 lookup
        ' fail.
        sCRCValue = Trim(sCRCInfo.Split(cSplitter)(1))
        Form1_iTabPageCRCType = Form1_abTabDataSelected(0, 0)
        ' "N/A" in any case leaves the total and range unchanged. Only lower-case 'h' is stripped,
        ' so "1A2Bh" parses as &H1A2B.
        If (sCRCValue <> "") And (UCase(sCRCValue) <> "N/A") Then
            sCRCValue = sCRCValue.Replace("h", "")
            Form1_iTabPageTotalCRC = Convert.ToInt32(sCRCValue, 16)
            Call Form1_vGetTabTotalRange(Form1_iTabPageAddrStart, Form1_iTabPageAddrEnd)
        End If
    End Sub
    ''' <summary>
    ''' Scans rows until the -1 marker and returns the lowest column 1 and highest column 2.
    ''' Comparisons use Long values masked with Flash_l32bitMasked, while the outputs keep the raw
    ''' Integer column values.
    ''' </summary>
    Public Sub Form1_vGetTabTotalRange(ByRef AddrStart As Integer, ByRef AddrEnd As Integer)
        Dim i As Integer
        Dim Data1 As Integer
        Dim AddrS As Long
        Dim AddrE As Long
        Dim AddrTemp As Long
        AddrStart = -1
        AddrEnd = 0
        ' -1 widened to Long has all bits set, so AddrS starts equal to Flash_l32bitMasked itself,
        ' and any masked start below it replaces it.
        AddrS = AddrStart And Flash_l32bitMasked
        AddrE = AddrEnd And Flash_l32bitMasked
        For i = 0 To 19
            Data1 = Form1_abTabDataSelected(i, 0)
            If Data1 = -1 Then
                Exit Sub
            End If
            AddrTemp = Form1_abTabDataSelected(i, 1) And Flash_l32bitMasked
            If AddrTemp < AddrS Then
                AddrStart = Form1_abTabDataSelected(i, 1)
                AddrS = AddrTemp
            End If
            AddrTemp = Form1_abTabDataSelected(i, 2) And Flash_l32bitMasked
            If AddrTemp > AddrE Then
                AddrEnd = Form1_abTabDataSelected(i, 2)
                AddrE = AddrTemp
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the chosen combo index of the active tab: -1 when nothing is selected, and 0 when
    ''' the tab index is outside 0 to 5.
    ''' </summary>
    Public Function Form1_iGetCurrentSegIdx() As Integer
        Dim iData As Integer
        Select Case TabControl1.SelectedIndex
            Case 0
                iData = comboboxTab0.SelectedIndex
            Case 1
                iData = comboboxTab1.SelectedIndex
            Case 2
                iData = comboboxTab2.SelectedIndex
            Case 3
                iData = comboboxTab3.SelectedIndex
            Case 4
                iData = comboboxTab4.SelectedIndex
            Case 5
                iData = comboboxTab5.SelectedIndex
        End Select
        Form1_iGetCurrentSegIdx = iData
    End Function
    ''' <summary>
    ''' Tab indexes outside 0 to 5 do nothing.
    ''' </summary>
    Public Sub Form1_vRefreshSelectedSegData()
        'this will refresh the CRC value for the selected seg
        Select Case TabControl1.SelectedIndex
            Case 0
                Call Form1_vRefreshSelectedComboData(0)
            Case 1
                Call Form1_vRefreshSelectedComboData(1)
            Case 2
                Call Form1_vRefreshSelectedComboData(2)
            Case 3
                Call Form1_vRefreshSelectedComboData(3)
            Case 4
                Call Form1_vRefreshSelectedComboData(4)
            Case 5
                Call Form1_vRefreshSelectedComboData(5)
        End Select
    End Sub
    ''' <summary>
    ''' Returns a combo item's text. SegIdx must be a valid item index, and a TabIdx outside 0 to 5
    ''' returns an empty result.
    ''' </summary>
    Public Function Form1_sGetSegmentInfo(ByVal TabIdx As Integer, ByVal SegIdx As Integer) As String
        '2022apr19
        Dim sSegInfo As String
        sSegInfo = ""
        Select Case TabIdx
            Case 0
                sSegInfo = comboboxTab0.Items(SegIdx)
            Case 1
                sSegInfo = comboboxTab1.Items(SegIdx)
            Case 2
                sSegInfo = comboboxTab2.Items(SegIdx)
            Case 3
                sSegInfo = comboboxTab3.Items(SegIdx)
            Case 4
                sSegInfo = comboboxTab4.Items(SegIdx)
            Case 5
                sSegInfo = comboboxTab5.Items(SegIdx)
        End Select
        Form1_sGetSegmentInfo = sSegInfo
    End Function
    'additional variables and functions for autostart
    Public Sub frm1_vInitAutoCmdBuffer(ByVal abTabTitle(,) As String, ByVal abTabCmd(,) As String)
        '2022AUG27
        frm1_abFlashAutoTabTitle = abTabTitle
        frm1_abFlashAutoCommands = abTabCmd
        frm1_iFlashTabTitleIdx = 0
        ' &HFF exceeds the command array's second upper bound whenever that bound is below 255, so
        ' the first frm1_iGetAutoCmd call restarts at command 0 instead of skipping it.
        frm1_iFlashTabCmdIdx = &HFF
        frm1_boFlashAutoCmdActive = True
    End Sub
    ''' <summary>
    ''' Advances to the next command title that is non-empty and whose tree node is checked, moving
    ''' on to later titles when the current one runs out. It logs the step, converts the title with
    ''' Flash_iGetDownLoadCommand and returns that code. Form2.tvBootloader needs a top-level node
    ''' for every title index reached, up to 7.
    ''' </summary>
    Private Function frm1_iGetAutoCmd() As Integer
        '2022AUG27
        Dim boCheckMark As Boolean
        boCheckMark = True
        Dim iCurrTab As Integer
        Dim sCmdTitle As String
        Dim Data1 As Integer
        Dim iNumOfCmd As Integer
        iCurrTab = frm1_iFlashTabTitleIdx
        ' After a wrap the index is 0 and gets checked; otherwise it steps past the command
        ' returned last time.
        iNumOfCmd = UBound(frm1_abFlashAutoCommands, 2)
        If frm1_iFlashTabCmdIdx > iNumOfCmd Then
            frm1_iFlashTabCmdIdx = 0
        Else
            frm1_iFlashTabCmdIdx += 1
        End If
        sCmdTitle = ""
        ' The scan stops at the node count of this title's tree branch or at the first empty
        ' title, whichever comes first.
        iNumOfCmd = Form2.tvBootloader.Nodes(frm1_iFlashTabTitleIdx).Nodes.Count
        While frm1_iFlashTabCmdIdx < iNumOfCmd
            sCmdTitle = frm1_abFlashAutoCommands(frm1_iFlashTabTitleIdx, frm1_iFlashTabCmdIdx)
            If sCmdTitle = "" Then
                Exit While
            End If
            boCheckMark = Form2.tvBootloader.Nodes(frm1_iFlashTabTitleIdx).Nodes(frm1_iFlashTabCmdIdx).Checked
            If boCheckMark Then
                Exit While
            End If
            sCmdTitle = ""
            frm1_iFlashTabCmdIdx += 1
        End While
        ' Nothing was found in this title, so later titles are searched from command 0 until one
        ' yields a checked command or title 7 has been tried.
        If sCmdTitle = "" Then
            'end of command for this tab page, time for next tab
            frm1_iFlashTabCmdIdx = 0
            Data1 = UBound(frm1_abFlashAutoCommands)
            While frm1_iFlashTabTitleIdx < 7
                frm1_iFlashTabTitleIdx += 1
                ' Titles 1 to 6 select download tab title-1 and refresh it with TimerDownloadOp
                ' paused, so the timer does not run during the refresh.
                If (frm1_iFlashTabTitleIdx > 0) And (frm1_iFlashTabTitleIdx < 7) Then
                    TimerDownloadOp.Enabled = False
                    TabControlTabIdx = frm1_iFlashTabTitleIdx - 1
                    Form1_vSelectedTabRefresh(TabControlTabIdx)
                    TimerDownloadOp.Enabled = True
                End If
                iNumOfCmd = Form2.tvBootloader.Nodes(frm1_iFlashTabTitleIdx).Nodes.Count
                'tab 5 - how many commands
                frm1_iFlashTabCmdIdx = 0
                While frm1_iFlashTabCmdIdx < iNumOfCmd
                    sCmdTitle = frm1_abFlashAutoCommands(frm1_iFlashTabTitleIdx, frm1_iFlashTabCmdIdx)
                    If sCmdTitle = "" Then
                        Exit While
                    End If
                    boCheckMark = Form2.tvBootloader.Nodes(frm1_iFlashTabTitleIdx).Nodes(frm1_iFlashTabCmdIdx).Checked
                    If boCheckMark Then
                        Exit While
                    End If
                    sCmdTitle = ""
                    frm1_iFlashTabCmdIdx += 1
                End While
                ' A found command keeps the title index where it stopped; otherwise the loop ends
                ' with the index at 7 and an empty title.
                If (sCmdTitle <> "") Then
                    Exit While
                End If
            End While
        End If
        ' Adds a blank line in the transfer window each time the run moves to a different title.
        If iCurrTab <> frm1_iFlashTabTitleIdx Then
            formXferWindow.DisplayStr("")
        End If
        Dim sTitle As String
        ' Builds the log label, e.g. title 3, command 2 gives "DTab2-Idx 2 : " followed by the
        ' title and prefixed with the time.
        If frm1_iFlashTabTitleIdx = 0 Then
            sTitle = "Startup Tab-"
        ElseIf frm1_iFlashTabTitleIdx = 7 Then
            sTitle = "Ending Tab-"
        Else
            sTitle = "DTab" + Trim(Str(frm1_iFlashTabTitleIdx - 1)) + "-"
        End If
        sTitle += "Idx " + Trim(Str(frm1_iFlashTabCmdIdx)) + " : "
        ' An empty title means every title through 7 is exhausted. The end message is shown,
        ' optTxIDStd is rechecked, and the code for an empty title is still returned.
        If sCmdTitle = "" Then
            sTitle = vbCrLf + GetTimeString() + " *** 终止 End of Auto Flashing of all Tabs"
            optTxIDStd.Checked = True
        Else
            sTitle += sCmdTitle
            sTitle = GetTimeString() + " " + sTitle
        End If
        formXferWindow.DisplayStr(sTitle)
        Data1 = Flash_iGetDownLoadCommand(sCmdTitle)
        ' &HFF from Flash_iGetDownLoadCommand with a non-empty title means the title matched no
        ' known command, so the flash run is aborted.
        If (Data1 = &HFF) And (sCmdTitle <> "") Then
            Flash_vAbort1BtnOperation("  ?? 不明确命令-退出刷写服务! Undefined command- Reflash operation aborted ! ")
            optTxIDStd.Checked = True
        End If
        frm1_iGetAutoCmd = Data1
        ' Titles 0 and 7 pass -1 and 6, which match no tab. The earlier table stays selected, and
        ' the CRC type copied next is the earlier one.
        Call Form1_vCopySelectedTabData(frm1_iFlashTabTitleIdx - 1)
        Flash_iDLCRCtype = Form1_iTabPageCRCType
    End Function
    ''' <summary>
    ''' Asks for a log file path and overwrites the file with a header only. It returns False
    ''' without writing anything when the dialog is cancelled. The date and time in the header are
    ''' taken before the dialog opens.
    ''' </summary>
    Private Function CreateFileForScriptDataSave() As Boolean
        '2022FEB02
        Dim ScriptSaveDate As String
        Dim ScriptSaveTime As String
        Dim fs As FileStream
        Dim sw As System.IO.StreamWriter
        Dim sTextLine As String
        Dim sFilePath As String
        Dim sFileName As String
        Dim sFullName As String
        Dim slashIdx As Integer
        Dim sDay As String
        Dim sMth As String
        Dim sYear As String
        Dim n As Integer
        Dim iDay As Integer
        Dim iMth As Integer
        slashIdx = 0
        n = 0
        ScriptSaveDate = Date.Now.ToString("yyyy-MMM-dd")
        ScriptSaveTime = Date.Now.ToString("HH:mm:ss.fff")
        sFullName = ScriptFileSaveName
        ' Splits at the last separator: for "C:\logs\run.log" the index is 7, Mid(1, 7) gives
        ' "C:\logs" and Mid(9) gives "run.log".
        If sFullName <> "" Then
            slashIdx = sFullName.LastIndexOf(IO.Path.DirectorySeparatorChar)
            sFilePath = Mid(sFullName, 1, slashIdx)
            sFileName = Mid(sFullName, slashIdx + 2)
        Else
            sFilePath = CurDir()
            sFileName = ""
        End If
        iDay = Microsoft.VisualBasic.DateAndTime.Day(Now)
        iMth = Microsoft.VisualBasic.DateAndTime.Month(Now)
        n = Microsoft.VisualBasic.DateAndTime.Year(Now)
        sYear = Microsoft.VisualBasic.Right("0" + Trim(Str(n)), 2)
        sMth = Microsoft.VisualBasic.Right("0" + Trim(Str(iMth)), 2)
        sDay = Microsoft.VisualBasic.Right("0" + Trim(Str(iDay)), 2)
        SaveFileDialog1.Filter = "Script output Log file(*.log)|*.log|All Files|*.*"
        SaveFileDialog1.Title = "OBRETIX UDS CAN Scripting Tool"
        SaveFileDialog1.FileName = sFileName
        SaveFileDialog1.InitialDirectory = sFilePath
        If SaveFileDialog1.ShowDialog = DialogResult.OK Then
            sFullName = SaveFileDialog1.FileName
        Else
            Return False
        End If
        ' The chosen path is remembered, so the next call offers the same folder and name.
        ScriptFileSaveName = sFullName
        slashIdx = sFullName.LastIndexOf(IO.Path.DirectorySeparatorChar)
        sFilePath = Mid(sFullName, 1, slashIdx)
        sFileName = Mid(sFullName, slashIdx + 2)
        ' FileMode.Create truncates an existing file, so earlier log content at this path is
        ' replaced.
        fs = New System.IO.FileStream(sFullName, IO.FileMode.Create)
        sw = New System.IO.StreamWriter(fs)
        sTextLine = "//******************************************************************************"
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// OBRETIX UDS CAN Scripting - Log File for Diagnostic Receive Data"
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "//=============================================================================="
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// Init File selected: " + InitFileName '2021may26
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// Scripting File Directory: " + ScriptCmdStrOpenDirectory
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// Scripting File name: " + ScriptCmdStrFileName
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// "
        sw.Write(sTextLine + vbCrLf)
        ' Each tester ID line is prefixed with "0x" and uses the trimmed text box contents.
        sTextLine = "// Tester Transmit ID - Std: 0x" + Trim(TB_TesterTxID.Text) + vbCrLf
        sTextLine += "//                    - Alt: 0x" + Trim(TB_TesterTxIDAlt.Text)
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// Tester Receive ID: 0x" + Trim(TB_TesterRxID.Text)
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// "
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// Date: " + ScriptSaveDate + vbCrLf
        sTextLine += "// Time: " + ScriptSaveTime
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "// "
        sw.Write(sTextLine + vbCrLf)
        sTextLine = "//******************************************************************************"
        sw.Write(sTextLine + vbCrLf + vbCrLf)
        sw.Close()
        Return True
    End Function
    ''' <summary>
    ''' Rx must be at least 14 characters. The first 12 are an address and the rest are
    ''' space-separated hex bytes. Param selects the output: V$&gt; gives values only, N$&gt; gives
    ''' values with names, D$&gt; formats the whole message, and anything else returns "?? " plus
    ''' Rx.
    ''' </summary>
    Private Function DoTranslateRxData(ByVal Rx As String, ByVal Param As String) As String
        Dim i As Integer
        Dim ByteLen As Integer
        Dim TempStr As String
        Dim sXlateCmd As String
        Dim sXlateResult As String
        Dim RxPayloadStr As String
        Dim xByte() As Byte
        Dim aXlateCmd As Boolean
        Dim sTemp() As String
        Dim TotalLen As Integer
        Dim sInfoArray(2) As String
        DoTranslateRxData = ""
        sXlateResult = ""
        ReDim sTemp(2)
        TotalLen = Len(Rx)
        If TotalLen < 14 Then
            '?? xxx data too short
            DoTranslateRxData = "?? [" + Rx + "] Data Too Short 数据长度太短"
            Exit Function
        End If
        ' With two-digit tokens and single spaces, 12 characters are four tokens, so xByte(1)
        ' matches token 4 of Rx, the same start the ASCII and BCD extractors use.
        RxPayloadStr = Trim(Mid(Rx, 13)) 'skip the address
        sTemp = RxPayloadStr.Split(" ")
        ByteLen = UBound(sTemp)
        ' Bytes are stored from index 1, and index 0 stays 0. Every payload token must be valid
        ' hex, even when Param is empty.
        ReDim xByte(ByteLen + 1)
        For i = 0 To ByteLen
            TempStr = sTemp(i)
            xByte(i + 1) = Convert.ToByte(TempStr, 16)
        Next i
        ' Two passes turn "V$  >" into "V$>", so up to two spaces before the '>' are accepted.
        Param = Param.Replace(" >", ">")
        Param = Param.Replace(" >", ">")
        sXlateCmd = Trim(Param)
        If sXlateCmd = "" Then
            DoTranslateRxData = Rx
            Exit Function
        End If
        If UCase(Mid(sXlateCmd, 1, 3)) = "V$>" Then
            aXlateCmd = False
            sXlateResult = Trim(Mid(sXlateCmd, 4))
        ElseIf UCase(Mid(sXlateCmd, 1, 3)) = "N$>" Then
            'Byte(0) IS COMMAND CODE
            aXlateCmd = True
            sXlateResult = Trim(Mid(sXlateCmd, 4))
        ElseIf UCase(Mid(sXlateCmd, 1, 3)) = "D$>" Then
            'same display format as the received data
            '2021jul20 - 
            sXlateCmd = Trim(Mid(sXlateCmd, 4))
            sXlateCmd = sXlateCmd.Replace(" ", "")
            ' Spaces are removed first, so "( hex )" matches. Hex output keeps Rx with commas for
            ' spaces, decimal output converts every token, and both carry a "#$%" marker after the
            ' label.
            If UCase(sXlateCmd) = "(HEX)" Then
                'no translation
                TempStr = Rx.Replace(" ", ",")
                DoTranslateRxData = "(Hex)#$%" + TempStr
            ElseIf UCase(sXlateCmd) = "(DEC)" Then
                DoTranslateRxData = "(Dec)#$%" + FRM1_sConvertRxDataToDec(Rx)
            Else
                DoTranslateRxData = "?? " + Rx
            End If
            Exit Function
        Else
            'invalid format 
            DoTranslateRxData = "?? " + Rx
            Exit Function
        End If
        Dim cSplitter() As Char
        ReDim cSplitter(0)
        cSplitter(0) = ":"
        ' Each colon-separated field is decoded on its own; a field naming ASCII, BCD or HEX
        ' (checked in that order, in any case) picks an extractor.
        sInfoArray = sXlateResult.Split(cSplitter)
        ByteLen = UBound(sInfoArray)
        DoTranslateRxData = ""
        For i = 0 To ByteLen
            TempStr = Trim(sInfoArray(i))
            RxPayloadStr = ""
            If InStr(UCase(TempStr), "ASCII") Then
                '2021apr08 - extract ascii format
                RxPayloadStr = FRM1_sExtractAscii(Rx, TempStr, aXlateCmd)
            ElseIf InStr(UCase(TempStr), "BCD") Then
                '2021apr18 - BCD type data
                RxPayloadStr = FRM1_sExtractBCD(Rx, TempStr, aXlateCmd)
            ElseIf InStr(UCase(TempStr), "HEX") Then
                '2022MAR15
                RxPayloadStr = FRM1_sExtractBCD(Rx, TempStr, aXlateCmd)
            Else
                'expect numerical - formula format 3:((128*?)+4) 
                TempStr = ":" + TempStr
                ' Other fields get a leading colon back, giving for example ":3:((128*?)+4)", and
                ' are passed the parsed byte array rather than the text.
                RxPayloadStr = FRM1_sExtractFormula(xByte, 0, TempStr, aXlateCmd)
            End If
            ' Empty results are dropped, and the others are joined with ", ".
            If RxPayloadStr <> "" Then
                If DoTranslateRxData <> "" Then
                    DoTranslateRxData = DoTranslateRxData + ", " + RxPayloadStr
                Else
                    DoTranslateRxData += RxPayloadStr
                End If
            End If
        Next i
    End Function

    ''' <summary>
    ''' Converts every space-separated hex token, address included, to decimal: "0A FF" gives
    ''' "10,255". Tokens must be separated by single spaces, since an empty token is not valid hex.
    ''' </summary>
    Private Function FRM1_sConvertRxDataToDec(ByVal H As String) As String
        '2022FEB02
        Dim i, k As Integer
        Dim iLoc As Integer
        Dim HexVal As String
        Dim DecVal As String
        Dim sInfoArray() As String
        Dim cSplitter(0) As Char
        cSplitter(0) = " "
        sInfoArray = H.Split(cSplitter)
        DecVal = ""
        k = UBound(sInfoArray)
        For i = 0 To k
            HexVal = sInfoArray(i)
            iLoc = Convert.ToInt32(HexVal, 16)
            DecVal = DecVal + iLoc.ToString + ","
        Next i
        ' Drops the trailing comma left by the loop.
        DecVal = Trim(DecVal)
        k = Len(DecVal) - 1
        DecVal = Mid(DecVal, 1, k)
        FRM1_sConvertRxDataToDec = DecVal
    End Function
    ''' <summary>
    ''' Turns tokens from index 4 onward into characters, e.g. 41 42 with "Name(ascii)" and names on
    ''' gives "Name = AB". With fewer than five tokens only the name part is returned. DFormat needs
    ''' a '(' to mark where the name ends.
    ''' </summary>
    Private Function FRM1_sExtractAscii(ByVal RxMsgStr As String, ByVal DFormat As String, ByVal boInclName As Boolean) As String
        '2021apr08 - separated as function
        Dim iLoc As Integer
        Dim i, j, k As Integer
        Dim AsciiStr As String
        Dim sInfoArray() As String
        Dim Symbol As String
        Const BITMASK As Integer = &H80 '&H80 = &B10000000 -- checking bit 7
        Dim cSplitter(0) As Char
        AsciiStr = ""
        cSplitter(0) = " "
        sInfoArray = RxMsgStr.Split(cSplitter)
        iLoc = InStr(DFormat, "(")
        If iLoc = 0 Then
            Return "?? Format error 格式错误"
        End If
        If boInclName Then
            AsciiStr = Trim(Mid(DFormat, 1, iLoc - 1)) + " = "
        End If
        j = 4 'skip the address and response code
        k = UBound(sInfoArray)
        For i = j To k
            Symbol = sInfoArray(i)
            iLoc = Convert.ToInt32(Symbol, 16)
            ' Any byte of &H80 or above replaces the whole result with an error message.
            If (iLoc And BITMASK) <> 0 Then
                Return "?? Invalid Ascii Code found 找到无效的Ascii代码"
            End If
            AsciiStr += Chr(iLoc)
        Next i
        Return AsciiStr
    End Function
    ''' <summary>
    ''' Serves both the BCD and HEX formats. It copies tokens from index 4 as written, without
    ''' parsing them, joined by dashes: "12 34 56" gives "12-34-56".
    ''' </summary>
    Private Function FRM1_sExtractBCD(ByVal RxMsgStr As String, ByVal DFormat As String, ByVal boInclName As Boolean) As String
        '2021apr08 - separated as function
        '2022AUG06 - BCD and hex
        Dim iLoc As Integer
        Dim i, j, k As Integer
        Dim AsciiStr As String
        Dim sInfoArray() As String
        Dim cSplitter(0) As Char
        AsciiStr = ""
        cSplitter(0) = " "
        sInfoArray = RxMsgStr.Split(cSplitter)
        iLoc = InStr(DFormat, "(")
        If iLoc = 0 Then
            Return "?? Format error 格式错误"
        End If
        If boInclName Then
            AsciiStr = Trim(Mid(DFormat, 1, iLoc - 1)) + " = "
        End If
        j = 4 'skip the address and response code
        k = UBound(sInfoArray)
        For i = j To k
            If i <> j Then
                AsciiStr += "-"
            End If
            AsciiStr += sInfoArray(i)
        Next i
        Return AsciiStr
    End Function
End Class
