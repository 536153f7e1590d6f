''' <summary>
''' Flash data tabs 0-5: HEX and S19 loading, segments, CRC and sums (issue 6). Expected CRCs and
''' sums were worked out apart from the program (zlib.crc32, binascii.crc_hqx, plain sums).
''' </summary>
Public Class FlashTabTests
    ' Segments 0100h-0103h (01 02 03 04) and 0200h-0205h (10 20 30 40 50 60).
    Private Shared ReadOnly HexAB As String() = {":0401000001020304F1", ":06020000102030405060A8", ":00000001FF"}
    ''' <summary>
    ''' The same two segments as S-records: S0 is a header with no data and S9 ends the file. Each
    ''' S1 checksum is the ones' complement of the low byte of count, address and data, e.g.
    ''' 07h+01h+00h+01h+02h+03h+04h = 12h gives EDh.
    ''' </summary>
    Private Shared ReadOnly S19AB As String() = {"S0060000686472BB", "S107010001020304ED", "S1090200102030405060A4", "S9030000FC"}

    ''' <summary>
    ''' Starts the program, opens Extra Features > Show Bootloader Panel (the flash tabs live there)
    ''' and closes that panel at the end, so Form2 lets the program exit.
    ''' </summary>
    Private Shared Sub WithPanel(ByVal body As Action(Of AppHost, Form1))
        ' Each run gets its own temporary work folder named by a fresh GUID, so tests do not share
        ' the files they write.
        Dim dir = Path.Combine(Path.GetTempPath(), "uds-flash-" & Guid.NewGuid().ToString("N"))
        Using app As New AppHost(dir)
            ' The panel is opened before the Try, so if this click throws, the closing click in
            ' Finally is not reached.
            app.Ui(Sub() app.Form.MenuShowBootloaderPanel.PerformClick())
            Try
                body(app, app.Form)
            Finally
                ' Running in Finally closes the panel even when an assertion inside body fails,
                ' and it does so before AppHost is disposed at End Using.
                app.Ui(Sub() app.Form.btnBootloaderOpExit.PerformClick())
            End Try
        End Using
    End Sub

    ''' <summary>Writes the file in the work folder, selects the tab and loads it there.</summary>
    Private Shared Function Load(ByVal app As AppHost, ByVal tab As Integer, ByVal name As String, ByVal lines As String()) As String
        Dim fn = Path.Combine(app.WorkDir, name)
        ' When lines is Nothing, the file already on disk is loaded again unchanged, which lets a
        ' test reload it after changing CRC options.
        If lines IsNot Nothing Then File.WriteAllLines(fn, lines)
        ' The queued path answers the open-file dialog that the load button raises, so it must be
        ' enqueued before the click.
        app.FileAnswers.Enqueue(fn)
        app.Ui(Sub()
                   ' The tab is selected before its button is clicked; selecting a tab can itself
                   ' reload that tab's file, as SelectingATabLoadsItsFileAgainFromDisk shows.
                   app.Form.TabControl1.SelectedIndex = tab
                   ' Controls.Find searches all nested controls and index 0 takes the first match,
                   ' so a tab number with no such button throws IndexOutOfRangeException.
                   CType(app.Form.Controls.Find("btnTab" & tab & "LoadAscHexFile", True)(0), Button).PerformClick()
               End Sub)
        ' Returns the full path, which the tests compare against the File label.
        Return fn
    End Function

    Private Shared Function Log(ByVal app As AppHost) As String
        ' Reads the whole result log on the UI thread; the tests search it with Contains, so
        ' output from earlier loads is still in it.
        Return app.Ui(Function() app.Form.RichTextBox_Result.Text)
    End Function

    Private Shared Function Labels(ByVal app As AppHost, ByVal tab As Integer) As String()
        ' The labels come back in this fixed order: file, start address, segment CRC, total CRC,
        ' 16-bit sum; Labels(app, 1)(0) is therefore the file label.
        Return app.Ui(Function() (From n In {"S19DataFile", "S19StartAddr", "CRCHash", "CRCHashTotal", "ByteSumChksum"}
                                  Select app.Form.Controls.Find("lblTab" & tab & n, True)(0).Text).ToArray())
    End Function

    <Fact>
    Public Sub LoadShowsSegmentsCrcSumsAndFileOnTheTab()
        WithPanel(Sub(app, f)
                      Dim hex = Load(app, 0, "ab.hex", HexAB)
                      ' Size is end minus start, not the byte count: 0100h-0103h holds four bytes
                      ' but shows 0003h. With 16-bit addresses, the log prints four hex digits per
                      ' address.
                      Assert.Contains("Segment  0: 0100h - 0103h | Size: 0003h  ( CRC32: B63CFBCD )" & vbCrLf &
                                      "Segment  1: 0200h - 0205h | Size: 0005h  ( CRC32: 046DC551 )" & vbCrLf &
                                      "Number of segment loaded:  2" & vbCrLf &
                                      "Total Segments Range: 000100h - 000205h | CRC32 Hash Total: EDD16CCCh", Log(app))
                      ' After a load, the segment labels show the last segment, Seg 1. Its 16-bit
                      ' sum adds the bytes as little-endian words: 2010h + 4030h + 6050h = C090h.
                      Assert.Equal({"File: " & hex, "Start Addr: 000100h", "CRC32 Hash Seg 1: 046DC551h", "CRC32 Hash Total: EDD16CCCh", "Sum (16 bit): C090h"}, Labels(app, 0))
                      ' The total-range text is also put in the tooltip of the total CRC label.
                      Assert.Equal("Total Segments Range: 000100h - 000205h", app.Ui(Function() f.ToolTipLoadHexFile.GetToolTip(f.lblTab0CRCHashTotal)))
                      ' The combobox has one item per segment.
                      Assert.Equal(2, app.Ui(Function() f.comboboxTab0.Items.Count))
                      ' Form2's File > New titles its tree from the file labels.
                      Dim f2 = WT_UDS_CAN_Diagnostic_Tool.My.MyProject.Forms.Form2
                      app.Ui(Sub() f2.NewToolStripMenuItem.PerformClick())
                      ' The node text carries the file name without its folder.
                      Assert.Equal("Data Tab0:ab.hex", app.Ui(Function() f2.tvBootloader.Nodes(1).Text))
                      ' The same data as S-records on tab 5.
                      Dim s19 = Load(app, 5, "ab.s19", S19AB)
                      ' Parsed from S-records, the same bytes give the same CRCs and sum as the
                      ' HEX file on tab 0.
                      Assert.Equal({"File: " & s19, "Start Addr: 000100h", "CRC32 Hash Seg 1: 046DC551h", "CRC32 Hash Total: EDD16CCCh", "Sum (16 bit): C090h"}, Labels(app, 5))
                      ' The loader goes by extension, not content: valid HEX lines in a .txt file
                      ' are refused.
                      Load(app, 5, "ab.txt", HexAB)
                      Assert.Contains("Warning: Unknown file extension loaded. Operation aborted!", Log(app))
                  End Sub)
    End Sub

    <Fact>
    Public Sub PickedSegmentShowsItsCrcAndSumAndBecomesTheDownloadSegment()
        WithPanel(Sub(app, f)
                      Load(app, 0, "ab.hex", HexAB)
                      ' Picking segment 0 in the combobox switches the labels from the last
                      ' segment to this one.
                      app.Ui(Sub() f.comboboxTab0.SelectedIndex = 0)
                      Assert.Equal("CRC32 Hash Seg 0: B63CFBCDh", app.Ui(Function() f.lblTab0CRCHash.Text))
                      ' 0201h + 0403h = 0604h, the bytes 01 02 03 04 taken as little-endian words.
                      Assert.Equal("Sum (16 bit): 0604h", app.Ui(Function() f.lblTab0ByteSumChksum.Text))
                      app.Ui(Sub() f.btnDebugDisplayInfo.PerformClick())
                      ' The picked segment is now the one the download info reports, instead of
                      ' the 0200h-0205h segment that follows a plain load.
                      Assert.Contains("Data Tab:0 Start:00000100h  End:00000103h Size:00000003h", Log(app))
                  End Sub)
    End Sub

    <Fact>
    Public Sub SelectingATabLoadsItsFileAgainFromDisk()
        WithPanel(Sub(app, f)
                      Dim hex = Load(app, 0, "ab.hex", HexAB)
                      Load(app, 1, "ab.s19", S19AB)
                      ' Rewrites the first record with data 01 02 03 05 and checksum F0h, one
                      ' lower to match. The second Load left tab 1 selected, so going back to tab
                      ' 0 reads the changed file.
                      File.WriteAllLines(hex, {":0401000001020305F0", HexAB(1), HexAB(2)})
                      app.Ui(Sub() f.TabControl1.SelectedIndex = 0)
                      ' C13BCB5Bh is the CRC32 of 01 02 03 05, so the file was parsed again rather
                      ' than taken from memory.
                      Assert.Contains("( CRC32: C13BCB5B )", Log(app))
                      Assert.Equal("CRC32 Hash Total: 4BA66778h", app.Ui(Function() f.lblTab0CRCHashTotal.Text))
                  End Sub)
    End Sub

    <Fact>
    Public Sub TabResetAndResetAllClearTheTabs()
        WithPanel(Sub(app, f)
                      ' There are four expected labels; the segment CRC label is filtered out
                      ' below, because after a reset its text starts with CRCxx Hash Seg.
                      Dim notLoaded = {"File: (Not Loaded)", "Start Addr: N/A", "CRCxx Hash Total: N/A", "Sum16: N/A"}
                      Load(app, 0, "ab.hex", HexAB)
                      Dim s19 = Load(app, 1, "ab.s19", S19AB)
                      app.Ui(Sub()
                                 f.TabControl1.SelectedIndex = 0
                                 f.btnTab0Reset.PerformClick()
                             End Sub)
                      Assert.Equal(notLoaded, Labels(app, 0).Where(Function(t) Not t.StartsWith("CRCxx Hash Seg")))
                      Assert.Equal("Not Loaded !", app.Ui(Function() f.comboboxTab0.Text))
                      ' Tab 1 keeps its file after only tab 0 is reset.
                      Assert.Equal("File: " & s19, Labels(app, 1)(0))
                      ' A cleared tab has no file to load when it is selected again.
                      app.Ui(Sub() f.TabControl1.SelectedIndex = 1)
                      app.Ui(Sub() f.TabControl1.SelectedIndex = 0)
                      Assert.Equal(notLoaded, Labels(app, 0).Where(Function(t) Not t.StartsWith("CRCxx Hash Seg")))
                      ' Reset All clears every tab, including tab 1, which the single reset left
                      ' loaded.
                      app.Ui(Sub() f.btnResetAllTabData.PerformClick())
                      Assert.Equal(notLoaded, Labels(app, 1).Where(Function(t) Not t.StartsWith("CRCxx Hash Seg")))
                      Assert.Equal("Not Loaded !", app.Ui(Function() f.comboboxTab1.Text))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Crc16OptionIsUsedByTheNextLoadAndItsTableIsShown()
        WithPanel(Sub(app, f)
                      ' Checking CRC16 fills in its polynomial, initial value and final XOR boxes.
                      app.Ui(Sub() f.optCRC16.Checked = True)
                      Assert.Equal({"1021", "FFFF", "0000"}, app.Ui(Function() {f.txtboxCRCxxPoly.Text, f.txtboxInitValue.Text, f.txtboxFinalCRCxxXor.Text}))
                      app.Ui(Sub() f.btnShowCRCTable.PerformClick())
                      Dim table = Log(app)
                      ' Each table entry is the CRC of one byte value; entry 01h equals the
                      ' polynomial 1021h.
                      Assert.StartsWith(" /* ***** CRC16 table for Polynomial 1021h  */" & vbCrLf & " /*00h:*/ 0x0000, 0x1021, 0x2042, 0x3063, 0x4084, 0x50A5, 0x60C6, 0x70E7, ", table)
                      ' 0x1EF0 is entry FFh, the last of the 256, and a line break follows it.
                      Assert.Contains("0x1EF0, " & vbCrLf, table)
                      Load(app, 0, "ab.hex", HexAB)
                      ' The CRC option is read at load time, so this load reports a CRC16 total.
                      Assert.Contains("| CRC16 Hash Total: 00C5h", Log(app))
                      Assert.Equal("CRC16 Hash Total: 00C5h", app.Ui(Function() f.lblTab0CRCHashTotal.Text))
                  End Sub)
    End Sub

    <Fact>
    Public Sub DebugButtonsPrintRangesCrc32Sum16AndRequestParameters()
        WithPanel(Sub(app, f)
                      Load(app, 0, "ab.hex", HexAB)
                      ' Clearing the log lets StartsWith check the debug output from its first
                      ' character.
                      app.Ui(Sub() f.RichTextBox_Result.Clear())
                      app.Ui(Sub() f.btnDebugCSum.PerformClick())
                      app.Ui(Sub() f.btnDebugDisplayInfo.PerformClick())
                      Dim text = Log(app)
                      ' Sum16 here runs over the whole range 0100h-0205h with gaps as FFh. C694h
                      ' from the two segments plus 7Eh words of FFFFh for 0104h-01FFh gives
                      ' 1C616h, which is kept to 16 bits as C616h.
                      Assert.StartsWith("Seg 0: 00000100 - 00000103" & vbCrLf & "Seg 1: 00000200 - 00000205" & vbCrLf &
                                        "Debug Total Size: 00000100 - 00000205" & vbCrLf & "CRC32 Checksum: EDD16CCC" & vbCrLf &
                                        "Sum16 Checksum: C616" & vbCrLf, text)
                      ' The request follows UDS RequestDownload: length 0Bh, service 34h, data
                      ' format 00h and address/length format 44h. That format means four address
                      ' and four size bytes, so 1+1+1+4+4 = 11. After a load, the download segment
                      ' is the last one.
                      Assert.Contains("Request for DOWNLOAD: 0B,34,00,44 >> Data Tab:0 Start:00000200h  End:00000205h Size:00000005h", text)
                      ' Bytes past the end of the segment print as ??.
                      Assert.Contains("Tab0: 00000100   01 02 03 04 ?? ??", text)
                      Assert.Contains("Tab1: Not Loaded", text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub HexLoaderRecordTypesExtendedAddressesGapsOneByteSegmentsAndChecksumErrors()
        WithPanel(Sub(app, f)
                      ' 04 sets the upper 16 address bits, 05 is ignored; two touching records make one
                      ' segment and a gap starts the next.
                      Load(app, 0, "ext04.hex", {":020000040800F2", ":04000000AABBCCDDEE", ":04000400112233444E", ":0400000508000000EF", ":02001000556633", ":00000001FF"})
                      ' The 04 record makes the base 0800h << 16 = 08000000h. AABBCCDD at
                      ' 0000h-0003h and 11223344 at 0004h-0007h touch, so they merge. With 32-bit
                      ' addresses, the log widens to eight hex digits.
                      Assert.Contains("Segment  0: 08000000h - 08000007h | Size: 00000007h  ( CRC32: 3D24189D )" & vbCrLf &
                                      "Segment  1: 08000010h - 08000011h | Size: 00000001h  ( CRC32: 22C47F83 )" & vbCrLf &
                                      "Number of segment loaded:  2", Log(app))
                      ' This label drops leading zeros, printing 8000000h.
                      Assert.Equal("Start Addr: 8000000h", app.Ui(Function() f.lblTab0S19StartAddr.Text))
                      ' 02 sets a segment base (x16); the last segment is a single byte.
                      Load(app, 0, "ext02.hex", {":020000021000EC", ":020010001234A8", ":010020005A85", ":00000001FF"})
                      ' The base is 1000h × 16 = 010000h, so the record at 0010h lands at 010010h.
                      ' The one-byte record at 0020h shows Size 000000h, because size is end minus
                      ' start.
                      Assert.Contains("Segment  0: 010010h - 010011h | Size: 000001h  ( CRC32: 18999699 )" & vbCrLf &
                                      "Segment  1: 010020h - 010020h | Size: 000000h  ( CRC32: 59BC5767 )", Log(app))
                      ' Its 16-bit sum pairs the byte with the FFh of the empty cell after it.
                      Assert.Equal({"CRC32 Hash Seg 1: 59BC5767h", "Sum (16 bit): FF5Ah"}, app.Ui(Function() {f.lblTab0CRCHash.Text, f.lblTab0ByteSumChksum.Text}))
                      ' This is the first record of HexAB with checksum F2h instead of F1h. The
                      ' right value is the two's complement of 04h+01h+00h+00h+01h+02h+03h+04h =
                      ' 0Fh, which is F1h.
                      Load(app, 0, "bad.hex", {":0401000001020304F2", ":00000001FF"})
                      Assert.Contains("Warning: Checksums error found in :0401000001020304F2", Log(app))
                      ' A checksum error leaves the tab not loaded, even though ext02.hex was
                      ' loaded before.
                      Assert.Equal("File: (Not Loaded)", app.Ui(Function() f.lblTab0S19DataFile.Text))
                  End Sub)
    End Sub

    <Fact>
    Public Sub TwentyOneSegmentsFillTheSegmentTable()
        WithPanel(Sub(app, f)
                      ' One byte (5Ah) every 10h from 0100h: 21 segments take all 21 rows of the table.
                      Dim rec = Function(k As Integer) ":01" & (&H100 + 16 * k).ToString("X4") & "005A" &
                                    ((&H100 - ((1 + ((&H100 + 16 * k) >> 8) + (16 * k And &HFF) + &H5A) And &HFF)) And &HFF).ToString("X2")
                      Load(app, 0, "21.hex", Enumerable.Range(0, 21).Select(rec).Concat({":00000001FF"}).ToArray())
                      ' k = 20 gives 0100h + 140h = 0240h, the last row.
                      Assert.Contains("Segment 20: 0240h - 0240h", Log(app))
                      Assert.Equal(21, app.Ui(Function() f.comboboxTab0.Items.Count))
                  End Sub)
    End Sub

    <Fact>
    Public Sub S19LoaderReadsS1S2S3RecordsSkipsS0S5AndRejectsChecksumErrors()
        WithPanel(Sub(app, f)
                      ' S0 (header) and S5 (record count) carry no data; S1, S2 and S3 carry 16-,
                      ' 24- and 32-bit addresses, and S7 ends the file.
                      Load(app, 2, "s123.s19", {"S00400007883", "S1051000A1A2A7", "S208012000B1B2B3B40C", "S5030001FB", "S30700123000C1C233", "S70500000000FA"})
                      ' The range line is worded differently here: the S19 log says Segment Total
                      ' Range where the HEX log says Total Segments Range.
                      Assert.Contains("Segment  0: 1000h - 1001h | Size: 0001h  ( CRC32: CE1D5D93 )" & vbCrLf &
                                      "Segment  1: 012000h - 012003h | Size: 000003h  ( CRC32: 41B45673 )" & vbCrLf &
                                      "Segment  2: 123000h - 123001h | Size: 000001h  ( CRC32: E652576C )" & vbCrLf &
                                      "Number of segment loaded:  3" & vbCrLf &
                                      "Segment Total Range: 001000h - 123001h | CRC32 Hash Total: 027B93B3h", Log(app))
                      app.Ui(Sub() f.comboboxTab2.SelectedIndex = 1)
                      ' Segment 1 holds B1 B2 B3 B4: B2B1h + B4B3h = 16764h, which is kept to 16
                      ' bits as 6764h.
                      Assert.Equal("Sum (16 bit): 6764h", app.Ui(Function() f.lblTab2ByteSumChksum.Text))
                      ' The checksum byte 00h differs from A7h, the checksum on the valid record
                      ' with the same content above.
                      Load(app, 2, "bad.s19", {"S1051000A1A200"})
                      Assert.Contains("Warning: Checksums error found in S1051000A1A200", Log(app))
                  End Sub)
    End Sub

    <Fact>
    Public Sub CrcVariantsFollowWidthPolynomialReflectAndFinalXor()
        WithPanel(Sub(app, f)
                      app.Ui(Sub() f.optCRC8.Checked = True)
                      ' Each option change is followed by a load, because the total is computed
                      ' when the file is loaded.
                      Load(app, 0, "ab.hex", HexAB)
                      Assert.Equal("CRC8  Hash Total: 24h", app.Ui(Function() f.lblTab0CRCHashTotal.Text))
                      ' CRC-16/X-25: both reflections and final XOR FFFF.
                      app.Ui(Sub()
                                 f.optCRC16.Checked = True
                                 f.chkboxReverseDataIn.Checked = True
                                 f.chkboxRevCRCResultB4Xor.Checked = True
                                 f.txtboxFinalCRCxxXor.Text = "FFFF"
                             End Sub)
                      ' Nothing reloads the file written above, so only the CRC settings differ
                      ' between these loads.
                      Load(app, 0, "ab.hex", Nothing)
                      Assert.Equal("CRC16 Hash Total: E957h", app.Ui(Function() f.lblTab0CRCHashTotal.Text))
                      ' CRC-32C: another polynomial.
                      app.Ui(Sub()
                                 f.optCRC32.Checked = True
                                 ' The reflect boxes stay checked from the X-25 step, so only the
                                 ' width and polynomial change.
                                 f.txtboxCRCxxPoly.Text = "1EDC6F41"
                             End Sub)
                      Load(app, 0, "ab.hex", Nothing)
                      Assert.Equal("CRC32 Hash Total: 382A17F6h", app.Ui(Function() f.lblTab0CRCHashTotal.Text))
                      ' CRC-32/BZIP2: no reflection.
                      app.Ui(Sub()
                                 ' This is back to the usual CRC32 polynomial; with both
                                 ' reflections off, the total differs from the earlier reflected
                                 ' EDD16CCCh.
                                 f.txtboxCRCxxPoly.Text = "04C11DB7"
                                 f.chkboxReverseDataIn.Checked = False
                                 f.chkboxRevCRCResultB4Xor.Checked = False
                             End Sub)
                      Load(app, 0, "ab.hex", Nothing)
                      Assert.Equal("CRC32 Hash Total: F878D0B4h", app.Ui(Function() f.lblTab0CRCHashTotal.Text))
                  End Sub)
    End Sub
End Class
