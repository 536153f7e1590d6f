''' <summary>
''' Bootloader panel against the ECU stand-in (issue 9): step buttons, command-sequence editor (Form2) and
''' automatic flashing, finger-print editor (FormFP), transfer window. Form2, FormFP and formXferWindow are
''' the program thread's default instances (My.Forms is per thread), so they are fetched through Ui.
''' </summary>
Public Class BootloaderTests
    ''' <summary>
    ''' The flash-step keys are appended to DemoIni: each CmdStr key gives a request's byte layout
    ''' and each DID key fills its DID slot. The tests compare what the ECU receives against these,
    ''' so %CmdStrReadHardwareVerNum=22,DID with %DIDReadHardwareVerNum=F191 must arrive as "22 F1
    ''' 91". The two ReqCorrRxRespPendWaitTime values (500 and 2500 ms) are the waits that
    ''' ResponsePendingWaitsForTheExtendedOrStandardTime reads back as 0.500 and 2.500 sec.
    ''' </summary>
    Private Const FlashIni As String = DemoIni & "%Bootloader=Demo Flash
%RequestSeedType=01
%RequestSeedType=11
%CmdStrExtendedModeAccessType=27,01
%CmdStrProgramModeAccessType=27,11
%CmdStrGetBootloaderID=22,DID,{ASCII}
%DIDGetBootloaderID=F180
%CmdStrReadHardwareVerNum=22,DID,{ASCII}
%DIDReadHardwareVerNum=F191
%CmdStrReadSoftwareVerNum=22,DID,{ASCII}
%DIDReadSoftwareVerNum=F189
%CmdStrCheckPreCondition=31,01,DID
%DIDCheckPreCondition=0203
%CmdStrMemoryBlankCheck=22,DID,StartAddr,Size
%DIDMemoryBlankCheck=F1B0
%CmdStrEraseMemory=31,01,DID,44,StartAddr,Size
%DIDEraseMemory=FF00
%CmdStrGetAppDependency=31,01,DID,44,StartAddr,Size,Chksums
%DIDGetAppDependency=0202
%CmdStrCheckProgramIntegrity=31,01,DID,TotalChksums
%DIDCheckProgramIntegrity=FF01
%CmdStrDownloadRequest=34,00,44,StartAddr,Size
%CmdStrDownloadXferExit=37
%TransferExit8bitSumCSum=ON
%CmdStrUpdateFlashProgDateSupplier=2E,DID,YYYYMMDD
%DIDUpdateFlashProgDateSupplier=F199
%DIDUpdateFlashProgDateOEM=F15A
%CmdStrUpdateFlashProgDateOEM=2E,DID,{ProgDate,TesterID}
%CmdStrReadFlashProgDateOEM=22,DID
%ReadFmtFlashProgDateOEM=Date,YYMMDD,3,Tester,Hex,1
%ReqCorrRxRespPendWaitTimeStd=500
%ReqCorrRxRespPendWaitTimeExt=2500
"

    ''' <summary>
    ''' The ECU stand-in and the program on FlashIni, online, with the key library loaded (its file dialog
    ''' answered with a copy in the key folder, loaded in place), Extra Features > Show Bootloader Panel open
    ''' and HexFile loaded into tab 0. Dispose leaves with the panel's Exit (its save prompts take Yes).
    ''' </summary>
    Private NotInheritable Class Bench
        Implements IDisposable
        ''' <summary>
        ''' F is the same Form1 as App.Form, kept so that test lambdas read shorter.
        ''' </summary>
        Public ReadOnly Ecu As EcuProcess, App As AppHost, F As Form1

        ''' <summary>
        ''' ecuArgs go straight to EcuProcess and switch its behaviour, e.g. "--fail-block=2" or
        ''' "--pending=1500"; none gives the plain ECU.
        ''' </summary>
        Public Sub New(ParamArray ecuArgs() As String)
            ' Ecu is assigned before the Try, so Dispose can always reach it; App may still be
            ' Nothing when Dispose runs, hence the ?. calls there.
            Ecu = New EcuProcess(ecuArgs)
            Try
                ' AppHost queues this path as the first file-dialog answer, so the program's first
                ' file dialog picks flash.ini.
                App = New AppHost(NewWorkDir(), {WriteFile("flash.ini", FlashIni)})
                F = App.Form
                App.GoOnline()
                ' Under Mono a drive-letter path is not rooted, so Path.Combine keeps this key
                ' folder inside WorkDir rather than on a real drive.
                Dim keys = Path.Combine(App.WorkDir, "C:\ProgramData\OBRETIX\UDS-2018\dll Key Files")
                Directory.CreateDirectory(keys)
                ' Copied without overwrite, which relies on NewWorkDir giving a folder that does
                ' not yet hold the file.
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KeyDll.dll"), Path.Combine(keys, "KeyDll.dll"))
                ' The answer must be queued before the click: Ui blocks while the modal file
                ' dialog is open, and AppHost's timer takes the path from FileAnswers inside that
                ' dialog's own message loop.
                App.FileAnswers.Enqueue(Path.Combine(keys, "KeyDll.dll"))
                App.Ui(Sub() F.btnLoadDLLKey.PerformClick())
                ' Opening the panel also shows Form2 and FormFP, which the first test asserts.
                App.Ui(Sub() F.MenuShowBootloaderPanel.PerformClick())
                ' HexFile is written only after going online and loading the key, then queued as
                ' the next file answer in the same way as the key library.
                File.WriteAllLines(Path.Combine(App.WorkDir, "two.hex"), HexFile())
                App.FileAnswers.Enqueue(Path.Combine(App.WorkDir, "two.hex"))
                App.Ui(Sub() F.btnTab0LoadAscHexFile.PerformClick())
            Catch
                ' Tears down whatever was already built, so a failed setup leaves no running
                ' program or ECU process behind for the next test.
                Dispose()
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Exit comes first so that the panel's save prompts are answered while the program still
        ''' runs; MessageAnswers is empty at this point, so each prompt gets its first button.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                ' The ?. skips the click when the constructor failed before App was set.
                App?.Ui(Sub() F.btnBootloaderOpExit.PerformClick())
            Finally
                ' In Finally, so the host and the ECU are both disposed even if Exit throws.
                App?.Dispose()
                Ecu.Dispose()
            End Try
        End Sub
    End Class

    ''' <summary>Segment 0: 1000h-190Fh holding (address - 1000h) And FFh, three 400h blocks; segment 1: 3000h-3003h.</summary>
    Private Shared Function HexFile(Optional ByVal seg1 As String = "11223344") As String()
        ' a runs 0, 16, ..., 900h, which gives 145 records of 16 bytes: 2320 (910h) bytes from
        ' 1000h to 190Fh. The ECU log line "2320 bytes at 00001000h" checks exactly this count.
        Dim lines As New List(Of String)
        For a = 0 To &H900 Step 16
            ' Byte k of the record at offset a is (a + k) And FFh, so the data counts 00..FF over
            ' and over. Nine full cycles plus 00..0F give an 8-bit sum of F8h, the exit parameter
            ' asserted later.
            lines.Add(Rec(&H1000 + a, String.Concat(Enumerable.Range(a, 16).Select(Function(x) (x And &HFF).ToString("X2")))))
        Next
        ' Segment 1 is a single record at 3000h; seg1 lets a test change these four bytes so it
        ' can see a reload of the file.
        lines.Add(Rec(&H3000, seg1))
        ' The standard Intel HEX end-of-file record.
        lines.Add(":00000001FF")
        Return lines.ToArray()
    End Function

    ''' <summary>
    ''' Builds an Intel HEX data record: byte count, 4-digit address (so only addresses up to
    ''' FFFFh), type 00, data, then a checksum chosen so that all the record's bytes sum to 0 mod
    ''' 256.
    ''' </summary>
    Private Shared Function Rec(ByVal addr As Integer, ByVal data As String) As String
        ' Example: Rec(&H3000, "11223344") gives s = "0430000011223344".
        Dim s = (data.Length \ 2).ToString("X2") & addr.ToString("X4") & "00" & data
        ' Adds s as hex byte pairs; for the example 04+30+00+00+11+22+33+44 = DEh (222).
        Dim sum = Enumerable.Range(0, s.Length \ 2).Sum(Function(i) Convert.ToInt32(s.Substring(2 * i, 2), 16))
        ' 256 - 222 = 34 = 22h, which gives ":043000001122334422". When the sum is a multiple of
        ' 256, 256 And FFh turns the checksum into 00.
        Return ":" & s & ((256 - sum Mod 256) And &HFF).ToString("X2")
    End Function

    ''' <summary>Today's date in fmt as spaced byte pairs, e.g. "24 01 31".</summary>
    Private Shared Function Today(ByVal fmt As String) As String
        ' The formatted date is split into two-character pairs, one pair per byte: "yyMMdd" gives
        ' three pairs and "yyyyMMdd" gives four, e.g. "20 24 01 31".
        Return String.Join(" ", Enumerable.Range(0, fmt.Length \ 2).Select(Function(i) Date.Now.ToString(fmt).Substring(2 * i, 2)))
    End Function

    ''' <summary>Clicks each panel button and waits until the command it queued has finished.</summary>
    Private Shared Sub Steps(ByVal app As AppHost, ParamArray names() As String)
        ' Buttons run one after another: the next click comes only once the previous command is
        ' idle or about 300 polls have passed.
        For Each name In names
            ' Find searches nested containers (the panel's group boxes); a misspelt name throws
            ' because the result array is empty.
            app.Ui(Sub() CType(app.Form.Controls.Find(name, True)(0), Button).PerformClick())
            For i = 1 To 300
                ' Each poll sleeps 50 ms and then pumps the program's thread, so its
                ' TimerDownloadOp ticks can drive the command forward.
                app.Pump(50)
                If app.Ui(Function() Flash.Flash_boIsOpCmdIdle()) Then Exit For
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fetched through Ui because the default instance belongs to the program's thread; reading it
    ''' from the test thread would give a different Form2.
    ''' </summary>
    Private Shared Function F2(ByVal app As AppHost) As Form2
        Return app.Ui(Function() WT_UDS_CAN_Diagnostic_Tool.My.MyProject.Forms.Form2)
    End Function

    ''' <summary>
    ''' Same per-thread rule as F2: this is the transfer window the program itself writes to.
    ''' </summary>
    Private Shared Function Xfer(ByVal app As AppHost) As formXferWindow
        Return app.Ui(Function() WT_UDS_CAN_Diagnostic_Tool.My.MyProject.Forms.formXferWindow)
    End Function

    ''' <summary>
    ''' The drop in length after every occurrence of part is removed, divided by the length of part.
    ''' Example: "abab" with "ab" gives (4 - 0) \ 2 = 2.
    ''' </summary>
    Private Shared Function Count(ByVal text As String, ByVal part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    ''' <summary>
    ''' Waits until the transfer window shows text (or 30 s), then lets the tick that wrote it end (the last
    ''' tick of a run clears and restores the log around a tab reload), and returns the window's content.
    ''' </summary>
    Private Shared Function WaitXfer(ByVal app As AppHost, ByVal text As String) As String
        ' The box is read once; later reads all go through Ui because it belongs to the program's
        ' thread.
        Dim box = Xfer(app).richtxtboxDisplay
        For i = 1 To 300
            ' Checked before pumping, so text that is already shown costs only the final 500 ms
            ' pump below.
            If app.Ui(Function() box.Text).Contains(text) Then Exit For
            app.Pump(100)
        Next
        app.Pump(500)
        Return app.Ui(Function() box.Text)
    End Function

    ''' <summary>Writes a sequence file of "tab key=command" lines, all ticked but those ending in "-", opens it with File > Open and runs it.</summary>
    Private Shared Sub RunSequence(ByVal app As AppHost, ParamArray cmds() As String)
        ' The same file name is reused, so a second RunSequence in one test overwrites the first
        ' sequence.
        Dim fcs = Path.Combine(app.WorkDir, "seq.fcs")
        ' Header ID, a blank line, then one "%key=command" line per cmd. "StartupTab=X-" is
        ' written as "%StartupTab=X" (unticked) and "DataTab0=Y" as "%DataTab0=Y<Checked>";
        ' TrimEnd removes every trailing dash.
        File.WriteAllLines(fcs, {Form2.CmdFileTypeID, ""}.Concat(cmds.Select(Function(c) "%" & If(c.EndsWith("-"), c.TrimEnd("-"c), c & "<Checked>"))))
        Dim f2 = BootloaderTests.F2(app)
        ' Queued before the Open click, because that click blocks in the modal file dialog until
        ' AppHost answers it.
        app.FileAnswers.Enqueue(fcs)
        app.Ui(Sub() f2.OpenToolStripMenuItem.PerformClick())
        ' This click only starts the run; callers wait for its result with WaitXfer.
        app.Ui(Sub() f2.btnRunAutoFlash.PerformClick())
    End Sub

    <Fact>
    Public Sub PanelOpensFromTheMenuAbortStopsATransferAndExitClosesIt()
        Using b As New Bench()
            ' FormFP is fetched through Ui for the same per-thread reason as F2.
            Dim app = b.App, f = b.F, f2 = BootloaderTests.F2(app), fp = app.Ui(Function() WT_UDS_CAN_Diagnostic_Tool.My.MyProject.Forms.FormFP)
            Assert.True(app.Ui(Function() f.gbBootloader.Visible AndAlso f2.Visible AndAlso fp.Visible))
            app.Ui(Sub() f.comboboxTab0.SelectedIndex = 0)
            app.Ui(Sub() f.btnDownloadAuto.PerformClick())
            ' Polls the ECU log for up to about 5 s (500 × 10 ms) for the first data block, so the
            ' abort below lands in the middle of a transfer.
            For i = 1 To 500
                If b.Ecu.Output.Contains("RX 7E0: 36 01") Then Exit For
                Thread.Sleep(10)
            Next
            app.Ui(Sub() f.btnBootloaderOpAbort.PerformClick())
            ' A full second of pumping gives the abort time to settle before idleness is checked.
            app.Pump(1000)
            Assert.True(app.Ui(Function() Flash.Flash_boIsOpCmdIdle()))
            ' No transfer exit was sent: the abort stopped the sequence before it could complete.
            Assert.DoesNotContain("RX 7E0: 37", b.Ecu.Output)
            app.Ui(Sub() f.btnBootloaderOpExit.PerformClick())
            ' Exit must hide the panel and both editors and also stop TimerDownloadOp.
            Assert.False(app.Ui(Function() f.gbBootloader.Visible OrElse f.TimerDownloadOp.Enabled OrElse f2.Visible OrElse fp.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub SessionVersionDtcCommunicationAndSecurityButtonsSendTheirRequests()
        Using b As New Bench()
            ' Order matters: the extended-session and access steps come before the reads, and the
            ' programming session comes before its security access.
            Steps(b.App, "btnFlashSetExtendedSession", "btnExtendedModeAccessType", "btnFlashReadVersionMessage", "btnReadVersionHW", "btnReadVersionSW",
                  "btnFlashSetDTCOff", "btnFlashSetDTCOn", "btnFlashCommCtrl03", "btnFlashCommCtrl00", "btnFlashSetProgrammingSession", "btnProgramModeAccessType")
            ' Security-access lines (": 27") are dropped, and Substring(8) cuts the 8-character
            ' "RX 7E0: " prefix, leaving only the request bytes.
            Dim rx = b.Ecu.Output.Split(CChar(vbLf)).Where(Function(l) l.StartsWith("RX") AndAlso Not l.Contains(": 27")).Select(Function(l) l.Substring(8))
            ' The three DIDs come from FlashIni (F180, F191, F189); DTC off/on send 85 02 then 85
            ' 01, and the two communication-control steps send 28 03 03 then 28 00 03.
            Assert.Equal("10 03|22 F1 80|22 F1 91|22 F1 89|85 02|85 01|28 03 03|28 00 03|10 02", String.Join("|", rx))
            ' Both unlocks are checked because FlashIni lists two seed types, 01 and 11.
            Assert.Contains("security level 01 unlocked", b.Ecu.Output)
            Assert.Contains("security level 11 unlocked", b.Ecu.Output)
            Dim log = b.App.Log()
            Assert.Contains("-Bootloader Software Identification  刷写软件版本号 = BL01.00", log)
            Assert.Contains("-Hardware Verion Number 硬件版本号 = HW01.00", log)
            Assert.Contains("-Software Verion Number 软件版本号 = SW01.02.03", log)
            ' The last reply the flash steps read ends after its bytes, without the dump's ASCII column.
            Assert.Matches("^Ack >>   ([0-9A-F]{2} )+$", b.App.Ui(Function() b.F.lblDebugAck.Text))
        End Using
    End Sub

    ''' <summary>The Extended step sends the definition file's session code in hex, also above 09.</summary>
    <Fact>
    Public Sub ExtendedSessionStepSendsTheCodeInHex()
        ' Only the session code in the definition text changes: the value 60 must go out as the
        ' byte 60h, not as 3Ch (decimal 60).
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("flash.ini", FlashIni.Replace("%DiagMode=03,Extended", "%DiagMode=60,Extended"))})
            app.GoOnline()
            app.Ui(Sub() app.Form.MenuShowBootloaderPanel.PerformClick())
            Steps(app, "btnFlashSetExtendedSession")
            Assert.Contains("RX 7E0: 10 60", ecu.Output)
            app.Ui(Sub() app.Form.btnBootloaderOpExit.PerformClick())
        End Using
    End Sub

    <Fact>
    Public Sub RoutineAndDownloadButtonsEraseWriteAndCheckTheSegments()
        Using b As New Bench()
            ' With erase-all ticked, the first erase covers both segments at once.
            b.App.Ui(Sub() b.F.OptEraseAllSegment.Checked = True)
            Steps(b.App, "btnFlashcheckFlashPreCondition", "btnFlashEraseFlashMemory", "btnAppROMBlankCheck")
            ' Index 1 selects segment 1 (3000h), so the request, transfer and exit steps below
            ' download only those 4 bytes.
            b.App.Ui(Sub() b.F.comboboxTab0.SelectedIndex = 1)
            Steps(b.App, "btnFlashDownloadRequest", "btnFlashDownloadDataXfer", "btnFlashDownloadXferExit")
            b.App.Ui(Sub() b.F.comboboxTab0.SelectedIndex = 0)
            ' Segment 0 is downloaded twice here (DownloadAuto, then XferAll); XferAll also sends
            ' segment 1 again, which gives the counts of 2 below.
            Steps(b.App, "btnDownloadAuto", "btnGetProgramCRC", "btnFlashDownloadAutoXferAll", "btnFlashCheckProgramIntegrity")
            ' The second erase now covers only the selected segment 1.
            b.App.Ui(Sub() b.F.optEraseCurrentSeg.Checked = True)
            b.App.Ui(Sub() b.F.comboboxTab0.SelectedIndex = 1)
            Steps(b.App, "btnFlashEraseFlashMemory")
            Dim ecu = b.Ecu.Output
            Assert.Contains("RX 7E0: 31 02 02 03", ecu)
            ' The erase-all range starts at 00001000h, and its size field 00002003h is segment 1's
            ' last address 3003h minus 1000h.
            Assert.Contains("RX 7E0: 31 01 FF 00 44 00 00 10 00 00 00 20 03", ecu)
            Assert.Contains("RX 7E0: 22 F1 B0 00 00 10 00 00 00 20 03", ecu)
            Assert.Equal(2, Count(ecu, "download done: 2320 bytes at 00001000h"))
            Assert.Equal(2, Count(ecu, "download done: 4 bytes at 00003000h"))
            ' The same rule for segment 1 alone gives 3003h - 3000h = 00000003h.
            Assert.Contains("RX 7E0: 31 01 FF 00 44 00 00 30 00 00 00 00 03", ecu)
            Dim log = b.App.Log()
            Assert.Contains("- Start Routine reply code: 01 (Match 相符!)", log)
            Assert.Contains("- Blank Check reply code: 01 (Blank)", log)
            ' F8 is the 8-bit sum of segment 0, worked out at HexFile.
            Assert.Contains("- Routine Exit Parameter: F8 (Non-Inverted 8 bit Sum Checksum Match OK - 对)", log)
            Assert.Contains("- Check CRC32 reply: FF99804F", log)
            Assert.Contains("- Program Integrity reply code: 01 (Pass !)", log)
            ' Two erase steps ran (all, then current), so the completion line appears twice.
            Assert.Equal(2, Count(log, "- Erase operation completed : 01"))
        End Using
    End Sub

    <Fact>
    Public Sub DateButtonsWriteTheSupplierDateAndOemFingerPrintAndReadTheOemDate()
        Using b As New Bench()
            Dim app = b.App
            ' The supplier date asks with an InputBox (a plain form under Mono): answered here.
            app.Form.BeginInvoke(New Action(AddressOf b.F.btnProgramUpdateDateSupplier.PerformClick))
            Dim box As Form = Nothing
            ' Polls up to about 10 s for a visible form whose title starts "Update Programming
            ' Date".
            For i = 1 To 100
                Thread.Sleep(100)
                box = app.Ui(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.Text.StartsWith("Update Programming Date")))
                If box IsNot Nothing Then Exit For
            Next
            app.Ui(Sub()
                       ' The first TextBox is taken as the input field, and AcceptButton submits
                       ' it as OK would.
                       box.Controls.OfType(Of TextBox)().First().Text = "20240131"
                       CType(box.AcceptButton, Button).PerformClick()
                   End Sub)
            app.Pump(500)
            Steps(app, "btnProgramUpdateDateOEM", "btnProgramUpdateDateOEMAlt")
            ' "20240131" goes out as the four bytes 20 24 01 31 after DID F199.
            Assert.Contains("RX 7E0: 2E F1 99 20 24 01 31", b.Ecu.Output)
            ' The OEM finger print follows {ProgDate,TesterID}: today's three yyMMdd bytes, then
            ' tester 00.
            Assert.Contains("RX 7E0: 2E F1 5A " & Today("yyMMdd") & " 00", b.Ecu.Output)
            ' ReadFmtFlashProgDateOEM (Date,YYMMDD,3,Tester,Hex,1) turns the reply into three
            ' dotted date bytes and one hex tester byte.
            Assert.Contains("  Date:" & Today("yyMMdd").Replace(" ", ".") & "(YYMMDD)  Tester:00h", app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub RunAutoFlashRunsTheTickedSequenceAndFlashesBothSegments()
        Using b As New Bench()
            ' Each data tab's file is loaded again when its commands start: this change is what goes out.
            File.WriteAllLines(Path.Combine(b.App.WorkDir, "two.hex"), HexFile("55667788"))
            ' Short key prefixes that the sequence lines below are built from.
            Dim s = "StartupTab=", d = "DataTab0=", e = "EndingTab="
            ' ReadBLVer carries the "-" mark, so it is written unticked and skipped; the 22 F1 80
            ' check below confirms that no request was sent.
            RunSequence(b.App, s & Form2.CmdExtendedSession, s & Form2.CmdExtSecurityAccess, s & Form2.CmdReadBLVer & "-", s & Form2.CmdDisableDTC,
                        s & Form2.CmdStopComm, s & Form2.CmdCheckPreCond, s & Form2.CmdProgramSession, s & Form2.CmdProgSecurityAccess,
                        d & Form2.CmdEraseMemory, d & Form2.CmdDownLoadDataCRCCheck, d & Form2.CmdCheckTabPageTotalCRC, d & Form2.CmdCheckIntegrity,
                        e & Form2.CmdDateCodeSupplier, e & Form2.CmdDateCodeOEM, e & Form2.CmdReadOEMProgramDateCode, e & Form2.CmdStartComm, e & Form2.CmdECUColdReset)
            Dim xfer = WaitXfer(b.App, "End of Auto Flashing")
            ' Index 3 is the fourth DataTab0 command, since the tab indexes count from 0.
            Assert.Contains("DTab0-Idx 3 : " & Form2.CmdCheckIntegrity, xfer)
            Assert.Contains("*** 终止 End of Auto Flashing of all Tabs", xfer)
            Assert.DoesNotContain("Operation Aborted", xfer)
            Dim ecu = b.Ecu.Output
            Assert.DoesNotContain("22 F1 80", ecu)
            Assert.Contains("security level 11 unlocked", ecu)
            Assert.Contains("download done: 2320 bytes at 00001000h", ecu)
            ' The 55 66 77 88 bytes prove that the file rewritten after loading was read again
            ' when the data tab started.
            Assert.Contains("RX 7E0: 36 01 55 66 77 88", ecu)
            ' In a sequence the supplier date is today's yyyyMMdd, with no input prompt.
            Assert.Contains("RX 7E0: 2E F1 99 " & Today("yyyyMMdd"), ecu)
            Assert.Contains("RX 7E0: 11 01", ecu)
            Dim log = b.App.Log()
            Assert.Contains("- Program Integrity reply code: 01 (Pass !)", log)
            Assert.Contains("  Date:" & Today("yyMMdd").Replace(" ", ".") & "(YYMMDD)  Tester:00h", log)
            ' The whole run shows exactly one message box.
            Assert.Single(b.App.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub SequenceEditorBuildsSavesAndOpensACommandFile()
        ' No ECU and no GoOnline here: the editor works offline, and the run below has to report
        ' that.
        Using app As New AppHost(NewWorkDir(), {WriteFile("flash.ini", FlashIni)})
            app.Ui(Sub() app.Form.MenuShowBootloaderPanel.PerformClick())
            Dim f2 = BootloaderTests.F2(app), ending As TreeNodeCollection
            ' For tree node i: each child's first word, with "+" added when ticked, joined by "|",
            ' e.g. "Wait|ECU+".
            Dim tab = Function(i As Integer) app.Ui(Function() String.Join("|", f2.tvBootloader.Nodes(i).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text.Split(" "c)(0) & If(n.Checked, "+", ""))))
            Dim fcs = Path.Combine(app.WorkDir, "a.fcs")
            Try
                app.Ui(Sub() f2.btnRunAutoFlash.PerformClick())
                ' Running while offline only writes a notice to the transfer window.
                Assert.Contains("CAN connection is currently Off-Line", WaitXfer(app, "Off-Line"))
                app.Ui(Sub() f2.NewToolStripMenuItem.PerformClick())
                ' ending is the live child collection of node 7, so it shows every later change to
                ' that node.
                ending = app.Ui(Function() f2.tvBootloader.Nodes(7).Nodes)
                ' The wider layout (960) is what shows the copy button the loop below needs.
                app.Ui(Sub() f2.btnChangeScreenWidth.PerformClick())
                Assert.True(app.Ui(Function() f2.Width = 960 AndAlso f2.btnCopyNode.Visible))
                ' Each command is copied into node 7 in turn, which gives the order cold reset,
                ' default session, wait.
                For Each cmd In {Form2.CmdECUColdReset, Form2.CmdDefaultSession, Form2.CmdWait100ms}
                    app.Ui(Sub()
                               f2.listboxCmdList.SelectedItem = cmd
                               f2.tvBootloader.SelectedNode = f2.tvBootloader.Nodes(7)
                               f2.btnCopyNode.PerformClick()
                           End Sub)
                Next
                ' Down three times takes the first command to the end (the last Down changes nothing).
                app.Ui(Sub()
                           ' Down three times on the first node: order becomes Default, Wait, ECU.
                           ' Up on Wait gives Wait, Default, ECU. Removing ending(1), which is now
                           ' Default, leaves Wait, ECU, and ECU is then ticked.
                           f2.tvBootloader.SelectedNode = ending(0)
                           f2.btnDown.PerformClick()
                           f2.btnDown.PerformClick()
                           f2.btnDown.PerformClick()
                           f2.tvBootloader.SelectedNode = ending(1)
                           f2.btnUp.PerformClick()
                           f2.tvBootloader.SelectedNode = ending(1)
                           f2.btnRemoveNode.PerformClick()
                           ending(1).Checked = True
                       End Sub)
                Assert.Equal("Wait|ECU+", tab(7))
                app.FileAnswers.Enqueue(fcs)
                app.Ui(Sub() f2.SaveAsToolStripMenuItem.PerformClick())
                ' Only the ticked line gets <Checked>, and the file ends with an empty line.
                Assert.Equal({Form2.CmdFileTypeID, "", "%EndingTab=" & Form2.CmdWait100ms, "%EndingTab=" & Form2.CmdECUColdReset & "<Checked>", ""}, File.ReadAllLines(fcs))
                ' Reset asks first (first button: yes); Save writes the remembered file without a dialog.
                app.Ui(Sub() f2.btnReset.PerformClick())
                Assert.Equal("", tab(7))
                ' Save reuses the path taken from Save As, so no file answer is queued; the file
                ' now holds just the header and blank line.
                app.Ui(Sub() f2.SaveToolStripMenuItem.PerformClick())
                Assert.Equal({Form2.CmdFileTypeID, ""}, File.ReadAllLines(fcs))
                ' This file has no blank line after the header, and Open must still read it.
                File.WriteAllLines(fcs, {Form2.CmdFileTypeID, "%DataTab1=" & Form2.CmdBlankCheck & "<Checked>", "%EndingTab=" & Form2.CmdWait1Sec})
                app.FileAnswers.Enqueue(fcs)
                app.Ui(Sub() f2.OpenToolStripMenuItem.PerformClick())
                ' DataTab1 lines land in tree node 2 and EndingTab lines in node 7; node 0 stays
                ' empty.
                Assert.Equal({"", "Blank+", "Wait"}, {tab(0), tab(2), tab(7)})
                app.Ui(Sub() f2.btnChangeScreenWidth.PerformClick())
                ' Exit only minimises the editor while the panel is shown.
                app.Ui(Sub() f2.ExitToolStripMenuItem.PerformClick())
                ' The second toggle brings the width back to 530 and hides the copy button, and
                ' Exit does not dispose the form.
                Assert.Equal({"530", "False", "False"}, app.Ui(Function() {f2.Width.ToString(), f2.btnCopyNode.Visible.ToString(), f2.IsDisposed.ToString()}))
            Finally
                ' In Finally, so the panel closes even when an assertion above fails.
                app.Ui(Sub() app.Form.btnBootloaderOpExit.PerformClick())
            End Try
            ' The edits after the last save make Exit ask to save, which AppHost records in
            ' Messages.
            Assert.Contains("The ECU  Auto Flashing Sequence has been changed, save the changes?", String.Join("", app.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub FingerPrintEditorBuildsTheOemCommandAndAsksToSaveOnClose()
        Using b As New Bench()
            Dim app = b.App, fp = app.Ui(Function() WT_UDS_CAN_Diagnostic_Tool.My.MyProject.Forms.FormFP)
            ' The field names joined by "|", a space, then the manual-entry string the fields
            ' build.
            Dim rows = Function() app.Ui(Function() String.Join("|", fp.lvFingerPrintData.Items.Cast(Of ListViewItem).Select(Function(i) i.Text)) & " " & fp.lblManualEntryStr.Text)
            ' Fills every editor field, picks the type radio button, then presses the given button
            ' (Add or Update).
            Dim edit = Sub(name As String, type As RadioButton, len As String, data As String, button As Button)
                           app.Ui(Sub()
                                      fp.txtFieldDesc.Text = name
                                      type.Checked = True
                                      fp.txtByteLength.Text = len
                                      fp.txtData.Text = data
                                      button.PerformClick()
                                  End Sub)
                       End Sub
            ' Today's date as comma-separated bytes, the form lblManualEntryStr uses, e.g.
            ' "24,01,31".
            Dim d = Today("yyMMdd").Replace(" ", ",")
            ' The starting fields come from the {ProgDate,TesterID} command in FlashIni.
            Assert.Equal("ProgDate|TesterID {" & d & ",00}", rows())
            app.Ui(Sub() fp.btnRemove.PerformClick())
            ' With its field removed, ProgDate stays in the string as a plain name.
            Assert.Equal("TesterID {ProgDate,00}", rows())
            edit("ProgDate", fp.rbTypeDate, "4", "YYYYMMDD", fp.btnAdd)
            app.Ui(Sub() fp.btnDown.PerformClick())
            ' A 4-byte YYYYMMDD date adds the century byte 20 in front of the yyMMdd bytes.
            Assert.Equal("ProgDate|TesterID {20," & d & ",00}", rows())
            ' ASCII "OK" becomes the bytes 4F,4B.
            edit("TesterID", fp.rbTypeAscii, "2", "OK", fp.btnUpdate)
            app.Ui(Sub() fp.btnUp.PerformClick())
            ' The list order changes, but the string still follows the command's
            ' {ProgDate,TesterID} order.
            Assert.Equal("TesterID|ProgDate {20," & d & ",4F,4B}", rows())
            app.Ui(Sub() fp.btnSave.PerformClick())
            ' The same Mono path rule as the key folder keeps this file inside WorkDir.
            Dim saved = Path.Combine(app.WorkDir, "C:\ProgramData\OBRETIX\UDS-2018\Bootloader\FingerPrintSetting.dat")
            ' One line per field: name, type text, length, data.
            Assert.Equal({"TesterID,ASCII,2,OK", "ProgDate," & app.Ui(Function() fp.rbTypeDate.Text) & ",4,YYYYMMDD"}, File.ReadAllLines(saved))
            Steps(app, "btnProgramUpdateDateOEM")
            ' The saved fields feed the OEM step's request.
            Assert.Contains("RX 7E0: 2E F1 5A 20 " & d.Replace(",", " ") & " 4F 4B", b.Ecu.Output)
            ' Clear asks first (first button: yes) and starts again from the command's fields.
            app.Ui(Sub() fp.btnClear.PerformClick())
            Assert.Equal("ProgDate|TesterID {" & d & ",00}", rows())
            ' Index 1 presses the second button of the save prompt.
            app.MessageAnswers.Enqueue(1)
            app.Ui(Sub() fp.btnExit.PerformClick())
            Assert.Contains("The Finger Print data has been changed, save the changes?", app.Messages.Last())
            ' The file still holds the fields saved earlier, so the second button left it
            ' unwritten.
            Assert.StartsWith("TesterID,ASCII", File.ReadAllLines(saved)(0))
        End Using
    End Sub

    <Fact>
    Public Sub FingerPrintEditorTakesSpacedFieldsABlankLengthAndAnEmptyList()
        ' The added space inside the braces must not change how the field names are split.
        Using app As New AppHost(NewWorkDir(), {WriteFile("flash.ini", FlashIni.Replace("{ProgDate,TesterID}", "{ProgDate, TesterID}"))})
            app.Ui(Sub() app.Form.MenuShowBootloaderPanel.PerformClick())
            Dim fp = app.Ui(Function() WT_UDS_CAN_Diagnostic_Tool.My.MyProject.Forms.FormFP)
            Dim d = Today("yyMMdd").Replace(" ", ",")
            Assert.Equal("{" & d & ",00}", app.Ui(Function() fp.lblManualEntryStr.Text))
            ' A blank length gives the field no bytes; with no row left, Up, Down and Update do nothing.
            app.Ui(Sub()
                       ' Focus and selection both go to row 1 (TesterID), the row Update edits.
                       fp.lvFingerPrintData.Items(1).Focused = True
                       fp.lvFingerPrintData.Items(1).Selected = True
                       fp.txtFieldDesc.Text = "TesterID"
                       fp.rbTypeNumeral.Checked = True
                       fp.txtByteLength.Text = ""
                       fp.btnUpdate.PerformClick()
                   End Sub)
            ' With no length, the field adds no bytes and its name stays in the string.
            Assert.Equal("{" & d & ",TesterID}", app.Ui(Function() fp.lblManualEntryStr.Text))
            app.Ui(Sub()
                       fp.btnRemove.PerformClick()
                       fp.btnRemove.PerformClick()
                       fp.btnUp.PerformClick()
                       fp.btnDown.PerformClick()
                       fp.btnUpdate.PerformClick()
                   End Sub)
            ' With both rows removed, the string falls back to the command's own field names.
            Assert.Equal("{ProgDate,TesterID}", app.Ui(Function() fp.lblManualEntryStr.Text))
            app.Ui(Sub() app.Form.btnBootloaderOpExit.PerformClick())
        End Using
    End Sub

    <Fact>
    Public Sub TransferWindowCopiesSelectsAllAndClears()
        ' Only the transfer window is needed, so no definition file is queued.
        Using app As New AppHost(NewWorkDir())
            Dim xfer = BootloaderTests.Xfer(app)
            app.Ui(Sub()
                       xfer.Show()
                       xfer.DisplayStr("one")
                       xfer.DisplayStr("two")
                       xfer.BTN_Save_MessToClipboard.PerformClick()
                   End Sub)
            ' Each DisplayStr line ends in CRLF, and the copy adds one more.
            Assert.Equal("one" & vbCrLf & "two" & vbCrLf & vbCrLf, app.Ui(Function() Clipboard.GetText()))
            app.Ui(Sub()
                       ' The clipboard is reset first, so the Ctrl+C check below can only pass
                       ' through the double-click selection.
                       Clipboard.SetText("-")
                       ' The double-click places the caret first.
                       xfer.richtxtboxDisplay.SelectionStart = 0
                       ' Invoked through reflection with a 2-click left-button event at (1,1), as
                       ' a real double-click would raise it.
                       GetType(Control).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(xfer.richtxtboxDisplay, {New MouseEventArgs(MouseButtons.Left, 2, 1, 1, 0)})
                   End Sub)
            Assert.StartsWith("one", app.Ui(Function() xfer.richtxtboxDisplay.SelectedText))
            ' Ctrl+C is typed on the X display, where Control.ModifierKeys reads it.
            Process.Start("xdotool", "key ctrl+c").WaitForExit()
            app.Pump(500)
            Assert.StartsWith("one", app.Ui(Function() Clipboard.GetText()))
            app.Ui(Sub() xfer.BTN_Clear_Mess1.PerformClick())
            Assert.Equal("", app.Ui(Function() xfer.richtxtboxDisplay.Text))
            ' Copying the empty display leaves the clipboard as it was.
            app.Ui(Sub() xfer.BTN_Save_MessToClipboard.PerformClick())
            Assert.StartsWith("one", app.Ui(Function() Clipboard.GetText()))
            app.Ui(Sub() xfer.Close())
        End Using
    End Sub

    <Fact>
    Public Sub BlocksFollowTheReportedLengthWithCountersFromOneAndAnExitSumMismatchAborts()
        Using b As New Bench()
            b.App.Ui(Sub() b.F.comboboxTab0.SelectedIndex = 0)
            Steps(b.App, "btnDownloadAuto")
            Assert.Contains("- Effective Data block size is 0400h", b.App.Log())
            Dim ecu = b.Ecu.Output
            ' Substring(8, 12) keeps the service, counter and first two data bytes ("36 01 00 01
            ' "), and the text from the last "(" keeps the size.
            Dim blocks = ecu.Split(CChar(vbLf)).Where(Function(l) l.StartsWith("RX 7E0: 36")).Select(Function(l) l.Substring(8, 12) & l.Substring(l.LastIndexOf("("c)))
            ' 1026 = 400h + 2 bytes; the last block carries 2320 - 2 × 1024 = 272 data bytes + 2 =
            ' 274. The counters run 01..03.
            Assert.Equal({"36 01 00 01 (1026 bytes)", "36 02 00 01 (1026 bytes)", "36 03 00 01 (274 bytes)"}, blocks)
            Assert.Contains("TX 7E8: 76 03", ecu)
            ' No data between request and exit: the ECU's sum (00) is not the segment's.
            Steps(b.App, "btnFlashDownloadRequest", "btnFlashDownloadXferExit")
            Assert.Contains("- Routine Exit Parameter: 00 (Non-Inverted 8 bit Sum Checksum Not Match - 不对)", b.App.Log())
            Assert.Contains("...Request Fail 不成功!", WaitXfer(b.App, "Request Fail"))
            ' A block after the exit is out of sequence (7F 36 24): the refusal fails the step at once.
            Steps(b.App, "btnFlashDownloadDataXfer")
            Assert.Contains("TX 7E8: 7F 36 24", b.Ecu.Output)
            ' The count covers the whole window, so 2 means one new failure.
            Assert.Equal(2, Count(WaitXfer(b.App, "Request Fail"), "...Request Fail 不成功!"))
            ' An exit the ECU no longer answers (the stand-in stopped) fails at once too.
            b.Ecu.Dispose()
            Steps(b.App, "btnFlashDownloadXferExit")
            Assert.Equal(3, Count(WaitXfer(b.App, "Request Fail"), "...Request Fail 不成功!"))
            ' An unanswered exit fails without the timeout warning.
            Assert.DoesNotContain("Warning: Flash Communication Timeout!", b.App.Log())
        End Using
    End Sub

    <Fact>
    Public Sub DownloadRequestWithABlockLengthAbove64KFails()
        ' The ECU reports a block length of 10002h, more than 64K (FFFFh).
        Using b As New Bench("--block-length=10002")
            b.App.Ui(Sub() b.F.comboboxTab0.SelectedIndex = 0)
            Steps(b.App, "btnDownloadAuto")
            ' Length format 30 means a 3-byte length, 01 00 02 (10002h).
            Assert.Contains("TX 7E8: 74 30 01 00 02", b.Ecu.Output)
            Assert.Contains("Warning: Transfer block size has exceeded 64K. Cannot proceed!", b.App.Log())
            Assert.Contains("...Request Fail 不成功!", WaitXfer(b.App, "Request Fail"))
            ' The oversized length stops the step before any data is sent.
            Assert.DoesNotContain("RX 7E0: 36", b.Ecu.Output)
        End Using
    End Sub

    <Fact>
    Public Sub AutoFlashingStopsOnARefusedBlockAndOnAFailedOemDateRead()
        ' The ECU refuses block 2; the cold reset at the end must never be reached.
        Using b As New Bench("--fail-block=2")
            RunSequence(b.App, "DataTab0=" & Form2.CmdDownLoadDataNoCRCCheck, "EndingTab=" & Form2.CmdECUColdReset)
            Dim xfer = WaitXfer(b.App, "Operation Aborted")
            Assert.Contains("TX 7E8: 7F 36 72", b.Ecu.Output)
            Assert.Contains("...Request Fail 不成功!", xfer)
            Assert.DoesNotContain("End of Auto Flashing", xfer)
            Assert.DoesNotContain("RX 7E0: 11 01", b.Ecu.Output)
        End Using
        ' The OEM date read refused (7F 22 31), then not answered at all (the stand-in stopped).
        Using b As New Bench("--drop-did=F15A")
            Dim cmds = {"EndingTab=" & Form2.CmdReadOEMProgramDateCode, "EndingTab=" & Form2.CmdECUColdReset}
            RunSequence(b.App, cmds)
            Dim xfer = WaitXfer(b.App, "Operation Aborted")
            Assert.Contains("TX 7E8: 7F 22 31", b.Ecu.Output)
            Assert.Contains("...Request Fail 不成功!", xfer)
            Assert.DoesNotContain("End of Auto Flashing", xfer)
            Assert.DoesNotContain("RX 7E0: 11 01", b.Ecu.Output)
            ' The same sequence runs again against no ECU and must still abort.
            b.Ecu.Dispose()
            RunSequence(b.App, cmds)
            xfer = WaitXfer(b.App, "Operation Aborted")
            Assert.Contains("...Request Fail 不成功!", xfer)
            Assert.DoesNotContain("End of Auto Flashing", xfer)
        End Using
    End Sub

    <Fact>
    Public Sub AutoFlashingRunsATabOfMoreThan31Commands()
        Using b As New Bench()
            ' 31 unticked waits, then a ticked session request as the 32nd command of the tab.
            RunSequence(b.App, Enumerable.Repeat("StartupTab=" & Form2.CmdWait100ms & "-", 31).Concat({"StartupTab=" & Form2.CmdExtendedSession}).ToArray())
            Dim xfer = WaitXfer(b.App, "End of Auto Flashing")
            ' Index 31 is the 32nd command (counting from 0), so a tab can hold more than 31
            ' commands.
            Assert.Contains("Startup Tab-Idx 31 : " & Form2.CmdExtendedSession, xfer)
            Assert.Contains("RX 7E0: 10 03", b.Ecu.Output)
        End Using
    End Sub

    <Fact>
    Public Sub RunningRoutinesAreAskedAgainAndFailedChecksAbort()
        ' Each routine answers "in progress" twice before finishing.
        Using b As New Bench("--running=2")
            b.App.Ui(Sub() b.F.OptEraseAllSegment.Checked = True)
            Steps(b.App, "btnFlashcheckFlashPreCondition", "btnFlashEraseFlashMemory", "btnGetProgramCRC")
            ' One start plus three results requests per routine: two "in progress", then done.
            Assert.Equal(3, Count(b.Ecu.Output, "RX 7E0: 31 03 02 03"))
            Assert.Equal(3, Count(b.Ecu.Output, "RX 7E0: 31 03 FF 00"))
            Assert.Equal(2, Count(b.App.Log(), "requestRoutineResults status for ID FF00 = Routine In Progress"))
            Assert.Contains("- Erase operation completed : 01", b.App.Log())
            ' The erased range fails the CRC check; a programmed range is not blank.
            Assert.Contains("- Start Routine reply code: 02 (Not Match !)", b.App.Log())
            ' No results request goes out for routine 0202.
            Assert.DoesNotContain("RX 7E0: 31 03 02 02", b.Ecu.Output)
            Steps(b.App, "btnDownloadAuto", "btnAppROMBlankCheck")
            Assert.Contains("- Blank Check reply code: 02 (Not Blank)", b.App.Log())
            ' Both the CRC check and the blank check failed, which gives two failure lines.
            Assert.Equal(2, Count(WaitXfer(b.App, "Request Fail"), "...Request Fail 不成功!"))
        End Using
    End Sub

    <Fact>
    Public Sub ResponsePendingWaitsForTheExtendedOrStandardTime()
        ' The ECU answers "response pending" for 1500 ms, longer than the 500 ms standard wait but
        ' shorter than the 2500 ms extended one.
        Using b As New Bench("--pending=1500")
            Dim s = "StartupTab="
            RunSequence(b.App, s & Form2.CmdReqCorrRxRespPendExt, s & Form2.CmdEraseMemory, s & Form2.CmdReqCorrRxRespPendStd, s & Form2.CmdEraseMemory)
            Dim xfer = WaitXfer(b.App, "Operation Aborted")
            ' Both waits come from FlashIni's ReqCorrRxRespPendWaitTime values.
            Assert.Contains(".... Time-时间 = 2.500 sec", xfer)
            Assert.Contains(".... Time-时间 = 0.500 sec", xfer)
            Assert.Contains("...Request Fail 不成功!", xfer)
            ' Only the erase under the extended wait succeeds; the one under the standard wait
            ' times out.
            Assert.Equal(1, Count(b.App.Log(), "- Start Routine reply code: 01 (Match !)"))
            Assert.Contains("Time Out", b.App.Log())
        End Using
    End Sub
End Class
