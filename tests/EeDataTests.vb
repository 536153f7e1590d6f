''' <summary>
''' EEPROM maps (issue 7): Extra Features > load EE data file, debug show, download, upload all,
''' read by address, compare and exit, against the ECU stand-in's 512-byte store (byte n holds
''' n And FFh at start). The file dialog is answered through FileAnswers, message boxes through
''' AppHost (first button) and their texts read from Messages.
''' </summary>
Public Class EeDataTests
    Private Const EeIni As String = DemoIni & "%EEAccessFnCode=5A" & vbLf
    Private Shared ReadOnly Map As String() = {"Addr,Default,VariantB,", "0010,1234,ABCD,", "0012,5678,EF01,", "0020,1111,2222,"}

    ''' <summary>
    ''' Starts the program with EeIni (online when ecu is given) and loads lines as a map file, or
    ''' opens the EE panel (Extra Features > Show EE Control Panel) without a map.
    ''' </summary>
    Private Shared Function Start(ByVal ecu As EcuProcess, ByVal lines As String()) As AppHost
        Dim app As New AppHost(NewWorkDir(), {WriteFile("ee.ini", EeIni)})
        If ecu IsNot Nothing Then app.GoOnline()
        If lines IsNot Nothing Then LoadMap(app, lines) Else app.Ui(Sub() app.Form.MenuShowEEControlPanel.PerformClick())
        Return app
    End Function

    Private Shared Function LoadMap(ByVal app As AppHost, ByVal lines As String()) As String
        Dim fn = WriteFile("map.EMP", String.Join(vbCrLf, lines) & vbCrLf)
        app.FileAnswers.Enqueue(fn)
        app.Ui(Sub() app.Form.menuLoadEEDataFile.PerformClick())
        Return fn
    End Function

    ''' <summary>Clears the log panel and clicks b.</summary>
    Private Shared Sub Click(ByVal app As AppHost, ByVal b As Button)
        app.Ui(Sub()
                   app.Form.RichTextBox_Result.Clear()
                   b.PerformClick()
               End Sub)
    End Sub

    Private Shared Sub ReadAt(ByVal app As AppHost, ByVal addr As String, ByVal len As String, ByVal b As Button)
        app.Ui(Sub()
                   app.Form.txtEERdAddr.Text = addr
                   app.Form.txtRdEELen.Text = len
               End Sub)
        Click(app, b)
    End Sub

    Private Shared Function Requests(ByVal ecu As EcuProcess, ByVal start As String) As String()
        Return ecu.Output.Split(CChar(vbLf)).Where(Function(l) l.StartsWith("RX 7E0: " & start)).Select(Function(l) l.Substring(8)).ToArray()
    End Function

    <Fact>
    Public Sub LoadLabelsTheMapsAndEchoesTheData()
        Using app = Start(Nothing, Nothing)
            Dim f = app.Form
            Dim fn = LoadMap(app, Map)
            Assert.Equal({"Default", "VariantB", "n/a"}, app.Ui(Function() {f.optEEMap1.Text, f.optEEMap2.Text, f.optEEMap3.Text}))
            Assert.Equal({True, True, False, True, True, True}, app.Ui(Function() {f.optEEMap1.Enabled, f.optEEMap2.Enabled, f.optEEMap3.Enabled,
                                                                              f.optEEMap1.Checked, f.btnEEDownloadToServer.Enabled, f.gbEEDataAccess.Visible}))
            Assert.Equal(String.Join(vbCrLf, Map.Skip(1)) & vbCrLf, app.Log())
            ' The folder is split off at the platform's separator for the next dialog.
            Assert.Equal(Path.GetDirectoryName(fn), app.Ui(Function() f.EEFileOpenDirectory))
        End Using
    End Sub

    <Fact>
    Public Sub DebugShowPrintsTheSelectedMap()
        Using app = Start(Nothing, Map)
            app.Ui(Sub() app.Form.optEEMap2.PerformClick())
            Click(app, app.Form.btnEEdebugShow)
            Assert.Equal("0010  ABCD EF01 " & vbCrLf & "0020  2222 " & vbCrLf & vbCrLf, app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub DownloadWritesTheSelectedMapLowByteFirst()
        Using ecu As New EcuProcess(), app = Start(ecu, Map)
            Click(app, app.Form.btnEEDownloadToServer)
            Assert.Contains("EE Addr: 0010h 4 Byte(s)Req >>   09,BC,5A,00,10,04,34,12,78,56" & vbCrLf & "Ack >>   05 FC 5A 00 10 04", app.Log())
            Assert.Contains("EE Addr: 0020h 2 Byte(s)Req >>   07,BC,5A,00,20,02,11,11", app.Log())
            ReadAt(app, "0010", "4", app.Form.btnReadEE)
            Assert.Contains("Ack >>   09 FA 5A 00 10 04 34 12 78 56", app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub UploadDumpsTheWholeEeprom()
        Using ecu As New EcuProcess(), app = Start(ecu, Nothing)
            Click(app, app.Form.btnEEUpLoadFromServer)
            Dim dump = app.Log().Split({vbCrLf}, StringSplitOptions.None)
            Assert.Equal(34, dump.Length)
            Assert.Equal({"Read EE memory 000-1FF", "0000  0100 0302 0504 0706 0908 0B0A 0D0C 0F0E"}, dump.Take(2))
            Assert.Equal("01F0  F1F0 F3F2 F5F4 F7F6 F9F8 FBFA FDFC FFFE", dump(32))
            Assert.Equal(Enumerable.Range(0, 32).Select(Function(i) "BA 5A " & (i * 16).ToString("X4").Insert(2, " ") & " 10"), Requests(ecu, "BA"))
        End Using
    End Sub

    <Fact>
    Public Sub ReadByAddressAndTheArrowsMoveTheWindow()
        Using ecu As New EcuProcess(), app = Start(ecu, Nothing)
            Dim f = app.Form
            ReadAt(app, "10", "8", f.btnReadEE)
            Assert.Equal("RdDataBySupplierID->Read EE address: 0x0010" & vbCrLf & "Req >>   05,BA,5A,00,10,08" & vbCrLf &
                         "Ack >>   0D FA 5A 00 10 08 10 11 12 13 14 15 16 17", app.Log().Split({"         "}, StringSplitOptions.None)(0))
            Click(app, f.btnReadEERight)
            Assert.Contains("0x0018" & vbCrLf & "Req >>   05,BA,5A,00,18,08" & vbCrLf & "Ack >>   0D FA 5A 00 18 08 18 19", app.Log())
            Click(app, f.btnReadEELeft)
            Assert.Contains("0x0010" & vbCrLf & "Req >>   05,BA,5A,00,10,08", app.Log())
            ' Bad hex shows the program's message and sends nothing.
            ReadAt(app, "ZZ", "8", f.btnReadEE)
            Assert.Equal("Invalid Hexadecimal characters !", app.Messages.Last())
            Assert.Equal(3, Requests(ecu, "BA").Length)
        End Using
    End Sub

    <Fact>
    Public Sub CompareMarksLinesAndCountsMismatches()
        Using ecu As New EcuProcess(), app = Start(ecu, {"Addr,Same,Other,", "0010,1110,0000,", "0012,1312,1312,", "0020,2120,2120,"})
            Click(app, app.Form.btnEEUpLoadFromServer)
            Click(app, app.Form.btnCmpEE)
            Assert.Contains("0010  " & Left("1110 1312 " & Space(35), 40) & " ==  1110 1312 " & vbCrLf, app.Log())
            Assert.Contains("*** No unmatch data found !", app.Log())
            app.Ui(Sub() app.Form.optEEMap2.PerformClick())
            Click(app, app.Form.btnCmpEE)
            Assert.Contains("0010  " & Left("0000 1312 " & Space(35), 40) & " xx  1110 1312 " & vbCrLf &
                            "0020  " & Left("2120 " & Space(35), 40) & " ==  2120 " & vbCrLf, app.Log())
            Assert.Contains("***  1 lines of unmatched data found !", app.Log())
        End Using
    End Sub

    ''' <summary>
    ''' Abort, clicked while an upload or a download runs, stops it after the request in progress;
    ''' the next upload runs whole.
    ''' </summary>
    <Fact>
    Public Sub AbortStopsUploadAndDownloadAfterTheRequestInProgress()
        Dim lines = {"Addr,Long,"}.Concat(Enumerable.Range(0, 64).Select(Function(r) (2 * r).ToString("X4") & ",ABCD,")).ToArray()
        Using ecu As New EcuProcess(), app = Start(ecu, lines)
            Dim f = app.Form
            ' Both clicks are queued: Abort is handled by the upload's DoEvents after its first request.
            f.BeginInvoke(New Action(AddressOf f.btnEEUpLoadFromServer.PerformClick))
            f.BeginInvoke(New Action(AddressOf f.btnEEAbort.PerformClick))
            WaitFor(app, "EE upload aborted")
            Assert.Single(Requests(ecu, "BA"))
            ' The download waits 40 ms a word, eight words a write: a second in, it is mid-map.
            f.BeginInvoke(New Action(AddressOf f.btnEEDownloadToServer.PerformClick))
            Thread.Sleep(1000)
            app.Ui(Sub() f.btnEEAbort.PerformClick())
            WaitFor(app, "EE download aborted")
            Assert.DoesNotContain("EE Addr: 0070h", app.Log())
            app.Pump(300)
            Assert.InRange(Requests(ecu, "BC").Length, 1, 7)
            Click(app, f.btnEEUpLoadFromServer)
            Assert.Contains("0000  ABCD ABCD", app.Log())
            Assert.Equal(33, Requests(ecu, "BA").Length)
        End Using
    End Sub

    Private Shared Sub WaitFor(ByVal app As AppHost, ByVal text As String)
        Dim sw = Stopwatch.StartNew()
        Do Until app.Log().Contains(text)
            Assert.True(sw.ElapsedMilliseconds < 20000, "not seen: " & text)
            Thread.Sleep(50)
        Loop
    End Sub

    <Fact>
    Public Sub ExitHidesThePanel()
        Using app = Start(Nothing, Map)
            Click(app, app.Form.btnEEExit)
            Assert.Equal({False, True}, app.Ui(Function() {app.Form.gbEEDataAccess.Visible, app.Form.GB_OptionsBit.Visible}))
        End Using
    End Sub

    ''' <summary>A full map, 256 words 000h-1FEh: eight contiguous words a write, the last word included.</summary>
    <Fact>
    Public Sub FullMapGoesOutInWritesOfEightWords()
        Dim lines = {"Addr,Full,"}.Concat(Enumerable.Range(0, 256).Select(Function(r) (2 * r).ToString("X4") & "," & (&HA000 + r).ToString("X4") & ",")).ToArray()
        Using ecu As New EcuProcess(), app = Start(ecu, lines)
            Click(app, app.Form.btnEEDownloadToServer)
            Assert.Equal(Enumerable.Range(0, 32).Select(Function(i) "BC 5A " & (i * 16).ToString("X4").Insert(2, " ") & " 10"),
                         Requests(ecu, "BC").Select(Function(r) r.Substring(0, 14)))
            Click(app, app.Form.btnEEUpLoadFromServer)
            Assert.Contains("01F0  A0F8 A0F9 A0FA A0FB A0FC A0FD A0FE A0FF" & vbCrLf, app.Log())
        End Using
    End Sub

    ''' <summary>
    ''' Busy (7F BC 21) is sent again, three attempts in all; any other negative reply stops the
    ''' download at once. The stand-in answers its first four writes busy.
    ''' </summary>
    <Fact>
    Public Sub BusyWritesAreRetriedAndOtherNegativeRepliesStop()
        Using ecu As New EcuProcess("--busy-writes=4"), app = Start(ecu, {"Addr,M,", "0040,BEEF,", "01FE,1111,", "0200,2222,", "0010,3333,"})
            Dim f = app.Form
            Click(app, f.btnEEDownloadToServer)
            Assert.EndsWith("Error: 3 attempts with Negative respond received !" & vbCrLf, app.Log())
            Assert.Equal(3, Requests(ecu, "BC").Length)
            Click(app, f.btnEEDownloadToServer)
            Assert.Contains("03 7F BC 21", app.Log())
            Assert.Contains("Ack >>   05 FC 5A 00 40 02", app.Log())
            Assert.Equal({"BC 5A 00 40 02 EF BE", "BC 5A 01 FE 04 11 11 22 22"}, Requests(ecu, "BC").Skip(4))
            Assert.Contains("Nak >>   03 7F BC 31", app.Log())
            Assert.DoesNotContain("attempts", app.Log())
            ReadAt(app, "0040", "2", f.btnReadEE)
            Assert.Contains("Ack >>   07 FA 5A 00 40 02 EF BE", app.Log())
        End Using
    End Sub

    ''' <summary>A reply to another request (7E 00) counts as an attempt too: three in all, then the download stops.</summary>
    <Fact>
    Public Sub StrayRepliesToAWriteStopAfterThreeAttempts()
        Using ecu As New EcuProcess("--stray-writes=4"), app = Start(ecu, Map)
            Click(app, app.Form.btnEEDownloadToServer)
            Assert.EndsWith("Error: 3 attempts with Negative respond received !" & vbCrLf, app.Log())
            Assert.Equal(3, Requests(ecu, "BC").Length)
        End Using
    End Sub

    ''' <summary>Offline, then online with the ECU stand-in stopped after a first good download.</summary>
    <Fact>
    Public Sub WithoutTheEcuUploadAndDownloadReportErrors()
        Using ecu As New EcuProcess(), app = Start(Nothing, Map)
            Click(app, app.Form.btnEEUpLoadFromServer)
            Assert.Equal("This CAN Device is currently offline" & vbCrLf, app.Log())
            app.GoOnline()
            Click(app, app.Form.btnEEDownloadToServer)
            ecu.Dispose()
            Click(app, app.Form.btnEEDownloadToServer)
            Assert.EndsWith("Error: Upload EE data Timeout !" & vbCrLf, app.Log())
            Assert.Equal(2, app.Log().Split({"Req >>"}, StringSplitOptions.None).Length)
            Click(app, app.Form.btnEEUpLoadFromServer)
            Assert.EndsWith("Error: Read EE data. Check CAN or device connection" & vbCrLf, app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub ReadWindowStaysInsideTheEeprom()
        Using ecu As New EcuProcess(), app = Start(ecu, Nothing)
            Dim f = app.Form
            ReadAt(app, "1F8", "16", f.btnReadEE)
            ReadAt(app, "01F0", "16", f.btnReadEERight)
            ReadAt(app, "0008", "16", f.btnReadEELeft)
            Assert.Equal({"BA 5A 01 F0 10", "BA 5A 01 F0 10", "BA 5A 00 00 10"}, Requests(ecu, "BA"))
            Assert.Equal("0000", app.Ui(Function() f.txtEERdAddr.Text))
            ReadAt(app, "0000", "17", f.btnReadEE)
            Assert.Equal("Invalid length, please enter 1 to 16 in decimal number", app.Messages.Last())
        End Using
    End Sub

    ''' <summary>
    ''' Each field keeps its last four hex digits and must end in a comma; a new file replaces the
    ''' old rows; a cancelled dialog leaves no map.
    ''' </summary>
    <Fact>
    Public Sub LoaderKeepsFourDigitsDropsUnendedFieldsAndResetsOnCancel()
        Using app = Start(Nothing, {"Addr,A,B,C,", "0020,1,2,3,", "0022,1,2,3,", "10,1A,12345,7,", "12,2B,3C,4D"})
            Dim f = app.Form
            LoadMap(app, {"Addr,A,B,C,", "10,1A,12345,7,", "12,2B,3C,4D"})
            app.Ui(Sub() f.optEEMap2.PerformClick())
            Click(app, f.btnEEdebugShow)
            app.Ui(Sub() f.optEEMap3.PerformClick())
            app.Ui(Sub() f.btnEEdebugShow.PerformClick())
            Assert.Equal("0010  2345 003C " & vbCrLf & vbCrLf & "0010  0007 FFFF " & vbCrLf & vbCrLf, app.Log())
            app.FileAnswers.Enqueue(Nothing)
            app.Ui(Sub() f.menuLoadEEDataFile.PerformClick())
            Assert.Equal({"n/a", "False", "False"}, app.Ui(Function() {f.optEEMap1.Text, f.optEEMap1.Enabled.ToString(), f.btnEEDownloadToServer.Enabled.ToString()}))
        End Using
    End Sub

    ''' <summary>An empty field loads as 0000; a missing one leaves the cell empty, shown and written as FFFF.</summary>
    <Fact>
    Public Sub EmptyFieldsLoadAsZeroAndEmptyCellsAreWrittenAsFFFF()
        Using ecu As New EcuProcess(), app = Start(ecu, {"Addr,A,B,", "0010,,1,", "0012,2,"})
            Click(app, app.Form.btnEEdebugShow)
            Assert.Equal("0010  0000 0002 " & vbCrLf & vbCrLf, app.Log())
            app.Ui(Sub() app.Form.optEEMap2.PerformClick())
            Click(app, app.Form.btnEEDownloadToServer)
            Assert.Equal({"BC 5A 00 10 04 01 00 FF FF"}, Requests(ecu, "BC"))
        End Using
    End Sub
End Class
