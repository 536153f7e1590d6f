Imports System.IO
Imports canlibCLSNET               'Activate the CANlib
Imports System.Runtime.InteropServices
Imports System.Timers
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lets the user pick a script file, loads its command lines after the required header line,
    ''' and runs them in order until the end of the list, an error or an abort. Each line is
    ''' "keyword: value". TX lines send requests, RX lines check or report replies, MATH or # lines
    ''' declare names or calculate, and the rest control loops, pauses, display and the log file.
    ''' </summary>
    Private Sub UDS_vSendCmdStringInFile()
        'Read a Text file containing a list of UDS scripting command strings and execute them one by one.
        'Configuration file - contain UDS command strings, one on each line.
        Dim strCmdTemp, strParam, strParamValue As String
        strParamValue = ""
        Dim strFileName, strTextLine As String
        Dim m, n, intCr, intPosition, intOutcome, i, p, q As Integer
        Dim j, intDataValueCount As Integer
        Dim boHeaderLineFound, boExitDoEvents As Boolean
        Dim boTxIDStdAtStart As Boolean
        Dim boDataSeparatorIsTab As Boolean
        '
        'Variables for Repeat-Loop
        Dim boStopOnUnmatchVerify As Boolean
        Dim boStopOnNegativeResponse As Boolean
        Dim boLoopContinue As Boolean
        Dim boScriptDisplayInitial As Boolean
        Dim intRepeatLoopCycleCount As Integer
        Dim intScriptCmdMatchCount As Integer
        Dim intScriptBroadCastTotal, intScriptBroadCastMatch As Integer
        Dim intScriptSeedType As Integer
        Dim tmpStr, tmpStr2 As String
        Dim strTemp, strResult As String
        Dim FileSaveWriterOpen As System.IO.StreamWriter
        Dim TextFileLine() As String
        Dim strVariableList() As String
        Dim strShowParts(5) As String
        '
        Dim aryScriptDataStr() As Byte
        ReDim aryScriptDataStr(120)
        '
        m = 0
        n = 0
        p = 0
        q = 0
        intCr = 0
        intScriptCmdMatchCount = 0
        '
        '200 Command lines
        ReDim TextFileLine(200)
        Dim arr(2) As String
        boStopOnUnmatchVerify = False        'Stop (True) or continue (False) when Reply Data String does not match
        boStopOnNegativeResponse = True                'Stop (True) or continue (False) when Negative Response received
        boExitDoEvents = True                    'Exit setting
        boTxIDStdAtStart = True
        boDataSeparatorIsTab = False
        boScriptDisplayInitial = True
        intRepeatLoopCycleCount = 0                 'no of nested Repeat
        '
        Dim intCndtnLoopLimitCount(10) As Integer
        Dim intCndtnLoopCounter(10) As Integer
        Dim intCndtnLoopStartLine(10) As Integer
        intScriptBroadCastTotal = 0
        intScriptBroadCastMatch = 0
        intScriptSeedType = 0
        'Initialization Done

        OpenFileDialogEE.FileName = ""

        OpenFileDialogEE.Filter = "UDS Command String file (*.scp)|*.scp|All file (*.*)|*.*"
        OpenFileDialogEE.Title = "Select UDS Scripting Command File"

        ' The last file name and folder are kept in fields so the next dialog opens there.
        strFileName = ScriptCmdStrFileName
        OpenFileDialogEE.FileName = strFileName
        OpenFileDialogEE.InitialDirectory = ScriptCmdStrOpenDirectory

        If OpenFileDialogEE.ShowDialog = Windows.Forms.DialogResult.OK Then
            strFileName = OpenFileDialogEE.FileName
            'Get the last path separator to separate the directory from the filename
            m = strFileName.LastIndexOf(IO.Path.DirectorySeparatorChar)
            ScriptCmdStrOpenDirectory = Mid$(strFileName, 1, m)  'strip off the filename and pass it as next directory
            ScriptCmdStrFileName = Mid$(strFileName, m + 2)
        Else
            'exit sub if cancel button is pressed
            FileSystem.FileClose()    ' close any file if they are open
            Exit Sub
        End If

        Try
            'Open file and read into the array
            FileSystem.FileOpen(1, strFileName, OpenMode.Input)
            'Initialize n with maximum line number
            n = UBound(TextFileLine) - 1
            m = 0
            boHeaderLineFound = False
            ' Everything up to and including the header line is skipped. The match is
            ' case-insensitive and may be anywhere in the line, and commands are read only from
            ' the lines after it.
            Do While Not FileSystem.EOF(1)
                strTextLine = FileSystem.LineInput(1)
                intOutcome = InStr(strTextLine, "OBRETIX ISO14229 UDS CAN Tool: Scripting", CompareMethod.Text)
                If intOutcome <> 0 Then
                    boHeaderLineFound = True
                    Exit Do
                End If
            Loop
            If Not boHeaderLineFound Then
                strTextLine = "...Warning 警报:  Unknown Scripting File selected 选择了未知的脚本文件" + vbCrLf
                strTextLine &= "...Abort Scripting Operation! 运作停止!"
                DisplayStr(strTextLine & vbCrLf)
                ' Exit Sub inside the Try still runs Finally, so file 1 is closed.
                Exit Sub
            End If

            Do While Not FileSystem.EOF(1)
                strTextLine = FileSystem.LineInput(1)
                strTextLine = Trim(strTextLine.Replace(Microsoft.VisualBasic.Constants.vbTab, " "))
                ' After trimming, lines of one or two characters are dropped, so a lone "#" never
                ' reaches the command list.
                If Len(strTextLine) > 2 Then
                    'if it contains at least one char
                    If Not (Mid$(strTextLine, 1, 2)) = "//" Then
                        'the line cannot start with "//"
                        If m < n Then   'stop loading file when array size is reached
                            'Look for comment sign "//" to separate the UDS command from the comment string
                            p = InStr(strTextLine, "//")    'look for "//" which is end of command string and start of comment
                            If p <> 0 Then
                                'Remove the part after the comment sign "//" if found.
                                strTextLine = Trim(Mid$(strTextLine, 1, p - 1))
                            End If
                            strTextLine = SpaceOutCommandStr(strTextLine)
                            TextFileLine(m) = strTextLine
                            m = m + 1
                        End If
                    End If
                End If
            Loop
            'The end of file is reached, mark the end of the command list with an empty line
            TextFileLine(m) = ""

        Catch ex As Exception
            MsgBox("Error opening UDS command string file 无法打开脚本文件")
        Finally
            FileSystem.FileClose(1)   ' close file 1
        End Try
        ' This records the Tx ID choice at the start, because SETTXID lines can change it and it
        ' is put back after the script ends.
        If optTxIDStd.Checked Then
            boTxIDStdAtStart = True
        Else
            boTxIDStdAtStart = False
        End If
        ' Empty names mark free slots for VARIABLE, CONSTANT and ECUADDRESS, so every run starts
        ' with empty tables and no names left from a previous script.
        For m = 0 To UBound(ScriptDataName)
            ScriptDataName(m) = ""
            ScriptDataVal(m) = 0
        Next
        For m = 0 To UBound(ScriptConstantName)
            ScriptConstantName(m) = ""
            ScriptConstantVal(m) = 0
        Next
        For m = 0 To UBound(ScriptECUAddrName)
            ScriptECUAddrName(m) = ""
            ScriptECUAddrVal(m) = 0
        Next
        m = 0
        tmpStr = ""
        TxReplyStrLast = ""
        boShowCommandStrAll = False
        boShowCommandStrTx = False
        boShowCommandStrRx = False
        ' A log file opened by an earlier run is not written until this run opens one.
        boScriptFileSaveReady = False
        strTextLine = "=================================================================" + vbNewLine
        strTextLine &= " ===  Start of Scripting Commands in File 开始执行脚本编写    ===" + vbNewLine
        strTextLine &= "================================================================="
        DisplayStr(strTextLine)
        ReplyDataMatchCount = 0
        ReplyDataNotMatchCount = 0
        TxReplyStr = ""
        boScriptActive = True
        btnScriptAbort.Visible = True
        ' The loop stops at the empty entry written after the last loaded line, or at index 199.
        ' Unset entries are Nothing, which compares equal to "" in Visual Basic, so a load that
        ' failed part way also ends here.
        Do While m < UBound(TextFileLine) - 1 And Not TextFileLine(m) = ""
            strTextLine = Trim(TextFileLine(m))
            strTextLine = Replace(strTextLine, Microsoft.VisualBasic.Constants.vbTab, "")
            strCmdTemp = strTextLine
            ' These fix spaced type casts for the echoed command only. strCmdTemp is reassigned
            ' from the right-hand side once the line is split.
            strCmdTemp = strCmdTemp.Replace("( u8 ) ", "(u8)")
            strCmdTemp = strCmdTemp.Replace("( U8 ) ", "(U8)")
            strCmdTemp = strCmdTemp.Replace("( u16 ) ", "(u16)")
            strCmdTemp = strCmdTemp.Replace("( U16 ) ", "(U16)")
            strCmdTemp = strCmdTemp.Replace("( u24 ) ", "(u24)")
            strCmdTemp = strCmdTemp.Replace("( U24 ) ", "(U24)")
            strCmdTemp = strCmdTemp.Replace("( u32 ) ", "(u32)")
            strCmdTemp = strCmdTemp.Replace("( U32 ) ", "(U32)")
            If boShowCommandStrAll Then
                DisplayStr("Cmd 命令 >> " + strCmdTemp)
            ElseIf UCase(Mid$(strCmdTemp, 1, 2)) = "TX" Then
                If boShowCommandStrTx Then
                    DisplayStr("Cmd 命令 >> " + strCmdTemp)
                End If
            ElseIf UCase(Mid$(strCmdTemp, 1, 2)) = "RX" Then
                If boShowCommandStrRx Then
                    DisplayStr("Cmd 命令 >> " + strCmdTemp)
                End If
            End If
            'Strip away any comment after the command string from "//" comment sign to end of line.
            intPosition = InStr(strTextLine, "//")
            If intPosition <> 0 Then
                strTextLine = Trim(Mid$(strTextLine, 1, intPosition - 1))
            End If
            'Convert some no ":" keyword command line into the ":" format so the String(p) could be 
            'used universally.
            strResult = Trim(UCase(strTextLine))
            ' A bare REPEAT becomes a limit of 0, which is an endless loop, and a bare LOOP
            ' becomes "Loop: Continue". Both then fit the "keyword: value" split below.
            If strResult = "REPEAT" Then
                strTextLine = "Repeat: 0"
            ElseIf strResult = "LOOP" Then
                strTextLine = "Loop: Continue"
            End If
            ' Look for ":" colon symbol to define the Command Keywords
            intPosition = InStr(strTextLine, ":", CompareMethod.Text)
            arr(0) = ""
            If intPosition <> 0 Then
                arr(0) = Mid$(strTextLine, 1, intPosition - 1)
                arr(1) = Mid(strTextLine, intPosition + 1, Len(strTextLine) - intPosition)
            End If
            ' A line with no colon, or with the colon as its first character, leaves arr(0) empty
            ' and is skipped.
            If arr(0) = "" Then
                'No Entry processing needed for this line
            Else
                'strTextLine is not empty
                'This line contains some commands to control the Scripting Operations
                'Reset Script command
                tmpStr = arr(0)
                ' strCmdTemp keeps the right-hand side in its original case for names, labels and
                ' printed text. arr(1) is upper case for keyword comparisons.
                strCmdTemp = Trim(arr(1))
                arr(0) = Trim(arr(0)) : arr(1) = Trim(arr(1))
                arr(0) = UCase(arr(0))        'Make sure left hand side of ":" is always Script Command
                arr(1) = UCase(arr(1))
                ' From here strTextLine holds the upper-case keyword that the If chain and Select
                ' Case below test.
                strTextLine = arr(0)
                If arr(1) = "YES" Or arr(1) = "ON" Then
                    arr(1) = "TRUE"
                End If
                If arr(1) = "-veResp" Or arr(1) = "NegativeResponse" Then
                    'negative responses
                    arr(1) = "NAK"
                End If
                ' Divides text in command line using the ":" symbol
                ' If symbol used for the line, then it is a command line.
                TxReplyStr = ""
                'Get the Second parameter to identify the relevant CAN IDs
                strParam = Mid$(strTextLine, 1, 2)
                'If second parameter = "TX" then this is the command description for UDS command
                If strParam = "TX" Then
                    UDS_sLastTxRdDataByIDDesc = ""
                    'Received Diagnostic commands for CAN Tool, format and send it
                    tmpStr2 = Mid$(arr(0), 3, Len(arr(0)) - 2)
                    tmpStr2 = Replace(tmpStr2, "(", "")
                    tmpStr2 = Trim(Replace(tmpStr2, ")", ""))
                    Select Case tmpStr2
                        Case "DIAGNOSTICMODE"
                            If arr(1) = "SYSSUPPLIER" Then
                                arr(1) = "SYSTEMSUPPLIER"
                            End If
                            'mode 02 command could be one line of data
                            'the 1st byte is always the command byte for the ECU
                            If arr(1) = "DEFAULT" Then
                                tmpStr = "Start Diagnostic Session: Default 进入默认诊断会话"
                                ' In ISO 14229 terms, 10h is the diagnostic session control
                                ' service and the last byte is its subfunction. The leading 02
                                ' counts the two bytes after it.
                                strParam = "02,10,01"
                            ElseIf arr(1) = "PROGRAMMING" Then
                                tmpStr = "Start Diagnostic Session: Programming 进入编程诊断会话"
                                strParam = "02,10,02"
                            ElseIf arr(1) = "EXTENDED" Then
                                tmpStr = "Start Diagnostic Session: Extended 进入扩展诊断会话"
                                strParam = "02,10,03"
                            ElseIf arr(1) = "SYSTEMSUPPLIER" Then
                                tmpStr = "Start Diagnostic Session: System Supplier 进入ECU供应商自定义诊断会话"
                                strParam = "02,10,61"
                            Else
                                tmpStr = ""
                                strParam = ""
                            End If
                            If strParam <> "" Then
                                'If matching the session command then send the Tx data
                                UDS_vSendCmdByDirectString(tmpStr, strParam)
                                ' A session change starts with no stored reply. If the request got
                                ' one, the step at the end of the pass stores it again.
                                TxReplyStrLast = ""
                            Else
                                strTextLine = "...Warning 警报: Unknown Diagnotic mode 未知诊断模式: " + arr(1)
                                'False condition - Abort script operation!
                                boScriptActive = False
                                DisplayStr(strTextLine & vbCrLf)
                                Exit Do
                            End If
                        Case "REQUESTSEEDTYPE"
                            ' When SetSeedType rejects the value, nothing is sent and the script
                            ' goes on with the next line.
                            If SetSeedType(arr(1)) Then
                                'Successfully changed SeedType value
                                chkAutoGenKey.Checked = True
                                tmpStr = "Request Security Seed 请求种子:类型 " & arr(1) & "h"
                                ' This follows the same layout as the session requests: two bytes
                                ' follow, service 27h and the seed type written in the script.
                                strParam = "02,27," & arr(1)
                                intScriptSeedType = Convert.ToInt32(arr(1), 16)
                                UDS_vSendCmdByDirectString(tmpStr, strParam)
                                ' The key is sent only when the seed request got a reply starting
                                ' with "Ack >>".
                                If Mid(TxReplyStr, 1, 6) = "Ack >>" Then
                                    'If Ack is returned, then send the key
                                    UDS_vSendKey()
                                End If
                            End If
                        Case Else
                            'Send UDS command only if it is not one of the Generic command keywords
                            strParam = arr(1)
                            ' Commas get spaces around them and double spaces are narrowed before
                            ' the hex, constant and formula substitutions.
                            strParam = strParam.Replace(",", " , ")       'check for ","
                            strParam = strParam.Replace("  ", " ")        'check for longer space
                            LineConvertHexToDec(strParam)
                            ReplaceNoMathConstant(strParam)
                            ' An undeclared name aborts the script before anything is sent.
                            If Not UpdateFormulaStr(strParam) Then
                                strTextLine = " Err: [?? " + strParam + "] Undeclare Variable name found!  找到未声明的变量名称!"
                                DisplayStr(strTextLine)
                                'Abort operation since a Undeclare Variable name was found
                                boScriptActive = False
                                Exit Do
                            Else
                                If Not PrepareTxString(strParam) Then
                                    'Connot translate No format byte like "(?)".
                                    strTextLine &= vbCrLf & "...Abort Scripting Operation! 运作停止!"
                                    DisplayStr(strTextLine & vbCrLf)
                                    boScriptActive = False
                                    Exit Do
                                Else
                                    'UDS command string is updated with constant values
                                    strTextLine = strCmdTemp.Replace("( ", "(")
                                    strTextLine = strTextLine.Replace(" )", ")")
                                    strTextLine = strTextLine.Replace(") ", ")")
                                    'Display the UDS Command to send
                                    tmpStr = tmpStr & ": " & strTextLine
                                    UDS_vSendCmdByDirectString(tmpStr, strParam)
                                    tmpStr = ""
                                End If
                            End If
                    End Select
                ElseIf strParam = "RX" Then
                    'Second parameter is RX, expecting reply data
                    'Received Strings for CAN Tool, compare the reply data string
                    tmpStr = Mid$(arr(0), 3, Len(arr(0)) - 2)
                    tmpStr = Replace(tmpStr, "(", "")
                    tmpStr = Trim(Replace(tmpStr, ")", ""))
                    'Define specific Rx Command options
                    Select Case tmpStr
                        Case "VERIFYREPLYDATA"
                            'Compare the last ECU reply data string with the expected data string
                            strParam = Trim(Replace(TxReplyStrLast, "Ack >>", ""))
                            'Extract the string for ":" to the end of line. This contains the expected reply data
                            strParamValue = arr(1)
                            strParamValue = strParamValue.Replace(",", " , ")       'check for ","
                            strParamValue = strParamValue.Replace("  ", " ")        'check for longer space
                            LineConvertHexToDec(strParamValue)
                            ReplaceNoMathConstant(strParamValue)
                            If Not UpdateFormulaStr(strParamValue) Then
                                ' The line contains some formula and Constants, try to update it
                                strTextLine = " Err: [?? " + strParamValue + "] Undeclare Variable name found!  找到未声明的变量名称!"
                                DisplayStr(strTextLine)
                                'Abort operation since a Undeclare Variable name was found
                                boScriptActive = False
                                Exit Do
                            Else
                                If Not PrepareTxString(strParamValue) Then
                                    'Connot translate No standard format byte "uN" or "uN-v" is found
                                    strTextLine &= vbCrLf & "...Abort Scripting Operation! 运作停止!"
                                    DisplayStr(strTextLine & vbCrLf)
                                    boScriptActive = False
                                    Exit Do
                                End If
                            End If
                            ' Update Reply Data String
                            strTextLine = Trim(TextFileLine(m))
                            strTextLine = strTextLine.Replace("( u8 ) ", "(u8)")
                            strTextLine = strTextLine.Replace("( U8 ) ", "(U8)")
                            strTextLine = strTextLine.Replace("( u16 ) ", "(u16)")
                            strTextLine = strTextLine.Replace("( U16 ) ", "(U16)")
                            strTextLine = strTextLine.Replace("( u24 ) ", "(u24)")
                            strTextLine = strTextLine.Replace("( U24 ) ", "(U24)")
                            strTextLine = strTextLine.Replace("( u32 ) ", "(u32)")
                            strTextLine = strTextLine.Replace("( U32 ) ", "(U32)")
                            intPosition = InStr(strTextLine, ":")
                            If intPosition <> 0 Then
                                'Keep the Command Text up to the ":" colon symbol and append the updated data string
                                strTextLine = Mid$(strTextLine, 1, intPosition) & Space(1) & strParamValue
                            End If
                            strTextLine &= vbCrLf
                            If VerifyReply(strParamValue, strParam) Then
                                'The Reply Data = Expected Data
                                'Script will still continue to execution
                                ReplyDataMatchCount = ReplyDataMatchCount + 1
                                strTextLine &= "...Verification 验证:  Reply data string match 回复资料字串匹配 !"
                                DisplayStr(strTextLine)
                            Else
                                'Reply Data Not match Expected data
                                ReplyDataNotMatchCount = ReplyDataNotMatchCount + 1
                                strTextLine &= "...Note  注意:  Reply data string not match 回复资料字串不匹配 !" + vbCrLf
                                If boStopOnUnmatchVerify Then
                                    'Abort Command if boStopOnUnmatchVerify = True (stop on unmatch)
                                    strTextLine &= "...Stop Scripting Operation! 运作停止!"
                                    DisplayStr(strTextLine & vbCrLf)
                                    ' Leaving here keeps boScriptActive True, so the closing
                                    ' banner reports a normal end rather than an abort.
                                    Exit Do
                                Else
                                    'Continue operation if boStopOnUnmatchVerify = False
                                    'Script will continue..., display message & do not abort script
                                    strTextLine &= "...Continue Scripting Operation! 继续执行脚本操作!"
                                    DisplayStr(strTextLine)
                                End If
                            End If
                        Case "REPORTVERIFYREPLYDATA"
                            If arr(1) = "COUNT" Then
                                'Display the number of matched and unmatched reply data verifications
                                strTextLine = "***Total Data Verify 总数据验证:" & Str$(ReplyDataMatchCount + ReplyDataNotMatchCount)
                                strTextLine &= "; Match 匹配:" & Str$(ReplyDataMatchCount)
                                strTextLine &= "; Not Match 不匹配:" & Str$(ReplyDataNotMatchCount)
                                DisplayStr(strTextLine)
                            Else
                                'Abort Command for unmatched condition
                                strTextLine = "...Note  注意:  Unknown instruction 未知指令 : " & Trim(TextFileLine(m)) & vbCrLf
                                strTextLine &= "...Stop Scripting Operation! 运作停止!"
                                DisplayStr(strTextLine & vbCrLf)
                                'Script will stop, abort next instructions in the script
                                boScriptActive = False
                                Exit Do
                            End If
                        Case Else
                            'Abort Command for unmatched condition
                            strTextLine = "...Warning 警报:  Unknown instruction 未知指令 : " & Trim(TextFileLine(m)) & vbCrLf
                            strTextLine &= "...Abort Scripting Operation! 运作停止!"
                            DisplayStr(strTextLine & vbCrLf)
                            'Script will stop, abort next instructions in the script
                            boScriptActive = False
                            Exit Do
                    End Select
                ElseIf strTextLine = "MATH" Or strTextLine = "#" Then
                    'Calculations for parameter values in String(p) to get Tx Byte values for next Tx command values
                    intPosition = InStr(strCmdTemp, "=")
                    If intPosition = 0 Then
                        ' No "=" is found
                        strParamValue = ""
                    Else
                        strParam = Trim(Mid$(strCmdTemp, 1, intPosition - 1))
                        strParamValue = UCase(strParam)
                    End If
                    Select Case strParamValue
                        Case "VARIABLE"         'Define Available User function calls
                            j = UBound(ScriptDataName)
                            strParamValue = Replace(strCmdTemp, "=", "")
                            ' Every "=" and the keyword text are removed. Example: "Variable =
                            ' v_a, v_b" leaves "v_a, v_b".
                            strParamValue = Trim(Replace(strParamValue, strParam, ""))
                            ' Divides text in command line using the "," symbol
                            strVariableList = strParamValue.Split(",")
                            intDataValueCount = UBound(strVariableList)
                            'Find unused variable name location
                            For intCr = 0 To j
                                'Search for any vacancy in ScriptDataName
                                If ScriptDataName(intCr) = "" Then Exit For
                            Next
                            ' Slots are filled in order from tables cleared at the start, so the
                            ' free ones are contiguous after the first empty one. That lets the
                            ' names go into consecutive slots.
                            For i = 0 To intDataValueCount
                                'keep adding new variable until the input lists have been completely added.
                                If intCr <= j Then
                                    strResult = Trim(UCase(strVariableList(i)))
                                    ' The prefix is checked case-insensitively, so "v_" and "V_"
                                    ' both pass.
                                    If Not (Mid$(strResult, 1, 2)) = "V_" Then
                                        strTextLine = vbCrLf & "...Warning 警报: Variable name must start with [v_] 变量名称必须以 [v_] 开头 >> " + Trim(TextFileLine(m))
                                        DisplayStr(strTextLine & vbCrLf)
                                        boScriptActive = False
                                        ' Names earlier on the same line are already stored when a
                                        ' bad one is found. The GoTo leaves the loop with
                                        ' boScriptActive False, so the aborted banner is shown.
                                        GoTo EndOfScriptOperation
                                    End If
                                    ' The upper-case copy is the lookup key and the original
                                    ' spelling is kept for display. The value stays at the 0 set
                                    ' when the tables were cleared. A repeated name is not looked
                                    ' up and takes another slot.
                                    ScriptDataName(intCr) = Trim(UCase(strVariableList(i)))
                                    ScriptDataNameOriginal(intCr) = Trim(strVariableList(i))
                                    intCr = intCr + 1
                                Else
                                    'If no space for all the input variables then stop
                                    strTextLine = vbCrLf & "...Warning 警报: Cannot intake 无法摄入 >> " + Trim(TextFileLine(m)) + vbCrLf
                                    strTextLine &= "...Data Variable is limited to  数据数量仅限于 :" & Str$(j + 1)
                                    DisplayStr(strTextLine & vbCrLf)
                                    boScriptActive = False
                                    GoTo EndOfScriptOperation
                                End If
                            Next
                            q = InStr(strCmdTemp, "=")
                            'Pick up the string from "=" to the end of line
                            strTextLine = Trim(Mid$(strCmdTemp, q + 1))
                            strTextLine = "...Added variable 新增数据变量: New " + strTextLine
                            DisplayStr(strTextLine)
                        Case "CONSTANT"
                            j = UBound(ScriptConstantName)
                            strParamValue = Replace(strCmdTemp, "=", "")
                            strParamValue = Trim(Replace(strParamValue, strParam, ""))
                            ' The prefix test covers the whole remainder, such as "c_max EQU 16".
                            If Not (UCase(Mid$(strParamValue, 1, 2))) = "C_" Then
                                strTextLine = vbCrLf & "...Warning 警报: Constant name must start with [c_] 常数名称必须以 [c_] 开头 >> " + Trim(TextFileLine(m))
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                            ' The trailing space lets " EQU " match a line that ends in EQU, so a
                            ' missing value reaches the specific message below instead of the
                            ' syntax error.
                            strParamValue = strParamValue + " "
                            strTextLine = UCase(strParamValue)
                            p = InStr(strTextLine, " EQU ")
                            If p = 0 Then
                                strTextLine = vbCrLf & "...Warning 警报: Syntax Error 語法錯誤 >> " + Trim(TextFileLine(m))
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                            'find empty space to save the new value
                            For intCr = 0 To j
                                If ScriptConstantName(intCr) = "" Then Exit For
                            Next
                            ' UCase keeps the length here, so p found in the upper-case copy also
                            ' indexes strParamValue. Example: "c_max EQU 16 " gives p = 6, the
                            ' name "c_max" from the first 5 characters and the value "16" from
                            ' position 11, past the 5 characters of " EQU ".
                            strTextLine = Trim(Mid$(strParamValue, 1, p - 1))        'Get the constant Name
                            strResult = Trim(Mid$(strParamValue, p + 5))        'Get the constant Value
                            If strResult = "" Then
                                strTextLine = vbCrLf & "...Warning 警报: Missing assignment Value 缺少分配值 >> " + Trim(TextFileLine(m))
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                            'add new constant in empty location in ScriptConstantName array at Index intCr
                            If intCr <= j Then
                                ScriptConstantName(intCr) = UCase(strTextLine)
                                ScriptConstantNameOriginal(intCr) = strTextLine
                                strResult = ConvertHexToDec(UCase(strResult))
                                ScriptConstantVal(intCr) = UCase(strResult)
                            Else
                                strTextLine = vbCrLf & "...Warning 警报: Cannot intake 无法摄入 >> " + Trim(TextFileLine(m)) + vbCrLf
                                strTextLine &= "...Data Constant is limited to  数据数量仅限于 :" & Str$(j + 1)
                                DisplayStr(strTextLine & vbCrLf)
                                'If Exceeded max of available location then exit
                                boScriptActive = False
                                Exit Do
                            End If
                            q = InStr(strCmdTemp, "=")
                            'Pick up the string from "=" to the end of line
                            strTextLine = Trim(Mid$(strCmdTemp, q + 1))
                            strTextLine = "...Added constant 新增加常数: New " + strTextLine
                            DisplayStr(strTextLine)
                        Case "ECUADDRESS"
                            j = UBound(ScriptECUAddrName)
                            strParamValue = Replace(strCmdTemp, "=", "")
                            strParamValue = Trim(Replace(strParamValue, strParam, ""))
                            If Not (UCase(Mid$(strParamValue, 1, 2))) = "A_" Then
                                strTextLine = vbCrLf & "...Warning 警报: ECU Memory Address name must start with [a_] ECU内存地址名称必须以 [a_] 开头 >> " + Trim(TextFileLine(m))
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                            strParamValue = strParamValue + " "
                            strTextLine = UCase(strParamValue)
                            p = InStr(strTextLine, " EQU ")
                            If p = 0 Then
                                strTextLine = vbCrLf & "...Warning 警报: Syntax Error 語法錯誤 >> " + Trim(TextFileLine(m))
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                            'find empty space to save the new value
                            For intCr = 0 To j
                                If ScriptECUAddrName(intCr) = "" Then Exit For
                            Next
                            strTextLine = Trim(Mid$(strParamValue, 1, p - 1))        'Get the address Name
                            strResult = Trim(Mid$(strParamValue, p + 5))        'Get the address Value
                            If strResult = "" Then
                                strTextLine = vbCrLf & "...Warning 警报: Missing assignment Value 缺少分配值 >> " + Trim(TextFileLine(m))
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                            'add new address in empty location in ScriptECUAddrName array at Index intCr
                            If intCr <= j Then
                                ScriptECUAddrName(intCr) = UCase(strTextLine)
                                ScriptECUAddrNameOriginal(intCr) = strTextLine
                                strResult = ConvertHexToDec(UCase(strResult))
                                ScriptECUAddrVal(intCr) = UCase(strResult)
                            Else
                                strTextLine = vbCrLf & "...Warning 警报: Cannot intake 无法摄入 >> " + Trim(TextFileLine(m)) + vbCrLf
                                strTextLine &= "...ECU Memory Address declaration is limited to  ECU内存地址仅限于 :" & Str$(j + 1)
                                DisplayStr(strTextLine & vbCrLf)
                                'If Exceeded max of available location then exit
                                boScriptActive = False
                                Exit Do
                            End If
                            q = InStr(strCmdTemp, "=")
                            'Pick up the string from "=" to the end of line
                            strTextLine = Trim(Mid$(strCmdTemp, q + 1))
                            strTextLine = "...Added ECU Memory Address 新增加ECU内存地址: New " + strTextLine
                            DisplayStr(strTextLine)
                        Case Else
                            ' arr(1) is the whole right-hand side in upper case, and a False
                            ' result from MathCalData aborts the script.
                            strTextLine = arr(1)
                            ' a general MATH call for arithmetic calculation for Constant and local variables.
                            If Not MathCalData(strTextLine) Then
                                strTextLine = "...Abort Scripting Operation! 运作停止!"
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                    End Select
                Else
                    'Script Command is used to control operation of Script
                    Select Case strTextLine
                        Case "PAUSE"
                            ' The value shown is the one waited for, after GetPauseTime resolves
                            ' the argument.
                            strParam = CStr(GetPauseTime(arr(1)))
                            strTextLine = "..." + arr(0) + ": " + strParam + "ms"
                            DisplayStr(strTextLine)
                            UDS_vPauseWait_ms(Convert.ToInt32(strParam))
                        Case "REPEAT"
                            'this line is to set the no. of times a group of instruction will be repeated
                            strParam = arr(1)
                            ' The result of UpdateFormulaStr is not checked here; only the
                            ' IsNumeric test below decides whether the value is usable.
                            UpdateFormulaStr(strParam)
                            UpdateOperandValue(strParam)
                            If Not IsNumeric(strParam) Then
                                'Repeat value cannot be converted into a number
                                strTextLine = "...Err: Repeat Value is not a number 重复值不是数字!"
                                DisplayStr(strTextLine)
                                boScriptActive = False
                                Exit Do
                            End If
                            'Increment Repeat-Loop cycle if is less than the maximum allowed
                            If intRepeatLoopCycleCount < UBound(intCndtnLoopLimitCount) Then
                                'Increment and save the repeat-loop cycle no.
                                intRepeatLoopCycleCount += 1
                                'get the repeat condition value and save it.
                                intCr = Convert.ToInt32(strParam)
                                'Note: if intCr =zero then loop does not end
                                intCndtnLoopLimitCount(intRepeatLoopCycleCount) = intCr
                                'Begin the repeat loop condition counter
                                intCndtnLoopCounter(intRepeatLoopCycleCount) = 1
                                'Get the starting reference line
                                intCndtnLoopStartLine(intRepeatLoopCycleCount) = m
                                If intCndtnLoopLimitCount(intRepeatLoopCycleCount) = 0 Then
                                    strTextLine = "...Start of Repeat-Loop 开始重复循环 L" + Trim(Str$(intRepeatLoopCycleCount)) + ":" + Str$(intCndtnLoopCounter(intRepeatLoopCycleCount)) + " continue"
                                Else
                                    'Display start of Repeat-Loop and the Loop indicator
                                    strTextLine = "...Start of Repeat-Loop 开始重复循环 L" + Trim(Str$(intRepeatLoopCycleCount)) + ":" + Str$(intCndtnLoopCounter(intRepeatLoopCycleCount)) + " of" + Str$(intCndtnLoopLimitCount(intRepeatLoopCycleCount))
                                End If
                                DisplayStr(strTextLine)
                            Else
                                strTextLine = "...Err: Exceeded number of Repeat-Loop cycle 重复循环次数过多, limited to 限定 10!"
                                DisplayStr(strTextLine)
                                'If Exceeded max of loop then display error and exit script loop
                                boScriptActive = False
                                Exit Do
                            End If
                            'This allows the DoEvent process to be executed - so the program is more sluggish
                            Application.DoEvents()
                        Case "LOOP"
                            ' Process "CONTINUE" keyword or a loop condition
                            boLoopContinue = False
                            If arr(1) = "CONTINUE" Then
                                'Increment the counter by 1
                                intCndtnLoopCounter(intRepeatLoopCycleCount) += 1
                                ' With a non-zero limit, CONTINUE gives no extra pass and only the
                                ' counter test decides.
                                If intCndtnLoopLimitCount(intRepeatLoopCycleCount) = 0 Then
                                    'Always continue looping when Loop Limit = 0 ("continue" condition)
                                    boLoopContinue = True
                                Else
                                    boLoopContinue = False
                                End If
                            Else
                                If CheckLoopCondition(arr(1)) Then
                                    'if condition is met then increment the loop counter
                                    intCndtnLoopCounter(intRepeatLoopCycleCount) += 1
                                    'Force continue as condition is met
                                    boLoopContinue = True
                                Else
                                    'Condition not met, ending Loop
                                    intCndtnLoopCounter(intRepeatLoopCycleCount) = intCndtnLoopLimitCount(intRepeatLoopCycleCount) + 1
                                    'Force loop to end
                                    boLoopContinue = False
                                End If
                            End If
                            ' Check for the repeat loop condition match:
                            ' 1.  End of Loop:       repeat counter = last repeat no.
                            ' 2.  More Loop:         repeat counter less than last repeat no.
                            ' 3.  Loop indefinitely: repeat last repeat no = zero
                            ' 4.  Force Loop to iterate (continue)
                            If intCndtnLoopCounter(intRepeatLoopCycleCount) <= intCndtnLoopLimitCount(intRepeatLoopCycleCount) Or boLoopContinue Then
                                ' Ready to loop back and begin another cycle of instructions
                                If intCndtnLoopLimitCount(intRepeatLoopCycleCount) = 0 Then
                                    strTextLine = "...Cont. Repeat-Loop 继续 L" + Trim(Str$(intRepeatLoopCycleCount)) + ":" + Str$(intCndtnLoopCounter(intRepeatLoopCycleCount)) + " Continue"
                                Else
                                    strTextLine = "...Cont. Repeat-Loop 继续 L" + Trim(Str$(intRepeatLoopCycleCount)) + ":" + Str$(intCndtnLoopCounter(intRepeatLoopCycleCount)) + " of" + Str$(intCndtnLoopLimitCount(intRepeatLoopCycleCount))
                                End If
                                DisplayStr(strTextLine)
                                'Start of Repeat-loop begin, keep repeating it
                                'and reset the reference line
                                m = intCndtnLoopStartLine(intRepeatLoopCycleCount)
                            Else
                                'not ready to loop, exit by
                                'Decrement repeat-loop level if is more than zero
                                If intRepeatLoopCycleCount > 0 Then
                                    intRepeatLoopCycleCount += -1
                                    If intRepeatLoopCycleCount > 0 Then
                                        strTextLine = "...End of Repeat-Loop 结束 L" + Trim(Str(intRepeatLoopCycleCount + 1)) + " and Resume Repeat-Loop 持续 L" + Trim(Str(intRepeatLoopCycleCount))
                                    Else
                                        strTextLine = "...End of Repeat-Loop 结束 L" + Trim(Str(intRepeatLoopCycleCount + 1))
                                    End If
                                    DisplayStr(strTextLine)
                                Else
                                    strTextLine = "...Err: No matching Repeat command found 找不到匹配的重复命令!"
                                    DisplayStr(strTextLine & vbCrLf)
                                    'If no start of loop command was found then display error and exit script loop
                                    boScriptActive = False
                                    Exit Do
                                End If
                            End If
                            'This allows the DoEvent process to be executed - so the program is more sluggish
                            Application.DoEvents()
                        Case "ERRORONREPLYDATA"
                            'Stop or Continue condition on reply data
                            strTextLine = arr(1)
                            'Split into 2 strings: Condition name & Condition Value
                            intPosition = InStr(strTextLine, "=")
                            If intPosition = 0 Then
                                strTextLine = "  ?? " + strTextLine + " -> Syntax Error 语法错误 "
                                DisplayStr(strTextLine & vbCrLf)
                                'Abort operation since the line is incomplete
                                boScriptActive = False
                                Exit Do
                            End If
                            ' Only the text between the first and second "=" is taken as the
                            ' value. Names and values are upper case because arr(1) is.
                            strParam = Trim(strTextLine.Split("=")(0))
                            strParamValue = Trim(strTextLine.Split("=")(1))
                            strParam = strParam.Replace("NEGATIVERESPONSE", "NAK")
                            Select Case strParam
                                'Set filter condition to stop or continue
                                Case "NAK"
                                    If strParamValue = "STOP" Then
                                        ' True means stop on a Nak; the check runs after each
                                        ' line.
                                        boStopOnNegativeResponse = True
                                        strTextLine = "...Scripting operation will stop on Negative Message Response 脚本操作将在负面消息响应时停止"
                                        DisplayStr(strTextLine)
                                    ElseIf strParamValue = "CONTINUE" Or strParamValue = "CONT" Then
                                        boStopOnNegativeResponse = False
                                        strTextLine = "...Scripting operation will continue on Negative Message Response 负面消息响应时将继续执行脚本操作"
                                        DisplayStr(strTextLine)
                                    Else
                                        strTextLine = "  ?? " + strParam + "-> Unknown Condition definition 未知的条件定义"
                                        DisplayStr(strTextLine & vbCrLf)
                                        boScriptActive = False
                                        Exit Do
                                    End If
                                Case "REPLYDATANOTMATCH"
                                    If strParamValue = "STOP" Then
                                        boStopOnUnmatchVerify = True
                                        strTextLine = "...Scripting operation will stop on Unmatch Message Response 脚本操作将在不匹配消息响应时停止"
                                        DisplayStr(strTextLine)
                                    ElseIf strParamValue = "CONTINUE" Or strParamValue = "CONT" Then
                                        boStopOnUnmatchVerify = False
                                        strTextLine = "...Scripting operation will continue on Unmatch Message Response 在不匹配的消息响应中，脚本操作将继续"
                                        DisplayStr(strTextLine)
                                    Else
                                        strTextLine = "  ?? " + strParam + "-> Unknown Condition definition 未知的条件定义"
                                        DisplayStr(strTextLine & vbCrLf)
                                        boScriptActive = False
                                        Exit Do
                                    End If
                                Case Else
                                    strTextLine = "  ?? " + strParam + "-> Unknown Statement 未知的陈述"
                                    DisplayStr(strTextLine & vbCrLf)
                                    boScriptActive = False
                                    Exit Do
                            End Select
                        Case "ERASE"
                            'Clear the display panel
                            If arr(1) = "DIALOGPANEL" Or arr(1) = "DIALOGDISPLAYPANEL" Then
                                'clear all characters in Status Panel
                                RichTextBox_Result.Clear()
                                If boScriptDisplayInitial Then
                                    'Clear heading for next section of tests included in the script
                                    strTextLine = "=================================================================" + vbNewLine
                                    strTextLine &= " ===  Start of Scripting Commands in File 开始执行脚本编写    ===" + vbNewLine
                                    strTextLine &= "================================================================="
                                    DisplayStr(strTextLine & vbCrLf)
                                    boScriptDisplayInitial = False
                                End If
                            ElseIf arr(1) = "MESSAGEPANEL" Or arr(1) = "MESSAGEDISPLAYPANEL" Then
                                'Clear & initialize the message panel
                                RichTextBox_Result.Clear()
                                If boScriptDisplayInitial Then
                                    'Clear heading for next section of tests included in the script
                                    strTextLine = "=================================================================" + vbNewLine
                                    strTextLine &= " ===  Start of Scripting Commands in File 开始执行脚本编写    ===" + vbNewLine
                                    strTextLine &= "================================================================="
                                    DisplayStr(strTextLine & vbCrLf)
                                    boScriptDisplayInitial = False
                                End If
                            Else
                                strTextLine = "  ?? " + Trim(TextFileLine(m)) + " -> Unknown Condition definition 未知的条件定义"
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                        Case "SETTXID"
                            If arr(1) = "STANDARD" Then
                                optTxIDStd.Checked = True
                                strTextLine = "*** Standard Tx CAN ID selected 选用了物理CAN-ID: " + Trim(TB_TesterTxID.Text) + "h"
                                DisplayStr(strTextLine)
                            ElseIf arr(1) = "ALTERNATE" Then
                                optTxIDAlt.Checked = True
                                strTextLine = "*** Alternate (Broadcast) Tx CAN ID selected 选用了功能CAN-ID: " + Trim(TB_TesterTxIDAlt.Text) + "h"
                                DisplayStr(strTextLine)
                            Else
                                strTextLine = "...Warning 警报: unknown option 未知选项: " + Trim(TextFileLine(m)) + vbCrLf & "Please select 请选 Standard / Aternate(功能) >> Standard=物理; Aternate=功能"
                                DisplayStr(strTextLine & vbCrLf)
                                boScriptActive = False
                                Exit Do
                            End If
                        Case "SHOW"
                            'Configure if to display certain information
                            strTextLine = arr(1)
                            intPosition = InStr(strTextLine, "=")
                            If intPosition = 0 Then
                                ' No condition is setup
                                ' ==> New line or empty line to print something
                                If arr(1) = "NEWLINE" Or arr(1) = "BLANKLINE" Then
                                    strTextLine = ""
                                Else
                                    strTextLine = strCmdTemp
                                End If
                                DisplayStr(strTextLine)
                            Else
                                ' Appending " = = =" makes Split always return at least two parts,
                                ' so index 1 exists even when nothing follows the "=". Example:
                                ' "CMDSTRTX=ON" splits into "CMDSTRTX", "ON ", " ", " " and "",
                                ' and trimming gives "ON".
                                strShowParts = (strTextLine + " = = =").Split("=")
                                strParam = Trim(strShowParts(0))
                                strParamValue = Trim(strShowParts(1))
                                strParam = strParam.Replace("COMMANDSTRINGALL", "CMDSTRALL")
                                strParam = strParam.Replace("COMMANDSTRINGTX", "CMDSTRTX")
                                strParam = strParam.Replace("COMMANDSTRINGRX", "CMDSTRRX")
                                Select Case strParam
                                    Case "CMDSTRALL"
                                        If strParamValue = "ON" Then
                                            ' CMDSTRALL overrides the Tx and Rx flags in the echo
                                            ' test, so switching it on or off also clears them.
                                            boShowCommandStrAll = True
                                            boShowCommandStrTx = False
                                            boShowCommandStrRx = False
                                            strTextLine = "...Activated the Display for all command String 激活显示所有命令字符串"
                                            DisplayStr(strTextLine)
                                        ElseIf strParamValue = "OFF" Then
                                            boShowCommandStrAll = False
                                            boShowCommandStrTx = False
                                            boShowCommandStrRx = False
                                            strTextLine = "...Deactivated the Display for all command String 停止显示所有命令字符串"
                                            DisplayStr(strTextLine)
                                        Else
                                            strTextLine = "  ?? " + strParam + "-> Unknown Condition definition 未知的条件定义"
                                            DisplayStr(strTextLine & vbCrLf)
                                            boScriptActive = False
                                            Exit Do
                                        End If
                                    Case "CMDSTRTX"
                                        If strParamValue = "ON" Then
                                            boShowCommandStrTx = True
                                            strTextLine = "...Activated the Display for all Tx command String 激活显示所有发出的命令字符串"
                                            DisplayStr(strTextLine)
                                        ElseIf strParamValue = "OFF" Then
                                            boShowCommandStrTx = False
                                            strTextLine = "...Deactivated the Display for all Tx command String 停止显示所有发出的命令字符串"
                                            DisplayStr(strTextLine)
                                        Else
                                            strTextLine = "  ?? " + strParam + "-> Unknown Condition definition 未知的条件定义"
                                            DisplayStr(strTextLine & vbCrLf)
                                            boScriptActive = False
                                            Exit Do
                                        End If
                                    Case "CMDSTRRX"
                                        If strParamValue = "ON" Then
                                            boShowCommandStrRx = True
                                            strTextLine = "...Activated the Display for all Rx command String 激活显示所有接收的命令字符串"
                                            DisplayStr(strTextLine)
                                        ElseIf strParamValue = "OFF" Then
                                            boShowCommandStrRx = False
                                            strTextLine = "...Deactivated the Display for all Rx command String 停止显示所有接收的命令字符串"
                                            DisplayStr(strTextLine)
                                        Else
                                            strTextLine = "  ?? " + strParam + "-> Unknown Condition definition 未知的条件定义"
                                            DisplayStr(strTextLine & vbCrLf)
                                            boScriptActive = False
                                            Exit Do
                                        End If
                                    Case "RXDATA"
                                        'Print a bracketed text line
                                        'Break the line into Header, keyword and values
                                        intPosition = InStr(strCmdTemp, "=")
                                        strParamValue = Trim(Mid$(strCmdTemp, intPosition + 1))
                                        '
                                        intPosition = InStr(strParamValue, "=")
                                        If intPosition = 0 Then
                                            strTextLine = "  ?? " + strCmdTemp + "-> Unknown Condition definition 未知的条件定义"
                                            DisplayStr(strTextLine & vbCrLf)
                                            boScriptActive = False
                                            Exit Do
                                        End If
                                        strTextLine = "..." + Trim(Mid$(strParamValue, 1, intPosition - 1)) + ": "
                                        'Get the data translate keywords following the 2nd "=" symbol
                                        ' ==> strParam
                                        strParam = Trim(Mid$(strParamValue, intPosition + 1))
                                        'Obtain the reply string without any Ack. -> this is the Reply data string in FIFO byte array
                                        ' ==> strTemp
                                        strTemp = Trim(Replace(TxReplyStrLast, "Ack >>", ""))
                                        ' This translates the last stored reply. DoTranslateRxData
                                        ' separates fields with "#$%", which are shown here as
                                        ' spaces and written to the log file as commas.
                                        strResult = DoTranslateRxData(strTemp, strParam)
                                        strResult = strResult.Replace("#$%", " ")
                                        strTextLine &= strResult
                                        DisplayStr(strTextLine)
                                    Case Else
                                        strTextLine = "  ?? " + strParam + "-> Unknown Statement 未知的陈述"
                                        DisplayStr(strTextLine & vbCrLf)
                                        boScriptActive = False
                                        Exit Do
                                End Select
                            End If
                        Case "FILE"
                            'this file operation:
                            '1. Open new data log file
                            '2. Select the data separator
                            '3. Print a line
                            '4. Translate the rx data into a line and save in file
                            intPosition = InStr(arr(1), "=")
                            If intPosition = 0 Then
                                strTextLine = arr(1)
                            Else
                                strTextLine = Trim(Mid$(arr(1), 1, intPosition - 1))
                                strParam = Trim(Mid$(arr(1), intPosition + 1))
                            End If
                            Select Case strTextLine
                                Case "OPENLOGFILE"
                                    ' The accepted forms are "OpenLogFile =
                                    ' UseTabForDataSeparator" and "OpenLogFile = DataSeparator =
                                    ' Tab". Spaces are removed before comparing, and anything else
                                    ' selects commas.
                                    intPosition = InStr(strCmdTemp, "=")
                                    If intPosition = 0 Then
                                        boDataSeparatorIsTab = False
                                    Else
                                        strParamValue = UCase(Trim(Mid$(strCmdTemp, intPosition + 1)))
                                        strParamValue = strParamValue.Replace(" ", "")    'Strip away all space char
                                        If strParamValue = "USETABFORDATASEPARATOR" Or strParamValue = "DATASEPARATOR=TAB" Then
                                            boDataSeparatorIsTab = True
                                        Else
                                            boDataSeparatorIsTab = False
                                        End If
                                    End If
                                    'Then attempt to create a file to save the received diagnostic parameter data
                                    If CreateFileForScriptDataSave() Then
                                        'Show the Save file name and ready to display
                                        boScriptFileSaveReady = True
                                        strTextLine = "...File: " + ScriptFileSaveName + vbCrLf
                                        If boDataSeparatorIsTab Then
                                            strTextLine &= "...Tab spacing will be used to separate data output 制表符间距将用于分隔数据输出" + vbCrLf
                                        Else
                                            strTextLine &= "...Comma symbol will be used to separate data output 逗号符号将用于分隔数据输出" + vbCrLf
                                        End If
                                        strTextLine &= "...Ready to Save Diagnostic Data  准备保存脚本数据"
                                        DisplayStr(strTextLine)
                                    Else
                                        boScriptFileSaveReady = False
                                        strTextLine = "  ?? " + strParam + "-> No Output file created for Scripting Data  没有为脚本数据创建输出文件"
                                        DisplayStr(strTextLine & vbCrLf)
                                        boScriptActive = False
                                        Exit Do
                                    End If
                                Case "DATASEPARATOR"
                                    intPosition = InStr(strCmdTemp, "=")
                                    If intPosition = 0 Then
                                        strTextLine = "  ?? " + strCmdTemp + "-> Unknown Condition definition 未知的条件定义"
                                        DisplayStr(strTextLine & vbCrLf)
                                        boScriptActive = False
                                        Exit Do
                                    End If
                                    strParamValue = UCase(Trim(Mid$(strCmdTemp, intPosition + 1)))
                                    ' Any value other than TAB selects commas.
                                    If strParamValue = "TAB" Then
                                        boDataSeparatorIsTab = True
                                    Else
                                        boDataSeparatorIsTab = False
                                    End If
                                Case "PRINT"
                                    'Print a line with keyword = "Print"
                                    intPosition = InStr(strCmdTemp, "=")     'find the "="
                                    If intPosition = 0 Then
                                        strTextLine = "  ?? " + strCmdTemp + "-> Unknown Condition definition 未知的条件定义"
                                        DisplayStr(strTextLine & vbCrLf)
                                        boScriptActive = False
                                        Exit Do
                                    End If
                                    If Not boScriptFileSaveReady Then
                                        strTextLine = "...Err: No Output file open, cannot print 没有打开输出文件，无法打印"
                                        DisplayStr(strTextLine)
                                        boScriptActive = False
                                        Exit Do
                                    End If
                                    strParamValue = Trim(Mid$(strCmdTemp, intPosition + 1))  'Get the rest of the string after "="
                                    ' Each write opens, appends and closes the file, so lines
                                    ' written so far are on disk even if the script later aborts.
                                    FileSaveWriterOpen = File.AppendText(ScriptFileSaveName)
                                    FileSaveWriterOpen.Write(strParamValue & vbCrLf)
                                    FileSaveWriterOpen.Close()  'close the file after writing info it
                                Case "RXDATA"
                                    'Translate the Rx data into a line and save it in the file
                                    If boScriptFileSaveReady Then
                                        'Break the line into Header, keyword and values
                                        intPosition = InStr(strCmdTemp, "=")
                                        strParamValue = Trim(Mid$(strCmdTemp, intPosition + 1))
                                        '
                                        intPosition = InStr(strParamValue, "=")
                                        If intPosition = 0 Then
                                            strTextLine = "  ?? " + strCmdTemp + "-> Unknown Condition definition 未知的条件定义"
                                            DisplayStr(strTextLine & vbCrLf)
                                            boScriptActive = False
                                            Exit Do
                                        End If
                                        strTextLine = Trim(Mid$(strParamValue, 1, intPosition - 1)) + ", "
                                        'Get the data translate keywords following the 2nd "=" symbol
                                        ' ==> strParam
                                        strParam = Trim(Mid$(strParamValue, intPosition + 1))
                                        'Obtain the reply string without any Ack. -> this is the Reply data string in FIFO byte array
                                        ' ==> strTemp
                                        strTemp = Trim(Replace(TxReplyStrLast, "Ack >>", ""))
                                        strResult = DoTranslateRxData(strTemp, strParam)
                                        strResult = strResult.Replace("#$%", ",")
                                        strTextLine &= strResult
                                        ' Get the time stamp for the data row to save
                                        tmpStr2 = DateTime.Now.ToString("HH:mm:ss.fff")
                                        ' The row format is the time as HH:mm:ss.fff, then the
                                        ' label, then the translated fields, all comma-separated.
                                        strTextLine = tmpStr2 & ", " & strTextLine
                                        If boDataSeparatorIsTab Then
                                            ' The tab option replaces every comma in the row,
                                            ' including commas inside the label or the data.
                                            strTextLine = strTextLine.Replace(",", Chr(9))
                                        End If
                                        'Save content to a text file
                                        FileSaveWriterOpen = File.AppendText(ScriptFileSaveName)
                                        ' write a lines to a file
                                        FileSaveWriterOpen.Write(strTextLine & vbCrLf)
                                        FileSaveWriterOpen.Close() ' close the file after writing info it
                                    Else
                                        strTextLine = "...Err: No Output file open, cannot save Rx data 没有打开输出文件，无法保存接收数据"
                                        DisplayStr(strTextLine)
                                        boScriptActive = False
                                        Exit Do
                                    End If
                                Case Else
                                    strTextLine = "...Warning 警报:  Unknown Command for file operation 未知的文件操作指令: " & Trim(TextFileLine(m))
                                    DisplayStr(strTextLine & vbCrLf)
                                    boScriptActive = False
                                    Exit Do
                            End Select
                        Case Else
                            'When all else failed, script command is unknown
                            strTextLine = "...Warning 警报:  Unknown Command 未知指令: " & Trim(TextFileLine(m))
                            DisplayStr(strTextLine & vbCrLf)
                            'Script will stop, abort next instructions in the script
                            boScriptActive = False
                            Exit Do
                    End Select
                End If
            End If
            m = m + 1
            'Save the last TxReplyStr for next use in verification
            If Not TxReplyStr = "" Then TxReplyStrLast = TxReplyStr
            ' True means stop on a Nak, which is the default set at the start. Leaving here keeps
            ' boScriptActive as it is, so the normal end banner follows.
            If boStopOnNegativeResponse Then
                If Mid(TxReplyStr, 1, 6) = "Nak >>" Then
                    strTextLine = ".... Negative Response received! Abort/Stop operation ! 收到负面回应,运作停止 !"
                    DisplayStr(strTextLine + vbCrLf)
                    Exit Do
                End If
            End If
            ' The Abort button is kept in front and focused, and DoEvents lets a click on it be
            ' handled between script lines.
            btnScriptAbort.BringToFront()
            btnScriptAbort.Select()
            btnScriptAbort.Refresh()
            Application.DoEvents()
            ' boScriptActive is read again after DoEvents, so anything handled during DoEvents
            ' that clears it ends the script at this point.
            If Not boScriptActive Then
                Exit Do
            End If
        Loop
' This label is reached by the normal loop exit, by every Exit Do, and by the GoTo from VARIABLE
' errors.
EndOfScriptOperation:           'GOTO point in case of script error
        btnScriptAbort.Visible = False
        ' This restores the Tx ID radio button recorded before the script ran, whatever SETTXID
        ' lines chose.
        If boTxIDStdAtStart Then
            optTxIDStd.Checked = True
        Else
            optTxIDAlt.Checked = True
        End If
        ' Only paths that cleared boScriptActive show the aborted banner.
        If boScriptActive Then
            'If script ended normally, then display end of script
            'otherwise display script operation aborted.
            strTextLine = "=================================================================" + vbNewLine
            strTextLine &= " ===  End of Scripting Commands in File  结束执行脚本编写     ===" + vbNewLine
            strTextLine &= "=================================================================" + vbNewLine
        Else
            strTextLine = "=================================================================" + vbNewLine
            strTextLine &= " ===  Scripting operation aborted!  脚本操作中止！            ===" + vbNewLine
            strTextLine &= "=================================================================" + vbNewLine
        End If
        DisplayStr(strTextLine)
    End Sub
End Class
