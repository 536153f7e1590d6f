''' <summary>
''' Command scripts (*.scp) run against the ECU stand-in (issue 8). The script file dialog and the
''' log file's SaveFileDialog are answered through FileAnswers; the licence refusal box at start
''' is pressed by AppHost.
''' </summary>
Public Class ScriptTests
    ''' <summary>
    ''' Without these lines, a script is refused as an unknown scripting file.
    ''' </summary>
    Private Const Header As String = "// test script" & vbCrLf & "OBRETIX ISO14229 UDS CAN Tool: Scripting" & vbCrLf

    ''' <summary>Runs a script with the given body from the Extra Features menu and returns the log panel text.</summary>
    Private Shared Function RunScript(ByVal app As AppHost, ByVal body As String, Optional ByVal withHeader As Boolean = True) As String
        ' The script path is queued before the menu click, so the file dialog finds it waiting.
        app.FileAnswers.Enqueue(WriteFile("test.scp", If(withHeader, Header, "") & body))
        app.Ui(Sub() app.Form.MenuIEF_SendCmdInFile.PerformClick())
        ' The script runs to its end inside the click, so the returned log already holds all its
        ' output.
        Return app.Log()
    End Function

    Private Shared Function Lines(ByVal log As String) As String()
        ' Splitting on both CR and LF with empty entries removed turns each CRLF into a single
        ' break.
        Return log.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub ScriptRunsAgainstTheEcuAndWritesTheLogFile()
        ' WriteFile is called only to get its folder, so the log file lands next to the written
        ' scripts.
        Dim logFile = Path.Combine(Path.GetDirectoryName(WriteFile("x", "")), "run.log")
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            app.FileAnswers.Enqueue(WriteFile("job.scp", Header & "Math: Variable = v_n, v_x, v_y
Math: Constant = c_did EQU 0xF40D
Math: ECUAddress = a_ee EQU 0010H
Show: CmdStrTx = On
TxDiagnosticMode: Extended
File: OpenLogFile
# : v_x = (2 + 3) * (4 - 1) + ((1 + 1) * 2)
Math: v_y = IF v_x = 19 THEN 0x2A ELSE 1
Tx WriteDID: 2E, c_did(U16), 0x1F, v_y
Tx ReadDID: 22, c_did(U16)
RxVerifyReplyData: 62, c_did(U16), 1F, 2AH
RxVerifyReplyData: 62, c_did(U16), 1F, 00
Tx ReadEE: BA, 01, a_ee(U16), 3
Repeat
Math: v_n += 1
Pause: v_n > 1 ? 100 : 20
Loop: v_n < 2
SetTxID: Alternate
Tx ReadDID: 22, F4, 0D
Show: Speed and temperature
Show: RxData = Data = N$> Speed(F;1;1;D;km/h):Temp(F;2;1;D-40;degC)
Show: RxData = Raw = D$> (Hex)
File: Print = Speed log
File: RxData = Data = V$> Speed(F;1;1;D;km/h)
RxReportVerifyReplyData: Count
"))
            ' This is queued second: the button takes the script path first, then File:
            ' OpenLogFile takes this one in its SaveFileDialog.
            app.FileAnswers.Enqueue(logFile)
            app.Ui(Sub() app.Form.btnExeCmdInFile.PerformClick())
            Dim log = app.Log()
            ' v_x = 5·3 + 2·2 = 19, so v_y takes 0x2A = 42. c_did(U16) puts F4h then 0Dh into the
            ' request, and the leading 05 is the byte count. The first verify matches the stored
            ' 1F 2A and the second (00) does not, which gives one match and one mismatch.
            For Each expected In {"Start of Scripting Commands in File", "Req >>   02,10,03", "Ack >>   02 50 03",
                                  "...v_x = 19 (13h)", "...v_y = 42 (2Ah)",
                                  "Cmd 命令 >> Tx WriteDID : 2E, c_did (U16), 0x1F, v_y", "Req >>   05,2E,F4,0D,1F,2A",
                                  "RxVerifyReplyData : 05,62,F4,0D,1F,2A", "...Verification 验证:  Reply data string match",
                                  "Reply data string not match", "Req >>   05,BA,01,00,10,03", "Ack >>   08 FA 01 00 10 03 10 11 12",
                                  "...Start of Repeat-Loop 开始重复循环 L1: 1 continue", "...PAUSE: 20ms", "...PAUSE: 100ms",
                                  "...End of Repeat-Loop 结束 L1", "Alternate (Broadcast) Tx CAN ID selected 选用了功能CAN-ID: 7DFh",
                                  "Speed and temperature", "...Data: Speed = 31 km/h, Temp = 2 degC", "...Raw: (Hex) 05,62,F4,0D,1F,2A",
                                  "...File: " & logFile, "Match 匹配: 1; Not Match 不匹配: 1", "End of Scripting Commands in File"}
                ' The loop runs v_n = 1 with a 20 ms pause and v_n = 2 with a 100 ms pause, then
                ' stops because 2 < 2 fails. From the last reply, Speed reads 1Fh = 31 and Temp
                ' reads 2Ah = 42 less 40 = 2.
                Assert.Contains(expected, log)
            Next
            Assert.DoesNotContain("Cmd 命令 >> Math", log)   ' only Tx lines are echoed
            ' The ECU received the read on 7DFh, the ID chosen by SetTxID: Alternate.
            Assert.Contains("RX 7DF: 22 F4 0D", ecu.Output)
            Dim saved = IO.File.ReadAllText(logFile)
            Assert.Contains("// Scripting File name: job.scp", saved)
            ' The file must end with the print text followed by one timestamped RxData line
            ' holding 31.
            Assert.Matches("Speed log\r\n\d\d:\d\d:\d\d\.\d{3}, Data, 31\r\n$", saved)
            Assert.True(app.Ui(Function() app.Form.optTxIDStd.Checked))   ' the Tx ID choice is put back
        End Using
    End Sub

    <Fact>
    Public Sub AbortStopsTheScriptAfterTheCurrentLine()
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            app.FileAnswers.Enqueue(WriteFile("loop.scp", Header & "Show: CmdStrAll = On
Repeat
Tx ReadDID: 22, F4, 0D
Pause: 400
Loop
"))
            ' The endless script runs inside the click; the test's Ui calls are handled by its DoEvents.
            app.Form.BeginInvoke(New Action(Sub() app.Form.btnExeCmdInFile.PerformClick()))
            ' Each wait polls from the test thread with a 20 s limit, because the click does not
            ' return while the script loops.
            Dim sw = Stopwatch.StartNew()
            Do Until app.Log().Contains("...PAUSE: 400ms")
                Assert.True(sw.ElapsedMilliseconds < 20000, "no pause seen")
                Thread.Sleep(50)
            Loop
            ' Abort is pressed while the script sits in its 400 ms pause.
            app.Ui(Sub() app.Form.btnScriptAbort.PerformClick())
            Do Until app.Log().Contains("Scripting operation aborted!")
                Assert.True(sw.ElapsedMilliseconds < 20000, "not aborted")
                Thread.Sleep(50)
            Loop
            ' Substring(5) below skips the Cmd of the Pause echo itself before searching for any
            ' later echo.
            Dim log = app.Log()
            ' Nothing after the Pause line ran: no Loop echo after the last Pause.
            Assert.DoesNotContain("Cmd", log.Substring(log.LastIndexOf("Cmd 命令 >> Pause")).Substring(5))
            ' The abort button is hidden again once the script has stopped.
            Assert.False(app.Ui(Function() app.Form.btnScriptAbort.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub ScriptWithoutHeaderOrWithUnknownKeywordIsRefused()
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            ' Without the header, the script is refused before any of its lines runs.
            Dim log = RunScript(app, "Tx ReadDID: 22, F4, 0D" & vbCrLf, withHeader:=False)
            Assert.Contains("...Warning 警报:  Unknown Scripting File selected 选择了未知的脚本文件", log)
            Assert.DoesNotContain("Start of Scripting", log)
            log = RunScript(app, "Tx ReadDID: 22, F4, 0D
Jump: 10
Tx ReadDID: 22, F1, 90
")
            Assert.Contains("...Warning 警报:  Unknown Command 未知指令: Jump : 10", log)
            Assert.Contains("Scripting operation aborted!", log)
            ' The unknown keyword aborts the script, so the ReadDID after it never reaches the
            ' ECU.
            Assert.DoesNotContain("22 F1 90", ecu.Output)
        End Using
    End Sub

    <Fact>
    Public Sub FormulasFollowCPrecedenceThroughTheParser()
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            Dim log = RunScript(app, "Math: Variable = v_a, v_b
Math: v_a = 1 | 2 & 3 ^ 4 + 5 * 2
Math: v_a = 20 - 6 - 4 * 2 / 4
Math: v_a = -(3 + 2) * -4
Math: v_b = v_a >> 2
Math: v_b = v_a % 7
Math: v_b *= 0x10
Math: v_b = v_a < 5 ? 1 : 2
Math: v_b = IF v_a != 20 THEN 3 ELSE 4
Math: v_b = v_c + 1
")
            ' Keeps only the result lines; each gives the decimal value and, in parentheses, the
            ' hex value.
            Dim results = Lines(log).Where(Function(l) l.StartsWith("...v_")).ToArray()
            ' 1 | 2 & 3 ^ 4 + 5 * 2 goes 5·2 = 10, 4+10 = 14, 2&3 = 2, 2^14 = 12 (XOR), 1|12 = 13.
            ' 20-6-4*2/4 goes 4·2/4 = 2, then left to right 20-6-2 = 12. Then -(5)·-4 = 20, 20>>2
            ' = 5, 20%7 = 6, 6·10h = 96; 20<5 is false, giving 2, and 20 != 20 is false, giving 4.
            Assert.Equal({"...v_a = 13 (Dh)", "...v_a = 12 (Ch)", "...v_a = 20 (14h)", "...v_b = 5 (5h)", "...v_b = 6 (6h)",
                          "...v_b = 96 (60h)", "...v_b = 2 (2h)", "...v_b = 4 (4h)"}, results)
            ' The unknown name is reported upper-cased and stops the script, so no result line
            ' follows for v_b = v_c + 1.
            Assert.Contains("?? V_C -> Undefined Variable", log)
            Assert.Contains("Scripting operation aborted!", log)
        End Using
    End Sub

    <Fact>
    Public Sub CompoundAssignmentsModuloAndNamesKeepTheirMeaning()
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            ' v_d is a prefix of v_dd, and v_LIFT holds the letters of IF.
            Dim log = RunScript(app, "Math: Variable = v_d, v_dd, v_x, v_LIFT
Math: v_d = 3
Math: v_dd = 7
Math: v_x = v_d + v_dd
Math: v_x -= v_dd - 5
Math: v_x = v_dd % 4 = 3 ? 1 : 0
Math: v_LIFT = 2
Math: v_x = v_LIFT * 3
Pause: IF v_x > 9 THEN 100
")
            Dim results = Lines(log).Where(Function(l) l.StartsWith("...v_")).ToArray()
            ' v_x -= v_dd - 5 evaluates the whole right side first: 10 - (7-5) = 8. In v_dd % 4 =
            ' 3 the = compares: 7%4 = 3, so the result is 1. Setting v_d leaves v_dd at 7, and the
            ' IF inside v_LIFT is not taken as a keyword.
            Assert.Equal({"...v_d = 3 (3h)", "...v_dd = 7 (7h)", "...v_x = 10 (Ah)", "...v_x = 8 (8h)", "...v_x = 1 (1h)",
                          "...v_LIFT = 2 (2h)", "...v_x = 6 (6h)"}, results)
            Assert.Contains("...PAUSE: 0ms", log)   ' a false IF without ELSE waits for nothing
            Assert.Contains("End of Scripting Commands in File", log)
        End Using
    End Sub

    <Fact>
    Public Sub SeventeenthConstantAndAddressResolveInFormulas()
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            ' The constant and address tables hold 32 names each, the variable table 16.
            Dim names = String.Concat(Enumerable.Range(0, 17).Select(
                Function(k) "Math: Constant = c_k" & k & " EQU " & k & vbCrLf & "Math: ECUAddress = a_k" & k & " EQU " & k & vbCrLf))
            Dim log = RunScript(app, names & "Math: Variable = v_a
Math: v_a = c_k16 + a_k16
")
            ' 16 + 16 = 32 = 20h, so both the seventeenth constant and the seventeenth address
            ' resolved.
            Assert.Contains("...v_a = 32 (20h)", log)
        End Using
    End Sub

    <Fact>
    Public Sub FilePrintWritesOnlyToALogFileOpenedInTheSameRun()
        Dim logFile = Path.Combine(Path.GetDirectoryName(WriteFile("x", "")), "print.log")
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            ' This first script opens the log file and takes logFile, queued next, from the
            ' SaveFileDialog.
            app.FileAnswers.Enqueue(WriteFile("open.scp", Header & "File: OpenLogFile
File: Print = first run
"))
            app.FileAnswers.Enqueue(logFile)
            ' The menu is clicked directly rather than through RunScript, because the log file
            ' path has to be queued after the script path.
            app.Ui(Sub() app.Form.MenuIEF_SendCmdInFile.PerformClick())
            Dim log = RunScript(app, "File: Print = second run
")
            ' The second script's Print finds no file open, because the log file from the first
            ' run is not carried over; the error aborts the script.
            Assert.Contains("...Err: No Output file open", log)
            Assert.Contains("Scripting operation aborted!", log)
            Dim saved = IO.File.ReadAllText(logFile)
            Assert.Contains("first run", saved)
            Assert.DoesNotContain("second run", saved)
        End Using
    End Sub

    <Fact>
    Public Sub VerifyCountsMatchesAndMismatchesAndStopsWhenAsked()
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            Dim log = RunScript(app, "Tx ReadDID: 22, F4, 0D
RxVerifyReplyData: 62, F4, 0D, 32, 5A
RxVerifyReplyData: 62, F4, 0D, 0x32, 5AH
RxVerifyReplyData: 62, F4, 0D, 32, 5B
RxReportVerifyReplyData: Count
ErrorOnReplyData: NAK = Continue
Tx Missing: 22, F4, 0E
ErrorOnReplyData: ReplyDataNotMatch = Stop
RxVerifyReplyData: 62, F4, 0D, 32, 5A
Tx ReadDID: 22, F1, 90
")
            ' The verifies check against the reply 62 F4 0D 32 5A. Bare bytes are read as hex, so
            ' 32 equals 0x32 and 5A equals 5AH, while the 5B line mismatches. Count runs before
            ' the Stop setting, so it sees three checks.
            Assert.Contains("***Total Data Verify 总数据验证: 3; Match 匹配: 2; Not Match 不匹配: 1", log)
            ' NAK = Continue lets the script go on after the negative reply to 22 F4 0E.
            Assert.Contains("Nak >>", log)
            ' The verify after ReplyDataNotMatch = Stop mismatches and ends the script before 22
            ' F1 90 is sent.
            Assert.Contains("...Stop Scripting Operation! 运作停止!", log)
            Assert.Contains("End of Scripting Commands in File", log)   ' a stop on mismatch is a normal end
            Assert.DoesNotContain("22 F1 90", ecu.Output)
            ' By default a negative reply stops the script after its line.
            log = RunScript(app, "Tx Missing: 22, F4, 0E
Tx ReadDID: 22, F1, 90
")
            ' A new script starts with default error handling; the NAK = Continue from the run
            ' above does not carry over.
            Assert.Contains(".... Negative Response received! Abort/Stop operation !", log)
            Assert.DoesNotContain("22 F1 90", ecu.Output)
        End Using
    End Sub

    <Fact>
    Public Sub VerifySkipsDontCareBytes()
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            ' The stand-in answers 22 F4 0D with 62 F4 0D 32 5A; "$" or "$$" marks a byte not compared.
            Dim log = RunScript(app, "Tx ReadDID: 22, F4, 0D
RxVerifyReplyData: 62, F4, 0D, $, 5A
RxVerifyReplyData: 62, $$, 0D, 32, $
RxVerifyReplyData: 62, F4, 0D, $, 5B
RxReportVerifyReplyData: Count
")
            ' The first verify skips 32h and the second skips F4h and 5Ah, so both match; the
            ' third fails on 5Bh against 5Ah.
            Assert.Contains("***Total Data Verify 总数据验证: 3; Match 匹配: 2; Not Match 不匹配: 1", log)
        End Using
    End Sub

    <Fact>
    Public Sub RepeatLoopCountsNestsAndTestsConditions()
        Using app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            Dim sw = Stopwatch.StartNew()
            Dim log = RunScript(app, "Math: Variable = v_i, v_j
Repeat: 2
Math: v_i += 1
Repeat
Math: v_j += 1
Pause: 0x64
Loop: v_j < v_i * 2
Loop
Loop: v_j > 100
")
            ' Four pauses run, two inner passes in each of the two outer passes, and each is 0x64
            ' = 100 ms.
            Assert.True(sw.ElapsedMilliseconds >= 400, "four pauses of 100 ms")
            Dim loops = Lines(log).Where(Function(l) l.Contains("Repeat-Loop") OrElse l.StartsWith("...v_j")).ToArray()
            ' The variables start at 0. Outer pass 1 sets v_i = 1, so the inner loop ends when v_j
            ' < 2 fails at v_j = 2; pass 2 sets v_i = 2 and runs v_j up to 4. A Loop with no
            ' condition repeats until the Repeat: 2 count is used up.
            Assert.Equal({"...Start of Repeat-Loop 开始重复循环 L1: 1 of 2",
                          "...Start of Repeat-Loop 开始重复循环 L2: 1 continue", "...v_j = 1 (1h)", "...Cont. Repeat-Loop 继续 L2: 2 Continue",
                          "...v_j = 2 (2h)", "...End of Repeat-Loop 结束 L2 and Resume Repeat-Loop 持续 L1",
                          "...Cont. Repeat-Loop 继续 L1: 2 of 2",
                          "...Start of Repeat-Loop 开始重复循环 L2: 1 continue", "...v_j = 3 (3h)", "...Cont. Repeat-Loop 继续 L2: 2 Continue",
                          "...v_j = 4 (4h)", "...End of Repeat-Loop 结束 L2 and Resume Repeat-Loop 持续 L1",
                          "...End of Repeat-Loop 结束 L1"}, loops)
            ' The final Loop: v_j > 100 has no open Repeat left, which aborts the script after the
            ' loops finish.
            Assert.Contains("...Err: No matching Repeat command found 找不到匹配的重复命令!", log)
            Assert.Contains("Scripting operation aborted!", log)
        End Using
    End Sub

    <Fact>
    Public Sub TxItemsTakeHexBytesNamesWithCastsAndExpressions()
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            RunScript(app, "Math: Variable = v_k
Math: Constant = c_w EQU 0x123456
Math: ECUAddress = a_x EQU 1FFH
Math: v_k = 0x1F2
Tx Write: 2E, F4, 0D, 0x1f, 2AH, 7, c_w(U8), c_w(U16), c_w(U24), c_w(U32), a_x(U16), v_k, 3 * 100
")
            ' c_w = 123456h sends U8 as 56, U16 as 34 56, U24 as 12 34 56 and U32 as 00 12 34 56,
            ' high byte first. a_x(U16) gives 01 FF. v_k = 1F2h with no cast sends only F2, and 3
            ' * 100 = 12Ch sends 2C. Plain 7 becomes 07.
            Assert.Contains("RX 7E0: 2E F4 0D 1F 2A 07 56 34 56 12 34 56 00 12 34 56 01 FF F2 2C", ecu.Output)
        End Using
    End Sub
End Class
