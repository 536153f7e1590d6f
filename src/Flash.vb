' Reads Intel HEX and S-record files into the shared Tab0 buffer and tracks the lowest and highest
' addresses written. It computes CRC and byte-sum checksums over an address range, and keeps the
' command state for a timed download sequence. For an Intel HEX file, each line is first checked
' whole by Flash_boCheckIntelHexStrValidity. Flash_boExtractHexStr then splits it into
' Flash_iHexStrData and the address and type fields. Flash_vFillBuffer copies the data bytes and
' widens Flash_iDataAddrStart and Flash_iDataAddrEnd, and that range goes to
' Flash_vScanSegmentBlocks. Device replies are stored only while the download timer runs.
Option Strict Off
Option Explicit On

Partial Module Flash
    ''' <summary>
    ''' Tick count at which the operation watchdog expires, set by Flash_vRefreshOpWatchDog.
    ''' </summary>
    Dim Flash_lWatchDogOp As Long

    ''' <summary>
    ''' Address field of the last Intel HEX record that Flash_boExtractHexStr read.
    ''' </summary>
    Dim Flash_iHexStrAddr As Integer
    ''' <summary>
    ''' Record type of that record, read by Flash_boLoadIntelHexFile to choose what to do with it.
    ''' </summary>
    Dim Flash_iHexExtendCtrlCode As Integer
    ''' <summary>
    ''' Highest unpage-masked address Flash_vFillBuffer has written; nothing in this module resets
    ''' it.
    ''' </summary>
    Dim Flash_iROMSizeScan As Integer
    ''' <summary>
    ''' Lowest and highest addresses written, compared as unsigned 32-bit values in
    ''' Flash_vFillBuffer.
    ''' </summary>
    Dim Flash_iDataAddrStart As Integer
    Dim Flash_iDataAddrEnd As Integer
    'Flash_CRC vars
    Dim Flash_iCRC8CSum As Integer
    ''' <summary>
    ''' Results of the last CRC8, CRC16 or CRC32 run in Flash_vUpdateTabSegment.
    ''' </summary>
    Dim Flash_iCRC16CSum As Integer
    Dim Flash_u32CRC32CSum As UInteger
    Public Flash_iByteSumCSum16 As Integer
    Public Flash_iByteSumCSum8 As Integer

    ' The unsigned 32-bit mask as a Long (&HFFFFFFFF alone is the Integer -1).
    Public Flash_l32bitMasked As Long = &HFFFFFFFFL

    ''Hex File Handler
    ''' <summary>
    ''' Element 0 holds the data byte count, 1..count the bytes, count+1 the record checksum.
    ''' </summary>
    Dim Flash_iHexStrData(257) As Integer
    ''' <summary>
    ''' Element 0 holds the data byte count of the last S-record, 1..count its data bytes.
    ''' </summary>
    Dim Flash_iS19StrData(256) As Integer

    Private Function Flash_boExtractHexStr(ByVal H As String) As Boolean
        Dim i As Integer
        Dim FinalAddr As Integer
        Dim iData As Integer
        Dim idx As Integer
        Dim icsum As Integer
        ' Eleven characters is the shortest record: colon, count, four address digits, type and
        ' checksum with no data.
        If (Left(H, 1) <> ":") Then Return (False)
        If (Len(H) < 11) Then Return (False)
        i = Val("&H" + Mid(H, 2, 2))
        ' The record needs count*2+11 characters, e.g. count 3 needs 17.
        If (Len(H) < i * 2 + 11) Then
            MsgBox("Encountered length error in " + H)
            Return (False)
        End If
        Flash_iHexStrData(0) = i
        ' The address bytes and type are kept in module fields so the caller can read them after
        ' the call.
        FinalAddr = Module_GenLib.HexToDec(Mid(H, 4, 4))
        Flash_iHexStrAddr = FinalAddr
        idx = FinalAddr + i
        Flash_iHexExtendCtrlCode = Val("&H" + Mid(H, 8, 2))

        ' All bytes after the colon must sum to 0 mod 256. For ":0300300002337A1E":
        ' 03+00+30+00+02+33+7A = E2h, and E2h+1Eh = 100h, giving 0.
        icsum = i
        icsum = (icsum + (FinalAddr And &HFF) + Int(FinalAddr / 256)) And &HFF
        icsum = (icsum + Flash_iHexExtendCtrlCode) And &HFF
        ' Runs count+1 times, so the record checksum lands in element count+1 after the data
        ' bytes.
        For idx = 0 To i
            Dim pos As Integer
            pos = 10 + idx * 2
            Dim s As String

            s = Mid(H, pos, 2)
            iData = Val("&H" + s)
            Flash_iHexStrData(idx + 1) = iData
            icsum = (icsum + Val("&H" + s)) And &HFF
        Next
        If (icsum <> 0) Then
            Return (False)
        End If
        Return (True)
    End Function
    ''' <summary>
    ''' Checks that the hex digits after the colon are exactly count+5 bytes (count, two address
    ''' bytes, type, checksum) and that they sum to 0 mod 256. It reports a failure in the form. The
    ''' colon itself is not checked here. A non-hex pair makes Convert.ToUInt32 throw instead of
    ''' returning False.
    ''' </summary>
    Private Function Flash_boCheckIntelHexStrValidity(ByVal IntelStr As String) As Boolean
        Dim i As Integer
        Dim iAddr As Integer
        Dim tmp1, tmp2 As String
        Dim iChkSum As Integer
        tmp1 = Mid(IntelStr, 2, Len(IntelStr) - 1)
        tmp2 = Mid(IntelStr, 2, 2)
        iAddr = Convert.ToUInt32(tmp2, 16) + 5
        ' An exact match is needed, so trailing characters also fail; ":0300300002337A1E" gives 8
        ' bytes and 16 digits.
        If (Len(tmp1) <> iAddr * 2) Then
            Form1.DisplayStr("Warning: Format error found in " & IntelStr)
            Return (False)
        End If
        iChkSum = 0
        For i = 0 To iAddr * 2 - 2 Step 2
            Dim HexData As Integer
            tmp2 = Mid(tmp1, i + 1, 2)
            HexData = Convert.ToUInt32(tmp2, 16)
            iChkSum = (iChkSum + HexData) And &HFF
        Next
        If (iChkSum <> 0) Then
            Form1.DisplayStr("Warning: Checksums error found in " & IntelStr)
            Return (False)
        End If
        Return (True)
    End Function
    ''' <summary>
    ''' Every index from 0 to 5 loads into Flash_abTab0Buffer; any other index returns False without
    ''' reading the file.
    ''' </summary>
    Public Function Flash_boLoadS19File(ByVal Idx As Integer, ByVal FN As String) As Boolean
        Select Case Idx
            Case 0
                Return (Flash_boLoadS19FileIdx(Flash_abTab0Buffer, FN))
            Case 1
                Return (Flash_boLoadS19FileIdx(Flash_abTab0Buffer, FN))
            Case 2
                Return (Flash_boLoadS19FileIdx(Flash_abTab0Buffer, FN))
            Case 3
                Return (Flash_boLoadS19FileIdx(Flash_abTab0Buffer, FN))
            Case 4
                Return (Flash_boLoadS19FileIdx(Flash_abTab0Buffer, FN))
            Case 5
                Return (Flash_boLoadS19FileIdx(Flash_abTab0Buffer, FN))
        End Select
        Return (False)
    End Function
    ''' <summary>
    ''' The shared start and end fields passed to the S-record loader are then handed to
    ''' Flash_vScanSegmentBlocks, but only when the loader returns True.
    ''' </summary>
    Public Function Flash_boLoadS19FileIdx(ByRef Flash_abBuffer() As Integer, ByVal FN As String) As Boolean
        If (Module_S19.S19_boLoadS19File(FN, Flash_abBuffer, Flash_iDataAddrStart, Flash_iDataAddrEnd) = True) Then
            Flash_vScanSegmentBlocks(Flash_abBuffer, Flash_iDataAddrStart, Flash_iDataAddrEnd)
            Return (True)
        Else
            Return (False)
        End If
    End Function
    ''' <summary>
    ''' The Intel HEX twin of Flash_boLoadS19File: indexes 0 to 5 load into the Tab0 buffer. Records
    ''' 00 (data), 01 (end), 02 (segment base x16) and 04 (linear base, upper 16 bits) are used; 03
    ''' and 05 are ignored. A bad record stops the load with False, as does a file that can't be
    ''' read or holds no data.
    ''' </summary>
    Public Function Flash_boLoadIntelHexFile(ByVal Idx As Integer, ByVal FN As String) As Boolean
        Dim H As String
        ' The base address carries over from one record to the next until a type 02 or 04 record
        ' replaces it.
        Dim iBaseAddr As Integer = 0
        Dim boData As Boolean = False
        If (Idx < 0) Or (Idx > 5) Then Return (False)
        ' Start is set to FFFFFFFFh (the highest masked value) and End to 0, so Flash_vFillBuffer
        ' moves both to the first data byte.
        Flash_iDataAddrStart = -1
        Flash_iDataAddrEnd = 0
        Try
            ' File and hex-parse exceptions end up in the Catch below, which reports them and
            ' returns False.
            For Each H In System.IO.File.ReadAllLines(FN)
                H = Trim(H)
                If (H = "") Then Continue For
                ' The validity check reports a bad record; Flash_boExtractHexStr then splits it.
                If (Flash_boCheckIntelHexStrValidity(H) = False) OrElse (Flash_boExtractHexStr(H) = False) Then Return (False)
                Select Case Flash_iHexExtendCtrlCode
                    Case 0
                        Flash_vFillBuffer(Flash_abTab0Buffer, iBaseAddr, Flash_iHexStrAddr)
                        ' An empty data record still passes through Flash_vFillBuffer but does not
                        ' count as data.
                        If (Flash_iHexStrData(0) > 0) Then boData = True
                    Case 1
                        Exit For
                    Case 2
                        ' Segment base: the two data bytes times 16, e.g. 12h 34h gives 12340h.
                        iBaseAddr = (Flash_iHexStrData(1) * 256 + Flash_iHexStrData(2)) * 16
                    Case 4
                        ' Linear base: the two data bytes become the upper 16 bits, e.g. 00h 01h
                        ' gives 10000h. A first byte of 80h or more gives a negative Integer,
                        ' which Flash_vFillBuffer compares through the unsigned mask.
                        iBaseAddr = (Flash_iHexStrData(1) * 256 + Flash_iHexStrData(2)) << 16
                End Select
            Next
        Catch ex As Exception
            Form1.DisplayStr("Warning: Cannot load " & FN & ": " & ex.Message)
            Return (False)
        End Try
        If (boData = False) Then
            Form1.DisplayStr("Warning: No data found in " & FN)
            Return (False)
        End If
        Flash_vScanSegmentBlocks(Flash_abTab0Buffer, Flash_iDataAddrStart, Flash_iDataAddrEnd)
        Return (True)
    End Function
    ''' <summary>
    ''' Always computes over Flash_abTab0Buffer, whatever tab is shown.
    ''' </summary>
    Public Sub Flash_vUpdateCSumValues(ByVal st As Integer, ByVal ed As Integer)
        Flash_vUpdateTabSegment(Flash_abTab0Buffer, st, ed)
    End Sub
    Private Sub Flash_vUpdateTabSegment(ByRef Flash_abBuffer() As Integer, ByVal DataAddrStart As Integer, ByVal DataAddrEnd As Integer)
        Dim S As String
        ' A range that ends before it starts returns, leaving the earlier checksums unchanged.
        If (DataAddrEnd < DataAddrStart) Then Return

        ' The placeholder stays shown when none of the three CRC options is checked.
        Form1.Form1_vDisplayTabPageCRCHash(Form1.TabControlTabIdx, "CRCxx: ----")
        ' Exactly one CRC width is computed: CRC8 shown as 2 hex digits, CRC16 as 4, CRC32 as 8.
        ' The value is also copied to Form1.Form1_u32NewCRC.
        If (Form1.optCRC8.Checked) Then
            Flash_iCRC8CSum = Module_CRC8.CRC8_u32CalcChksums(Flash_abBuffer, DataAddrStart, DataAddrEnd)
            Form1.Form1_u32NewCRC = Flash_iCRC8CSum
            S = Flash_iCRC8CSum.ToString("X2")
            Form1.Form1_vDisplayTabPageCRCHash(Form1.TabControlTabIdx, "CRC8  Hash: " + S + "h")
        ElseIf (Form1.optCRC16.Checked) Then
            Flash_iCRC16CSum = Module_CRC16.CRC16_u32CalcChksums(Flash_abBuffer, DataAddrStart, DataAddrEnd)
            Form1.Form1_u32NewCRC = Flash_iCRC16CSum
            S = Flash_iCRC16CSum.ToString("X4")
            Form1.Form1_vDisplayTabPageCRCHash(Form1.TabControlTabIdx, "CRC16 Hash: " + S + "h")
        ElseIf (Form1.optCRC32.Checked) Then
            Flash_u32CRC32CSum = Module_CRC32.CRC32_u32CalcChksums(Flash_abBuffer, DataAddrStart, DataAddrEnd)
            Form1.Form1_u32NewCRC = Flash_u32CRC32CSum
            S = Flash_u32CRC32CSum.ToString("X8")
            Form1.Form1_vDisplayTabPageCRCHash(Form1.TabControlTabIdx, "CRC32 Hash Seg: " + S + "h")
        End If
        ' Both byte sums are computed for every valid range, whichever CRC option is set.
        Flash_iByteSumCSum16 = Module_SumChksums.SUMChkSums_iCalc16bitSum(Flash_abBuffer, DataAddrStart, DataAddrEnd)
        Form1.Form1_u32NewSumCSum = Flash_iByteSumCSum16
        Flash_iByteSumCSum8 = Module_SumChksums.SUMChkSums_iCalc8bitSum(Flash_abBuffer, DataAddrStart, DataAddrEnd)
    End Sub
    ''' <summary>
    ''' Checks one S-record and copies its data bytes into the buffer at its address. It returns an
    ''' empty string on success or the error text it also shows in a message box. Count, address,
    ''' data and checksum arrive as separate hex strings.
    ''' </summary>
    Private Function Flash_sExtractS19DataStr(ByRef Flash_abBuffer() As Integer, ByVal S19Type As String, ByVal S19Cnt As String, ByVal S19Addr As String, ByVal S19Data As String, ByVal S19CS As String) As String
        Dim S19FinalAddr As Integer
        Dim S19iData As Integer
        Dim idx As Integer
        Dim tmp As String
        Dim S19iCheckSum As Integer
        Dim S19DataCnt, S19AddrCnt, S19DataCntRead As Integer
        Dim S19TempStr As String
        S19TempStr = S19Type + S19Cnt + S19Addr + vbCrLf + vbCrLf
        S19DataCnt = Convert.ToInt32(S19Cnt, 16)
        S19FinalAddr = Convert.ToInt32(S19Addr, 16)
        ' The count covers address, data and checksum bytes. For S1 with count 13h and a 4-digit
        ' address: 19 - 2 - 1 = 16 data bytes.
        S19DataCnt = S19DataCnt - Len(S19Addr) \ 2
        S19DataCnt = S19DataCnt - 1   'Subtract one NA checksums byte
        S19DataCntRead = Len(S19Data) \ 2
        If (S19DataCntRead <> S19DataCnt) Then
            tmp = "Incorrect Data byte found ! This data string will be ignored."
            MsgBox(S19TempStr + tmp, MsgBoxStyle.Critical, "Error")
            Return (tmp)
        End If
        Flash_iS19StrData(0) = S19DataCnt
        S19AddrCnt = 1
        idx = S19FinalAddr
        ' Up to four address bytes are added, so S1, S2 and S3 addresses all fit the same sum.
        S19iCheckSum = Convert.ToInt32(S19Cnt, 16)
        S19iCheckSum = S19iCheckSum + (idx And &HFF)
        idx = idx >> 8
        S19iCheckSum = S19iCheckSum + (idx And &HFF)
        idx = idx >> 8
        S19iCheckSum = S19iCheckSum + (idx And &HFF)
        idx = idx >> 8
        S19iCheckSum = S19iCheckSum + (idx And &HFF)
        idx = idx >> 8
        S19iCheckSum = S19iCheckSum And &HFF
        If (S19Data <> "") Then
            For idx = 1 To Len(S19Data) Step 2
                tmp = "&H" + Mid(S19Data, idx, 2)
                S19iData = Val(tmp)
                Flash_iS19StrData(S19AddrCnt) = S19iData
                S19AddrCnt = S19AddrCnt + 1
                S19iCheckSum = (S19iCheckSum + S19iData) And &HFF
            Next
        End If
        'Check and combine the s19CheckSums
        S19iCheckSum = 255 - S19iCheckSum 'Complement the checksums value
        ' S-record checksum is the ones' complement of the low byte of count, address and data. A
        ' sum of 0Fh needs F0h.
        If (S19iCheckSum <> Val("&H" + S19CS)) Then
            tmp = "Incorrect Checksums found ! This data string will be ignored."
            MsgBox(S19TempStr + tmp, MsgBoxStyle.Critical, "Error")
            Return (tmp)
        End If

        ' S0 header records are checked but never written to the buffer.
        If ((S19Data <> "") And (S19Type <> "S0")) Then
            For idx = 1 To S19DataCnt
                ' The check runs per byte, so bytes before the one past UBound are already stored
                ' when the error returns.
                If (S19FinalAddr > UBound(Flash_abBuffer)) Then
                    tmp = "Data location exceeds the buffer size ! This data string will be ignored."
                    MsgBox(S19TempStr + tmp, MsgBoxStyle.Critical, "Error")
                    Return (tmp)
                End If
                Flash_abBuffer(S19FinalAddr) = Flash_iS19StrData(idx)
                S19FinalAddr = S19FinalAddr + 1
            Next
        End If
        Return ("")
    End Function
    ''' <summary>
    ''' Writes the current record's data bytes at base plus record address. It raises
    ''' Flash_iROMSizeScan and widens the start/end range. For base 10000h, address 0010h and 3
    ''' bytes, it writes 10010h..10012h. Start goes from FFFFFFFFh to 10010h and End from 0 to
    ''' 10012h.
    ''' </summary>
    Private Sub Flash_vFillBuffer(ByRef Flash_abBuffer() As Integer, ByVal iBaseAddr As Integer, ByVal iHexStrAddr As Integer)
        Dim Addr, j As Integer
        Dim AddrR, DataR As Long
        Dim Addr2 As Long
        Dim iRes As Long
        Addr = iBaseAddr + iHexStrAddr

        For j = 1 To Flash_iHexStrData(0)
            Dim AddrTemp As Integer
            AddrTemp = Addr + j - 1
            AddrR = (Addr + j - 1) And Flash_l32bitMasked
            ' Only the buffer index is reduced by Flash_nPageRangeMasked; the tracked addresses
            ' keep the full value.
            Flash_abBuffer(AddrTemp And Flash_nPageRangeMasked) = Flash_iHexStrData(j)
            ' Masking with the Long mask turns a negative Integer into its unsigned value, e.g. -1
            ' into FFFFFFFFh, so high addresses compare above low ones.
            iRes = Flash_iROMSizeScan And Flash_l32bitMasked
            If (iRes < AddrR) Then Flash_iROMSizeScan = AddrTemp
            Addr2 = Flash_iDataAddrStart And Flash_l32bitMasked
            DataR = Flash_iDataAddrEnd And Flash_l32bitMasked
            If (AddrR < Addr2) Then Flash_iDataAddrStart = AddrTemp
            If (AddrR > DataR) Then Flash_iDataAddrEnd = AddrTemp
        Next
    End Sub
    ''' <summary>
    ''' Shows the start, end and size of the loaded range in hex plus a size in K, then enables the
    ''' download controls.
    ''' </summary>
    Private Sub Flash_vScanDownloadDataBlocks(ByRef Flash_abBuffer() As Integer, ByVal iDataAddrStart As Integer, ByVal iDataAddrEnd As Integer)
        Dim T As String
        Dim tmp As String
        Dim iLen As Integer
        T = ""
        tmp = iDataAddrStart.ToString("X8")
        T = T + "Start Address: " + tmp + "h" + vbCrLf
        tmp = iDataAddrEnd.ToString("X8")
        T = T + "End Address: " + tmp + "h" + vbCrLf
        ' The amount added to end minus start comes from Form1.Form1_iBLDataSizeCountFrom0_1.
        iLen = (iDataAddrEnd - iDataAddrStart + Form1.Form1_iBLDataSizeCountFrom0_1)
        tmp = (iLen).ToString("X8")
        T = T + "Total data Size: " + tmp + "h" + " ("
        iLen = iLen + 1
        ' The K figure is cut to two decimals by padding and truncating. 1536 gives "1.5", then
        ' "1.500", then "1.50", while 1024 gives "1" unchanged.
        tmp = Trim(Str(iLen / 1024))
        iLen = InStr(tmp, ".")
        If (iLen > 0) Then
            tmp = tmp + "00"
            tmp = Mid(tmp, 1, iLen + 2)
        End If

        T = T + tmp + "K)"
        Form1.DisplayStr(T + vbNewLine)
        Form1.gbDownloadOperation.Enabled = True
    End Sub
    Public Sub Flash_vDownloadInit()
        ' A pending 32h command keeps both its command and its step.
        If Flash_bBootLoadOpCmd <> &H32 Then
            Flash_bBootLoadOpCmd = 0
            Flash_bOpSubCmdSeq = 0
        End If
    End Sub
    Public Sub Flash_vUpdateECUReplyStr(ByVal T As String)
        Dim iLen As Integer
        Dim Y As String
        Y = ""
        ' Replies arriving while the download timer is off are dropped. An Ack is cut after its
        ' last byte and the space after it, which the readers drop: "Ack >>   LL" takes 11
        ' characters and each byte 3 more. The dump holds 15 bytes on its first line; a longer
        ' reply keeps its layout.
        If (Form1.TimerDownloadOp.Enabled = True) Then
            If (Mid(T, 1, 6) = "Ack >>") Then
                Y = Trim(Mid(T, 7, Len(T) - 7))
                iLen = Val("&H" + Split(Y, " ")(0))
                ' A 3-byte Ack is kept to 3*3+12 = 21 characters.
                If iLen < 16 Then T = Mid(T, 1, iLen * 3 + 12)
            End If
            Flash_sECUReplyStr = T
            Form1.lblDebugAck.Text = T
        End If
    End Sub
    ''' <summary>
    ''' Starts a new command at step 0, clears the last read-by-ID description and gives the
    ''' operation 5500 ms on the watchdog.
    ''' </summary>
    Public Sub Flash_vSetDownloadCmd(ByVal bcmd As Integer)
        Flash_bOpSubCmdSeq = 0
        Flash_bBootLoadOpCmd = bcmd
        Form1.UDS_sLastTxRdDataByIDDesc = ""
        Flash_vRefreshOpWatchDog(5500)
    End Sub
    ''' <summary>
    ''' Stops the download timer while the modal box is open so no tick runs during it. The timer is
    ''' re-enabled afterwards whatever its earlier state.
    ''' </summary>
    Private Sub Flash_vMsgbox(ByVal T As String)
        Form1.TimerDownloadOp.Enabled = False
        MsgBox(T)
        Form1.TimerDownloadOp.Enabled = True
    End Sub
    ''' <summary>
    ''' Every index, including those outside 0..7, runs the commands on Flash_abTab0Buffer.
    ''' </summary>
    Public Sub Flash_vDoDownLoadCommands(ByVal Idx As Integer)
        Select Case Idx
            Case 0
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
            Case 1
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
            Case 2
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
            Case 3
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
            Case 4
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
            Case 5
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
            Case 6
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
            Case 7
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
            Case Else
                Flash_vDoDownLoadCommandsTab(Flash_abTab0Buffer)
        End Select
    End Sub
    ''' <summary>
    ''' Local time as 24-hour HH:MM:SS with two digits per field, e.g. 09:05:03.
    ''' </summary>
    Public Function GetTimeString() As String
        Dim sSec, sMin, sHr As Integer
        Dim Timer1 As System.DateTime
        Timer1 = Date.Now
        sSec = DateAndTime.Second(Timer1)
        sMin = DateAndTime.Minute(Timer1)
        sHr = DateAndTime.Hour(Timer1)
        GetTimeString = sHr.ToString("00") + ":" + sMin.ToString("00") + ":" + sSec.ToString("00")
    End Function
    ''' <summary>
    ''' The deadline is the current tick count plus iTimeMs, held in a Long.
    ''' </summary>
    Public Sub Flash_vRefreshOpWatchDog(ByVal iTimeMs As Integer)
        Flash_lWatchDogOp = GetTickCount() + iTimeMs
    End Sub
End Module
