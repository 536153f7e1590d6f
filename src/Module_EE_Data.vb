' Loads comma-separated EE option maps from a file into a shared table, displays them, writes the
' selected map to a device, and reads the device's EE back for display and comparison.
' OpenEEDataFile resets EE_abEEMapData to -1. LoadEEDataBuffer then uses the header to label the
' ten map option buttons and the following lines to fill the table, one row per EE word with its
' address in column 0. The display, download and compare routines walk that table from row 0 by
' the same rule: a new line or request starts where addresses stop rising in steps of 2, or after
' 8 words, and the walk ends at the first row whose address is -1, or at row 256. Device traffic
' goes through Form1's command buffer and SendCmdString, with replies read from frm1_abRxBufTemp;
' EE_vCompareData checks against frm1_abRdEEMemBuffer as last filled, for example by
' EE_vEEUploadFromServerAll. EE_boAbort, set from the panel, is polled between requests during
' upload and download.
Option Strict Off
Option Explicit On
Module Module_EE_Data
    ''' <summary>
    ''' Milliseconds since start-up, wrapping like the Windows tick count; the one tick source of the program.
    ''' </summary>
    Public Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function

    Const nColSize As Integer = 11
    Const nRowSize As Integer = 256
    '-----------------------------------
    Const nTxStrMsgLenPos As Integer = 0
    ''' <summary>
    ''' With the length byte at position 0, these positions lay out a write request: byte 0 counts
    ''' the bytes after it (5 plus the data length), then come SID, sub-function, address high byte,
    ''' address low byte, data length, and the data itself from byte 6.
    ''' </summary>
    Const nTxStrSidPos As Integer = 1
    Const nTxBufPidPos As Integer = 2
    Const nTxBufAddrHiPos As Integer = 3
    Const nTxBufAddrLoPos As Integer = 4
    Const nTxBufDataLenPos As Integer = 5
    Const nTxBufDataStartPos As Integer = 6


    ''' <summary>
    ''' Index of the last data row read, that is the row count minus one; -1 when loading fails or
    ''' the file holds only a header. Rows past the table are still counted, so it can exceed 256.
    ''' </summary>
    Dim EE_iDataSize As Integer
    ' Set by the EE panel's Abort button; the running download or upload stops after its request in progress.
    Public EE_boAbort As Boolean

    Dim CRLF As String = Chr(13) + Chr(10)
    ''' <summary>
    ''' Bounds are inclusive, giving rows 0 to 256 and columns 0 to 11: column 0 holds the row's EE
    ''' address, columns 1 to 10 the values of the maps named in the header. -1 marks an empty cell,
    ''' and -1 in column 0 ends the walk of the display, download and compare routines.
    ''' </summary>
    Public EE_abEEMapData(256, 11) As Integer

    ''' <summary>
    ''' Lets the user pick an EMP file and loads it into EE_abEEMapData, resetting the map buttons
    ''' first so only maps named in the new header become selectable; on cancel the buttons stay
    ''' disabled while the table keeps its old contents.
    ''' </summary>
    Public Sub OpenEEDataFile()
        Dim FN As String
        '----------------------------------------------------------------------------------------------------------------
        ' Open a EE data file
        ' Default file extension is EMP
        ' Data format is comma delimated
        '

        Form1.optEEMap1.Text = "n/a"
        Form1.optEEMap2.Text = "n/a"
        Form1.optEEMap3.Text = "n/a"
        Form1.optEEMap4.Text = "n/a"
        Form1.optEEMap5.Text = "n/a"
        Form1.optEEMap6.Text = "n/a"
        Form1.optEEMap7.Text = "n/a"
        Form1.optEEMap8.Text = "n/a"
        Form1.optEEMap9.Text = "n/a"
        Form1.optEEMap10.Text = "n/a"

        Form1.optEEMap1.Enabled = False
        Form1.optEEMap2.Enabled = False
        Form1.optEEMap3.Enabled = False
        Form1.optEEMap4.Enabled = False
        Form1.optEEMap5.Enabled = False
        Form1.optEEMap6.Enabled = False
        Form1.optEEMap7.Enabled = False
        Form1.optEEMap8.Enabled = False
        Form1.optEEMap9.Enabled = False
        Form1.optEEMap10.Enabled = False

        ' Kept off until a load ends with at least one data row.
        Form1.btnEEDownloadToServer.Enabled = False

        Form1.RichTextBox_Result.Clear()
        ' LoadEEDataBuffer empties the result box, so this text remains only if the dialog is
        ' cancelled.
        Form1.RichTextBox_Result.Text += "Debugging is switched off"



        Form1.OpenFileDialogEE.Filter = "EE Data file (*.EMP)|*.EMP|All file (*.*)|*.*"
        Form1.OpenFileDialogEE.Multiselect = False
        Form1.OpenFileDialogEE.Title = "Select EE Map file for upload"
        Form1.OpenFileDialogEE.DefaultExt = "EMP"
        Form1.OpenFileDialogEE.InitialDirectory = Form1.EEFileOpenDirectory
        FN = Form1.EEFileOpenDirectory

        ' Cleared so a cancelled dialog yields an empty name rather than the last file chosen.
        Form1.OpenFileDialogEE.FileName = ""
        Form1.OpenFileDialogEE.ShowDialog()
        FN = Form1.OpenFileDialogEE.FileName

        If FN = "" Then
            ' FileClose with no file number closes every file opened with FileOpen.
            FileClose()
            Exit Sub
        End If

        ' Remembers the chosen file's folder, everything before the last separator, as the start
        ' folder for the next dialog.
        Form1.EEFileOpenDirectory = FN.Substring(0, FN.LastIndexOf(IO.Path.DirectorySeparatorChar))

        '------------------------------------------------------------------------------------
        ClearEEDataBuffer()
        ' The table was reset to -1 just before, so rows from a longer earlier file cannot survive
        ' past the new data and the -1 end marker holds.
        LoadEEDataBuffer(FN)

        ' A file that failed to load, or holds no data row, leaves the download off.
        Form1.btnEEDownloadToServer.Enabled = EE_iDataSize >= 0
    End Sub

    ''' <summary>
    ''' Marks every cell of EE_abEEMapData empty with -1, including row 256 and column 11.
    ''' </summary>
    Private Sub ClearEEDataBuffer()
        Dim ti As Integer
        Dim tj As Integer
        ' reset the EE map data buffer
        '======

        ti = 0
        ' Uses <= because VB array bounds are inclusive; < would leave the last row and column
        ' untouched.
        Do While ti <= nRowSize
            tj = 0
            Do While tj <= nColSize
                EE_abEEMapData(ti, tj) = -1
                tj = tj + 1
            Loop
            ti = ti + 1
        Loop

    End Sub


    ''' <summary>
    ''' Reads FN as file number 1: the first line goes to ExtractHeader, and each further line is
    ''' echoed to the result box and parsed by FillRowData into the row of the same index.
    ''' </summary>
    Private Sub LoadEEDataBuffer(ByVal FN As String)
        Dim i As Integer
        Dim L As String

        ' Loading EE data to buffer
        '-----------------------------------
        i = 0

        Form1.RichTextBox_Result.Text = ""
        Try
            FileOpen(1, FN, OpenMode.Input)
            ' comma delimated data
            ' first line is comma delimated header
            ExtractHeader(LineInput(1))

            Do While (EOF(1) <> True)
                L = LineInput(1)
                Form1.RichTextBox_Result.Text += L + CRLF
                ' Rows past index 256 are echoed and counted but not stored.
                If i <= nRowSize Then FillRowData(i, L)
                i = i + 1
            Loop
            ' Example: a header and three data lines leave i = 3, so EE_iDataSize = 2, the last
            ' row index.
            EE_iDataSize = i - 1
        Catch
            ' Any failure while opening or reading ends up here; -1 keeps the download button off.
            MsgBox("Error opening EE data file")
            EE_iDataSize = -1
        Finally
            ' Runs on success and failure alike, so file number 1 is free for the next load.
            FileClose(1)
        End Try

    End Sub

    ''' <summary>
    ''' Splits line L at commas and stores each field as a 16-bit hex value in row R, column by
    ''' column from 0, stopping after column nColSize.
    ''' </summary>
    Private Sub FillRowData(ByVal R As Integer, ByVal L As String)
        '  Fill individual row
        '--------------------------
        Dim sTemp As String
        Dim i As Integer
        Dim j As Integer

        Dim k As Integer
        Dim lTemp As Single
        sTemp = ""
        i = 0
        j = 0
        For k = 0 To L.Length - 1
            If L.Substring(k, 1) = "," Then
                ' Each field keeps only its last four hex digits: "1A" becomes "00001A", then
                ' "001A", and an empty field "0000". Only fields followed by a comma are stored, so
                ' a last field with no trailing comma is dropped.
                sTemp = "0000" + Trim(L.Substring(i, k - i))
                ' The leading 1 makes a five-digit hex literal, which the mask below removes:
                ' "001A" becomes "&H1001A", Val gives 65562, and 65562 And 65535 is 26. Every
                ' stored field thus lies in 0 to 65535.
                sTemp = "&H1" + sTemp.Substring(sTemp.Length - 4, 4)

                i = k + 1
                lTemp = Val(sTemp) And 65535
                EE_abEEMapData(R, j) = lTemp
                j = j + 1
                ' Stops once column nColSize (11) is filled; any further fields on the line are
                ' ignored.
                If j > nColSize Then Exit Sub
            End If
        Next k

    End Sub

    ''' <summary>
    ''' Uses the header's comma-ended fields 1 to 10 as labels for the ten map buttons, enabling
    ''' each one named. Field 0, the address column, and any fields past 10 are skipped, and a last
    ''' field without a trailing comma is not read.
    ''' </summary>
    Private Sub ExtractHeader(ByVal L As String)

        Dim sTemp As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        sTemp = ""
        i = 0
        j = 0
        For k = 0 To L.Length - 1
            If L.Substring(k, 1) = "," Then
                sTemp = L.Substring(i, k - i)
                i = k + 1
                Select Case j
                    Case 1
                        Form1.optEEMap1.Enabled = True
                        Form1.optEEMap1.Text = sTemp
                        ' Map 1 is checked whenever the header names it, so a freshly loaded file
                        ' starts with the first map selected.
                        Form1.optEEMap1.Checked = True

                    Case 2
                        Form1.optEEMap2.Enabled = True
                        Form1.optEEMap2.Text = sTemp

                    Case 3
                        Form1.optEEMap3.Enabled = True
                        Form1.optEEMap3.Text = sTemp

                    Case 4
                        Form1.optEEMap4.Enabled = True
                        Form1.optEEMap4.Text = sTemp

                    Case 5
                        Form1.optEEMap5.Enabled = True
                        Form1.optEEMap5.Text = sTemp

                    Case 6
                        Form1.optEEMap6.Enabled = True
                        Form1.optEEMap6.Text = sTemp

                    Case 7
                        Form1.optEEMap7.Enabled = True
                        Form1.optEEMap7.Text = sTemp

                    Case 8
                        Form1.optEEMap8.Enabled = True
                        Form1.optEEMap8.Text = sTemp


                    Case 9
                        Form1.optEEMap9.Enabled = True
                        Form1.optEEMap9.Text = sTemp

                    Case 10
                        Form1.optEEMap10.Enabled = True
                        Form1.optEEMap10.Text = sTemp

                End Select
                j = j + 1
            End If
        Next k

    End Sub
    ''' <summary>
    ''' Returns the number, 1 to 10, of the first checked map button in order, or 0 if none is
    ''' checked; callers use it as the column of EE_abEEMapData to read.
    ''' </summary>
    Private Function EE_bGetSelectedMapIdx() As Integer
        '-------------------------------------------------------------------------
        EE_bGetSelectedMapIdx = 0
        If Form1.optEEMap1.Checked Then
            EE_bGetSelectedMapIdx = 1
        ElseIf Form1.optEEMap2.Checked Then
            EE_bGetSelectedMapIdx = 2
        ElseIf Form1.optEEMap3.Checked Then
            EE_bGetSelectedMapIdx = 3
        ElseIf Form1.optEEMap4.Checked Then
            EE_bGetSelectedMapIdx = 4
        ElseIf Form1.optEEMap5.Checked Then
            EE_bGetSelectedMapIdx = 5
        ElseIf Form1.optEEMap6.Checked Then
            EE_bGetSelectedMapIdx = 6
        ElseIf Form1.optEEMap7.Checked Then
            EE_bGetSelectedMapIdx = 7
        ElseIf Form1.optEEMap8.Checked Then
            EE_bGetSelectedMapIdx = 8
        ElseIf Form1.optEEMap9.Checked Then
            EE_bGetSelectedMapIdx = 9
        ElseIf Form1.optEEMap10.Checked Then
            EE_bGetSelectedMapIdx = 10
        End If
    End Function
    ''' <summary>
    ''' Prints the selected map as a hex dump, one line per run of up to 8 words at consecutive
    ''' addresses, each line led by the run's four-digit address.
    ''' </summary>
    Public Sub EE_vDiagDisplaySelectedMap()
        '-----------------------------------------------------------------------------------
        ' The EE diagnostic function tools
        ' 
        Dim i As Integer
        Dim MapIdx As Integer
        Dim CurCol As Integer
        Dim NewEEAddr As Integer
        Dim LastEEAdd As Integer
        Dim LineStr As String
        Dim NumberStr As String
        '------------------------------------------------------------------------------------

        i = 0
        MapIdx = 0
        LastEEAdd = 0
        CurCol = 0
        NewEEAddr = 0
        LineStr = ""
        NumberStr = ""

        MapIdx = EE_bGetSelectedMapIdx()

        If MapIdx = 0 Then
            Form1.RichTextBox_Result.AppendText("No EE map loaded" + CRLF)
            Exit Sub
        End If

        i = 0
        ' Starting with &HFFFF makes row 0 open the first line unless its own address is FFFF.
        LastEEAdd = &HFFFF

        Do While i < nRowSize
            NewEEAddr = EE_abEEMapData(i, 0)
            '----------------
            ' If address overlap found
            If LastEEAdd <> EE_abEEMapData(i, 0) Then
                ' A row whose address is not the expected one starts a new line: with rows at
                ' 0000, 0002 and 0010, the first two print on one line led by 0000, and 0010 opens
                ' another.
                If LineStr <> "" Then Form1.RichTextBox_Result.AppendText(LineStr + CRLF)
                LastEEAdd = EE_abEEMapData(i, 0)
                CurCol = 0
                LineStr = "0000" + Trim(Hex(LastEEAdd))
                LineStr = Microsoft.VisualBasic.Right(LineStr, 4) + "  "
            ElseIf CurCol > 7 Then
                Form1.RichTextBox_Result.AppendText(LineStr + CRLF)
                CurCol = 0
                LineStr = "0000" + Trim(Hex(LastEEAdd))
                LineStr = Microsoft.VisualBasic.Right(LineStr, 4) + "  "
            End If

            ' Hex of -1 is FFFFFFFF, so an empty cell shows as FFFF once the last four digits are
            ' kept.
            NumberStr = "0000" + Hex(EE_abEEMapData(i, MapIdx))
            NumberStr = Microsoft.VisualBasic.Right(NumberStr, 4) + " "
            LineStr = LineStr + NumberStr

            CurCol = CurCol + 1
            i = i + 1
            ' Each row holds one 16-bit word, so the next contiguous address is 2 bytes on.
            LastEEAdd = LastEEAdd + 2

            ' Row i is now the next row, which exists up to index 256, so this check stays within
            ' the table.
            If EE_abEEMapData(i, 0) = -1 Then
                Exit Do
            End If
        Loop

        ' Prints the last, partly filled line, if any words were added to it.
        If CurCol <> 0 Then
            Form1.RichTextBox_Result.AppendText(LineStr + CRLF)
        End If


        Form1.RichTextBox_Result.AppendText(CRLF)

    End Sub

    ''' <summary>
    ''' Sends one read request for the address typed in txtEERdAddr and the length in txtRdEELen;
    ''' the address is echoed and written back padded.
    ''' </summary>
    Public Sub EE_vReadEEByAddr()
        '------------------------------------------------------------------------
        ' Read EE by entering EE address and Length
        '
        Dim i As UInteger
        Dim ns As String

        '-----------------------------------------------

        i = 0
        ns = ""

        'Notice will all read EE by addr ===============================================
        Form1.RichTextBox_Result.AppendText("RdDataBySupplierID->Read EE address: 0x")

        ' A conversion failure on non-hex input jumps to the message below.
        On Error GoTo notValidInput

        ns = "0000" & Trim(UCase(Form1.txtEERdAddr.Text))
        ' Keeps the last four characters after padding: "1a" becomes "001A", while "12345" becomes
        ' "2345".
        ns = Microsoft.VisualBasic.Right(ns, 4)

        Form1.txtEERdAddr.Text = ns
        Form1.RichTextBox_Result.AppendText(ns & CRLF)

        i = CUInt("&H" + ns)
        ' Only 000 to 1FF is accepted; a larger address gives the same message as bad hex.
        If i > 511 Then GoTo notValidInput

        ' In the request, byte 0 counts the 5 bytes after it: SID BA, sub-function, address high
        ' byte, address low byte, and byte count. For example, address 1F0 gives 01 and F0.
        Form1.frm1_abDirectCmdBuffer(0) = 5
        Form1.frm1_abDirectCmdBuffer(1) = &HBA
        Form1.frm1_abDirectCmdBuffer(2) = Form1.UDS_iSubFnCodeEEAccess

        Form1.frm1_abDirectCmdBuffer(3) = i >> 8    'EE Address high byte
        Form1.frm1_abDirectCmdBuffer(4) = i And &HFF    'EE Address low byte
        ' Val reads the leading number in the length box, giving 0 for text that does not start
        ' with digits.
        Form1.frm1_abDirectCmdBuffer(5) = Val(Form1.txtRdEELen.Text)   ' Number of byte to read
        Form1.UDS_sLastTxRdDataByIDDesc = ""

        Form1.SendCmdString()

        Exit Sub

