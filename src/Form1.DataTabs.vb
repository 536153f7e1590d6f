' Loads S19 or Intel HEX files into per-tab segment tables and keeps the labels, combo boxes and
' debug output of six data tabs in step with them. Each tab owns a two-dimensional Int32 table
' with one row per segment and six columns: CRC type, start, end, size, CRC and 16-bit sum. A -1
' in column 0 marks the first unused row. A load resets the tab and has Flash parse the file into
' Flash_abScanSubSegTemp. It then appends one row per scanned segment, works out the overall
' address range and total CRC, and fills the labels and combo box. Picking a combo entry copies
' that row and the total-hash text to Flash_vUpdateSelectTabData.
Imports Microsoft.VisualBasic.FileIO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Tab4LoadAscHexFile()
        Dim sFN As String = Form1_abTabLoadAscFileName(4)
        ' Comparing a String with Nothing in VB is also true for "", so both an unset and an empty
        ' name end here without touching the tab.
        If sFN = Nothing Then
            Exit Sub 'no change for the selected path.
        End If
        ' Dir returns "" for a path that matches no file, so a missing file leaves the current tab
        ' contents and labels as they are.
        If Dir(sFN) = "" Then 'file does not exist
            Exit Sub
        End If
        
        ' Tab4Reset runs before the load because Form1_vAddDataToTabBuf appends at the first free
        ' row; without the reset, a reload would stack new segments after the old ones.
        Call Tab4Reset()
        ' Tab4Reset sets the stored name to Nothing, so it is put back here; otherwise the next
        ' tab selection would see Nothing and skip the reload.
        Form1_abTabLoadAscFileName(4) = sFN

        Dim iCnt, iSize, iStart, iEnd As Int32
        Dim iChksumEndAddr, iChksumStartAddr As Int32
        Dim sTemp, sFrmChksum As String
        ' Only the last four characters are checked, upper-cased, so "a.s19" and "A.Hex" both
        ' match, while "a.srec" or "a.mot" fall to Case Else.
        Select Case UCase(Microsoft.VisualBasic.Right(sFN, 4))

            Case ".S19"
                ' The parser receives TabControlTabIdx, the currently selected tab index, not the
                ' literal 4; a False result stops the load after the reset has already cleared the
                ' tab.
                If Not Flash.Flash_boLoadS19File(TabControlTabIdx, sFN) Then
                    Exit Sub
                End If
            Case ".HEX"
                If Not Flash.Flash_boLoadIntelHexFile(TabControlTabIdx, sFN) Then
                    Exit Sub
                End If
            Case Else
                Call DisplayStr("Warning: Unknown file extension loaded. Operation aborted!" + vbCrLf)
                Exit Sub
        End Select
        
        ' UBound without a dimension argument gives the upper bound of the first dimension, so
        ' this walks every scanned row until one whose start column is -1.
        iSize = UBound(Flash.Flash_abScanSubSegTemp)
        For iCnt = 0 To iSize
            If Flash.Flash_abScanSubSegTemp(iCnt, 0) <> -1 Then
                iStart = Flash.Flash_abScanSubSegTemp(iCnt, 0)
                iEnd = Flash.Flash_abScanSubSegTemp(iCnt, 1)
                ' This call comes before the row is added, and the add then reads Form1_u32NewCRC
                ' and Form1_u32NewSumCSum, so the two steps must stay in this order.
                Flash_vUpdateCSumValues(iStart, iEnd)

                Call Form1_vAddDataToTabBuf(Form1_abTab4Data, iStart, iEnd, Form1_u32NewCRC, Form1_u32NewSumCSum)
            Else
                Exit For
            End If
        Next iCnt
        ' After the loop iCnt equals the number of segments added: with rows 0 and 1 used and row
        ' 2 at -1, Exit For leaves iCnt = 2; with no rows it stays 0 and no totals are shown.
        If iCnt <> 0 Then

            sTemp = "Number of segment loaded: " + Str(iCnt)
            Call DisplayStr(sTemp)
            ' Gives the smallest start and largest end over all rows now in the tab table; the
            ' total CRC below covers that whole span, including any gaps between segments.
            Call Form1_vGetCompleteAddrRange(Form1_abTab4Data, iChksumStartAddr, iChksumEndAddr)

            sFrmChksum = Flash_sGetTotalCRCxxCSum(iChksumStartAddr, iChksumEndAddr)
            ' If none of the three CRC options is checked, the label keeps the "CRCxx Hash Total:
            ' N/A" text set by the reset.
            If optCRC8.Checked = True Then
                lblTab4CRCHashTotal.Text = "CRC8  Hash Total: " + sFrmChksum + "h"
            ElseIf optCRC16.Checked = True Then
                lblTab4CRCHashTotal.Text = "CRC16 Hash Total: " + sFrmChksum + "h"
            ElseIf optCRC32.Checked = True Then
                lblTab4CRCHashTotal.Text = "CRC32 Hash Total: " + sFrmChksum + "h"
            End If

            ' X6 pads to at least six hex digits, so 1234h prints as 001234h, while an address
            ' wider than six digits prints in full.
            sTemp = "Segment Total Range: " + iChksumStartAddr.ToString("X6") + "h - " + iChksumEndAddr.ToString("X6") + "h"
            Call ToolTipLoadHexFile.SetToolTip(Me.lblTab4CRCHashTotal, sTemp)
            Call Form1_vDisplayTabPageFN(4, "File: " + sFN)
            Call Form1_vDisplayTabPageStartAddr(4, "Start Addr: " + iChksumStartAddr.ToString("X6") + "h")

            Call DisplayStr(sTemp + " | " + lblTab4CRCHashTotal.Text)

            Call Form1_vUpdateComboBoxTab(Me.comboboxTab4, Form1_abTab4Data)

        End If

        ' Form2 nodes are numbered one above the tab index, so tab 4 updates node 5.
        If Form2.Visible = True Then
            Call Form2.Form2_vAddNodeTitle(5, sFN)
        End If
        ' Reached whenever the parse succeeded, even when no segment rows were found and iCnt is
        ' 0.
        gbDownloadOperation.Enabled = True
    End Sub
    ''' <summary>
    ''' The file dialog starts in the folder last used for tab 5, and the folder and name are stored
    ''' before loading so that later tab selections reload the same file.
    ''' </summary>
    Private Sub btnTab5LoadAscHexFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTab5LoadAscHexFile.Click
        Dim sOldPath As String = Form1_abTabLoadAscFileDir(5)
        Dim sFN As String = Form1_sGetHexFN(sOldPath)
        ' An empty result leaves the stored folder and name unchanged and loads nothing.
        If sFN = "" Then
            Exit Sub 'no change for the selected path.
        End If

        Form1_abTabLoadAscFileDir(5) = UDS_sExtractFolderName(sFN)
        Form1_abTabLoadAscFileName(5) = sFN
        Call Tab5LoadAscHexFile()

    End Sub

    ''' <summary>
    ''' Same steps as the tab 4 loader, using the tab 5 table, labels and combo box, and Form2 node
    ''' 6.
    ''' </summary>
    Private Sub Tab5LoadAscHexFile()
        Dim sFN As String = Form1_abTabLoadAscFileName(5)
        If sFN = Nothing Then
            Exit Sub 'no change for the selected path.
        End If
        If Dir(sFN) = "" Then 'file does not exist
            Exit Sub
        End If

        ' The reset must come first, since rows are appended at the first free slot; the stored
        ' name is then restored because the reset clears it.
        Call Tab5Reset()
        Form1_abTabLoadAscFileName(5) = sFN

        Dim iCnt, iSize, iStart, iEnd As Int32
        Dim iChksumEndAddr, iChksumStartAddr As Int32
        Dim sTemp, sFrmChksum As String
        Select Case UCase(Microsoft.VisualBasic.Right(sFN, 4))

            Case ".S19"
                If Not Flash.Flash_boLoadS19File(TabControlTabIdx, sFN) Then
                    Exit Sub
                End If
            Case ".HEX"
                If Not Flash.Flash_boLoadIntelHexFile(TabControlTabIdx, sFN) Then
                    Exit Sub
                End If
            Case Else
                Call DisplayStr("Warning: Unknown file extension loaded. Operation aborted!" + vbCrLf)
                Exit Sub
        End Select

        iSize = UBound(Flash.Flash_abScanSubSegTemp)
        ' Stops at the first row whose start is -1; after the loop iCnt is the segment count.
        For iCnt = 0 To iSize
            If Flash.Flash_abScanSubSegTemp(iCnt, 0) <> -1 Then
                iStart = Flash.Flash_abScanSubSegTemp(iCnt, 0)
                iEnd = Flash.Flash_abScanSubSegTemp(iCnt, 1)
                Call Flash_vUpdateCSumValues(iStart, iEnd)

                Call Form1_vAddDataToTabBuf(Form1_abTab5Data, iStart, iEnd, Form1_u32NewCRC, Form1_u32NewSumCSum)
            Else
                Exit For
            End If
        Next iCnt
        If iCnt <> 0 Then

            sTemp = "Number of segment loaded: " + Str(iCnt)
            Call DisplayStr(sTemp)
            Call Form1_vGetCompleteAddrRange(Form1_abTab5Data, iChksumStartAddr, iChksumEndAddr)

            ' The CRC covers the full span from the lowest start to the highest end of the tab 5
            ' table.
            sFrmChksum = Flash_sGetTotalCRCxxCSum(iChksumStartAddr, iChksumEndAddr)
            If optCRC8.Checked = True Then
                lblTab5CRCHashTotal.Text = "CRC8  Hash Total: " + sFrmChksum + "h"
            ElseIf optCRC16.Checked = True Then
                lblTab5CRCHashTotal.Text = "CRC16 Hash Total: " + sFrmChksum + "h"
            ElseIf optCRC32.Checked = True Then
                lblTab5CRCHashTotal.Text = "CRC32 Hash Total: " + sFrmChksum + "h"
            End If

            sTemp = "Total Segment Range: " + iChksumStartAddr.ToString("X6") + "h - " + iChksumEndAddr.ToString("X6") + "h"
            Call ToolTipLoadHexFile.SetToolTip(Me.lblTab5CRCHashTotal, sTemp)
            Call Form1_vDisplayTabPageFN(5, "File: " + sFN)
            Call Form1_vDisplayTabPageStartAddr(5, "Start Addr: " + iChksumStartAddr.ToString("X6") + "h")
            Call DisplayStr(sTemp + " | " + lblTab5CRCHashTotal.Text)

            Call Form1_vUpdateComboBoxTab(Me.comboboxTab5, Form1_abTab5Data)
        End If

        If Form2.Visible = True Then
            Call Form2.Form2_vAddNodeTitle(6, sFN)
        End If
        gbDownloadOperation.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns one tab's labels and tooltip to their not-loaded text; an index outside 0 to 5
    ''' changes no label but still clears the Flash file name and the Form2 node.
    ''' </summary>
    Public Sub Form1_vDisplayTabPageInit(ByVal Idx As Int32)

        Select Case Idx
            Case 0
                Me.lblTab0S19DataFile.Text = "File: (Not Loaded)"
                Me.lblTab0S19StartAddr.Text = "Start Addr: N/A"
                Me.lblTab0CRCHash.Text = "CRCxx Hash Seg: N/A"
                Me.lblTab0CRCHashTotal.Text = "CRCxx Hash Total: N/A"
                ToolTipLoadHexFile.SetToolTip(Me.lblTab0CRCHashTotal, "N/A")
                Me.lblTab0ByteSumChksum.Text = "Sum16: N/A" '  16-bit sum

            Case 1
                Me.lblTab1S19DataFile.Text = "File: (Not Loaded)"
                Me.lblTab1S19StartAddr.Text = "Start Addr: N/A"
                Me.lblTab1CRCHash.Text = "CRCxx Hash Seg: N/A"
                Me.lblTab1CRCHashTotal.Text = "CRCxx Hash Total: N/A"
                ToolTipLoadHexFile.SetToolTip(Me.lblTab1CRCHashTotal, "N/A")
                Me.lblTab1ByteSumChksum.Text = "Sum16: N/A" '  16-bit sum
            Case 2
                Me.lblTab2S19DataFile.Text = "File: (Not Loaded)"
                Me.lblTab2S19StartAddr.Text = "Start Addr: N/A"
                Me.lblTab2CRCHash.Text = "CRCxx Hash Seg: N/A"
                Me.lblTab2CRCHashTotal.Text = "CRCxx Hash Total: N/A"
                ToolTipLoadHexFile.SetToolTip(Me.lblTab2CRCHashTotal, "N/A")
                Me.lblTab2ByteSumChksum.Text = "Sum16: N/A" '  16-bit sum
            Case 3
                Me.lblTab3S19DataFile.Text = "File: (Not Loaded)"
                Me.lblTab3S19StartAddr.Text = "Start Addr: N/A"
                Me.lblTab3CRCHash.Text = "CRCxx Hash Seg: N/A"
                Me.lblTab3CRCHashTotal.Text = "CRCxx Hash Total: N/A"
                ToolTipLoadHexFile.SetToolTip(Me.lblTab3CRCHashTotal, "N/A")
                Me.lblTab3ByteSumChksum.Text = "Sum16: N/A" '  16-bit sum
            Case 4
                Me.lblTab4S19DataFile.Text = "File: (Not Loaded)"
                Me.lblTab4S19StartAddr.Text = "Start Addr: N/A"
                Me.lblTab4CRCHash.Text = "CRCxx Hash Seg: N/A"
                Me.lblTab4CRCHashTotal.Text = "CRCxx Hash Total: N/A"
                ToolTipLoadHexFile.SetToolTip(Me.lblTab4CRCHashTotal, "N/A")
                Me.lblTab4ByteSumChksum.Text = "Sum16: N/A" '  16-bit sum
            Case 5
                Me.lblTab5S19DataFile.Text = "File: (Not Loaded)"
                Me.lblTab5S19StartAddr.Text = "Start Addr: N/A"
                Me.lblTab5CRCHash.Text = "CRCxx Hash Seg: N/A"
                Me.lblTab5CRCHashTotal.Text = "CRCxx Hash Total: N/A"
                ToolTipLoadHexFile.SetToolTip(Me.lblTab5CRCHashTotal, "N/A")
                Me.lblTab5ByteSumChksum.Text = "Sum16: N/A" '  16-bit sum
        End Select
        Call Flash.mFA_vClearTabFN(Idx)
        If Form2.Visible = True Then
            ' Form2 node numbers run one above the tab index, matching the loaders.
            Call Form2.Form2_vAddNodeTitle(Idx + 1, "-----")
        End If
    End Sub
    ''' <summary>
    ''' Sets the file label of tab Idx; any index outside 0 to 5 is ignored, as in the three setters
    ''' that follow.
    ''' </summary>
    Public Sub Form1_vDisplayTabPageFN(ByVal Idx As Int32, ByVal T As String)

        Select Case Idx
            Case 0
                Me.lblTab0S19DataFile.Text = T
            Case 1
                Me.lblTab1S19DataFile.Text = T
            Case 2
                Me.lblTab2S19DataFile.Text = T
            Case 3
                Me.lblTab3S19DataFile.Text = T
            Case 4
                Me.lblTab4S19DataFile.Text = T
            Case 5
                Me.lblTab5S19DataFile.Text = T
        End Select
    End Sub
    Public Sub Form1_vDisplayTabPageStartAddr(Idx As Int32, T As String)

        Select Case Idx
            Case 0
                Me.lblTab0S19StartAddr.Text = T
            Case 1
                Me.lblTab1S19StartAddr.Text = T
            Case 2
                Me.lblTab2S19StartAddr.Text = T
            Case 3
                Me.lblTab3S19StartAddr.Text = T
            Case 4
                Me.lblTab4S19StartAddr.Text = T
            Case 5
                Me.lblTab5S19StartAddr.Text = T
        End Select
    End Sub
    Public Sub Form1_vDisplayTabPageCRCHash(Idx As Int32, T As String)

        Select Case Idx
            Case 0
                Me.lblTab0CRCHash.Text = T
            Case 1
                Me.lblTab1CRCHash.Text = T
            Case 2
                Me.lblTab2CRCHash.Text = T
            Case 3
                Me.lblTab3CRCHash.Text = T
            Case 4
                Me.lblTab4CRCHash.Text = T
            Case 5
                Me.lblTab5CRCHash.Text = T
        End Select
    End Sub
    Public Sub Form1_vDisplayTabPageCRCSum(Idx As Int32, T As String)

        Select Case Idx
            Case 0
                Me.lblTab0ByteSumChksum.Text = T
            Case 1
                Me.lblTab1ByteSumChksum.Text = T
            Case 2
                Me.lblTab2ByteSumChksum.Text = T
            Case 3
                Me.lblTab3ByteSumChksum.Text = T
            Case 4
                Me.lblTab4ByteSumChksum.Text = T
            Case 5
                Me.lblTab5ByteSumChksum.Text = T
        End Select
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Each tab switch calls that tab's loader, which resets the tab, clears the result box and
    ''' parses the file from disk again; a tab whose stored name is Nothing is left as it is.
    ''' </summary>
    Private Sub TabControl1_Selected(sender As Object, e As TabControlEventArgs) Handles TabControl1.Selected
        Dim iTab As Int32 = TabControl1.SelectedIndex
        TabControlTabIdx = iTab
        Call Form1_vSelectedTabRefresh(TabControlTabIdx)
    End Sub

    ''' <summary>
    ''' Every row from 0 to TabDataSize gets -1 in all six columns, so abBuf must have at least
    ''' TabDataSize + 1 rows and six columns, and row 0 then reads as empty.
    ''' </summary>
    Public Sub Form1_vTabDataReset(ByRef abBuf(,) As Int32)
        Dim iCol, iItem As Int32

        For iItem = 0 To TabDataSize
            For iCol = 0 To 5
                abBuf(iItem, iCol) = -1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Appends one segment row at the first free slot and writes a one-line summary of it to the
    ''' result display.
    ''' </summary>
    Public Sub Form1_vAddDataToTabBuf(ByRef abBuf(,) As Int32, Start As Int32, [End] As Int32, u32CRC As UInt32, u32Sum As UInt32)
        Dim iItem, iDataSize, iCRCtype, iMaxLenStrLen As Int32
        Dim sIdx, sTemp, sTemp2, sTemp3 As String
        ' Column 3 stores End - Start, without the offset added later for display, so
        ' Form1_vAddDataToTabBuf and Form1_vUpdateComboBoxTab both add
        ' Form1_iBLDataSizeCountFrom0_1 when they show a size.
        iDataSize = [End] - Start
        ' The CRC type is taken from the option buttons at the moment of the add; with none
        ' checked it is 0 and the CRC is shown with eight digits.
        If optCRC32.Checked = True Then
            iCRCtype = 32
            iMaxLenStrLen = 8
        ElseIf optCRC16.Checked = True Then
            iCRCtype = 16
            iMaxLenStrLen = 4
        ElseIf optCRC8.Checked = True Then
            iCRCtype = 8
            iMaxLenStrLen = 2
        Else
            iCRCtype = 0
            iMaxLenStrLen = 8
        End If
        ' If every row is used, iItem ends at TabDataSize + 1 and the segment is not stored or
        ' printed.
        For iItem = 0 To TabDataSize
            If abBuf(iItem, 0) = -1 Then Exit For
        Next
        If iItem <= TabDataSize Then
            abBuf(iItem, 0) = iCRCtype
            abBuf(iItem, 1) = Start
            abBuf(iItem, 2) = [End]
            abBuf(iItem, 3) = iDataSize
            sIdx = u32CRC.ToString("X8")
            ' Going through an eight-digit hex string keeps the bit pattern: a CRC of 80000000h is
            ' stored as Int32 -2147483648 and prints as 80000000 again with X8.
            abBuf(iItem, 4) = Convert.ToInt32(sIdx, 16)
            sTemp = u32Sum.ToString("X8")
            abBuf(iItem, 5) = Convert.ToInt32(sTemp, 16)
            ' One format string, chosen from End, is used for start, end and size, so the three
            ' values in the line share one digit width.
            sTemp3 = Form1_sGetHexLenFormat([End])
            ' Right-justifies the index in two characters: item 3 gives "  3" and then " 3", so
            ' the line reads "Segment  3".
            sTemp2 = Space(2) + Trim(Str(iItem))
            sTemp = "Segment " + Microsoft.VisualBasic.Right(sTemp2, 2)
            sTemp2 = Start.ToString(sTemp3)
            sTemp = sTemp + ": " + sTemp2 + "h - "
            sTemp2 = [End].ToString(sTemp3)
            sTemp = sTemp + sTemp2 + "h | Size: "
            ' Only the displayed size gets the offset; with an offset of 1, start 1000h and end
            ' 1FFFh show a size of 1000h.
            iDataSize += Form1_iBLDataSizeCountFrom0_1
            sTemp2 = iDataSize.ToString(sTemp3)
            ' Keeps only the digits that fit the CRC width: a CRC16 of 0000ABCDh prints as ABCD, a
            ' CRC8 of 000000EFh as EF.
            sTemp = sTemp + sTemp2 + "h  ( CRC" + Trim(Str(iCRCtype)) + ": " + Microsoft.VisualBasic.Right(sIdx, iMaxLenStrLen) + " )"
            Call DisplayStr(sTemp)
        End If

    End Sub

    ''' <summary>
    ''' Scans the used rows for the lowest start and the highest end and returns them through Start
    ''' and End.
    ''' </summary>
    Private Sub Form1_vGetCompleteAddrRange(ByRef abBuf(,) As Int32, ByRef Start As Int32, ByRef [End] As Int32)
        Dim iItem, iTemp As Int32
        Dim sIdx, sIdxMask As String
        Dim l64Temp As Int64
        sIdxMask = "FFFFFFFF"
        Dim l64Mask As Int64 = Convert.ToInt64(sIdxMask, 16)
        Dim l64End As Int64
        ' Start is seeded with FFFFFFFFh and end with 0, so any used row replaces both; with no
        ' used rows the outputs are Start = -1 after the conversion and End = 0.
        Dim l64Start As Int64 = Convert.ToInt64(sIdxMask, 16)
        l64End = 0
        For iItem = 0 To TabDataSize
            If abBuf(iItem, 0) = -1 Then Exit For
            iTemp = abBuf(iItem, 1)
            ' Each address is combined with Flash.Flash_l32bitMasked and compared as an Int64
            ' copy, not as the raw Int32 stored in the table.
            l64Temp = iTemp And Flash.Flash_l32bitMasked
            If l64Temp < l64Start Then
                l64Start = l64Temp
            End If
            iTemp = abBuf(iItem, 2)
            l64Temp = iTemp And Flash.Flash_l32bitMasked
            If l64Temp > l64End Then
                l64End = l64Temp
            End If
        Next
        l64Start = l64Start And l64Mask
        sIdx = l64Start.ToString("X8")
        ' The X8 string and back to Int32 keeps the low 32 bits, so 80000000h comes back as
        ' -2147483648.
        Start = Convert.ToInt32(sIdx, 16)
        l64Start = l64End And l64Mask
        sIdx = l64End.ToString("X8")
        [End] = Convert.ToInt32(sIdx, 16)
    End Sub
    ''' <summary>
    ''' Rebuilds one tab's segment list from its table, or shows a single "Not Loaded !" entry when
    ''' row 0 is unused.
    ''' </summary>
    Public Sub Form1_vUpdateComboBoxTab(ByRef comboboxTab As ComboBox, ByRef abBuf(,) As Int32)
        Dim iSeg, iSize As Int32
        Dim sTemp As String

        comboboxTab.Items.Clear()

        If (abBuf(0, 0) = -1) Then
            comboboxTab.Items.Add("Not Loaded !")
            ' Setting SelectedIndex raises the tab's SelectedIndexChanged handler, which sends the
            ' selected row to Flash.
            comboboxTab.SelectedIndex = 0
        Else
            For iSeg = 0 To TabDataSize
                If (abBuf(iSeg, 0) = -1) Then
                    Exit For
                Else
                    sTemp = "Seg" + Str(iSeg) + " : "
                    sTemp = sTemp + abBuf(iSeg, 1).ToString("X6") + "h - "
                    sTemp = sTemp + abBuf(iSeg, 2).ToString("X6") + "h (Size: "
                    ' Adds the same offset as Form1_vAddDataToTabBuf, so sizes in the list match
                    ' the result display.
                    iSize = abBuf(iSeg, 2) - abBuf(iSeg, 1) + Form1_iBLDataSizeCountFrom0_1
                    sTemp = sTemp + iSize.ToString("X6") + "h)"
                    comboboxTab.Items.Add(sTemp)
                    iSize = comboboxTab.Items.Count - 1
                    ' Selecting each new item as it is added fires the refresh once per segment;
                    ' after the loop the last segment is the one selected and the last one sent to
                    ' Flash.
                    comboboxTab.SelectedIndex = iSize 'display the selected image
                End If
            Next
        End If
    End Sub

    Private Sub comboboxTab0_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboboxTab0.SelectedIndexChanged
        Call Form1_vRefreshSelectedComboData(0)
    End Sub

    ''' <summary>
    ''' Reloads the file of the given tab through its loader; indices outside 0 to 5 do nothing.
    ''' </summary>
    Private Sub Form1_vSelectedTabRefresh(ByVal TabIdx As Int32)
        Select Case TabIdx
            Case 0
                Call Tab0LoadAscHexFile()
            Case 1
                Call Tab1LoadAscHexFile()
            Case 2
                Call Tab2LoadAscHexFile()
            Case 3
                Call Tab3LoadAscHexFile()
            Case 4
                Call Tab4LoadAscHexFile()
            Case 5
                Call Tab5LoadAscHexFile()
        End Select
    End Sub
    ''' <summary>
    ''' Passes the controls and table of tab TabIdx to the shared refresh, so the six combo handlers
    ''' share one code path.
    ''' </summary>
    Private Sub Form1_vRefreshSelectedComboData(ByVal TabIdx As Int32)
        Select Case TabIdx
            Case 0
                Call Form1_vComboboxTabDisplayRefresh(TabIdx, Me.comboboxTab0, Form1_abTab0Data, Me.lblTab0CRCHash, Me.lblTab0CRCHashTotal, Me.lblTab0ByteSumChksum)
            Case 1
                Call Form1_vComboboxTabDisplayRefresh(TabIdx, Me.comboboxTab1, Form1_abTab1Data, Me.lblTab1CRCHash, Me.lblTab1CRCHashTotal, Me.lblTab1ByteSumChksum)
            Case 2
                Call Form1_vComboboxTabDisplayRefresh(TabIdx, Me.comboboxTab2, Form1_abTab2Data, Me.lblTab2CRCHash, Me.lblTab2CRCHashTotal, Me.lblTab2ByteSumChksum)
            Case 3
                Call Form1_vComboboxTabDisplayRefresh(TabIdx, Me.comboboxTab3, Form1_abTab3Data, Me.lblTab3CRCHash, Me.lblTab3CRCHashTotal, Me.lblTab3ByteSumChksum)
            Case 4
                Call Form1_vComboboxTabDisplayRefresh(TabIdx, Me.comboboxTab4, Form1_abTab4Data, Me.lblTab4CRCHash, Me.lblTab4CRCHashTotal, Me.lblTab4ByteSumChksum)
            Case 5
                Call Form1_vComboboxTabDisplayRefresh(TabIdx, Me.comboboxTab5, Form1_abTab5Data, Me.lblTab5CRCHash, Me.lblTab5CRCHashTotal, Me.lblTab5ByteSumChksum)
        End Select
    End Sub
    ''' <summary>
    ''' Shows the CRC and 16-bit sum of the segment chosen in the combo box, then passes that row
    ''' and the total hash text to Flash_vUpdateSelectTabData.
    ''' </summary>
    Private Sub Form1_vComboboxTabDisplayRefresh(ByVal TabIdx As Int32, ByRef GcomboxTab As ComboBox, ByRef GabTabData(,) As Int32, ByRef GlblTabCRCHash As Label, ByRef GlblTabCRCHashTotal As Label, ByRef GlblTabByteSumChksum As Label)

        Dim iSeg, iCnt As Int32
        Dim sTemp, sFrmSeg, sTemp5 As String
        Dim sTemp3() As String
        Dim abTemp(5) As Int32 'CRCxx type, Start, End, Data size, CRCxx hash, Byte sum
        ' The combo index is used directly as the table row, which holds because
        ' Form1_vUpdateComboBoxTab adds one item per row from row 0 onward.
        iSeg = GcomboxTab.SelectedIndex 'get selected image
        ' Digit width follows the stored type: 32 gives eight digits, 16 gives four, 8 gives two,
        ' and any other used type, such as 0 when no option was checked, gives eight.
        If (GabTabData(iSeg, 0) = 32) Then 'CRCxx type (32: hash len)
            sFrmSeg = GabTabData(iSeg, 4).ToString("X8") 'CRC32 hash val
            sTemp = "CRC32 Hash Seg " + Trim(Str(iSeg)) + ": " + sFrmSeg + "h"
        ElseIf (GabTabData(iSeg, 0) = 16) Then 'CRCxx type (16: hash len)
            sFrmSeg = GabTabData(iSeg, 4).ToString("X4") 'CRC16 hash val
            sTemp = "CRC16 Hash Seg " + Trim(Str(iSeg)) + ": " + sFrmSeg + "h"
        ElseIf (GabTabData(iSeg, 0) = 8) Then 'CRCxx type (8: hash len)
            sFrmSeg = GabTabData(iSeg, 4).ToString("X2") 'CRC8  hash val
            sTemp = "CRC8  Hash Seg " + Trim(Str(iSeg)) + ": " + sFrmSeg + "h"
        ElseIf (GabTabData(iSeg, 0) <> -1) Then 'Unknown CRCxx type
            sFrmSeg = GabTabData(iSeg, 4).ToString("X8") 'CRC32 hash val (as default CRC32 hash)
            sTemp = "CRCxx Hash Seg " + Trim(Str(iSeg)) + ": " + sFrmSeg + "h"
        Else
            sTemp = "CRCxx Hash Seg:  N/A"
        End If
        GlblTabCRCHash.Text = sTemp

        ' X4 prints at least four hex digits; a sum above FFFFh prints with more.
        If (GabTabData(iSeg, 5) <> -1) Then 'seg sum (16 bit)
            sFrmSeg = GabTabData(iSeg, 5).ToString("X4")
            sTemp = "Sum (16 bit): " + sFrmSeg + "h"
        Else
            sTemp = "Sum16: N/A" '  16-bit sum
        End If
        GlblTabByteSumChksum.Text = sTemp

        ' Copies the full row so the callee gets all six columns in table order.
        For iCnt = 0 To 5
            abTemp(iCnt) = GabTabData(iSeg, iCnt)
        Next
        sTemp = GlblTabCRCHashTotal.Text 'CRCxx Hash Total
        ' This relies on the total label holding exactly one colon, as set by the loaders and
        ' Form1_vDisplayTabPageInit. For "CRC32 Hash Total: 1234ABCDh" it yields "1234ABCDh", with
        ' the trailing h kept.
        sTemp3 = sTemp.Split(":")
        sTemp5 = Trim(sTemp3(1))
        ' The not-loaded label text leaves "N/A" after the split, which is replaced by eight
        ' zeros; a loaded total keeps its trailing h.
        If (sTemp5 = "N/A") Then
            sTemp5 = "00000000"
        End If
        Call Flash_vUpdateSelectTabData(TabIdx, abTemp, sTemp5)


    End Sub

    Private Sub comboboxTab1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboboxTab1.SelectedIndexChanged
        Call Form1_vRefreshSelectedComboData(1)
    End Sub
    Private Sub comboboxTab2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboboxTab2.SelectedIndexChanged
        Call Form1_vRefreshSelectedComboData(2)
    End Sub
    Private Sub comboboxTab3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboboxTab3.SelectedIndexChanged
        Call Form1_vRefreshSelectedComboData(3)
    End Sub
    Private Sub comboboxTab4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboboxTab4.SelectedIndexChanged
        Call Form1_vRefreshSelectedComboData(4)
    End Sub
    Private Sub comboboxTab5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboboxTab5.SelectedIndexChanged
        Call Form1_vRefreshSelectedComboData(5)
    End Sub

    Private Sub btnTab0Reset_Click(sender As Object, e As EventArgs) Handles btnTab0Reset.Click
        Call Tab0Reset()
    End Sub
    ''' <summary>
    ''' Clears tab 0's table, labels, combo box and stored file name; every TabNReset in this file
    ''' passes 0 to Flash_vResetBuffer and clears the shared result box.
    ''' </summary>
    Private Sub Tab0Reset()
        Call Flash.Flash_vResetBuffer(0)
        Call RichTextBox_Result.Clear()
        Me.TabControl1.TabPages(0).Text = "Data Tab 0"

        comboboxTab0.Items.Clear()
        comboboxTab0.Items.Add("Not Loaded !")
        ' Setting SelectedIndex raises the combo handler, which then reads row 0 of the table
        ' before Form1_vTabDataReset runs on the next lines.
        comboboxTab0.SelectedIndex = 0

        Call Form1_vTabDataReset(Form1_abTab0Data)
        Call Form1_vDisplayTabPageInit(0)
        ' With the name set to Nothing, selecting this tab later makes its loader exit at once, so
        ' the reset contents stay in place.
        Form1_abTabLoadAscFileName(0) = Nothing

    End Sub

    Private Sub btnTab1Reset_Click(sender As Object, e As EventArgs) Handles btnTab1Reset.Click
        Call Tab1Reset()
    End Sub
    ''' <summary>
    ''' Same steps as Tab0Reset, applied to tab 1's page title, combo box, table and file name.
    ''' </summary>
    Private Sub Tab1Reset()
        Call Flash.Flash_vResetBuffer(0)
        Call RichTextBox_Result.Clear()
        Me.TabControl1.TabPages(1).Text = "Data Tab 1"

        comboboxTab1.Items.Clear()
        comboboxTab1.Items.Add("Not Loaded !")
        comboboxTab1.SelectedIndex = 0

        Call Form1_vTabDataReset(Form1_abTab1Data)
        Call Form1_vDisplayTabPageInit(1)
        Form1_abTabLoadAscFileName(1) = Nothing
    End Sub

    Private Sub btnTab2Reset_Click(sender As Object, e As EventArgs) Handles btnTab2Reset.Click
        Call Tab2Reset()
    End Sub
    Private Sub Tab2Reset()
        Call Flash.Flash_vResetBuffer(0)
        Call RichTextBox_Result.Clear()
        Me.TabControl1.TabPages(2).Text = "Data Tab 2"

        comboboxTab2.Items.Clear()
        comboboxTab2.Items.Add("Not Loaded !")
        comboboxTab2.SelectedIndex = 0

        Call Form1_vTabDataReset(Form1_abTab2Data)
        Call Form1_vDisplayTabPageInit(2)
        Form1_abTabLoadAscFileName(2) = Nothing
    End Sub

    Private Sub btnTab3Reset_Click(sender As Object, e As EventArgs) Handles btnTab3Reset.Click
        Call Tab3Reset()
    End Sub
    Private Sub Tab3Reset()
        Call Flash.Flash_vResetBuffer(0)
        Call RichTextBox_Result.Clear()
        Me.TabControl1.TabPages(3).Text = "Data Tab 3"

        comboboxTab3.Items.Clear()
        comboboxTab3.Items.Add("Not Loaded !")
        comboboxTab3.SelectedIndex = 0

        Call Form1_vTabDataReset(Form1_abTab3Data)
        Call Form1_vDisplayTabPageInit(3)
        Form1_abTabLoadAscFileName(3) = Nothing
    End Sub

    Private Sub btnTab4Reset_Click(sender As Object, e As EventArgs) Handles btnTab4Reset.Click
        Call Tab4Reset()
    End Sub
    Private Sub Tab4Reset()
        Call Flash.Flash_vResetBuffer(0)
        Call RichTextBox_Result.Clear()
        Me.TabControl1.TabPages(4).Text = "Data Tab 4"

        comboboxTab4.Items.Clear()
        comboboxTab4.Items.Add("Not Loaded !")
        comboboxTab4.SelectedIndex = 0

        Call Form1_vTabDataReset(Form1_abTab4Data)
        Call Form1_vDisplayTabPageInit(4)
        Form1_abTabLoadAscFileName(4) = Nothing
    End Sub

    Private Sub btnTab5Reset_Click(sender As Object, e As EventArgs) Handles btnTab5Reset.Click
        Call Tab5Reset()
    End Sub
    ''' <summary>
    ''' Same steps as Tab0Reset for tab 5; the tab 5 loader calls this before restoring the stored
    ''' name.
    ''' </summary>
    Private Sub Tab5Reset()
        Call Flash.Flash_vResetBuffer(0)
        Call RichTextBox_Result.Clear()
        Me.TabControl1.TabPages(5).Text = "Data Tab 5"

        comboboxTab5.Items.Clear()
        comboboxTab5.Items.Add("Not Loaded !")
        comboboxTab5.SelectedIndex = 0

        Call Form1_vTabDataReset(Form1_abTab5Data)
        Call Form1_vDisplayTabPageInit(5)
        Form1_abTabLoadAscFileName(5) = Nothing
    End Sub

    Private Sub btnDebugCSum_Click(sender As Object, e As EventArgs) Handles btnDebugCSum.Click
        Call Form1_vDebugGetChksums(Form1_abTab0Data, 0)
    End Sub
    ''' <summary>
    ''' Prints each used row's range, the combined range, and the CRC32 and 16-bit sum that Flash
    ''' computes for buffer BufIdx over that combined range.
    ''' </summary>
    Private Sub Form1_vDebugGetChksums(ByRef abBuf(,) As Int32, BufIdx As Int32)

        Dim u32ChkSum As UInt32
        Dim iTempSum As Int32
        Dim iEndAddr, iStartAddr, iCnt As Int32
        Dim sTemp As String
        ' Starts and ends are compared as signed Int32, so a start at or above this seed, or one
        ' that reads as negative, is handled differently from the Int64 scan in
        ' Form1_vGetCompleteAddrRange.
        iStartAddr = &HFFFFFFF
        iEndAddr = 0

        For iCnt = 0 To TabDataSize

            ' Unlike the other scans, this loop does not stop at the first -1 row; it skips unused
            ' rows and checks the whole table.
            If (abBuf(iCnt, 0) <> -1) Then
                If abBuf(iCnt, 1) < iStartAddr Then
                    iStartAddr = abBuf(iCnt, 1)
                End If
                If abBuf(iCnt, 2) > iEndAddr Then
                    iEndAddr = abBuf(iCnt, 2)
                End If

                ' X1 gives one hex digit for indices 0 to 15 and more digits above that.
                sTemp = "Seg " + iCnt.ToString("X1") + ": " + abBuf(iCnt, 1).ToString("X8") + " - "
                sTemp += abBuf(iCnt, 2).ToString("X8")
                Call DisplayStr(sTemp)

            End If
        Next
        sTemp = "Debug Total Size: " + iStartAddr.ToString("X8") + " - " + iEndAddr.ToString("X8")

        Call DisplayStr(sTemp)

        u32ChkSum = Flash_u32DebugGetTabBufCRC32(BufIdx, iStartAddr, iEndAddr)
        sTemp = "CRC32 Checksum: " + u32ChkSum.ToString("X8")

        Call DisplayStr(sTemp)

        iTempSum = Flash_iDebugGetTabBufSumCSum16(BufIdx, iStartAddr, iEndAddr)
        sTemp = "Sum16 Checksum: " + iTempSum.ToString("X4")
        Call DisplayStr(sTemp + vbCrLf)

    End Sub

    Private Sub btnDebugDisplayInfo_Click(sender As Object, e As EventArgs) Handles btnDebugDisplayInfo.Click
        ' Writes the download parameters held by Flash to its own output; nothing on this form
        ' changes.
        Call Flash.Flash_vDisplayCurrentReq4DownloadParameters()
    End Sub
End Class
