' Evaluates the one-line arithmetic and conditional expressions of a test script, and also handles
' its byte lists, reply checks and pauses. SpaceOutCommandStr puts spaces around operators so that
' later steps can split a line on spaces. Each evaluator then runs the same chain:
' LineConvertHexToDec turns hex tokens into decimal, UpdateFormulaStr turns variable names into
' @Vnn tokens, UpdateOperandValue puts in values, MathCheckIfThenElse picks a branch of any
' conditional, and calculation reduces the rest to a number. MathCalData stores its result in
' ScriptDataVal at the hex index nn of its @Vnn target. PrepareTxString builds a length-prefixed
' byte list, VerifyReply matches a reply against expected bytes, and UDS_vPauseWait_ms waits on
' the Stopwatch clock while the form stays responsive.
Imports canlibCLSNET
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.DateAndTime

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private ScriptDataVal() As Int32
    ''' <summary>
    ''' Names for the same indexes, printed in MathCalData's result lines.
    ''' </summary>
    Private ScriptDataNameOriginal() As String
    Private ScriptDataName() As String

    ''' <summary>
    ''' Normalises a script line so that every operator is a separate space-delimited token. Lines
    ''' beginning with FILE or SHOW, in any case, are returned untouched.
    ''' </summary>
    Private Function SpaceOutCommandStr(ByVal D As String) As String
        Dim S As String

        S = D
        Dim SC As String = UCase(Trim(D))

        If Mid(SC, 1, 4) = "FILE" Then Return D
        If Mid(SC, 1, 4) = "SHOW" Then Return D

        ' Two-character operators become placeholder words first, so the single-character passes
        ' below cannot split them; without this, "!=" would end up as "! = ".
        S = S.Replace("!=", " NotEq ")
        S = S.Replace(">>", " RShift ")
        S = S.Replace("<<", " LShift ")
        S = S.Replace("<=", " LessOrEq ")
        S = S.Replace(">=", " GreaterOrEq ")
        S = S.Replace("+=", " PlusEq ")
        S = S.Replace("-=", " MinusEq ")
        S = S.Replace("*=", " TimesEq ")
        S = S.Replace("/=", " DivEq ")
        S = S.Replace("\=", " DivEqErr ")

        S = S.Replace("=", " = ")
        S = S.Replace("+", " + ")
        S = S.Replace("-", " - ")
        S = S.Replace("*", " * ")
        S = S.Replace("/", " / ")
        S = S.Replace("^", " ^ ")
        S = S.Replace("?", " ? ")
        S = S.Replace(":", " : ")
        ' IF, THEN and ELSE are spaced only as whole words, so a name such as v_LIFT stays whole.
        S = System.Text.RegularExpressions.Regex.Replace(S, "\b(IF|THEN|ELSE)\b", " $1 ")
        S = S.Replace("&", " & ")
        S = S.Replace("|", " | ")
        S = S.Replace(">", " > ")
        S = S.Replace("<", " < ")
        S = S.Replace("(", " ( ")
        S = S.Replace(")", " ) ")
        S = S.Replace("%", " % ")
        ' Two passes shrink any run of up to four spaces to one.
        S = S.Replace("  ", " ")
        S = S.Replace("  ", " ")
        S = S.Replace("NotEq", "!=")
        S = S.Replace("RShift", ">>")
        S = S.Replace("LShift", "<<")
        S = S.Replace("LessOrEq", "<=")
        S = S.Replace("GreaterOrEq", ">=")
        ' DivEqErr is restored before the DivEq test below, which would otherwise match inside it.
        S = S.Replace("DivEqErr", "\=")

        ' A compound assignment becomes a plain one, e.g. "X+=5" becomes "X PlusEq 5" and then "X
        ' = X + ( 5 )".
        If InStr(S, "PlusEq") Then S = ExpandShortMathOp(S, "PlusEq", "+")
        If InStr(S, "MinusEq") Then S = ExpandShortMathOp(S, "MinusEq", "-")
        If InStr(S, "TimesEq") Then S = ExpandShortMathOp(S, "TimesEq", "*")
        If InStr(S, "DivEq") Then S = ExpandShortMathOp(S, "DivEq", "/")

        Return S
    End Function

    ''' <summary>
    ''' Rebuilds the space-split line, replacing KeyNote with "= target op (". Everything after the
    ''' keyword becomes the grouped right-hand operand.
    ''' </summary>
    Private Function ExpandShortMathOp(ByVal S As String, ByVal KeyNote As String, ByVal MathOp As String) As String
        Dim I As Integer
        Dim LastVar As Integer
        Dim W As String
        Dim V As String
        Dim ObjArray() As String

        ObjArray = S.Split(" "c)
        V = ""
        LastVar = UBound(ObjArray)
        For I = 0 To LastVar
            W = ObjArray(I)
            If W = KeyNote Then
                ' Rewrites "X MinusEq 5 + 1" as "X = X - ( 5 + 1 )". The keyword must not be the
                ' first token, since the token before it is taken as the target.
                V = V & "= " & ObjArray(I - 1) & " " & MathOp & " ( "
            Else
                V = V & W & " "
            End If
        Next

        ' One closing parenthesis is added at the end to match the one opened at the keyword.
        Return Trim(V) & " )"
    End Function

    ''' <summary>
    ''' Evaluates a loop condition to True or False. It turns the condition into a ternary that
    ''' yields "1" or "0", e.g. "3 &lt; 5" becomes "3 &lt; 5 ? 1 : 0", which gives "1". A condition
    ''' with no comparison operator makes MathCheckIfThenElse warn and return "", so the result is
    ''' False.
    ''' </summary>
    Private Function CheckLoopCondition(ByVal D As String) As Boolean
        Dim S As String
        D = D & " ? 1 : 0"
        LineConvertHexToDec(D)

        If Not UpdateFormulaStr(D) Then Return False
        UpdateOperandValue(D)

        S = MathCheckIfThenElse(D)

        If S = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns a pause in milliseconds, from 0 to 600000, for a script expression.
    ''' </summary>
    Private Function GetPauseTime(ByVal D As String) As Integer
        Dim PauseTime1 As Integer
        Dim PauseTime2 As String

        LineConvertHexToDec(D) 'convert any hex -> dec
        If Not UpdateFormulaStr(D) Then Return 0 'convert any variable name -> @Vnn
        UpdateOperandValue(D) 'replace each @Vnn with the variable's value
        PauseTime2 = MathCheckIfThenElse(D) 'returning a pause time in millisec
        If PauseTime2 = "" Then Return 0 'a false IF without ELSE, or a syntax warning: no pause
        ' The chosen text must be a plain integer, since Convert.ToInt32 throws on anything else.
        PauseTime1 = Convert.ToInt32(PauseTime2)
        ' Clearing the sign bit keeps the value non-negative: -1 becomes &H7FFFFFFF, which the cap
        ' below then reduces to 600000.
        PauseTime1 = PauseTime1 And &H7FFFFFFF
        If PauseTime1 > 600000 Then PauseTime1 = 600000

        Return PauseTime1
    End Function

    Private Function VerifyReply(ByVal Resp As String, ByVal Ref As String) As Boolean
        Dim RLen As Integer
        Dim UDSRef As String
        Dim RData As String
        Dim I As Integer

        ' Resp is the expected data from the script and Ref the ECU reply. A reply shorter than
        ' the expected data fails, reply bytes beyond it are ignored, and empty expected data
        ' always passes.
        RLen = Len(Resp)
        If Len(Ref) < RLen Then Return False

        Ref = Mid(Ref, 1, RLen)
        ' Expected bytes sit every third character: two hex digits and a separator. For example,
        ' Resp "62 $$ 90" against Ref "62 F1 90 11" compares "62", skips "$$", compares "90" and
        ' passes. The separator characters are never compared.
        For I = 1 To RLen Step 3
            UDSRef = Mid(Resp, I, 2)
            ' An expected byte written "$" (padded to "0$") or "$$" is a don't care code.
            If InStr(UDSRef, "$") = 0 Then 'not a don't care code
                RData = Mid(Ref, I, 2)
                If RData <> UDSRef Then Return False 'the 2 hex match?
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' High-resolution counter and its ticks per second, over Stopwatch.
    ''' </summary>
    Private Function QueryPerformanceCounter(ByRef Count As ULong) As Boolean
        Count = CULng(Stopwatch.GetTimestamp())
        Return True
    End Function

    ''' <summary>
    ''' Ticks per second of the same Stopwatch clock. Like the counter, it always returns True.
    ''' </summary>
    Private Function QueryPerformanceFrequency(ByRef Freq As ULong) As Boolean
        Freq = CULng(Stopwatch.Frequency)
        Return True
    End Function

    ''' <summary>
    ''' Busy-waits P_Time milliseconds. It keeps calling DoEvents, so queued UI events such as
    ''' clicks run during the wait, and btnScriptAbort is repainted on each pass. A zero pause
    ''' returns at once.
    ''' </summary>
    Sub UDS_vPauseWait_ms(ByVal P_Time As Integer)
        Dim QPCVal1 As ULong
        Dim QPCStop As ULong
        Dim Freq As ULong

        QueryPerformanceFrequency(Freq)
        If P_Time = 0 Then
            Exit Sub
        End If

        ' Converts milliseconds to ticks, e.g. 250 ms at 10,000,000 ticks per second gives
        ' 2,500,000 ticks past the start.
        QPCStop = P_Time
        QPCStop = QPCStop * Freq
        QPCStop = QPCStop / 1000
        QueryPerformanceCounter(QPCVal1)
        QPCStop = QPCVal1 + QPCStop
        ' If the stop tick is not past the start, 2750 ticks are added so the loop still waits.
        If QPCVal1 >= QPCStop Then
            QPCStop = QPCStop + 2750
        End If
        System.Windows.Forms.Application.DoEvents()

        Do Until QPCVal1 >= QPCStop
            btnScriptAbort.Refresh()
            Application.DoEvents()
            QueryPerformanceCounter(QPCVal1)
        Loop
    End Sub
    ''' <summary>
    ''' Turns a comma-separated byte list in R into two-digit hex bytes, prefixed with their count
    ''' in hex. For example, "10, 3, 300" gives "03,10,03,2C" if the token 300 evaluates to 300. The
    ''' function always returns True.
    ''' </summary>
    Private Function PrepareTxString(ByRef R As String) As Boolean
        Dim I As Integer
        Dim LastTokenPtr As Integer
        Dim ObjArray() As String
        Dim Token As String
        Dim RawToken As String
        Dim TempVal As Integer
        Dim PreOutStr As String
        Dim JoinStr As String

        '-----------------------------------------------
        ObjArray = Split(R, ",")
        LastTokenPtr = UBound(ObjArray)
        PreOutStr = ""
        For I = 0 To LastTokenPtr
            RawToken = Trim(ObjArray(I))

            ' A token of one or two characters is taken as hex text and left-padded with zeros, so
            ' "3" becomes "03" and an empty token becomes "00".
            If Len(RawToken) < 3 Then 'a byte value
                Token = "00" & RawToken
                Token = Strings.Right(Token, 2)
                PreOutStr = PreOutStr & "," & Token
            Else
                ' A longer token is an expression. Only its low byte is kept, so 300 becomes 2C.
                UpdateOperandValue(RawToken)
                TempVal = calculation(RawToken)
                TempVal = TempVal And &HFF
                PreOutStr = PreOutStr & "," & TempVal.ToString("X2")
            End If
        Next

        JoinStr = Trim(PreOutStr.Replace(" ", ""))
        ' Each byte adds exactly three characters (",XX") to PreOutStr, so dividing the length by
        ' 3 gives the byte count.
        LastTokenPtr = Len(JoinStr) / 3
        R = LastTokenPtr.ToString("X2") & PreOutStr
        '-----------------------------------------------

        Return (True)
    End Function

    ''' <summary>
    ''' Runs one assignment line and returns False after printing a message on any failure. The
    ''' target must be a V_ variable, or ( VOID ) when only the side effects of the right-hand side
    ''' are wanted. Any exception in the body is caught and reported as a math error.
    ''' </summary>
    Private Function MathCalData(ByVal D As String) As Boolean
        'D:  V_xxxx = (a + b?- c )* 100 / V_01 % (V_10 ? a : b)
        Dim I As Integer
        Dim Q As Integer
        Dim R As Integer
        Dim V As String
        Dim LL As Integer
        Dim CalVal As Long
        Dim VD As Integer
        Dim CaltHex As String
        Dim CS As String
        Dim OutS As String
        Dim WW() As String
        Dim EqParts() As String
        Dim KeyCharPos As Integer
        Dim TempL As Long
        Dim CalValString As String
        Dim CalTVal As Long
        Dim Mask32 As Int32

        OutS = ""
        CaltHex = ""
        V = ""
        LL = 0
        I = 0
        ' Mask32 is -1, all bits set, so an And with it leaves a value unchanged.
        Mask32 = Convert.ToInt32("FFFFFFFF", 16)
        KeyCharPos = InStr(D, "=")
        If KeyCharPos = 0 Then
            OutS = "...Warning警报:  Formula Error 公式错误 -> " & D
            DisplayStr(OutS & Chr(13) & Chr(10))
            Return False
        End If

        '------------ the formular is NOT empty ( NOT (nothing =) type error )
        LineConvertHexToDec(D)
        Try
            '-----------------------------------
            If Mid(D, 1, 8) <> "( VOID )" Then
                If Mid(D, 1, 2) <> "V_" Then
                    OutS = " Err: [?? " & D & "] Destination location is not a Variable!  目標位置不是變量!"
                    DisplayStr(OutS)
                    Return False
                End If
            End If

            If Not UpdateFormulaStr(D) Then
                OutS = " Err: [?? " & D & "] Undeclare Variable name found!  找到未声明的变量名称!"
                DisplayStr(OutS)
                Return False
            End If

            '------------ the formular has RHS 有右侧'-------------------
            ReDim WW(1)
            ' The line is split at its first "=" only, so an "=" inside the right-hand side stays
            ' with it.
            KeyCharPos = InStr(D, "=")
            WW(0) = Trim((Mid(D, 1, KeyCharPos - 1))) 'LHS
            WW(1) = Trim((Mid(D, KeyCharPos + 1))) 'RHS
            V = WW(1)

            ' MathCheckIfThenElse returns the chosen branch with its parentheses removed. A
            ' right-hand side without a conditional comes back unchanged.
            V = MathCheckIfThenElse(V)
            ' A chosen branch such as "@V03 = 5" is an assignment of its own. It is stored first,
            ' and V then becomes "@V03", whose new value the outer target also receives.
            If InStr(V, "=") <> 0 Then
                '---------------
                EqParts = V.Split("="c)
                CS = EqParts(1)
                UpdateOperandValue(CS)
                TempL = calculation(CS)

                TempL = TempL And Mask32
                CS = Trim(EqParts(0).Replace("@V", ""))
                VD = Convert.ToInt32(CS, 16)
                ScriptDataVal(VD) = TempL
                DisplayStr("..." & ScriptDataNameOriginal(VD) & " = " & Trim(TempL.ToString) & " (" & BlankLeading0(TempL.ToString("X8")) & "h)")
                V = Trim(EqParts(0))
                '----------------
            End If

            '============== some fast return options ===========
            UpdateOperandValue(V)
            ' These keywords act as display commands rather than values, e.g. "( VOID ) = NEWLINE"
            ' prints a blank line.
            If V = "NEWLINE" Or V = "BLANKLINE" Then
                DisplayStr("")
                Return True
            ElseIf V = "CLEARDIALOGPANEL" Or V = "CLEARDIALOG" Or V = "ERASEDIALOGPANEL" Or V = "ERASEDIALOG" Then
                RichTextBox_Result.Clear()
                Return True
            End If

            CS = WW(0).Replace("@V", "")
            If CS = "( VOID )" Then 'the LHS of equation is "( VOID )"
                Return True
            End If

            ' The text left after removing "@V" is the target's index, read as hex.
            VD = Convert.ToInt32(CS, 16)

            '=================================
            While InStr(V, "(") <> 0
                Q = V.LastIndexOf("(") + 1
                R = V.IndexOf(")", Q)
                R = R + 1

                OutS = Mid(V, Q, R - Q + 1)
                CalValString = OutS.Replace("(", "")
                CalValString = CalValString.Replace(")", "")
                CalValString = Trim(CalValString)
                CalVal = calculation(CalValString)
                ' Replace swaps every identical copy of the group, and each copy gives the same
                ' value.
                V = V.Replace(OutS, CalVal.ToString())
            End While

            '---- assign calculated val to variable
            CalTVal = calculation(V)
            CalTVal = CalTVal And Mask32
            ScriptDataVal(VD) = CalTVal
            OutS = "..." & ScriptDataNameOriginal(VD) & " = " & Trim(Str(CalTVal)) & " (" & BlankLeading0(CalTVal.ToString("X8")) & "h)"

            DisplayStr(OutS)
            Return True
        Catch
            OutS = "???? Math operation error 数学运算错误 -> " & D
            DisplayStr(OutS)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Trims a hex string to its last eight digits and drops leading zeros, keeping at least one.
    ''' For example, "000000FF" gives "FF" and "00000000" gives "0". The eight-digit limit matters
    ''' because a negative Long formats as sixteen hex digits.
    ''' </summary>
    Private Function BlankLeading0(ByVal D As String) As String
        Dim I As Integer
        Dim S As String

        S = D
        If Len(S) > 8 Then S = Strings.Right(S, 8)

        For I = 1 To Len(S) - 1
            If Mid(S, I, 1) <> "0" Then
                Exit For

            End If
        Next

        Return Mid(S, I)
    End Function

    ''' <summary>
    ''' Rewrites D in place, passing each space-separated token through ConvertHexToDec. Hex is
    ''' found only in a token set off by spaces.
    ''' </summary>
    Private Sub LineConvertHexToDec(ByRef D As String)
        Dim I As Integer
        Dim LastOneIndx As Integer
        Dim OutStr As String
        Dim Token As String
        Dim Tokens As String()

        Tokens = D.Split(" "c)
        LastOneIndx = UBound(Tokens)
        OutStr = ""

        For I = 0 To LastOneIndx
            Token = Trim(Tokens(I))
            OutStr = OutStr & ConvertHexToDec(Token) & Space(1)
        Next

        D = Trim(OutStr)
    End Sub

    ''' <summary>
    ''' Returns a hex token as decimal text, or any other token unchanged. Tokens shorter than two
    ''' characters are always returned as is.
    ''' </summary>
    Private Function ConvertHexToDec(ByVal D As String) As String
        Const Number0 As Integer = 48
        Const Number9 As Integer = 57
        Const CapA As Integer = 65
        Const CapF As Integer = 70
        Dim I As Integer
        Dim LL As Integer
        Dim CharP As Integer
        Dim CS As String
        Dim V As Integer
        Dim OutS As String
        Dim OutV As String

        '------------ Check for any error ( like variable %% ) ---------------
        D = Trim(D)
        OutV = D

        LL = Len(D)
        If LL < 2 Then
            Return (OutV)
        End If

        OutS = ""
        ' Only uppercase forms are recognised: "0X1F" and "1FH" both become "031". Any token ending
        ' in H whose other characters are all 0-9 or A-F is converted too, so such a word is read
        ' as a number.
        If Mid(D, 1, 2) = "0X" Then
            If LL < 3 Then Return (OutV)

            For I = 3 To LL
                CS = Mid(D, I, 1)
                CharP = Asc(CS)
                If (CharP >= Number0 And CharP <= Number9) Or (CharP >= CapA And CharP <= CapF) Then
                    OutS = OutS & CS
                Else
                    Return (OutV)
                End If
            Next
        ElseIf Mid(D, LL, 1) = "H" Then
            For I = 1 To LL - 1
                CS = Mid(D, I, 1)
                CharP = Asc(CS)
                If (CharP >= Number0) And (CharP <= Number9) Or (CharP >= CapA) And (CharP <= CapF) Then
                    OutS = OutS & CS
                Else
                    Return (OutV)
                End If
            Next
        Else                    '------------ no match on any, return as is
            Return (OutV)
        End If

        ' Eight hex digits wrap into the signed range, so "FFFFFFFF" gives "-001". More than eight
        ' digits throws. At least three digits, so a Tx or verify list reads it as a decimal
        ' expression, not as a two-character hex byte.
        V = Convert.ToInt32(OutS, 16)
        OutV = V.ToString("000")

        Return (OutV)
    End Function

    ''' <summary>
    ''' Picks a branch from "IF c THEN a ELSE b" or "c ? a : b" and returns its text unevaluated. It
    ''' returns "" after a warning on bad syntax or a missing comparison, and also for a false IF
    ''' with no ELSE.
    ''' </summary>
    Private Function MathCheckIfThenElse(ByVal D As String) As String
        Dim I As Integer
        Dim F1 As Integer
        Dim F2 As Integer
        Dim F3 As Integer
        Dim F4 As Integer
        Dim F5 As Integer
        Dim V1 As Integer
        Dim V2 As Integer
        Dim K As String
        Dim O1 As String
        Dim ElseExp As String
        Dim CondExp As String
        Dim ThenExp As String
        Dim V As String

        V = D

        ' Parentheses are removed so that the keyword and symbol positions below can be read from
        ' flat text.
        D = D.Replace("(", "")
        D = D.Replace(")", "")
        D = Trim(D)

        '     <Float>  ? <Float>  :  <Float>
        '   [If_Exp]  Then [Ok_Exp]  Else  [Error_Exp]
        F1 = InStr(D, "IF", vbTextCompare)
        F2 = InStr(D, "THEN", vbTextCompare)
        F3 = InStr(D, "ELSE", vbTextCompare)
        F4 = InStr(D, "?", vbTextCompare)
        F5 = InStr(D, ":", vbTextCompare)
        If F1 = 0 And F2 = 0 And F3 = 0 And F4 = 0 And F5 = 0 Then
            Return (V)
        End If

        If F1 = 0 And F4 = 0 Then
            O1 = "...Warning: Incorrect If_Then_Else declaration 不正确的If_Then_Else声明"
            DisplayStr(O1)
            Return ("")
        End If

        '----------- doing simple expression now
        If F1 <> 0 Then
            If F2 = 0 Or F2 < F1 Then
                O1 = "...Warning: Incorrect If_Then_Else declaration 不正确的If_Then_Else声明"
                DisplayStr(O1)
                Return ("")
            End If

            ' For example, "IF 3 > 2 THEN 7 ELSE 9" has F1 = 1, F2 = 10 and F3 = 17, which gives a
            ' condition of "3 > 2", a THEN part of "7" and an ELSE part of "9".
            CondExp = Trim(Mid(D, F1 + 2, (F2 - F1 - 3)))

            If F3 = 0 Then
                ThenExp = Trim(Mid(D, F2 + 4, Len(D) - F2 - 3))
                ElseExp = ""
            Else
                ThenExp = Trim(Mid(D, F2 + 4, F3 - F2 - 4))
                ElseExp = Trim(Mid(D, F3 + 4))
            End If
        ElseIf F4 <> 0 And F5 > F4 Then
            CondExp = Trim(Mid(D, 1, F4 - 1))
            ThenExp = Trim(Mid(D, F4 + 1, F5 - F4 - 1))
            ElseExp = Trim(Mid(D, F5 + 1))
        Else
            '---------------- incorrect syntax -----
            O1 = "...Warning: Incorrect If_Then_Else declaration 不正确的If_Then_Else声明"
            DisplayStr(O1)
            Return ("")
        End If
        '-------------------------------------------
        I = InStr(CondExp, "!=", vbTextCompare)
        If I <> 0 Then
            K = Trim(Mid(CondExp, 1, I - 1))
            O1 = Trim(Mid(CondExp, I + 2))
            V1 = calculation(K)
            V2 = calculation(O1)
            If V1 <> V2 Then
                ' ThenExp is the result when the test holds, ElseExp when it fails.
                V = ThenExp
            Else
                V = ElseExp
            End If
        Else
            I = InStr(CondExp, "<=", vbTextCompare)
            If I <> 0 Then
                K = Trim(Mid(CondExp, 1, I - 1))
                O1 = Trim(Mid(CondExp, I + 2))
                V1 = calculation(K)
                V2 = calculation(O1)
                If V1 <= V2 Then
                    V = ThenExp
                Else
                    V = ElseExp
                End If
            Else
                I = InStr(CondExp, "<", vbTextCompare)
                If I <> 0 Then
                    K = Trim(Mid(CondExp, 1, I - 1))
                    O1 = Trim(Mid(CondExp, I + 1))
                    V1 = calculation(K)
                    V2 = calculation(O1)
                    If V1 < V2 Then
                        V = ThenExp
                    Else
                        V = ElseExp
                    End If
                Else
                    I = InStr(CondExp, ">=", vbTextCompare)
                    If I <> 0 Then
                        K = Trim(Mid(CondExp, 1, I - 1))
                        O1 = Trim(Mid(CondExp, I + 2))
                        V1 = calculation(K)
                        V2 = calculation(O1)
                        If V1 >= V2 Then
                            V = ThenExp
                        Else
                            V = ElseExp
                        End If
                    Else
                        I = InStr(CondExp, ">", vbTextCompare)
                        If I <> 0 Then
                            K = Trim(Mid(CondExp, 1, I - 1))
                            O1 = Trim(Mid(CondExp, I + 1))
                            V1 = calculation(K)
                            V2 = calculation(O1)
                            If V1 > V2 Then
                                V = ThenExp
                            Else
                                V = ElseExp
                            End If
                        Else
                            I = InStr(CondExp, "=", vbTextCompare)
                            If I <> 0 Then
                                K = Trim(Mid(CondExp, 1, I - 1))
                                O1 = Trim(Mid(CondExp, I + 1))
                                V1 = calculation(K)
                                V2 = calculation(O1)
                                If V1 = V2 Then
                                    V = ThenExp
                                Else
                                    V = ElseExp
                                End If
                            Else
                                O1 = "...Warning: Missing or unknown Logical Operator found 找到缺少或未知的逻辑运算符"
                                DisplayStr(O1)
                                Return ("")
                            End If
                        End If
                    End If
                End If

            End If

        End If
        '-------------------------------------------
        Return (V)
    End Function

End Class
