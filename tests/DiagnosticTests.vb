''' <summary>Diagnostic requests against the ECU stand-in (issue 4).</summary>
Public Class DiagnosticTests
    ''' <summary>DemoIni with a service of six option combos and one of nine entries holding a bit option.</summary>
    Private Const OptionsIni As String = DemoIni & "%Service=IOControl
%SID=2F
%option1=01,A1,Byte
%option2=01,B1,Byte
%option2=02,B2,Byte
%option3=03,C1,Byte
%option4=04,D1,Byte
%option5=05,E1,Byte
%option6=01,F1,Byte
%option6=02,F2,Byte
%option6=03,F3,Byte
%Parameter=%option1,%option2,%option3,%option4,%option5,%option6
%Descriptor=A,B,C,D,E,F
%End
%Service=LongIOControl
%SID=2F
%option1=01,Bit0,Bit
%Parameter=F4,%option1,01,02,03,04,05,06,07
%Descriptor=DID,Bits,B1,B2,B3,B4,B5,B6,B7
%End
"

    ''' <summary>
    ''' Builds the program on DemoIni in a fresh work directory and takes it online. The caller
    ''' creates the EcuProcess first, so the ECU is already listening, and disposes the returned
    ''' host.
    ''' </summary>
    Private Shared Function Start(ByVal ecu As EcuProcess) As AppHost
        Dim app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
        app.GoOnline()
        Return app
    End Function

    ''' <summary>
    ''' Selects the service by its list index and, when opt is zero or more, the option by index,
    ''' then clicks Execute on the UI thread. The default of -1 leaves whatever option the service
    ''' change selected.
    ''' </summary>
    Private Shared Sub Execute(ByVal app As AppHost, ByVal service As Integer, Optional ByVal opt As Integer = -1)
        app.Pick(app.Form.ComBox_Service_ID, service)
        If opt >= 0 Then app.Pick(app.Form.ComboBox1, opt)
        app.Ui(Sub() app.Form.BTN_ExecuteCommand.PerformClick())
    End Sub

    Private Shared Sub Raise(ByVal control As Control, ByVal method As String, ByVal args As EventArgs)
        ' The On* handlers are protected, so they are found with NonPublic and Instance flags and
        ' invoked with args. The control then raises its event as if the user had typed or
        ' clicked.
        control.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {args})
    End Sub

    <Fact>
    Public Sub OpenIniFillsServicesIdsAndSessionButtonsAndRefusesOtherFiles()
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            ' The caption is built from the INI's title, and the tester IDs and session button
            ' labels are read back from the same file.
            Assert.Equal("OBRETIX ISO14229-UDS: Demo ECU", app.Ui(Function() app.Form.Text))
            Assert.Equal(5, app.Ui(Function() app.Form.ComBox_Service_ID.Items.Count))
            Assert.Equal({"7E0", "7DF", "7E8"}, app.Ui(Function() {app.Form.TB_TesterTxID.Text, app.Form.TB_TesterTxIDAlt.Text, app.Form.TB_TesterRxID.Text}))
            Assert.Equal({"Default", "Programming", "Extended", "Supplier"}, app.Ui(Function() {app.Form.BTN_StartDiag1.Text, app.Form.BTN_StartDiag2.Text, app.Form.BTN_StartDiag3.Text, app.Form.BTN_StartDiag4.Text}))
            ' The next open-file dialog answers with other.ini, which has no UDS service blocks.
            app.FileAnswers.Enqueue(WriteFile("other.ini", "%Title=Not a UDS file" & vbCrLf))
            app.Ui(Sub() app.Form.Menu_Open_INIT.PerformClick())
            Assert.Contains("The selected file is not in UDS format", app.Messages)
            ' A refused file leaves the five services loaded from DemoIni in place.
            Assert.Equal(5, app.Ui(Function() app.Form.ComBox_Service_ID.Items.Count))
        End Using
    End Sub

    ''' <summary>
    ''' Lines inside service and NAK blocks may be indented or end in spaces or comments, the end
    ''' marker too, and the keys after them still count; %SecurityFunction takes spaces around '='.
    ''' </summary>
    <Fact>
    Public Sub BlockLinesMayBeIndentedOrCommentedAndLaterKeysStillCount()
        Dim ini = DemoIni & "%NAK