notValidInput:
        MsgBox("Invalid Hexadecimal characters !")

    End Sub

    ''' <summary>
    ''' Reads EE 000 to 1FF in 32 requests of 16 bytes into frm1_abRdEEMemBuffer, then prints it as
    ''' 32 lines of 8 little-endian words; an error or Abort stops before the printout.
    ''' </summary>
    Public Sub EE_vEEUploadFromServerAll()
        '-------------------------
        ' UploadEEFromServer
        ' read entire EE block 000h - 1FFh

        Dim i, j As Integer
        Dim iMapStartIdx As Integer
        Dim iMapEndIdx As Integer
        Dim ifrag As Integer

        Dim sRxData As String
        Dim sLine As String

        Dim Temp As Integer

        iMapStartIdx = 0
        iMapEndIdx = 0
        ifrag = 0
        Temp = 0

        sLine = ""
        sRxData = ""

        ' Leaves at once when frm1_boOnLineCheck returns False.
        If Form1.frm1_boOnLineCheck() = False Then Exit Sub
        EE_boAbort = False

        '-----------------------------------------------------------------------
        ' clear EE memory buffer
        Form1.frm1_vClearEEBuffer(Form1.frm1_abRdEEMemBuffer)
        '-------------------------

        'first, read by fragment
        For iMapStartIdx = 0 To 511 Step 16
            ' Runs for addresses 0, 16, ..., 496: 32 requests that each ask for 16 bytes.
            Form1.RichTextBox_Result.Clear()

            Form1.frm1_abDirectCmdBuffer(0) = 5
            Form1.frm1_abDirectCmdBuffer(1) = &HBA
            Form1.frm1_abDirectCmdBuffer(2) = Form1.UDS_iSubFnCodeEEAccess ' subfunction
            Form1.frm1_abDirectCmdBuffer(3) = iMapStartIdx >> 8

            Form1.frm1_abDirectCmdBuffer(4) = iMapStartIdx And &HFF
            Form1.frm1_abDirectCmdBuffer(5) = 16  ' length
            ' Cleared before sending so an earlier positive reply left in the buffer is not taken
            ' for this one.
            Form1.frm1_abRxBufTemp(1) = 0 ' Clear pid response id

            Form1.SendCmdString()

            ' FA is the read SID BA plus 40h, the positive reply; byte 5 holds the byte count, and
            ' the data begins at byte 6.
            If (Form1.frm1_abRxBufTemp(1) = &HFA) Then
                ' Example: start 32 with 16 bytes returned gives end 47, filling buffer indices 32
                ' to 47 from reply bytes 6 to 21; a count of 0 gives end 31 and copies nothing.
                iMapEndIdx = iMapStartIdx + Form1.frm1_abRxBufTemp(5) - 1
                If iMapEndIdx > UBound(Form1.frm1_abRdEEMemBuffer) Then
                    iMapEndIdx = UBound(Form1.frm1_abRdEEMemBuffer)
                End If
                ' Also clamps so that the last reply byte read, end - start + 6, is at most the
                ' reply buffer's upper bound.
                If iMapEndIdx - iMapStartIdx + 6 > UBound(Form1.frm1_abRxBufTemp) Then
                    iMapEndIdx = iMapStartIdx + UBound(Form1.frm1_abRxBufTemp) - 6
                End If
                ifrag = 6
                For i = iMapStartIdx To iMapEndIdx
                    Form1.frm1_abRdEEMemBuffer(i) = Form1.frm1_abRxBufTemp(ifrag)
                    ifrag = ifrag + 1
                Next i
            Else
                Form1.RichTextBox_Result.AppendText("Error: Read EE data. Check CAN or device connection" & CRLF)
                ' Leaves the buffer partly filled and skips the printout.
                Exit Sub
            End If
            ' DoEvents lets a click on Abort be handled between requests.
            Application.DoEvents()
            If EE_boAbort Then
                Form1.RichTextBox_Result.AppendText("EE upload aborted" & CRLF)
                Exit Sub
            End If
        Next iMapStartIdx

        Form1.RichTextBox_Result.Clear()
        Form1.RichTextBox_Result.AppendText("Read EE memory 000-1FF" & CRLF)
        ' Each line shows its four-digit start address and 8 words.
        For i = 0 To 511 Step 16
            sLine = "0000" & Trim(Hex(i))
            sLine = Microsoft.VisualBasic.Right(sLine, 4) & " "
            For j = 0 To 15 Step 2
                ' Words are little-endian: bytes 34h at i+j and 12h at i+j+1 print as 1234.
                Temp = Form1.frm1_abRdEEMemBuffer(j + i + 1)
                Temp = Temp << 8
                Temp = Temp Or Form1.frm1_abRdEEMemBuffer(j + i)
                sRxData = "0000" & Trim(Hex(Temp))
                sRxData = " " & Microsoft.VisualBasic.Right(sRxData, 4)
                sLine = sLine + sRxData
            Next j
            Form1.RichTextBox_Result.AppendText(sLine & CRLF)
        Next i
    End Sub

    ''' <summary>
    ''' Sends a prepared write request and reports whether the device confirmed it, trying up to 3
    ''' times; it also prints the request's address and length to the result box without a line
    ''' break.
    ''' </summary>
    Private Function EE_boTxWrtEEStr(ByVal TxStrBuf() As Byte) As Boolean
        '----------------------------------------------------------------------------------------------
        ' TxDataBuf(0) -> EE data length + 5  ?Total No. of char to Tx
        ' TxDataBuf(1) -> SID ?Service code
        ' TxDataBuf(2) -> Sub-function code
        ' TxDataBuf(3) -> EE Address High Byte
        ' TxDataBuf(4) -> EE Address Low Byte
        ' TxDataBuf(5) -> EE data length
        ' TxDataBuf(6) -> EE data
        '--------------------------------
        Dim i As Integer
        Dim k As Integer
        Dim s As String
        Dim NumStr As String

        s = ""
        NumStr = ""

        ' Dispaly EE address and data length on the diagnostic screen -------------------------------------------
        NumStr = "000" & Trim(Hex(TxStrBuf(nTxBufAddrHiPos) * (nRowSize) + TxStrBuf(nTxBufAddrLoPos)))
        ' The address is the high byte times nRowSize (256) plus the low byte; 01h and F0h give
        ' 1F0, padded to 01F0.
        s = "EE Addr: " + Microsoft.VisualBasic.Right(NumStr, 4) + "h"
        ' Str puts a leading space before a positive number, so 16 prints as " 16 Byte(s)".
        NumStr = Str(TxStrBuf(nTxBufDataLenPos)) + " Byte(s)"
        s = s + NumStr
        Form1.RichTextBox_Result.AppendText(s)
        '----------------------------------------------------------------------------------------------------
        k = 3
        Do While k <> 0
            ' Copies bytes 0 up to the count in byte 0, inclusive: a 16-byte write has 21 there,
            ' so 22 bytes go to the command buffer.
            For i = 0 To TxStrBuf(nTxStrMsgLenPos)
                Form1.frm1_abDirectCmdBuffer(i) = TxStrBuf(i)
            Next i
            ' If byte 0 is still 0 after the send, no reply arrived; byte 1 is cleared too, so an
            ' &HFC left over from the last write is not taken for this one when the send fails.
            Form1.frm1_abRxBufTemp(0) = 0
            Form1.frm1_abRxBufTemp(1) = 0
            Form1.SendCmdString()

            ' FC is the write SID BC plus 40h, the positive reply.
            If Form1.frm1_abRxBufTemp(1) = &HFC Then
                Return True
            ElseIf Form1.frm1_abRxBufTemp(0) = 0 Then
                Form1.RichTextBox_Result.AppendText("Error: Upload EE data Timeout !" & CRLF)
                Return False
            ElseIf Form1.frm1_abRxBufTemp(1) = &H7F Then
                ' Only code &H21 (busy) at byte 3, after 7F and the echoed SID, is retried, for up to
                ' 3 attempts in all. Any other negative response fails at once without a message.
                If Form1.frm1_abRxBufTemp(3) = &H21 Then
                    k = k - 1
                Else
                    Return False
                End If
            Else
                ' Any other reply counts as an attempt too.
                k = k - 1
            End If
        Loop
        Form1.RichTextBox_Result.AppendText("Error: 3 attempts with Negative respond received !" & CRLF)
        Return False

    End Function
    ''' <summary>
    ''' Writes the selected map to the device, grouping consecutive-address rows into requests of up
    ''' to 8 words (16 bytes), and waits about 40 ms per row so Abort can be clicked.
    ''' </summary>
    Public Sub EE_vDownLoadEEToServerMap()
        '---------------------------------------------------------------------
        'The currently Selected EE option map is download to the Cluster.

        ' EE_abEEMapData - holds all EE option maps
        ' RichTextBox_Result - displays infor : selected EE option map -> EE address, data

        Dim i As Integer
        Dim CurrentIdx As Integer
        Dim CurrentEEAdd As Integer
        Dim NewEEAddr As Integer
        Dim CurCol As Integer
        Dim TxBufIdx As Integer
        Dim LineStr As String
        Dim EEDataStr As String
        Dim RealTimeCHK As ULong

        Dim abTxBuf(50) As Byte

        i = 0
        CurrentIdx = 0
        CurrentEEAdd = 0
        NewEEAddr = 0
        CurCol = 0
        TxBufIdx = 0

        LineStr = ""
        EEDataStr = ""
        '------------------------------------------------------------------------------------
        ' Get the selected Map index
        '-------------------------------------------

        CurrentIdx = EE_bGetSelectedMapIdx()

        ' No button checked means no map was loaded.
        If CurrentIdx = 0 Then
            Form1.RichTextBox_Result.AppendText("No EE map loaded" & CRLF)
            Exit Sub
        End If
        Form1.RichTextBox_Result.Clear()
        EE_boAbort = False
        '----------------------------------------------------------

        '-----------------------------------------------------------------------------------------
        ' Format Tx message And Send to ECU server.
        ' abTxBuf(0)-> msg length, abTxBuf(1) ---> SID, abTxBuf(2)----->EE subfn code
        ' abTxBuf(3) -> EE address high byte (NA)
        ' abTxBuf(4) -> EE address low byte (NA)
        ' abTxBuf(5) -> EE data length in byte (NA)
        '
        '------------------------------------------------------------------------------------------

        i = 0
        ' Data bytes of a request start at position 6, after the header bytes.
        TxBufIdx = 6

        ' Starting with &HFFFF makes row 0 open the first request, as in the display routine.
        CurrentEEAdd = &HFFFF
        abTxBuf(0) = 0
        Do While i < nRowSize
            NewEEAddr = EE_abEEMapData(i, 0)
            '----------------
            ' If address overlap found
            If CurrentEEAdd <> EE_abEEMapData(i, 0) Then
                'load new starting EE Addr to abTxBuf
                If CurCol <> 0 Then
                    '----------------------------------------------------------------------------
                    ' Save current EE string to table
                    abTxBuf(nTxBufDataLenPos) = CurCol * 2
                    ' Byte 0 counts the bytes after it, 5 header bytes plus the data; for example,
                    ' 3 words give a data length of 6 and a count of 11.
                    abTxBuf(nTxStrMsgLenPos) = abTxBuf(nTxBufDataLenPos) + 5
                    ' The pending request is sent before the address bytes are overwritten below,
                    ' because it still carries the previous run's address.
                    If EE_boTxWrtEEStr(abTxBuf) = False Then Exit Sub

                End If

                ' Starts the header of a new request at this row's address.
                abTxBuf(nTxStrSidPos) = &HBC   ' UDS command Write EE code
                abTxBuf(nTxBufPidPos) = Form1.UDS_iSubFnCodeEEAccess
                CurrentEEAdd = EE_abEEMapData(i, 0)

                abTxBuf(nTxBufAddrHiPos) = CurrentEEAdd >> 8   ' EE add high byte
                abTxBuf(nTxBufAddrLoPos) = CurrentEEAdd And &HFF   ' EE add low byte

                CurCol = 0
                TxBufIdx = 6
                LineStr = "0000" & Trim(Hex(CurrentEEAdd))
                LineStr = Microsoft.VisualBasic.Right(LineStr, 4) + "  "

            ElseIf CurCol > 7 Then
                '-------------------------------------------------------------------------------------
                abTxBuf(nTxBufDataLenPos) = CurCol * 2
                ' Same length rule when 8 words have piled up in one run; the next request
                ' continues at CurrentEEAdd, the current row's address.
                abTxBuf(nTxStrMsgLenPos) = abTxBuf(nTxBufDataLenPos) + 5
                If EE_boTxWrtEEStr(abTxBuf) = False Then Exit Sub

                CurCol = 0
                TxBufIdx = 6

                abTxBuf(nTxStrSidPos) = &HBC   ' UDS command Write EE code
                abTxBuf(nTxBufPidPos) = Form1.UDS_iSubFnCodeEEAccess
                abTxBuf(nTxBufAddrHiPos) = CurrentEEAdd >> 8   ' EE add high byte
                abTxBuf(nTxBufAddrLoPos) = CurrentEEAdd And &HFF   ' EE add low byte

            End If

            ' Need a timer for downloading
            '-----------------------------------------------------------
            RealTimeCHK = GetTickCount() + 40
            ' Waits 40 ms while pumping messages, so a click on Abort is handled before the next
            ' row.
            Do While GetTickCount() < RealTimeCHK
                Application.DoEvents()
            Loop
            ' On Abort, words already gathered for the current request are not sent.
            If EE_boAbort Then
                Form1.RichTextBox_Result.AppendText("EE download aborted" & CRLF)
                Exit Sub
            End If

            EEDataStr = "0000" & Hex(EE_abEEMapData(i, CurrentIdx))
            EEDataStr = Microsoft.VisualBasic.Right(EEDataStr, 4) + " "
            LineStr = LineStr + EEDataStr

            ' Low byte first, then high byte: a value of 1234h goes out as 34 12.
            abTxBuf(TxBufIdx) = EE_abEEMapData(i, CurrentIdx) And &HFF
            TxBufIdx = TxBufIdx + 1
            ' An empty cell (-1) goes out as FF FF, the FFFF it displays as.
            abTxBuf(TxBufIdx) = (EE_abEEMapData(i, CurrentIdx) >> 8) And &HFF
            TxBufIdx = TxBufIdx + 1


            CurCol = CurCol + 1
            i = i + 1

            CurrentEEAdd = CurrentEEAdd + 2

            ' Ends at the first row with no address; i is at most 256 here, within the table.
            If EE_abEEMapData(i, 0) = -1 Then
                Exit Do
            End If

        Loop

        ' Sends the last request; for example, three rows at 0010 to 0014 holding 1234, ABCD and
        ' 0001 give 11, BC, the sub-function, 00 10 06 34 12 CD AB 01 00.
        If CurCol <> 0 Then
            'Need to download the last line
            ' Save current EE string to table
            abTxBuf(nTxBufDataLenPos) = CurCol * 2
            abTxBuf(nTxStrMsgLenPos) = abTxBuf(nTxBufDataLenPos) + 5
            If EE_boTxWrtEEStr(abTxBuf) = False Then Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Compares the selected map with frm1_abRdEEMemBuffer as last filled, printing on each line
    ''' the map words, == or xx, and the memory words at the same addresses; no request is sent
    ''' here.
    ''' </summary>
    Public Sub EE_vCompareData()
        ' compare data between entire EE memory and the option map
        ' Will re-read entire EE memory

        Dim i As Integer
        Dim CurrentIdx As Integer
        Dim CurrentEEAdd As Integer
        Dim NewEEAddr As Integer
        Dim CurCol As Integer
        Dim OptionMapData As Integer
        Dim EEDataStr As String
        Dim LineStr As String
        Dim OptionStrData As String
        Dim RAMStrData As String
        Dim MismatchLineCount As Integer

        '----------------------------------
        i = 0
        CurrentIdx = 0
        CurrentEEAdd = 0
        NewEEAddr = 0
        CurCol = 0
        OptionMapData = 0
        LineStr = ""
        EEDataStr = ""
        OptionStrData = ""
        RAMStrData = ""
        MismatchLineCount = 0

        '------------------------------------------------------------------------------------
        ' Get the selected Map index
        '-------------------------------------------

        CurrentIdx = EE_bGetSelectedMapIdx()

        If CurrentIdx = 0 Then
            Form1.RichTextBox_Result.Text = "No EE option map selected"
            Exit Sub
        Else

            Form1.RichTextBox_Result.Clear()

            Form1.RichTextBox_Result.AppendText(Space(6) & "EE Option Map" & Space(32) & "Retrieve from EE memory" & CRLF)
            Form1.RichTextBox_Result.AppendText(Space(6) & "----------------------------------------")
            Form1.RichTextBox_Result.AppendText(Space(5) & "----------------------------------------" & CRLF)

            i = 0
            CurrentEEAdd = &HFFFF

            Do While i < nRowSize
                NewEEAddr = EE_abEEMapData(i, 0)
                '----------------
                ' If address overlap found
                If CurrentEEAdd <> EE_abEEMapData(i, 0) Then
                    If LineStr <> "" Then
                        ' Pads the map words to 40 characters, the width of 8 words of 5
                        ' characters each, so the memory column lines up.
                        EEDataStr = OptionStrData + Space(35)
                        EEDataStr = Microsoft.VisualBasic.Left(EEDataStr, 40)
                        ' Lines compare as formatted text, so an empty map cell, shown as FFFF,
                        ' matches memory holding FF FF.
                        If OptionStrData = RAMStrData Then
                            Form1.RichTextBox_Result.AppendText(LineStr + EEDataStr + " ==  " + RAMStrData + CRLF)
                        Else
                            Form1.RichTextBox_Result.AppendText(LineStr + EEDataStr + " xx  " + RAMStrData + CRLF)
                            MismatchLineCount = MismatchLineCount + 1
                        End If
                    End If
                    CurrentEEAdd = EE_abEEMapData(i, 0)
                    CurCol = 0
                    LineStr = "0000" + Trim(Hex(CurrentEEAdd))
                    LineStr = Microsoft.VisualBasic.Right(LineStr, 4) + "  "

                    OptionStrData = ""
                    RAMStrData = ""

                ElseIf CurCol > 7 Then
                    EEDataStr = OptionStrData + Space(35)
                    EEDataStr = Microsoft.VisualBasic.Left(EEDataStr, 40)
                    If OptionStrData = RAMStrData Then
                        Form1.RichTextBox_Result.AppendText(LineStr + EEDataStr + " ==  " + RAMStrData + CRLF)
                    Else
                        Form1.RichTextBox_Result.AppendText(LineStr + EEDataStr + " xx  " + RAMStrData + CRLF)
                        MismatchLineCount = MismatchLineCount + 1
                    End If

                    CurCol = 0
                    LineStr = "0000" + Trim(Hex(CurrentEEAdd))
                    LineStr = Microsoft.VisualBasic.Right(LineStr, 4) + "  "

                    OptionStrData = ""
                    RAMStrData = ""

                End If

                EEDataStr = "0000" + Hex(EE_abEEMapData(i, CurrentIdx))
                EEDataStr = Microsoft.VisualBasic.Right(EEDataStr, 4) + " "

                OptionStrData += EEDataStr

                ' Takes the memory word at the row's address, little-endian: bytes 34h at the
                ' address and 12h after it give 1234.
                OptionMapData = Form1.frm1_abRdEEMemBuffer(CurrentEEAdd + 1)
                OptionMapData = OptionMapData << 8
                OptionMapData = OptionMapData Or Form1.frm1_abRdEEMemBuffer(CurrentEEAdd)
                EEDataStr = "0000" & Trim(Hex(OptionMapData))
                EEDataStr = Microsoft.VisualBasic.Right(EEDataStr, 4) & " "
                RAMStrData += EEDataStr

                CurCol = CurCol + 1
                i = i + 1
                CurrentEEAdd = CurrentEEAdd + 2

                If EE_abEEMapData(i, 0) = -1 Then
                    Exit Do
                End If

            Loop
        End If

        ' Flushes the last line under the same comparison.
        If CurCol <> 0 Then
            EEDataStr = OptionStrData + Space(35)
            EEDataStr = Microsoft.VisualBasic.Left(EEDataStr, 40)
            If OptionStrData = RAMStrData Then
                Form1.RichTextBox_Result.AppendText(LineStr + EEDataStr + " ==  " + RAMStrData + CRLF)
            Else
                Form1.RichTextBox_Result.AppendText(LineStr + EEDataStr + " xx  " + RAMStrData + CRLF)
                MismatchLineCount = MismatchLineCount + 1
            End If
        End If
        Form1.RichTextBox_Result.AppendText(CRLF)

        ' The count is of differing lines, not of differing words.
        If MismatchLineCount = 0 Then
            Form1.RichTextBox_Result.AppendText("*** No unmatch data found !" & CRLF)
        Else
            Form1.RichTextBox_Result.AppendText("*** " & Str(MismatchLineCount) & " lines of unmatched data found !" & CRLF)
        End If

    End Sub
End Module
