' Evaluates script formulas and runs the bootloader and flash panel of the main form.
' UpdateFormulaStr rewrites V_, C_ and A_ names into indexed placeholders such as @V03.
' calculation later calls UpdateOperandValue to put the current values from the ScriptData,
' ScriptConstant and ScriptECUAddr arrays in place of those placeholders. It then either works out
' a single shift or modulo itself, or passes the text to the FormulaParserLib routines and
' evaluates the statement list they return. Most bootloader buttons queue a numbered command
' through Flash_vSetDownloadCmd, and the TimerDownloadOp tick carries those commands out. Direct
' command strings are comma-separated hex bytes that must lead with their own length before they
' are copied into frm1_abDirectCmdBuffer and sent.
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the value of one formula as a Long. A parser step that does not return 1, an
    ''' unusable statement, or an exception inside the Try gives 0. In the Catch case no result is
    ''' assigned, so the Long function returns its default of 0.
    ''' </summary>
    Private Function calculation(ByVal formula As String) As Long
        Dim idx As Integer
        Dim FormulaStatementNum As Integer
        Dim Left As String, Right As String, OperatorStr As String
        Dim FP_result As Integer
        Dim rightBitShiftPos As Integer
        Dim leftBitShiftPos As Integer
        Dim moduloPos As Integer
        Dim FormulaResult As String = ""
        Dim operandValue As Long


        ' Operator positions are taken after the placeholders are replaced with values, so they
        ' index the formula that is cut. Only one shift or modulo is handled, checked in the
        ' order >>, <<, %. For example, "8 >> 2" gives 2 and "17 % 5" gives 2.
        UpdateOperandValue(formula)              'Substitute each @Vnn with the variable's value
        rightBitShiftPos = InStr(1, formula, ">>")
        leftBitShiftPos = InStr(1, formula, "<<")
        moduloPos = InStr(1, formula, "%")
        ' InStr returns 0 when the text is absent, and any other position counts as True. These
        ' conversions come before the Try, so a non-numeric side throws to the caller instead of
        ' giving 0. Only the first operator is split, so "8 >> 2 >> 1" leaves "2 >> 1" as the
        ' right side.
        If rightBitShiftPos Then
            Left = Trim(Mid(formula, 1, rightBitShiftPos - 1))
            Right = Trim(Mid(formula, rightBitShiftPos + 2))
            operandValue = Convert.ToInt64(Left)
            ' VB masks a Long shift count to its low six bits, so a count of 64 shifts by 0 and
            ' leaves the value unchanged.
            operandValue = operandValue >> Convert.ToInt32(Right)
            calculation = operandValue
            Exit Function
        ElseIf leftBitShiftPos Then
            Left = Trim(Mid(formula, 1, leftBitShiftPos - 1))
            Right = Trim(Mid(formula, leftBitShiftPos + 2))
            operandValue = Convert.ToInt64(Left)
            operandValue = operandValue << Convert.ToInt32(Right)
            calculation = operandValue
            Exit Function
        ElseIf moduloPos Then
            Left = Trim(Mid(formula, 1, moduloPos - 1))
            Right = Trim(Mid(formula, moduloPos + 1))
            operandValue = Convert.ToInt64(Left)
            ' VB Mod keeps the sign of the left operand, so "-17 % 5" gives -2.
            operandValue = operandValue Mod Convert.ToInt32(Right)
            calculation = operandValue
            Exit Function
        End If
        Dim L As Double, R As Double

        Try
            ' The library is driven in a fixed order: set the text, check its syntax, parse it,
            ' then ask how many statements it produced. Each step reports success with 1, and any
            ' other return ends the function with 0.
            FP_result = FormulaParserLib_SetFormula(formula)     'Set the formulastring
            If FP_result <> 1 Then
                calculation = 0                                 'calculation error( value = 0)
                Exit Function
            End If

            FP_result = FormulaParserLib_IsValid(FormulaResult)  'Checks the Syntax
            If FP_result <> 1 Then
                calculation = 0
                Exit Function
            End If


            FP_result = FormulaParserLib_Parse()                          'Parse the Formula
            If FP_result <> 1 Then
                calculation = 0
                Exit Function
            End If

            ' FormulaStatementNum receives the statement count. Each statement is either one
            ' binary operation or a copy of one value.
            FP_result = FormulaParserLib_GetStatementNumber(FormulaStatementNum)  'Gets the informations
            If FP_result <> 1 Then
                calculation = 0
                Exit Function
            End If


            '*** Create the array to store the token ***

            Dim tokens(FormulaStatementNum - 1) As Double   '0 - (FormulaStatementNum-1) size

            ' tokens(i) holds the value of statement i. A later statement names an earlier value
            ' as "Result" followed by its index, so the statements must be evaluated from first to
            ' last.
            For idx = 0 To FormulaStatementNum - 1

                ' Each field is filled with 1000 spaces so the library has room to write into it.
                ' The padding is cut off below.
                Left = Space(1000)
                Right = Space(1000)
                Dim Result As String = Space(1000)
                OperatorStr = Space(1000)
                Dim Token As String = Space(1000)

                FP_result = FormulaParserLib_GetStatement(idx, Left, Right, Result, OperatorStr, Token)

                If FP_result <> 1 Then
                    calculation = 0
                    Exit Function
                End If

                ' The trailing spaces are trimmed and then one more final character is dropped
                ' from each field. A field that comes back all spaces has length 0, so
                ' Substring(0, -1) throws, and the Catch then leaves the result at 0.
                Left = Left.Substring(0, Len(RTrim(Left)) - 1)
                Right = Right.Substring(0, Len(RTrim(Right)) - 1)
                Result = Result.Substring(0, Len(RTrim(Result)) - 1)
                OperatorStr = OperatorStr.Substring(0, Len(RTrim(OperatorStr)) - 1)
                Token = Token.Substring(0, Len(RTrim(Token)) - 1)

                ' Result carries the operator symbol that selects the case. A statement with both
                ' operands is a binary operation, and one with only Left is handled as a copy
                ' below. An operator with no case leaves tokens(idx) at 0.
                If Len(Result) > 0 And Len(Left) > 0 And Len(Right) > 0 And Len(Token) > 0 Then
                    Select Case Result
                        Case "+"

                            ' "Result" is six characters long, so Substring(6) gives the index:
                            ' "Result3" reads tokens(3). Any other operand is parsed as a literal
                            ' Double.
                            If Left.StartsWith("Result") Then
                                L = tokens(Convert.ToInt32(Left.Substring(6)))
                            Else
                                L = Convert.ToDouble(Left)
                            End If

                            If Right.StartsWith("Result") Then
                                R = tokens(Convert.ToInt32(Right.Substring(6)))
                            Else
                                R = Convert.ToDouble(Right)
                            End If

                            tokens(idx) = L + R


                        Case "-"   'subtraction

                            If Left.StartsWith("Result") Then
                                L = tokens(Convert.ToInt32(Left.Substring(6)))
                            Else
                                L = Convert.ToDouble(Left)
                            End If

                            If Right.StartsWith("Result") Then
                                R = tokens(Convert.ToInt32(Right.Substring(6)))
                            Else
                                R = Convert.ToDouble(Right)
                            End If

                            tokens(idx) = L - R


                        Case "*"   'multiplication

                            If Left.StartsWith("Result") Then
                                L = tokens(Convert.ToInt32(Left.Substring(6)))
                            Else
                                L = Convert.ToDouble(Left)
                            End If

                            If Right.StartsWith("Result") Then
                                R = tokens(Convert.ToInt32(Right.Substring(6)))
                            Else
                                R = Convert.ToDouble(Right)
                            End If

                            tokens(idx) = L * R


                        Case "/"   'division

                            If Left.StartsWith("Result") Then
                                L = tokens(Convert.ToInt32(Left.Substring(6)))
                            Else
                                L = Convert.ToDouble(Left)
                            End If

                            If Right.StartsWith("Result") Then
                                R = tokens(Convert.ToInt32(Right.Substring(6)))
                            Else
                                R = Convert.ToDouble(Right)
                            End If

                            If Right.Equals(0) Then
                                calculation = 0
                                Exit Function
                            Else
                                ' This is floating-point division, so "7 / 2" stores 3.5. Rounding
                                ' happens only when the final value becomes a Long.
                                tokens(idx) = L / R
                            End If
                        Case "^"   'bit_xor

                            If Left.StartsWith("Result") Then
                                L = tokens(Convert.ToInt32(Left.Substring(6)))
                            Else
                                L = Convert.ToDouble(Left)
                            End If

                            If Right.StartsWith("Result") Then
                                R = tokens(Convert.ToInt32(Right.Substring(6)))
                            Else
                                R = Convert.ToDouble(Right)
                            End If

                            If Right.Equals(0) Then
                                calculation = 0
                                Exit Function
                            Else
                                ' Here "^" is bitwise exclusive-or, not a power. CLng rounds each
                                ' Double to the nearest integer first, so 6 ^ 3 gives 5.
                                tokens(idx) = CLng(L) Xor CLng(R)
                            End If
                        Case "&"   'bit_and

                            If Left.StartsWith("Result") Then
                                L = tokens(Convert.ToInt32(Left.Substring(6)))
                            Else
                                L = Convert.ToDouble(Left)
                            End If

                            If Right.StartsWith("Result") Then
                                R = tokens(Convert.ToInt32(Right.Substring(6)))
                            Else
                                R = Convert.ToDouble(Right)
                            End If

                            If Right.Equals(0) Then
                                calculation = 0
                                Exit Function
                            Else
                                ' Both operands are rounded to Long before the AND, so 12 & 10
                                ' gives 8.
                                tokens(idx) = CLng(L) And CLng(R)
                            End If
                        Case "|"   'bit_or

                            If Left.StartsWith("Result") Then
                                L = tokens(Convert.ToInt32(Left.Substring(6)))
                            Else
                                L = Convert.ToDouble(Left)
                            End If

                            If Right.StartsWith("Result") Then
                                R = tokens(Convert.ToInt32(Right.Substring(6)))
                            Else
                                R = Convert.ToDouble(Right)
                            End If

                            If Right.Equals(0) Then
                                calculation = 0
                                Exit Function

                            Else
                                ' The bitwise OR of the rounded operands: 12 | 3 gives 15.
                                tokens(idx) = CLng(L) Or CLng(R)
                            End If

                    End Select
                ElseIf Len(Left) > 0 And Len(Token) > 0 Then

                    If Left.StartsWith("Result") Then
                        ' A copy statement passes an earlier result or a literal through
                        ' unchanged, for example "Result4" takes tokens(4).
                        tokens(idx) = tokens(Convert.ToDouble(Left.Substring(6)))
                    Else
                        tokens(idx) = Convert.ToDouble(Left)
                    End If

                Else                                    'calculation error( value = 0)
                    ' A statement with an empty Left or Token cannot be evaluated, so the whole
                    ' formula gives 0.
                    calculation = 0
                    Exit Function
                End If
            Next idx

            ' The last statement holds the whole expression. Putting a Double into the Long result
            ' rounds half to even, so 2.5 gives 2 and 3.5 gives 4.
            calculation = tokens(FormulaStatementNum - 1)   'find the final result
        Catch ex As Exception
            ' The exception is dropped and the UI message queue is pumped. The function falls
            ' through with its default result of 0.
            Application.DoEvents()
        End Try


    End Function


    ''' <summary>
    ''' Replaces each script name in D with its slot placeholder. It returns False, after showing a
    ''' message, at the first name it does not know, and in that case D is left as it was. D is
    ''' changed only when every name resolves.
    ''' </summary>
    Private Function UpdateFormulaStr(ByRef D As String) As Boolean
        Dim OQty As Integer
        Dim i As Integer
        Dim j As Integer
        Dim UBofScriptData As Integer
        Dim Q As String
        Dim OldSn As String
        Dim NewSn As String
        Dim strArray() As String  'spit data string to array

        Dim NameFound As Boolean = False
        ' NameFound starts True, so a formula that contains no names returns True.
        NameFound = True                 'stays True while every name is found

        ' Names are found only when spaces separate them from operators, since the text is split
        ' on single spaces. "V_a+1" stays one token and is not looked up.
        strArray = D.Split(" ")

        UBofScriptData = UBound(ScriptDataName)
        Q = D                      'make a working copy
        OQty = UBound(strArray)

        For i = 0 To OQty
            Dim strTemp As String   'spit string to Operand
            strTemp = Trim(strArray(i))           'skip unwanted operator
            ' Tokens of two characters or fewer, such as operators and short numbers, pass through
            ' unchanged.
            If Len(strTemp) > 2 Then            'check any possible operand length
                If Mid(strTemp, 1, 2) = "V_" Then

                    NameFound = False
                    For j = 0 To UBofScriptData        'find the operand in the variable array
                        OldSn = Trim(ScriptDataName(j))
                        ' The search stops at the first blank name, so a name stored after a blank
                        ' slot is reported as undefined.
                        If OldSn = "" Then Exit For   'exit the for loop
                        ' The slot number becomes two uppercase hex digits plus a space. Slot 10
                        ' gives "@V0A ", so "V_a + 1" with V_a in slot 2 becomes "@V02  + 1" after
                        ' the join.
                        NewSn = "@V" + Trim(j.ToString("X2")) + Space(1)
                        If OldSn = strTemp Then
                            ' Only this token is replaced, so a longer name that begins with
                            ' this one is left for its own turn.
                            strArray(i) = NewSn
                            NameFound = True
                            Exit For   'found, then break the for loop
                        End If
                    Next j

                    If Not NameFound Then   'check incase the for loop not found any variable
                        DisplayStr("?? " + strTemp + " -> Undefined Variable 未定义的变量 ")
                        Return 0
                    End If

                ElseIf Mid(strTemp, 1, 2) = "C_" Then

                    NameFound = False
                    For j = 0 To UBound(ScriptConstantName)        'find the operand in the constant array
                        OldSn = Trim(ScriptConstantName(j))
                        If OldSn = "" Then Exit For   'exit the for loop
                        NewSn = "@C" + Trim(j.ToString("X2")) + Space(1)
                        If OldSn = strTemp Then
                            strArray(i) = NewSn
                            NameFound = True
                            Exit For   'found, then break the for loop
                        End If
                    Next j

                    If Not NameFound Then   'check incase the for loop not found any variable
                        DisplayStr("?? " + strTemp + " -> Undefined Variable 未定义的定值 ")
                        Return 0
                    End If

                ElseIf Mid(strTemp, 1, 2) = "A_" Then
                    NameFound = False
                    For j = 0 To UBound(ScriptECUAddrName)        'find the operand in the address array
                        OldSn = Trim(ScriptECUAddrName(j))
                        If OldSn = "" Then Exit For   'exit the for loop
                        NewSn = "@A" + Trim(j.ToString("X2")) + Space(1)
                        If OldSn = strTemp Then
                            strArray(i) = NewSn
                            NameFound = True
                            Exit For   'found, then break the for loop
                        End If
                    Next j

                    If Not NameFound Then   'check incase the for loop not found any variable
                        DisplayStr("?? " + strTemp + " -> Undefined ECU Memory Address 未定义的ECU內存地址 ")
                        Return 0
                    End If
                End If
            End If
        Next

        ' Rejoining with single spaces keeps the original spacing between tokens. Trim then
        ' removes any space left at either end.
        Q = Join(strArray, " ")       'the tokens with their names replaced
        D = Trim(Q)                   'copy the working copy back to the orginal string
        Return NameFound

    End Function

    ''' <summary>
    ''' Puts the current value of every placeholder written by UpdateFormulaStr in place of that
    ''' placeholder. All occurrences are replaced, with case-sensitive matching. A group is scanned
    ''' only when its prefix appears in the text.
    ''' </summary>
    Private Sub UpdateOperandValue(ByRef D As String)
        Dim i As Integer
        Dim UBofScriptData As Integer
        Dim TempStr As String
        Dim OldSn As String
        Dim FormulaString As String

        FormulaString = D
        If InStr(FormulaString, "@V", CompareMethod.Binary) Then
            UBofScriptData = UBound(ScriptDataName)
            FormulaString = D
            For i = 0 To UBofScriptData        'Load the variable in the variable array with current value

                ' The scan stops at the first blank name, which is the same rule UpdateFormulaStr
                ' uses when it numbers the slots. Each slot therefore maps to the same placeholder
                ' in both methods.
                If ScriptDataName(i) = "" Then Exit For  'out of the for loop
                TempStr = Trim(ScriptDataVal(i))
                OldSn = "@V" + Trim(i.ToString("X2"))
                ' Leaving the Count argument out replaces every match from position 1. Because the
                ' hex index is a fixed two digits, "@V01" cannot match inside another placeholder.
                FormulaString = Replace(FormulaString, OldSn, TempStr, 1, , CompareMethod.Binary)
            Next i
        End If

        If InStr(FormulaString, "@C", CompareMethod.Binary) Then
            UBofScriptData = UBound(ScriptConstantName)
            For i = 0 To UBofScriptData        'Load the variable in the variable array with current value

                If ScriptConstantName(i) = "" Then Exit For  'out of the for loop
                TempStr = Trim(ScriptConstantVal(i))
                OldSn = "@C" + Trim(i.ToString("X2"))
                FormulaString = Replace(FormulaString, OldSn, TempStr, 1, , CompareMethod.Binary)
            Next i
        End If

        If InStr(FormulaString, "@A", CompareMethod.Binary) Then
            UBofScriptData = UBound(ScriptECUAddrName)
            For i = 0 To UBofScriptData        'Load the variable in the variable array with current value

                If ScriptECUAddrName(i) = "" Then Exit For  'out of the for loop
                TempStr = Trim(ScriptECUAddrVal(i))
                OldSn = "@A" + Trim(i.ToString("X2"))
                FormulaString = Replace(FormulaString, OldSn, TempStr, 1, , CompareMethod.Binary)
            Next i

        End If
        D = FormulaString
    End Sub

    ''' <summary>
    ''' Looks up a name in ScriptDataName by exact match and returns its slot, or -1 when absent.
    ''' </summary>
    Private Function searchScriptNameIdx(ByVal N As String) As Integer
        Dim i As Integer
        Dim UBofScriptData As Integer
        UBofScriptData = UBound(ScriptDataName)
        ' Unlike the placeholder routines, this scans the whole array and does not stop at blank
        ' slots. The first exact match wins.
        For i = 0 To UBofScriptData
            If ScriptDataName(i) = N Then
                searchScriptNameIdx = i
                Return searchScriptNameIdx
            End If
        Next i

        Return -1
    End Function

    ''' <summary>
    ''' Sends a command given as comma-separated hex bytes. The first byte must equal the number of
    ''' bytes after it, so "03,22,F1,90" passes because 3 = 4 - 1. Description is shown before
    ''' sending.
    ''' </summary>
    Public Sub UDS_vSendCmdByDirectString(ByVal Description As String, ByVal CmdStr As String)
        Dim DirectCmdData(150) As Byte
        Dim DirectCmdDataIdx As Integer     'nibble idx of the CmdStr 
        Dim DirectCmdStrIdx As Integer      'char idx of the CmdStr
        Dim DirectCmdScText As Integer      'char idx of the DirectCmdCdata
        Dim Tempstr As String
        Dim i As Integer


        Tempstr = ""
        DirectCmdDataIdx = 0          'hex value and length            'cmd to be sent, evaluated according to the "len" byte in the command string
        DirectCmdStrIdx = 0
        DirectCmdScText = 0

        ' The menu item reads "Online 在线" while the network is offline, so this text means no
        ' command can go out.
        If OnlineToolStripMenuItem.Text = "Online 在线" Then
            RichTextBox_Result.AppendText("Warning: CAN network is not On Line --> Service Aborted!!" + ControlChars.NewLine)
            Exit Sub
        End If

        Tempstr = CmdStr
        DirectCmdDataIdx = 0
        While Tempstr <> ""
            DirectCmdStrIdx = InStr(Tempstr, ",", CompareMethod.Text)
            If DirectCmdStrIdx Then
                ' Val reads the field as hex, up to the first character that is not a hex digit.
                DirectCmdData(DirectCmdDataIdx) = Val("&H" + Mid(Tempstr, 1, DirectCmdStrIdx - 1))
                Tempstr = Mid(Tempstr, DirectCmdStrIdx + 1)
            Else
                DirectCmdData(DirectCmdDataIdx) = Val("&H" + Tempstr)
                Tempstr = ""
            End If
            DirectCmdDataIdx = DirectCmdDataIdx + 1
        End While

        ' On a length mismatch the download state is reset and a warning is shown, and nothing is
        ' sent.
        If DirectCmdData(0) <> (DirectCmdDataIdx - 1) Then
            Flash_vDownloadInit()
            Tempstr = "Command: CmdStr$" + ControlChars.CrLf + ControlChars.CrLf
            MsgBox("? Incorrect Command String Length or Format found!", MsgBoxStyle.Exclamation, "Warning")
            Exit Sub
        End If

        Tempstr = Trim(Description)
        DisplayStr(Tempstr)

        'Copy the Diag Cmd data to the object pointer and Diag buffer
        For i = 0 To DirectCmdData(0)
            ' Copies the length byte plus DirectCmdData(0) payload bytes, which is the entire
            ' parsed command.
            frm1_abDirectCmdBuffer(i) = DirectCmdData(i)
        Next

        ' The flag is set before SendCmdString runs, so it is already in place when that send uses
        ' the buffer.
        UDS_Diag_Button = True

        SendCmdString()
    End Sub

    ''' <summary>
    ''' Sends whatever frm1_abDirectCmdBuffer already holds, without parsing or checking any string.
    ''' </summary>
    Public Sub UDS_vDownloadXferBlock()
        SendCmdString()
    End Sub

    Private Sub MenuIEF_SendCmdInFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIEF_SendCmdInFile.Click
        UDS_vSendCmdStringInFile()

    End Sub

    Private Sub MenuShowEEControlPanel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuShowEEControlPanel.Click
        ShowEEControlPanel()
    End Sub

    ''' <summary>
    ''' Hides the bootloader group and puts the EE access group where GB_OptionsBit sits. The result
    ''' box is then stretched to fill the space below.
    ''' </summary>
    Private Sub ShowEEControlPanel()
        gbBootloader.Visible = False
        gbEEDataAccess.Left = GB_OptionsBit.Left
        gbEEDataAccess.Top = GB_OptionsBit.Top
        gbEEDataAccess.Visible = True
        GB_OptionsBit.Visible = True
        RichTextBox_Result.Top = GB_OptionsBit.Top + GB_OptionsBit.Height + GBOX_MesssagePreview.Height
        ' The height is chosen so the result box ends exactly at the bottom edge of gboxReadDTC.
        RichTextBox_Result.Height = gboxReadDTC.Top + gboxReadDTC.Height - RichTextBox_Result.Top
    End Sub

    Private Sub MenuShowBootloaderPanel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MenuShowBootloaderPanel.Click
        ShowBootloaderPanel()
        Me.Focus()
    End Sub


    ''' <summary>
    ''' Opens Form2 and lays the bootloader group over the options area. It then resets the download
    ''' state, and opens FormFP only when an OEM fingerprint command string is configured.
    ''' </summary>
    Public Sub ShowBootloaderPanel()

        Form2.Activate()
        Form2.Show()
        ' Lets Form2 finish showing before the layout of this form changes.
        Application.DoEvents()
        gbEEDataAccess.Visible = False
        ' The GroupBox1 offset is added because gbBootloader is positioned in different
        ' coordinates from GB_OptionsBit.
        gbBootloader.Left = GB_OptionsBit.Left + GroupBox1.Left
        gbBootloader.Top = GB_OptionsBit.Top + GroupBox1.Top
        gbBootloader.Visible = True
        gbBootloader.BringToFront()
        gbBootloader.Show()
        RichTextBox_Result.Top = gbBootloader.Top + gbBootloader.Height
        RichTextBox_Result.Height = gboxReadDTC.Top + gboxReadDTC.Height - RichTextBox_Result.Top
        Flash_vDownloadInit()

        If mFA_sCmdStrUpdateFlashProgDateOEM <> "" Then
            FormFP.Activate()
            FormFP.Show()
            FormFP.BringToFront()
        End If

    End Sub

    Private Sub btnShowCRCTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowCRCTable.Click
        ' Each CRC width builds its table in its Init routine before that table is shown. With no
        ' option checked, nothing happens.
        If optCRC8.Checked Then
            CRC8_vInit()
            CRC8_vDisplayCRC8Table()
        ElseIf optCRC16.Checked Then
            CRC16_vInit()
            CRC16_vDisplayCRC16Table()
        ElseIf optCRC32.Checked Then
            CRC32_vInit()
            CRC32_vDisplayCRC32Table()
        End If
    End Sub

    Private Sub btnShowCRCTable_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub btnLoadDownloadHexFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnLoadDownloadHexFile.Click
        MsgBox("Load Intel Hex is NOT Ready!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Warning")
    End Sub

    Private Sub btnLoadDownloadS19File_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox("Load Un-Tab S19 Hex is NOT Ready!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Warning")
    End Sub

    ''' <summary>
    ''' Runs at most once per 40 ms of tick count. In automatic mode it draws the next command from
    ''' frm1_iGetAutoCmd whenever the flash operation is idle, and a value of 255 ends the sequence.
    ''' Otherwise it keeps running the commands of the current tab.
    ''' </summary>
    Private Sub TimerDownloadOp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerDownloadOp.Tick
        Dim C As Integer
        Dim d As Long

        System.Windows.Forms.Application.DoEvents()

        d = GetTickCount() - lTickCountRef
        ' lTickCountRef moves only when a tick gets past this check. A tick 30 ms after the
        ' reference exits, and the next one at 60 ms goes ahead.
        If d < 40 Then                             'exit if elapse time less than 40 msec
            Exit Sub
        End If

        lTickCountRef = GetTickCount()

        ' An interval above 100 ms is lowered to 100, and no command work is done on that tick.
        If TimerDownloadOp.Interval > 100 Then
            TimerDownloadOp.Interval = 100
        ElseIf frm1_boFlashAutoCmdActive Then

            If Flash_boIsOpCmdIdle() Then
                C = frm1_iGetAutoCmd()
                If C = 255 Then
                    frm1_boFlashAutoCmdActive = False
                    ' The timer is stopped while the tab refresh rebuilds the result box, and the
                    ' saved text is put back afterwards. No tick runs during the refresh.
                    TimerDownloadOp.Enabled = False
                    Dim Str As String
                    Str = RichTextBox_Result.Text

                    RichTextBox_Result.Clear()

                    TabControlTabIdx = TabControl1.SelectedIndex
                    Form1_vSelectedTabRefresh(TabControlTabIdx)
                    RichTextBox_Result.Text = Str
                    TimerDownloadOp.Enabled = True
                Else
                    Flash_vSetDownloadCmd(C)
                End If

            End If
            ' In automatic mode commands run against the flash tab index, not the currently
            ' selected tab.
            Flash_vDoDownLoadCommands(frm1_iFlashTabTitleIdx)

        Else
            Flash_vDoDownLoadCommands(TabControlTabIdx)
        End If

        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub btnBootloaderOpExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBootloaderOpExit.Click
        BootloaderOpExit()
    End Sub

    ''' <summary>
    ''' Undoes ShowBootloaderPanel. It resets the download state, stops the timer, restores the
    ''' result box layout used by the EE panel, and closes both helper forms.
    ''' </summary>
    Private Sub BootloaderOpExit()
        Flash_vDownloadInit()
        TimerDownloadOp.Enabled = False
        gbBootloader.Visible = False
        RichTextBox_Result.Top = GB_OptionsBit.Top + GB_OptionsBit.Height + GBOX_MesssagePreview.Height
        RichTextBox_Result.Height = gboxReadDTC.Top + gboxReadDTC.Height - RichTextBox_Result.Top

        Application.DoEvents()
        Form2.Close()
        FormFP.Close()
    End Sub

    Private Sub btnExtendedModeAccessType_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnExtendedModeAccessType.Click
        SetExtendedModeAccessType()
    End Sub

    ''' <summary>
    ''' Takes the last two characters of the access code string as the seed type. A one-digit last
    ''' field such as "...,3" gives ",3", which the comma replacement turns into "03". Command 17 is
    ''' queued only if a seed type matches.
    ''' </summary>
    Public Sub SetExtendedModeAccessType()
        Dim tempstr As String
        tempstr = Strings.Right(mFA_sCmdStrExtendedModeAccessCode, 2)
        tempstr = tempstr.Replace(",", "0")
        If SetSeedType(tempstr) Then
            Flash_vSetDownloadCmd(17)
        End If
    End Sub

    Private Sub btnProgramModeAccessType_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnProgramModeAccessType.Click
        SetProgramModeAccessType()
    End Sub

    Public Sub SetProgramModeAccessType()
        Dim tempstr As String
        ' The last two characters are read as in SetExtendedModeAccessType, so "...,5" becomes
        ' "05".
        tempstr = Strings.Right(mFA_sCmdStrProgramModeAccessCode, 2)
        tempstr = tempstr.Replace(",", "0")
        If SetSeedType(tempstr) Then
            Flash_vSetDownloadCmd(17)
        End If
    End Sub


    ''' <summary>
    ''' Selects the combo entry whose text exactly equals SeedType and returns True. On a miss it
    ''' shows an error, leaves the selection as it was and returns False.
    ''' </summary>
    Private Function SetSeedType(ByVal SeedType As String) As Boolean

        Dim i As Integer
        Dim tempstr As String

        For i = 0 To comboSeedType.Items.Count - 1
            tempstr = comboSeedType.Items.Item(i)
            If tempstr = SeedType Then
                comboSeedType.SelectedIndex = i
                Return True
            End If
        Next i

        tempstr = "Seed Type (" + SeedType + ") cannot be found in the loaded DLL file!" + ControlChars.NewLine + ControlChars.NewLine + _
                "Operation aborted !"
        MsgBox(tempstr, MsgBoxStyle.Critical, "Warning")
        Return False
    End Function


    Private Sub btnBootloaderOpAbort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBootloaderOpAbort.Click
        ' Resetting the download state drops any command in progress.
        Flash_vDownloadInit()
    End Sub

    Private Sub btnFlashSetProgrammingSession_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashSetProgrammingSession.Click
        Application.DoEvents()
        ' The number selects the command that Flash_vSetDownloadCmd queues. The timer tick carries
        ' it out later.
        Flash_vSetDownloadCmd(9)
    End Sub

    Private Sub btnFlashSetExtendedSession_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashSetExtendedSession.Click
        Application.DoEvents()
        Flash_vSetDownloadCmd(10)
    End Sub

    Private Sub btnFlashReadVersionMessage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashReadVersionMessage.Click
        Flash_vSetDownloadCmd(3)
    End Sub


    Private Sub btnReadVersionHW_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnReadVersionHW.Click
        Flash_vSetDownloadCmd(4)
    End Sub

    Private Sub btnReadVersionSW_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnReadVersionSW.Click
        Flash_vSetDownloadCmd(5)
    End Sub

    Private Sub btnFlashSetDTCOff_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashSetDTCOff.Click
        Flash_vSetDownloadCmd(13)
    End Sub

    Private Sub btnFlashSetDTCOn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashSetDTCOn.Click
        Flash_vSetDownloadCmd(12)
    End Sub

    Private Sub btnFlashCommCtrl03_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashCommCtrl03.Click
        Flash_vSetDownloadCmd(15)
    End Sub


    Private Sub btnFlashCommCtrl00_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashCommCtrl00.Click
        Flash_vSetDownloadCmd(14)
    End Sub

    Private Sub btnProgramUpdateDateSupplier_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnProgramUpdateDateSupplier.Click
        SetProgramUpdateDateSupplier(True)
    End Sub

    ''' <summary>
    ''' The last comma field of the supplier template names the date placeholder. If
    ''' Flash_sGetProgramUpdateDate returns an empty string, nothing is sent.
    ''' </summary>
    Public Sub SetProgramUpdateDateSupplier(ByVal boScreenConfirmation As Boolean)
        Dim Q As String
        Dim S, P As String
        Dim i As Integer
        Q = mFA_sCmdStrUpdateFlashProgDateSupplier
        Dim strArray() As String  'spit data string to array
        strArray = Q.Split(","c)
        i = UBound(strArray)
        S = strArray(i)

        P = Flash_sGetProgramUpdateDate(S, boScreenConfirmation)
        If P <> "" Then
            Q = mFA_sCmdStrUpdateFlashProgDateSupplier
            'copy the DID over
            Q = Q.Replace(",DID", mFA_sDIDUpdateFlashProgDateSupplier)
            'copy the P over
            Q = Q.Replace("," + S, P)
            ' The length byte is added here so that UDS_vSendCmdByDirectString's first-byte check
            ' passes.
            Q = Flash_sAddDataLen(Q)
            UDS_vSendCmdByDirectString("供应商指纹信息 Program Supplier Finger Print", Q)
        End If
    End Sub

    Private Sub btnProgramUpdateDateOEM_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnProgramUpdateDateOEM.Click
        SetProgramUpdateDateOEM(True)
    End Sub

    ''' <summary>
    ''' Builds the OEM fingerprint command. Text from the character before "{" through "}" is
    ''' replaced with a comma and the manual entry. For "2E,DID,{FP}", i = 8, Mid(Q, 1, 6) is
    ''' "2E,DID", and the result is "2E,DID," plus the entry. Without braces the manual entry is
    ''' used on its own.
    ''' </summary>
    Public Sub SetProgramUpdateDateOEM(ByVal boScreenConfirmation As Boolean)
        Dim E As String, Q As String
        Dim i, j As Integer
        Q = mFA_sCmdStrUpdateFlashProgDateOEM
        i = InStr(Q, "{", CompareMethod.Binary)
        j = InStr(Q, "}", CompareMethod.Binary)
        If i Then
            E = Mid(Q, 1, i - 2) + "," + mFA_sCmdStrManualEntryFingerPrintOEM + Mid(Q, j + 1)
        Else
            E = mFA_sCmdStrManualEntryFingerPrintOEM
        End If

        'copy the DID OEM over
        E = E.Replace(",DID", mFA_sDIDUpdateFlashProgDateOEM)
        ' Collapses double commas left after the joins. A run of three commas becomes two, not
        ' one.
        E = E.Replace(",,", ",")
        E = Flash_sAddDataLen(E)
        UDS_vSendCmdByDirectString("主机厂指纹信息 Program OEM Finger Print", E)
    End Sub


    Private Sub btnProgramUpdateDateOEMAlt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnProgramUpdateDateOEMAlt.Click
        Flash_vSetDownloadCmd(27)
    End Sub

    Private Sub btnFlashcheckFlashPreCondition_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashcheckFlashPreCondition.Click
        ' The selected tab's data is copied before the command is queued, so the copy is in place
        ' when the timer runs the command.
        Form1_vCopySelectedTabData(TabControl1.SelectedIndex)
        Flash_vSetDownloadCmd(18)
    End Sub


    Private Sub btnFlashCheckProgramIntegrity_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashCheckProgramIntegrity.Click
        Form1_vCopySelectedTabData(TabControl1.SelectedIndex)
        Flash_vSetDownloadCmd(23)
    End Sub

    Private Sub btnFlashEraseFlashMemory_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashEraseFlashMemory.Click
        Form1_vCopySelectedTabData(TabControl1.SelectedIndex)
        Flash_vSetDownloadCmd(20)
    End Sub


    Private Sub btnGetProgramCRC_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnGetProgramCRC.Click
        Form1_vCopySelectedTabData(TabControl1.SelectedIndex)
        Flash_vSetDownloadCmd(22)
    End Sub

    Private Sub btnDownloadAuto_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDownloadAuto.Click
        ' The automatic-transfer flag is set before command 28 is queued, so the flag is already
        ' on when that command is queued.
        Flash_boAutoSeqDataXfer = True
        Flash_vSetDownloadCmd(28)
    End Sub

End Class