%NAKCode=22,conditionsNotCorrect // not ready
%End // NAK codes
%Service=ECUReset
  %SID=11
%Parameter=01
%Descriptor=Reset type
%End // ECUReset
%Service=TesterPresent
%SID=3E
%Parameter=00
%Descriptor=Sub-function
%End
%SecurityFunction = on
"
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", ini)})
            ' The two added services come after DemoIni's five, so ECUReset is index 5. Its
            ' indented %SID line still yields 11.
            Assert.Equal(7, app.Ui(Function() app.Form.ComBox_Service_ID.Items.Count))
            app.Pick(app.Form.ComBox_Service_ID, 5)
            Assert.Equal("11", app.Ui(Function() app.Form.TB_ServiceID.Text))
            ' %SecurityFunction follows every block and has spaces around '=', yet it still sets
            ' the flag.
            Assert.True(app.Ui(Function() app.Form.Bkup_SecurityFunction))
        End Using
    End Sub

    <Fact>
    Public Sub ExecuteDecodesRepliesByTheOptionTagsAndNamesNegativeReplies()
        Using ecu As New EcuProcess(), app = Start(ecu)
            Execute(app, 0, 0)
            ' The format byte 03 matches a three-byte request: service 22 followed by a two-byte
            ' identifier.
            Assert.Equal({"22", "03"}, app.Ui(Function() {app.Form.TB_ServiceID.Text, app.Form.TB_FormatByte.Text}))
            ' Options 1 to 4 each send one more request. Their replies are decoded by the option
            ' tags as ASCII, scaled values, BCD, on/off and single bits.
            For opt = 1 To 4
                Execute(app, 0, opt)
            Next
            Dim log = app.Log()
            Assert.Contains("ASCII: {LWTUDS2018ECU0001}", log)
            Assert.Contains("Speed = 50 km/h", log)
            Assert.Contains("Temp = 50 degC", log)
            Assert.Contains("BCD: {20-18-01-01}", log)
            Assert.Contains("Mode = on", log)
            Assert.Contains("- bit 1: b1 = 1", log)
            Assert.Contains("- bit 2: b2 = 0", log)
            ' The first logged byte counts the bytes after it: 03 is followed by 7F 22 31. The
            ' code 31 is named from the INI's NAK table.
            Assert.Contains("Nak >>   03 7F 22 31 (requestOutOfRange)", log)
        End Using
    End Sub

    <Fact>
    Public Sub ExecuteAllOptionsSendsOneRequestPerOption()
        Using ecu As New EcuProcess(), app = Start(ecu)
            app.Pick(app.Form.ComBox_Service_ID, 0)
            app.Ui(Sub() app.Form.btnExeAllOption.PerformClick())
            ' Service 0 has five options, each with an identifier starting F, so Execute All sends
            ' exactly five "22 F" requests.
            Assert.Equal(5, Regex.Matches(ecu.Output, "RX 7E0: 22 F").Count)
        End Using
    End Sub

    <Fact>
    Public Sub ExecuteAllWalksAllSixCombosAndNineEntriesKeepTheBitOptionByte()
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("opt.ini", OptionsIni)})
            app.GoOnline()
            ' Nine entries give format byte 0A; the unticked bit option goes out as 00.
            Execute(app, 6)
            app.Pick(app.Form.ComBox_Service_ID, 5)
            app.Ui(Sub() app.Form.btnExeAllOption.PerformClick())
            Assert.Contains("RX 7E0: 2F F4 00 01 02 03 04 05 06 07" & vbLf, ecu.Output)
            ' option2 has two values and option6 has three, the others one each. That gives 2 × 3
            ' = 6 requests, so the regex must match six times.
            Assert.Equal(6, Regex.Matches(ecu.Output, "RX 7E0: 2F 01 0[12] 03 04 05 0[123]").Count)
        End Using
    End Sub

    <Fact>
    Public Sub SessionButtonsStartEachModeAndStopIsSent()
        Using ecu As New EcuProcess(), app = Start(ecu)
            app.Ui(Sub()
                       app.Form.BTN_StartDiag1.PerformClick()
                       app.Form.BTN_StartDiag2.PerformClick()
                       app.Form.BTN_StartDiag3.PerformClick()
                       app.Form.BTN_StartDiag4.PerformClick()
                       app.Form.BTN_Stop_Diagnostic.PerformClick()
                   End Sub)
            ' Each of the four session buttons draws its own positive reply from the ECU. The
            ' fourth is 50 40.
            For Each reply In {"50 01", "50 02", "50 03", "50 40"}
                Assert.Contains("TX 7E8: " & reply, ecu.Output)
            Next
            ' The stop request and its acknowledgement are logged in the same count-first form as
            ' other requests.
            Assert.Contains("Stop Diag Session Req >>   01,20" & vbCrLf & "Ack >>   01 60", app.Log())
        End Using
    End Sub

    ''' <summary>
    ''' Queue Level and Read Rx Frame work on the online channel's receive queue, where the ECU's
    ''' replies arrive; the test's own node of the bus sends frames that nobody reads.
    ''' </summary>
    <Fact>
    Public Sub QueueLevelCountsWaitingFramesAndReadRxFrameTakesOneOfTheRxId()
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            ' Channel 1 is a second node on the same virtual bus, separate from the program's
            ' online channel. Frames written here land in the program's receive queue.
            Dim node = canlibCLSNET.Canlib.canOpenChannel(1, 0)
            canlibCLSNET.Canlib.canBusOn(node)
            Dim f = app.Form
            app.Ui(Sub()
                       ' These clicks happen before any frame is sent: Queue Level logs "0", and
                       ' Read Rx Frame on an empty queue logs nothing.
                       f.Button1.PerformClick()
                       f.Button2.PerformClick()
                   End Sub)
            ' A frame of another ID is taken from the queue too, and not printed.
            For Each id In {&H7E9, &H7E8, &H7E8, &H7E8}
                canlibCLSNET.Canlib.canWrite(node, id, {CByte(id And &HFF), 1, 2, 3, 4, 5, 6, 7}, 8, canlibCLSNET.Canlib.canMSG_STD)
            Next
            ' The pause lets all four frames reach the receive queue before the counts are taken.
            app.Pump(500)
            app.Ui(Sub()
                       For Each b In {f.Button1, f.Button2, f.Button1, f.Button2, f.Button1}
                           b.PerformClick()
                       Next
                   End Sub)
            canlibCLSNET.Canlib.canClose(node)
            ' The counts trace as follows. The first click logs 4. The next read drops the 7E9
            ' frame unprinted, so the count is 3. The next read prints a 7E8 frame in decimal,
            ' where E8h is 232, and the count falls to 2.
            Assert.Equal(String.Join(vbCrLf, {"0", "4", "3", "232,1,2,3,4,5,6,7", "2", ""}), app.Log())
        End Using
    End Sub

    ''' <summary>Opening an absent channel reports failure; the receive notice on the online channel reports success.</summary>
    <Fact>
    Public Sub ChannelCallsReportTheirOutcome()
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            Assert.True(app.Ui(Function() Kvaser_Functions.setNotify(app.Form.Handle)))
            ' The failed open of channel 99 can overwrite Functions.hnd0. The online handle is
            ' kept here and put back afterwards, so the form goes on using the working channel
            ' until Dispose.
            Dim online = Functions.hnd0
            Assert.False(Functions.InitDriverMan(99, 0))
            Functions.hnd0 = online
        End Using
    End Sub

    <Fact>
    Public Sub TesterPresentRunsOnItsTimerWithAndWithoutResponse()
        Using ecu As New EcuProcess(), app = Start(ecu)
            app.Ui(Sub()
                       app.Form.optTesterPresentWithResp.Checked = True
                       app.Form.CB_Show_CAN.Checked = True
                       app.Form.chkboxTesterPresentEnable.Checked = True
                   End Sub)
            ' With DemoIni's 1000 ms interval, several tester-present requests go out in 2.5 s.
            ' Show CAN makes them appear in the log.
            app.Pump(2500)
            Assert.Contains("TX 7E8: 7E 00", ecu.Output)
            Assert.Contains("Tester Present with Response", app.Log())
            app.Ui(Sub() app.Form.optTesterPresentNoResp.Checked = True)
            app.Pump(2500)
            ' The no-response option sends 3E 80, which asks the ECU not to reply. Only the
            ' request shows in the ECU output.
            Assert.Contains("RX 7E0: 3E 80", ecu.Output)
            Assert.Matches("^\d\d:\d\d:\d\d$", app.Ui(Function() app.Form.lblTesterPresentProgress.Text))
            ' The timer is stopped before the host is disposed, so no request fires during
            ' teardown.
            app.Ui(Sub() app.Form.chkboxTesterPresentEnable.Checked = False)
        End Using
    End Sub

    <Fact>
    Public Sub TesterPresentWithoutAnIntervalKeyUsesTheDefaultInterval()
        ' With no %TesterPresentInterval the data layer's 5000 ms applies: one request every 2.5 s.
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni.Replace("%TesterPresentInterval=1000", "//"))})
            app.GoOnline()
            app.Ui(Sub()
                       app.Form.optTesterPresentWithResp.Checked = True
                       app.Form.chkboxTesterPresentEnable.Checked = True
                   End Sub)
            ' At 1800 ms no request may have been sent yet. By 4000 ms the first one, due at 2500
            ' ms, must have arrived.
            app.Pump(1800)
            Assert.DoesNotContain("RX 7E0: 3E 00", ecu.Output)
            app.Pump(2200)
            Assert.Contains("RX 7E0: 3E 00", ecu.Output)
            app.Ui(Sub() app.Form.chkboxTesterPresentEnable.Checked = False)
        End Using
    End Sub

    <Fact>
    Public Sub DtcButtonsReadCountCurrentAllWithTheirNamesAndClear()
        Using ecu As New EcuProcess(), app = Start(ecu)
            app.Ui(Sub()
                       app.Form.BTN_Read_DTC_Count.PerformClick()
                       app.Form.BTN_Read_DTC_Current.PerformClick()
                       app.Form.btnDTCClear.PerformClick()
                       app.Form.BTN_Read_DTC_ALL.PerformClick()
                   End Sub)
            Dim log = app.Log()
            ' The count request 19 01 FF reports three DTCs. The full read then names the codes
            ' found in the INI's DTC table and marks 123456-01 as undefined.
            Assert.Contains("Number of DTC :  3", log)
            Assert.Contains("=> A10016-09 : Battery voltage low", log)
            Assert.Contains("DTC Status: testFailed=True, =False, =False, confirmedDTC=True", log)
            Assert.Contains("=> 123456-01 Un-defined DTC", log)
            Assert.Contains("=> C12387-00 : Wheel speed sensor", log)
            Assert.Contains("RX 7E0: 19 01 FF", ecu.Output)
            ' Clear sends group FF FF FF, which covers all DTCs.
            Assert.Contains("RX 7E0: 14 FF FF FF", ecu.Output)
        End Using
    End Sub

    <Fact>
    Public Sub ResetButtonsSendHardResetAndKeyOffOn()
        Using ecu As New EcuProcess(), app = Start(ecu)
            app.Ui(Sub()
                       app.Form.BTN_ResetECU.PerformClick()
                       app.Form.BTN_ResetKeyOffOn.PerformClick()
                   End Sub)
            Assert.Contains("TX 7E8: 51 01", ecu.Output)
            Assert.Contains("TX 7E8: 51 02", ecu.Output)
        End Using
    End Sub

    <Fact>
    Public Sub TesterIdBoxesAndTheAltOptionChooseTheIdsAndNoReplyTimesOut()
        ' This ECU listens on 7E1 and 7DF only, so the INI's 7E0 gets no answer.
        Using ecu As New EcuProcess("7E1", "7E8", "7DF"), app = Start(ecu)
            Execute(app, 0, 0)
            Assert.Contains("Time Out", app.Log())
            app.Ui(Sub()
                       app.Form.TB_TesterTxID.Text = "7E1"
                       ' Typing in the box alone does not change the ID; the Enter key handler
                       ' applies it.
                       Raise(app.Form.TB_TesterTxID, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                   End Sub)
            Execute(app, 0, 1)
            Assert.Contains("RX 7E1: 22 F4 0D", ecu.Output)
            ' The Alt option switches sending to the second Tx box, which holds 7DF from the INI.
            app.Ui(Sub() app.Form.optTxIDAlt.Checked = True)
            Execute(app, 0, 1)
            Assert.Contains("RX 7DF: 22 F4 0D", ecu.Output)
            app.Ui(Sub()
                       app.Form.TB_TesterRxID.Text = "7E9"
                       Raise(app.Form.TB_TesterRxID, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                       ' The log is cleared so that the next "Time Out" can only come from the 7E9
                       ' receive ID, which the ECU never answers on.
                       app.Form.RichTextBox_Result.Clear()
                   End Sub)
            Execute(app, 0, 1)
            Assert.Contains("Time Out", app.Log())
            ' Clearing the box or a typo in it is no ID yet (Read Rx Frame reads nothing); Enter sets
            ' the box and the ID again.
            app.Ui(Sub()
                       app.Form.TB_TesterRxID.Text = ""
                       app.Form.TB_TesterRxID.Text = "7X"
                       ' With "7X" in the box no receive ID is set, so Read Rx Frame reads nothing
                       ' here.
                       app.Form.Button2.PerformClick()
                       app.Form.TB_TesterRxID.Text = "7E8"
                       Raise(app.Form.TB_TesterRxID, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                   End Sub)
            Execute(app, 0, 1)
            Assert.Contains("Speed = 50 km/h", app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub LongRequestAndResponsePendingReachTheFinalReply()
        ' The routine request is 12 bytes (first and consecutive frames); the ECU answers
        ' 7F 31 78 before its final reply.
        Using ecu As New EcuProcess(), app = Start(ecu)
            Execute(app, 4)
            ' The ECU's response-pending reply must not end the wait. The program keeps reading
            ' until the final positive reply 71 arrives.
            Assert.Contains("TX 7E8: 7F 31 78", ecu.Output)
            Assert.Contains("Ack >>   05 71 01 FF 00 01", app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub LogPanelSavesCopiesClearsAndSelects()
        Using ecu As New EcuProcess(), app = Start(ecu)
            Execute(app, 0, 0)
            Dim saved = Path.Combine(app.WorkDir, "log.txt")
            app.FileAnswers.Enqueue(saved)
            ' The save dialog answers with log.txt. The file holds a project header before the log
            ' text.
            app.Ui(Sub() app.Form.BTN_Save_Mess1.PerformClick())
            Assert.Contains("Project: Demo ECU", File.ReadAllText(saved))
            Assert.Contains("LWTUDS2018ECU0001", File.ReadAllText(saved))
            ' The copy button works on mouse down.
            app.Ui(Sub() Raise(app.Form.BTN_Save_MessToClipboard, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)))
            Assert.Contains("ASCII: {LWTUDS2018ECU0001}", app.Ui(Function() Clipboard.GetText()))
            app.Ui(Sub()
                       ' Clearing the clipboard to "-" proves that the later text comes from
                       ' Ctrl+C, not from the copy button.
                       Clipboard.SetText("-")
                       ' The double-click places the caret first.
                       app.Form.RichTextBox_Result.SelectionStart = 0
                       Raise(app.Form.RichTextBox_Result, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 1, 1, 0))
                   End Sub)
            ' The double-click at the start of the log selects text beginning with the request's
            ' name.
            Assert.StartsWith("ReadDataByIdentifier", app.Ui(Function() app.Form.RichTextBox_Result.SelectedText))
            ' Ctrl+C is typed on the X display, where Control.ModifierKeys reads it.
            Process.Start("xdotool", "key ctrl+c").WaitForExit()
            ' The pause lets the key press reach the form's key handler before the clipboard is
            ' read.
            app.Pump(500)
            Assert.Contains("ASCII: {LWTUDS2018ECU0001}", app.Ui(Function() Clipboard.GetText()))
            app.Ui(Sub() app.Form.BTN_Clear_Mess1.PerformClick())
            ' Clear empties the log panel completely.
            Assert.Equal("", app.Log())
        End Using
    End Sub
End Class
