' Keeps a flash image in one large cell buffer indexed by the low 24 bits of an address, where the
' value FFFFh marks a cell with no loaded data, and supplies the helpers a bootloader download
' sequence uses around it. The module-level download range (Flash_iDLDataAddrStart/End) feeds the
' request display, and Flash_iDLCRCtype picks the byte width that the checksum template helpers
' write. Segment scanning splits a range of the buffer into contiguous loaded blocks in
' Flash_abScanSubSegTemp, with a -1 start marking the table end. Command strings are built by
' replacing placeholder tokens (",StartAddr", ",Size", ",Chksums", ",TotalChksums") with
' comma-separated hex bytes. Other helpers map the bilingual command captions to numeric command
' codes, decode fingerprint records from hex text, and reset state when an automatic operation is
' aborted.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Module Flash

    ''' <summary>
    ''' Current bootloader operation code; Flash_boIsOpCmdIdle treats zero as idle and any other
    ''' value as busy.
    ''' </summary>
    Dim Flash_bBootLoadOpCmd As Integer

    ' When perform download operation, only the first request for download include memoryaddress
    Dim Flash_bOpSubCmdSeq As Integer

    ''' <summary>
    ''' Writes the pending download request to the form's log: one header line with the selected tab
    ''' and the address range, then one line per tab table (Tab0 to Tab5) showing the first 32 cells
    ''' at that table's first stored address.
    ''' </summary>
    Public Sub Flash_vDisplayCurrentReq4DownloadParameters()
        Dim AddrIdx As Integer
        Dim DataIdx As Integer
        Dim Data As Integer
        Dim aBuffer(,) As Integer
        Dim DispStr As String
        Dim sHexStr As String
        aBuffer = Form1.Form1_abTab0Data
        ' The sequence counter goes up once per displayed request, and the previous ECU reply text
        ' is cleared before the new request is shown.
        Flash_bOpSubCmdSeq = Flash_bOpSubCmdSeq + 1
        Flash_sECUReplyStr = ""
        Form1.lblDebugAck.Text = ""
        DispStr = "Request for DOWNLOAD: 0B,34,00,44 >>"
        sHexStr = " Data Tab:" & Trim(Str(Form1.TabControlTabIdx))
        DispStr = DispStr & sHexStr
        sHexStr = " Start:" & Flash_iDLDataAddrStart.ToString("X8")
        DispStr = DispStr & sHexStr
        sHexStr = "h  End:" & Flash_iDLDataAddrEnd.ToString("X8")
        DispStr = DispStr & sHexStr
        ' Size is End minus Start with no +1, so Start 00001000h and End 00001FFFh print
        ' Size:00000FFFh.
        sHexStr = "h Size:" & (Flash_iDLDataAddrEnd - Flash_iDLDataAddrStart).ToString("X8") & "h"
        DispStr = DispStr & sHexStr
        Form1.DisplayStr(DispStr & vbCrLf)
        DispStr = "Tab0: "
        ' A -1 in cell (0,0) marks a tab table that holds no blocks; otherwise cell (0,1) supplies
        ' the address whose data is dumped.
        If Form1.Form1_abTab0Data(0, 0) <> -1 Then
            AddrIdx = Form1.Form1_abTab0Data(0, 1)
            DispStr = DispStr & AddrIdx.ToString("X8") & "  "
            For DataIdx = 0 To 31
                ' In VB "+" binds tighter than "And", so the sum is masked to a 24-bit offset,
                ' e.g. 01000010h + 5 gives offset 000015h; a cell equal to 65535 (FFFFh) is
                ' unloaded and prints as "??".
                Data = Flash_abTab0Buffer(AddrIdx + DataIdx And Flash_nPageRangeMasked)
                If Data = 65535 Then
                    DispStr = DispStr & " ??"
                Else
                    DispStr = DispStr & " " & Data.ToString("X2")
                End If
            Next DataIdx
        Else
            DispStr = DispStr & "Not Loaded"
        End If
        Form1.DisplayStr(DispStr)
        DispStr = "Tab1: "
        ' Tab1 to Tab5 repeat the Tab0 pattern, each with its own table's first address and all
        ' reading cells from Flash_abTab0Buffer.
        If Form1.Form1_abTab1Data(0, 0) <> -1 Then
            AddrIdx = Form1.Form1_abTab1Data(0, 1)
            DispStr = DispStr & AddrIdx.ToString("X8") & "  "
            For DataIdx = 0 To 31
                Data = Flash_abTab0Buffer(AddrIdx + DataIdx And Flash_nPageRangeMasked)
                If Data = 65535 Then
                    DispStr = DispStr & " ??"
                Else
                    DispStr = DispStr & " " & Data.ToString("X2")
                End If
            Next DataIdx
        Else
            DispStr = DispStr & "Not Loaded"
        End If
        Form1.DisplayStr(DispStr)
        DispStr = "Tab2: "
        If Form1.Form1_abTab2Data(0, 0) <> -1 Then
            AddrIdx = Form1.Form1_abTab2Data(0, 1)
            DispStr = DispStr & AddrIdx.ToString("X8") & "  "
            For DataIdx = 0 To 31
                Data = Flash_abTab0Buffer(AddrIdx + DataIdx And Flash_nPageRangeMasked)
                If Data = 65535 Then
                    DispStr = DispStr & " ??"
                Else
                    DispStr = DispStr & " " & Data.ToString("X2")
                End If
            Next DataIdx
        Else
            DispStr = DispStr & "Not Loaded"
        End If
        Form1.DisplayStr(DispStr)
        DispStr = "Tab3: "
        If Form1.Form1_abTab3Data(0, 0) <> -1 Then
            AddrIdx = Form1.Form1_abTab3Data(0, 1)
            DispStr = DispStr & AddrIdx.ToString("X8") & "  "
            For DataIdx = 0 To 31
                Data = Flash_abTab0Buffer(AddrIdx + DataIdx And Flash_nPageRangeMasked)
                If Data = 65535 Then
                    DispStr = DispStr & " ??"
                Else
                    DispStr = DispStr & " " & Data.ToString("X2")
                End If
            Next DataIdx
        Else
            DispStr = DispStr & "Not Loaded"
        End If
        Form1.DisplayStr(DispStr)
        DispStr = "Tab4: "
        If Form1.Form1_abTab4Data(0, 0) <> -1 Then
            AddrIdx = Form1.Form1_abTab4Data(0, 1)
            DispStr = DispStr & AddrIdx.ToString("X8") & "  "
            For DataIdx = 0 To 31
                Data = Flash_abTab0Buffer(AddrIdx + DataIdx And Flash_nPageRangeMasked)
                If Data = 65535 Then
                    DispStr = DispStr & " ??"
                Else
                    DispStr = DispStr & " " & Data.ToString("X2")
                End If
            Next DataIdx
        Else
            DispStr = DispStr & "Not Loaded"
        End If
        Form1.DisplayStr(DispStr)
        DispStr = "Tab5: "
        If Form1.Form1_abTab5Data(0, 0) <> -1 Then
            AddrIdx = Form1.Form1_abTab5Data(0, 1)
            DispStr = DispStr & AddrIdx.ToString("X8") & "  "
            For DataIdx = 0 To 31
                Data = Flash_abTab0Buffer(AddrIdx + DataIdx And Flash_nPageRangeMasked)
                If Data = 65535 Then
                    DispStr = DispStr & " ??"
                Else
                    DispStr = DispStr & " " & Data.ToString("X2")
                End If
            Next DataIdx
        Else
            DispStr = DispStr & "Not Loaded"
        End If
        Form1.DisplayStr(DispStr)
    End Sub

    ''' <summary>
    ''' Computes a checksum over the buffer between two addresses with the algorithm chosen by the
    ''' form's CRC8/CRC16/CRC32 options, formatted as 2, 4 or 8 hex digits.
    ''' </summary>
    Public Function Flash_sGetTotalCRCxxCSum(ByVal StartAddr As Integer, ByVal EndAddr As Integer) As String
        Dim sChksums As String
        ' Only the 24-bit offsets are passed on, so the page byte is dropped: 01001234h becomes
        ' 001234h.
        StartAddr = StartAddr And Flash_nPageRangeMasked
        EndAddr = EndAddr And Flash_nPageRangeMasked
        ' This eight-zero string is returned when none of the three CRC options is checked.
        sChksums = "00000000"
        If Form1.optCRC8.Checked Then
            sChksums = CRC8_u32CalcChksums(Flash_abTab0Buffer, StartAddr, EndAddr).ToString("X2")
        ElseIf Form1.optCRC16.Checked Then
            sChksums = CRC16_u32CalcChksums(Flash_abTab0Buffer, StartAddr, EndAddr).ToString("X4")
        ElseIf Form1.optCRC32.Checked Then
            sChksums = CRC32_u32CalcChksums(Flash_abTab0Buffer, StartAddr, EndAddr).ToString("X8")
        End If
        Return sChksums
    End Function

    ''' <summary>
    ''' Decodes hex text into readable field lines using a format string of comma-separated triples
    ''' "name,format,byteCount"; each complete record of the summed byte count gives one output
    ''' line, and any shorter tail is listed as a remainder.
    ''' </summary>
    Private Function Flash_sExtractProgDate(ByVal FmtStr As String, ByVal DataStr As String) As String
        Dim StrLen As Integer
        Dim SubStr As String
        Dim ScanStr As String

        ' For decodeing
        Dim NameAry() As String
        Dim FmtAry() As String
        Dim NumbAry() As Integer
        Dim TotalBytes As Integer
        Dim Cnt As Integer
        Dim AryIdx As Integer
        Dim DataIdx As Integer
        Dim Numb As Integer
        Dim DispStr As String
        Dim HexStr As String
        Dim sAry() As String

        ' read the symbols from format string into the name, format and size arrays
        sAry = Split(FmtStr, ",")
        TotalBytes = 0
        ' The three arrays have slots 0 to 10, so the format string may hold at most 11 triples.
        ReDim NameAry(10)
        ReDim FmtAry(10)
        ReDim NumbAry(10)
        AryIdx = 0
        ' Reads three items per step, so the split list must hold a multiple of three entries or
        ' the index past the end fails.
        For Cnt = 0 To UBound(sAry) Step 3
            NameAry(AryIdx) = sAry(Cnt)
            FmtAry(AryIdx) = sAry(Cnt + 1)
            ' A byte count that is not a decimal integer makes Convert.ToInt32 throw.
            Numb = Convert.ToInt32(sAry(Cnt + 2))
            NumbAry(AryIdx) = Numb
            TotalBytes = TotalBytes + Numb
            AryIdx = AryIdx + 1
        Next

        ' StrLen becomes the index of the last field, and TotalBytes is doubled because each byte
        ' takes two hex characters in the text.
        StrLen = AryIdx - 1
        TotalBytes = TotalBytes * 2

        ' Spaces are removed so that "12 34" and "1234" are scanned the same way.
        ScanStr = DataStr.Replace(" ", "")

        DispStr = ""
        Do While Len(ScanStr) >= TotalBytes

            SubStr = Mid(ScanStr, 1, TotalBytes)
            HexStr = ""
            For AryIdx = 0 To StrLen
                Dim Name As String = NameAry(AryIdx)
                HexStr = HexStr & "  " & Name & ":"
                Numb = NumbAry(AryIdx)
                Dim Fmt As String = FmtAry(AryIdx)
                ' Takes this field's 2*Numb characters from the front of the record, then cuts
                ' them off so the next field starts at position 1.
                Dim DataHexStr As String = Mid$(SubStr, 1, Numb * 2)
                DataIdx = ((Numb * 2) + 1)
                SubStr = Mid(SubStr, DataIdx, (Len(SubStr) - DataIdx) + 1)

                Select Case Fmt
                    Case "Dec"
                        ' Dec reads the field as hex: "01 00" prints 256; a 4-byte field above
                        ' 7FFFFFFFh prints negative, and a longer field makes Convert.ToInt32
                        ' throw.
                        Numb = Convert.ToInt32(DataHexStr, 16)
                        HexStr = HexStr & Trim(Str(Numb))

                    Case "Hex"
                        HexStr = HexStr & DataHexStr & "h"

                    ' Date formats copy the hex digits unchanged and only insert dots, so bytes 12
                    ' 34 56 78 print "1234.56.78(YYYYMMDD)"; a length the format does not expect
                    ' prints "?" before the raw digits, and an unknown format prints only the
                    ' name.
                    Case "YYYYMMDD"
                        If Len(DataHexStr) = 8 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 4) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 7, 2)
                        ElseIf Len(DataHexStr) = 6 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 3, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 2)
                        Else
                            HexStr = HexStr & "?" & DataHexStr
                        End If
                        HexStr = HexStr & "(" & Fmt & ")"

                    Case "MMDDYYYY"
                        If Len(DataHexStr) = 8 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 3, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 4)
                        ElseIf Len(DataHexStr) = 6 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 3, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 2)
                        Else
                            HexStr = HexStr & "?" & DataHexStr
                        End If
                        HexStr = HexStr & "(" & Fmt & ")"

                    Case "DDMMYYYY"
                        If Len(DataHexStr) = 8 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 3, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 4)
                        ElseIf Len(DataHexStr) = 6 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 3, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 2)
                        Else
                            HexStr = HexStr & "?" & DataHexStr
                        End If
                        HexStr = HexStr & "(" & Fmt & ")"

                    Case "YYMMDD"
                        If Len(DataHexStr) = 6 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 3, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 2)
                        Else
                            HexStr = HexStr & "?" & DataHexStr
                        End If
                        HexStr = HexStr & "(" & Fmt & ")"

                    Case "MMDDYY"
                        If Len(DataHexStr) = 6 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 3, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 2)
                        Else
                            HexStr = HexStr & "?" & DataHexStr
                        End If
                        HexStr = HexStr & "(" & Fmt & ")"

                    Case "DDMMYY"
                        If Len(DataHexStr) = 6 Then
                            HexStr = HexStr & Mid$(DataHexStr, 1, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 3, 2) & "."
                            HexStr = HexStr & Mid$(DataHexStr, 5, 2)
                        Else
                            HexStr = HexStr & "?" & DataHexStr
                        End If
                        HexStr = HexStr & "(" & Fmt & ")"

                End Select
            Next
            DispStr = DispStr & HexStr & vbCrLf
            ' Drops the record just decoded; Mid clamps the one-too-long length to what is left.
            ScanStr = Mid(ScanStr, TotalBytes + 1, Len(ScanStr) - TotalBytes + 1)
        Loop

        ' Text shorter than one record is listed back in two-character pairs, e.g. "ABCD" becomes
        ' " AB CD".
        If ScanStr <> "" Then
            SubStr = ""
            For AryIdx = 1 To Len(ScanStr) Step 2
                SubStr = SubStr & Space(1) & Mid(ScanStr, AryIdx, 2)
            Next
            DispStr = DispStr & "   + remainder:" & SubStr & vbCrLf
        End If
        Flash_sExtractProgDate = DispStr
    End Function

    ' To scan the buffer in order to find out the sub-partition blocks within the segment
    Private Sub Flash_vScanSegmentBlocks(ByRef Flash_abBuffer() As Integer, _
                          ByVal DataAddrStart As Integer, ByVal DataAddrEnd As Integer)
        ' Walks the offsets from DataAddrStart to DataAddrEnd and stores each run of loaded cells
        ' as a (start, end) row of Flash_abScanSubSegTemp. Example: cells loaded at 100h-1FFh and
        ' 300h-3FFh, range 100h-3FFh, page byte 0: row 0 is 100h-1FFh, row 1 is 300h-3FFh, row 2
        ' starts with -1.
        Dim ScanIdx As Integer
        Dim EndIdx As Integer
        Dim SegIdx As Integer
        Dim StartAddr As Integer
        Dim SegBlockIdx As Integer
        Dim HexFmt As String
        Dim xxmask As Integer
        Dim StartAddrMasked As Integer
        Dim EndAddrMasked As Integer
        SegIdx = 0
        ' The table starts empty, so a range with no loaded cell leaves only this -1 in row 0.
        Flash_abScanSubSegTemp(SegIdx, 0) = -1
        If DataAddrEnd < 65536 Then
            HexFmt = "X4"
        ElseIf DataAddrEnd < 16777216 Then
            HexFmt = "X6"
        Else
            HexFmt = "X8"
        End If
        ' Example: DataAddrStart 12345678h gives page 12000000h and start offset 345678h;
        ' DataAddrEnd uses its own low 24 bits.
        xxmask = DataAddrStart And Flash_nPageIdxMasked
        StartAddrMasked = DataAddrStart And Flash_nPageRangeMasked
        ScanIdx = DataAddrStart And Flash_nPageRangeMasked
        EndIdx = DataAddrEnd And Flash_nPageRangeMasked
        For ScanIdx = ScanIdx To EndIdx
            SegBlockIdx = Flash_abBuffer(ScanIdx)
            If SegBlockIdx = &HFFFF Then
                ' A block ends on the cell before the first FFFFh. The page byte of DataAddrStart
                ' is ORed back, so stored addresses are full 32-bit values. Unloaded cells at the
                ' start of the range make no block.
                If ScanIdx > StartAddrMasked Then
                    Flash_abScanSubSegTemp(SegIdx, 0) = StartAddrMasked Or xxmask
                    EndAddrMasked = ScanIdx - 1
                    Flash_abScanSubSegTemp(SegIdx, 1) = EndAddrMasked Or xxmask
                    SegIdx = SegIdx + 1
                    SegBlockIdx = UBound(Flash_abScanSubSegTemp)
                    ' UBound of the 2-D table gives the row bound 20, so at most 21 blocks fit; on
                    ' overflow the warning is shown and rows 0-20 stay filled with no -1 row after
                    ' them.
                    If SegIdx > UBound(Flash_abScanSubSegTemp) Then
                        Form1.DisplayStr(">> Warning: Loaded file has exceeded the number of partition segment allowed !")
                        Exit Sub
                    End If
                    Flash_abScanSubSegTemp(SegIdx, 0) = -1
                End If
                For StartAddr = ScanIdx + 1 To EndIdx
                    If Flash_abBuffer(StartAddr) <> &HFFFF Then
                        ' ScanIdx is set one below the next loaded cell because the outer Next
                        ' adds one, so scanning continues from that cell, which also becomes the
                        ' new block start.
                        ScanIdx = StartAddr - 1
                        StartAddrMasked = StartAddr
                        Exit For
                    End If
                Next StartAddr
                ' No loaded cell up to the end: the -1 row already closes the table.
                If StartAddr > EndIdx Then Exit Sub
            End If
        Next ScanIdx
        ' On normal exit the For leaves ScanIdx at EndIdx + 1, so the last block ends exactly at
        ' the offset of DataAddrEnd. A last block in the table's last row leaves no room for -1.
        Flash_abScanSubSegTemp(SegIdx, 0) = StartAddrMasked Or xxmask
        EndAddrMasked = ScanIdx - 1
        Flash_abScanSubSegTemp(SegIdx, 1) = EndAddrMasked Or xxmask
        SegIdx = SegIdx + 1
        If SegIdx <= UBound(Flash_abScanSubSegTemp) Then Flash_abScanSubSegTemp(SegIdx, 0) = -1
    End Sub

    ''' <summary>
    ''' Returns the current download range through the ByRef arguments; Type 0 first resets both
    ''' module fields to zero, and any other Type leaves them unchanged.
    ''' </summary>
    Public Sub Flash_vDebugRefreshSeg(ByVal Type As Integer, ByRef AddrStart As Integer, ByRef AddrEnd As Integer)
        If Type = 0 Then
            Flash_iDLDataAddrStart = 0
            Flash_iDLDataAddrEnd = 0
        End If
        AddrStart = Flash_iDLDataAddrStart
        AddrEnd = Flash_iDLDataAddrEnd
    End Sub

    ''' <summary>
    ''' Fills start-address placeholders in template T from T1. When T1 holds comma-prefixed byte
    ''' pairs such as ",00,01,20,00", ",StartAddr1" becomes ",00", ",StartAddr2" becomes ",20,00",
    ''' ",StartAddr3" becomes ",01,20,00", and ",StartAddr4" becomes all of T1.
    ''' </summary>
    Private Function Flash_sSetStartAddrLength(ByVal T As String, ByVal T1 As String) As String
        Dim Str As String = T
        Str = Str.Replace(",StartAddr1", Right$(T1, 3))
        Str = Str.Replace(",StartAddr2", Right$(T1, 6))
        Str = Str.Replace(",StartAddr3", Right$(T1, 9))
        Str = Str.Replace(",StartAddr4", T1)
        ' The bare token goes last because it is a prefix of the numbered tokens; replacing it
        ' first would leave a stray digit after the inserted bytes.
        Str = Str.Replace(",StartAddr", T1)
        Return Str
    End Function

    ''' <summary>
    ''' Same scheme as Flash_sSetStartAddrLength for ",Size1" to ",Size4" and ",Size", with the same
    ''' last-three/six/nine-character cuts and the bare token replaced last.
    ''' </summary>
    Private Function Flash_sSetSizeLength(ByVal T As String, ByVal T1 As String) As String
        Dim Str As String = T
        Str = Str.Replace(",Size1", Right$(T1, 3))
        Str = Str.Replace(",Size2", Right$(T1, 6))
        Str = Str.Replace(",Size3", Right$(T1, 9))
        Str = Str.Replace(",Size4", T1)
        Str = Str.Replace(",Size", T1)
        Return Str
    End Function

    Public Function Flash_boIsOpCmdIdle() As Boolean
        If Flash_bBootLoadOpCmd = 0 Then
            Return True
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Automatic command state: the title and command tables, the two cursor positions into them,
    ''' and an active flag.
    ''' </summary>
    Dim abFlashAutoCommands(,) As String
    Dim abFlashAutoTabTitle(,) As String
    Dim FlashTabTitleIdx As Integer
    Dim FlashTabCmdIdx As Integer
    Dim boFlashAutoCmdActive As Boolean
    ''' <summary>
    ''' Arrays are reference types, so the module keeps the caller's own arrays, not copies; both
    ''' cursors restart at 0 and automatic mode is marked active.
    ''' </summary>
    Public Sub Flash_vInitAutoCmdBuffer(ByVal abTabTitle(,) As String, _
                                        ByVal abTabCmd(,) As String)
        abFlashAutoTabTitle = abTabTitle
        abFlashAutoCommands = abTabCmd
        FlashTabTitleIdx = 0
        FlashTabCmdIdx = 0
        boFlashAutoCmdActive = True
    End Sub

    ''' <summary>
    ''' Maps a command caption to its numeric command code. The match is exact, bilingual part
    ''' included, and any caption not listed returns FFh (255).
    ''' </summary>
    Public Function Flash_iGetDownLoadCommand(ByVal R As String) As Integer
        Dim iTemp As Integer = &HFF
        Select Case R
            Case "ECU Cold Reset : 硬件复位"
                iTemp = 2

            Case "Get Bootloader Version : 检查刷写软件版本号"
                iTemp = 3

            Case "Read Hardware Version Number 读取下位机硬件版本号"
                iTemp = 4

            Case "Read Software Version Number 读取下位机软件版本号"
                iTemp = 5

            Case "Select Target ECU ID : 选用物理寻址"
                iTemp = 6

            Case "Select Broadcast ID : 选用功能寻址"
                iTemp = 7

            Case "Default Session : 进入默认诊断会话"
                iTemp = 8

            Case "Extended Session : 进入扩展诊断会话"
                iTemp = 10

            Case "Security Access-Ext. Session : 扩展诊断会话安全访问"
                ' Both security-access captions map to 17; they differ only in this call on Form1,
                ' made during the lookup, which selects the access type before the command runs.
                Form1.SetExtendedModeAccessType()
                iTemp = 17

            Case "Supplier Session : 进入供应商诊断会话"
                iTemp = 11

            Case "Disable DTC : 诊断故障码设置控制请求:关闭"
                iTemp = 13

            Case "Enable DTC : 诊断故障码设置控制请求:启动"
                iTemp = 12

            Case "Stop Communication : 通讯控制请求:禁止接收和发送"
                iTemp = 15

            Case "Start Communication : 通讯控制请求:启动接收和发送"
                iTemp = 14

            Case "Blank Check : 检验内存空白"
                iTemp = 19

            Case "Erase Memory : 擦除全体内存"
                iTemp = 20

            Case "Check Pre-Condition : 检验刷写安全条件"
                iTemp = 18

            Case "Programming Session : 进入编程诊断会话"
                iTemp = 9

            Case "Security Access-Prog. Session : 编程诊断安全访问"
                Form1.SetProgramModeAccessType()
                iTemp = 17

            Case "Download + Seg CRC Check) : 下载数据(包含分段CRC校验和)"
                iTemp = 35

            Case "Download - No CRC Check : 下载数据(不含CRC校验和)"
                iTemp = 34

            Case "Check Integrity : 检验刷写可靠性"
                iTemp = 23

            Case "Check Dependency: 检验应用程序有效性"
                iTemp = 22

            Case "Check Tab Page Total CRC : 检验签页总CRC校验和"
                iTemp = 24

            Case "Supplier Program Data : 供应商写入数据(指纹)"
                iTemp = 25

            Case "OEM Program Data : 主机厂写入数据(指纹)"
                iTemp = 26

            Case "Get OEM Date Code : 查询主机厂写入数据(指纹)"
                iTemp = 27

            Case "Confirm to contiue : 确认继续下个指令"
                iTemp = 37

            Case "RCRRP Standard Time : 请求正确接收-响应待处理标准时间"
                iTemp = 38

            Case "RCRRP Extention Time : 请求正确接收-响应待处理扩长时间"
                iTemp = 39

            Case "Read All DTC : 读取所有诊断故障码"
                iTemp = 40

            Case "Read Current DTC : 读取当前诊断故障码"
                iTemp = 41

            Case "Clear DTC : 清除诊断故障码"
                iTemp = 42

            Case "Wait 100ms : 等候100毫秒"
                iTemp = 43

            Case "Wait 500ms : 等候500毫秒"
                iTemp = 44

            Case "Wait 1 sec : 等候1秒"
                iTemp = 45

            Case "Wait 2 sec : 等候2秒"
                iTemp = 46

            Case "Wait 3 sec : 等候3秒"
                iTemp = 47

            Case "Wait 4 sec : 等候4秒"
                iTemp = 48

            Case "Wait 5 sec : 等候5秒"
                iTemp = 49

        End Select
        Return iTemp
    End Function

    ''' <summary>
    ''' ECU reply text, emptied each time a new download request is displayed.
    ''' </summary>
    Dim Flash_sECUReplyStr As String
    ''' <summary>
    ''' Writes the reason and an abort notice to the transfer window, turns off the form's
    ''' automatic-command flag and the CRC one-button flag, runs Flash_vDownloadInit, and reselects
    ''' the standard TX ID option.
    ''' </summary>
    Public Sub Flash_vAbort1BtnOperation(ByVal T As String)
        formXferWindow.DisplayStr(Space(3) & T)
        formXferWindow.DisplayStr(Space(3) & "...退出全自动程式! Operation Aborted!")
        Form1.frm1_boFlashAutoCmdActive = False
        Flash_bo1BtnXferWithCRC = False
        Call Flash_vDownloadInit()
        Form1.optTxIDStd.Checked = True
    End Sub

    ' This part scan the str from left to right 
    ' any Hex (00~FF xx) will be converted to ascii 
    Private Function ExtractAsciiStr(ByVal S As String) As String
        Dim SubStr As String
        Dim StrIdx As Integer
        Dim HexVal As Byte
        Dim StrLen As Integer

        ' Input must be hex pairs separated by single spaces, "xx yy zz": the step of 3 jumps over
        ' each separator, so a 5-character "xx yy" gives two characters.
        StrLen = Len(S)
        SubStr = ""

        For StrIdx = 1 To StrLen Step 3 ' remember to skip the space char
            ' Trim covers a short last slice; a pair that is not valid hex makes Convert.ToByte
            ' throw.
            HexVal = Convert.ToByte(Trim(Mid(S, StrIdx, 2)), 16)
            SubStr = SubStr & Chr(HexVal)
        Next StrIdx

        Return SubStr
    End Function

    Private Function ExtractHexStr(ByVal S As String) As String
        Return S
    End Function


    ''' <summary>
    ''' Replaces ",TotalChksums" in T with the total CRC as comma-separated hex bytes, most
    ''' significant first: 4 bytes when Flash_iDLCRCtype is 32, otherwise 2 bytes.
    ''' </summary>
    Private Function UpdateTotalChksums(ByVal T As String, ByVal CRCTotal As Integer) As String
        Dim Str As String = T
        Dim CRCStr As String = ""
        If Flash_iDLCRCtype = 32 Then
            ' A negative Integer formats as its two's-complement 8 digits, so all 32 bits appear:
            ' 1234ABCDh gives ",12,34,AB,CD".
            CRCStr = CRCTotal.ToString("X8")
            CRCStr = "," & Mid$(CRCStr, 1, 2) & _
                  "," & Mid$(CRCStr, 3, 2) & _
                  "," & Mid$(CRCStr, 5, 2) & _
                  "," & Mid$(CRCStr, 7, 2)
            Str = Str.Replace(",TotalChksums", CRCStr)
        ElseIf Flash_iDLCRCtype = 16 Then
            CRCStr = CRCTotal.ToString("X4")
            CRCStr = "," & Mid$(CRCStr, 1, 2) & _
                         "," & Mid$(CRCStr, 3, 2)
            Str = Str.Replace(",TotalChksums", CRCStr)
        Else
            ' Any type other than 32 or 16 also writes two bytes; only the first four hex digits
            ' are used, so the value must fit in FFFFh.
            CRCStr = CRCTotal.ToString("X4")
            CRCStr = "," & Mid$(CRCStr, 1, 2) & _
                          "," & Mid$(CRCStr, 3, 2)
            Str = Str.Replace(",TotalChksums", CRCStr)
        End If
        Return Str
    End Function

    ''' <summary>
    ''' Replaces ",Chksums" in T with 1, 2 or 4 bytes for CRC types 8, 16 and 32; any other type
    ''' leaves the placeholder in place. ",TotalChksums" does not contain ",Chksums", so each helper
    ''' touches only its own token.
    ''' </summary>
    Private Function UpdateChksums(ByVal T As String, ByVal iCRC As Integer) As String
        Dim CRCStr As String = ""
        Dim Str As String = T
        If Flash_iDLCRCtype = 32 Then
            CRCStr = iCRC.ToString("X8")
            CRCStr = "," & Mid$(CRCStr, 1, 2) & _
                  "," & Mid$(CRCStr, 3, 2) & _
                  "," & Mid$(CRCStr, 5, 2) & _
                  "," & Mid$(CRCStr, 7, 2)
            Str = Str.Replace(",Chksums", CRCStr)
        ElseIf Flash_iDLCRCtype = 16 Then
            CRCStr = iCRC.ToString("X4")
            CRCStr = "," & Mid$(CRCStr, 1, 2) & _
                     "," & Mid$(CRCStr, 3, 2)
            Str = Str.Replace(",Chksums", CRCStr)
        ElseIf Flash_iDLCRCtype = 8 Then
            ' For CRC8 the value must fit in FFh: X2 only pads, and only the first two digits are
            ' used.
            CRCStr = iCRC.ToString("X2")
            CRCStr = "," & Mid$(CRCStr, 1, 2)
            Str = Str.Replace(",Chksums", CRCStr)
        End If
        Return Str
    End Function

    ''' <summary>
    ''' Download range shown by the request display and returned by Flash_vDebugRefreshSeg; both
    ''' hold full addresses, page byte included.
    ''' </summary>
    Dim Flash_iDLDataAddrStart As Integer
    Dim Flash_iDLDataAddrEnd As Integer
    ''' <summary>
    ''' Checksum width in bits (8, 16 or 32), used to pick how many bytes the checksum helpers
    ''' write.
    ''' </summary>
    Public Flash_iDLCRCtype As Integer
    ''' <summary>
    ''' The top byte of an address is its page and the low 24 bits index the buffer: 12345678h gives
    ''' page 12000000h and offset 345678h.
    ''' </summary>
    Public Const Flash_nPageIdxMasked As Integer = &HFF000000
    Public Const Flash_nPageRangeMasked As Integer = &HFFFFFF

    ' When operation is 1byte operation without CRC, the file will be automatically load into
    ' the code buffer which is equalvient as going to tab0 view. Therefore when iDownLoadOpType 
    ' is not same as "SINGLE_CMD_WITH_CRC", the program will skip IF-Then statement to perform
    ' single byte download operation.
    Public Flash_bo1BtnXferWithCRC As Boolean

    ''' <summary>
    ''' Holds 1000002h Integer cells, about 64 MB, with FFFFh marking a cell that holds no data.
    ''' </summary>
    Dim Flash_abTab0Buffer(Flash_nPageRangeMasked + 1) As Integer ' one spare cell: the 16-bit sum reads end + 1
    ''' <summary>
    ''' The last row index of the 21-row tab tables and of the segment scan table.
    ''' </summary>
    Public Const TabDataSize As Integer = 20
    ''' <summary>
    ''' Segment scan result, 21 rows of (start address, end address); a -1 start ends the list
    ''' unless all 21 rows are used.
    ''' </summary>
    Public Flash_abScanSubSegTemp(TabDataSize, 1) As Integer '20081019
End Module
