' Turns script text into bytes and readable values, and handles the result box and the script
' abort button. FRM1_sExtractFormula reads a field spec from after a ":" in a script line, pulls 1
' to 4 bytes from a received message, and decodes them with AddScriptOutput as a scaled number, an
' IEEE-754 float, a value-to-name table or a list of bit flags. ReplaceNoMathConstant goes the
' other way: it replaces C_ and A_ names in a comma-separated byte list with their bytes. To do
' that it uses the parallel name/value tables below, GetBitLength and BreakBytebyComma. The abort
' handlers clear boScriptActive, the shared flag that marks a running script.
Imports canlibCLSNET

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Parallel arrays: ScriptConstantName(i) pairs with ScriptConstantVal(i). Lookups stop at the
    ''' first empty name, so entries must be packed from index 0 and stored uppercase without a
    ''' width suffix.
    ''' </summary>
    Dim ScriptConstantName() As String
    Dim ScriptConstantVal() As Integer
    ''' <summary>
    ''' Same layout as the constant tables, used for A_ names.
    ''' </summary>
    Dim ScriptECUAddrName() As String
    Dim ScriptECUAddrVal() As Integer
    Dim ScriptConstantNameOriginal() As String
    Dim ScriptECUAddrNameOriginal() As String
    ''' <summary>
    ''' Cleared by both abort handlers; Public so code outside this file can read it.
    ''' </summary>
    Public boScriptActive As Boolean
    Private boScriptFileSaveReady As Boolean
    Private boShowCommandStrAll As Boolean
    Private boShowCommandStrTx As Boolean
    Private boShowCommandStrRx As Boolean
    Private ReplyDataMatchCount As Integer
    Private ReplyDataNotMatchCount As Integer
    '===================================================================================================================================================================
    Private Function FRM1_sExtractFormula(ByRef receive_msg() As Byte, ByVal bStrtPos As Integer, ByVal sF As String, ByVal boInclName As Boolean) As String
        Dim iPos, i, iStartByte, iLength, ii, grplen, P1 As Integer
        Dim value As UInteger
        Dim sFormula, sF1, sName, sUnit, sTmp As String
        Dim grpS() As String
        Dim dValue As Decimal = 1
        Dim boOK As Boolean
        Dim iFTypePos, iVTypePos, iBTypePos As Integer
        Dim Values() As String
        Dim Groups() As String

        ' Returns "" whenever sF has no ":" or the spec's ";" field count is wrong.
        FRM1_sExtractFormula = ""
        iStartByte = 0 : iLength = 0

        boOK = False
        sF1 = "" : sTmp = "" : sUnit = ""

        iPos = InStr(sF, ":")
        If iPos = 0 Then
            Exit Function
        End If

        ' Drops everything up to and including the first ":". The spec must then end at the first
        ' ")", and any text after it is ignored.
        sFormula = Mid(sF, iPos) : sFormula = Mid(sFormula, 2)

        iPos = InStr(sFormula, ")")
        If iPos = 0 Then
            sUnit = "" : sFormula = ""
        Else
            sUnit = Mid(sFormula, 1, iPos - 1)
            sFormula = Mid(sFormula, iPos + 1)
        End If

        ' Normalizes "( " so the marker searches below still find "(F;", "(V;" and "(B;".
        sUnit = sUnit.Replace("( ", "(")
        sUnit = sUnit.Replace("( ", "(")

        iPos = InStr(sUnit, "(F;")      '=====F=====(F Part; Start Byte; Length; Data Type)=====================================
        iFTypePos = iPos
        iPos = InStr(sUnit, "(V;")      '=====V=====(V Part; Start Byte; Length; Data Type; XXX=Value | YYY=Value | .....)======
        iVTypePos = iPos
        iPos = InStr(sUnit, "(B;")      '=====B=====(B Part; Start Byte; Length; Bit0=Desc; Bit1=Desc .... Bitx=Desc)================
        iBTypePos = iPos

        ' Only one kind is decoded: F is checked first, then V, then B. The text before the
        ' marker, trimmed, becomes the display name.
        If iFTypePos Then

            iPos = iFTypePos
            sName = Trim(Mid(sUnit, 1, iPos - 1))
            sF1 = Mid(sUnit, iPos + 3)

            Groups = sF1.Split(";")
            ' F needs exactly four fields: start byte; length; data type; unit.
            If Groups.Length <> 4 Then
                FRM1_sExtractFormula = ""
                Exit Function
            End If

            iPos = InStr(sF1, ";")

            boOK = True
            If Groups(0) = "" Or Groups(1) = "" Or Groups(2) = "" Then boOK = False

            If boOK Then
                iStartByte = Val(Groups(0)) : iLength = Val(Groups(1))

                boOK = True
                ' Start byte is 1-based and counts from bStrtPos. For example, bStrtPos=0 with
                ' start 1 reads receive_msg(1). Length must be 1 to 4 so the bytes fit in the
                ' 32-bit UInteger.
                If iStartByte = 0 Or iLength = 0 Or iLength > 4 Then
                    boOK = False
                End If

                'Check Boundary
                ii = bStrtPos + iStartByte + iLength - 1
                ' ii is the index of the last byte to read, which must lie inside receive_msg.
                If ii > UBound(receive_msg) Then
                    boOK = False
                End If

                'If array boundary test fail exit
                If boOK = False Then
                    sTmp = "?? Index Out Of Range 索引超出范围 " : sF1 = AddScriptOutput(sName, sTmp, "", boInclName) : GoTo EndInterp
                End If

                sF1 = "" : value = 0
                iStartByte = bStrtPos + iStartByte
                ii = iStartByte + iLength - 1

                ' Builds both an uppercase hex string and a big-endian value. Bytes 12 34 give
                ' sF1="1234" and value=4660. If the data type is neither IEEE754 nor a D formula,
                ' that hex string is returned unchanged.
                For iPos = iStartByte To ii
                    sTmp = "00" & Trim(Hex(receive_msg(iPos)))
                    sTmp = Microsoft.VisualBasic.Right(sTmp, 2)
                    sF1 = sF1 & sTmp
                    value = value * 256 + receive_msg(iPos)
                Next

                'IEEE-754 Format
                Groups(2) = Trim(Groups(2))
                sTmp = Groups(2).Replace(" ", "")
                If sTmp = "IEEE754" Then
                    If iLength <> 4 Then
                        sTmp = "...Err: IEEE-754: Supports 32 bits only 仅支持32位 " : sF1 = AddScriptOutput(sName, sTmp, "", boInclName) : GoTo EndInterp
                    Else
                        ' Passes the four bytes as one 32-bit raw value.
                        sTmp = process_layer.DoIEEE754(value, 32)
                        sF1 = AddScriptOutput(sName, sTmp, Groups(3), boInclName)
                    End If
                    GoTo EndInterp
                End If

                ' Index 0 holds the token count and indices 1..10 hold tokens, which fits up to
                ' four operators.
                ReDim Values(10)
                'Check if first id is "D"
                boOK = True
                If Mid(Groups(2), 1, 1) <> "D" Then boOK = False

                'input value string such as "D*1.0135+1013" put into value(x) array.
                If boOK Then
                    Values.Initialize()
                    ' The first token is the raw value as text. Str adds a leading space for
                    ' positive numbers, so 4660 becomes " 4660".
                    sF1 = Str(value) : ii = 1

                    For iPos = 2 To Len(Groups(2))
                        sTmp = Mid(Groups(2), iPos, 1)
                        If sTmp = "*" Or sTmp = "/" Or sTmp = "+" Or sTmp = "-" Then
                            ' On an operator, store the pending operand, then the operator itself,
                            ' as separate tokens.
                            Values(ii) = sF1 : sF1 = "" : ii = ii + 1 : Values(ii) = sTmp : ii = ii + 1
                        Else
                            sF1 = sF1 & sTmp
                        End If
                    Next
                    If sF1 <> "" Then Values(ii) = sF1

                    Values(0) = ii
                    dValue = Values(1)

                    ' Evaluates strictly left to right with no precedence. For "D*0.1+5" and value
                    ' 4660 the tokens are " 4660","*","0.1","+","5", giving 466 and then 471.
                    ' Operands are only read after an operator.
                    For iPos = 2 To Values(0)
                        Select Case Values(iPos)
                            Case "/" : dValue = dValue / Val(Values(iPos + 1))
                            Case "*" : dValue = dValue * Val(Values(iPos + 1))
                            Case "+" : dValue = dValue + Val(Values(iPos + 1))
                            Case "-" : dValue = dValue - Val(Values(iPos + 1))
                        End Select
                    Next
                    sTmp = Trim(dValue.ToString)
                    ' If the formula contains a decimal point, a whole-number result still shows
                    ' ".0", so 471 displays as "471.0".
                    If InStr(Groups(2), ".") <> 0 Then
                        If InStr(sTmp, ".") = 0 Then sTmp = sTmp & ".0"
                    End If
                    sF1 = AddScriptOutput(sName, sTmp, Groups(3), boInclName)
                End If
            End If

        ElseIf iVTypePos Then
            iPos = iVTypePos
            sName = Trim(Mid(sUnit, 1, iPos - 1))
            sF1 = Mid(sUnit, iPos + 3)

            Groups = sF1.Split(";")
            ' V needs three fields: start byte; length; table in the form {value=name|value=name}.
            If Groups.Length <> 3 Then
                FRM1_sExtractFormula = ""
                Exit Function
            End If

            iPos = InStr(sF1, ";")

            boOK = True
            If Groups(0) = "" Or Groups(1) = "" Or Groups(2) = "" Then boOK = False

            If boOK Then
                iStartByte = Val(Groups(0)) : iLength = Val(Groups(1))

                boOK = True
                If iStartByte = 0 Or iLength = 0 Or iLength > 4 Then
                    boOK = False
                End If

                'Check Boundary
                ii = bStrtPos + iStartByte + iLength - 1
                If ii > UBound(receive_msg) Then
                    boOK = False
                End If

                'If array boundary test fail exit
                If boOK = False Then
                    sTmp = "?? Index Out Of Range 索引超出范围 " : sF1 = AddScriptOutput(sName, sTmp, "", boInclName) : GoTo EndInterp
                End If

                sF1 = "" : value = 0
                iStartByte = bStrtPos + iStartByte
                ii = iStartByte + iLength - 1

                For iPos = iStartByte To ii
                    sTmp = "00" & Trim(Hex(receive_msg(iPos)))
                    sTmp = Microsoft.VisualBasic.Right(sTmp, 2)
                    sF1 = sF1 & sTmp
                    value = value * 256 + receive_msg(iPos)
                Next

                'input string such as "{0_ROL=ROL|1_ROR=ROR|2_1/2_ROR=HALFR}" groups(2)
                Groups(2) = Groups(2).Replace("{", "")
                Groups(2) = Groups(2).Replace("}", "")
                Values = Groups(2).Split("|")
                ii = UBound(Values)
                ' Keys are compared as trimmed decimal text, so a 2-byte value of 0x0102 matches
                ' key "258".
                sF1 = Trim(Str(value))
                For iPos = 0 To ii
                    Groups(2) = Values(iPos)
                    P1 = InStr(Groups(2), "=")
                    ' Each entry is split at its first "=": the left side is the key and the right
                    ' side is the text to show. The first matching entry wins.
                    sTmp = Trim(Mid(Groups(2), 1, P1 - 1))
                    sF = Trim(Mid(Groups(2), P1 + 1))
                    If sF1 = sTmp Then
                        sTmp = sF
                        sF1 = AddScriptOutput(sName, sTmp, "", boInclName)
                        Exit For
                    End If
                Next

                'Undefine
                If iPos > ii Then
                    sTmp = "Undefine 未定义"
                    sF1 = AddScriptOutput(sName, sTmp, "", boInclName)
                    GoTo EndInterp
                End If
            End If

        ElseIf iBTypePos Then
            iPos = iBTypePos
            sName = Trim(Mid(sUnit, 1, iPos - 1))
            sF1 = Mid(sUnit, iPos + 3)

            Groups = sF1.Split(";")
            ' B needs three fields: start byte; length; table in the form {bitNumber=Desc|...}.
            If Groups.Length <> 3 Then
                FRM1_sExtractFormula = ""
                Exit Function
            End If

            iPos = InStr(sF1, ";")

            boOK = True
            If Groups(0) = "" Or Groups(1) = "" Or Groups(2) = "" Then boOK = False

            If boOK Then
                iStartByte = Val(Groups(0)) : iLength = Val(Groups(1))

                boOK = True
                If iStartByte = 0 Or iLength = 0 Or iLength > 4 Then
                    boOK = False
                End If

                'Check Boundary
                ii = bStrtPos + iStartByte + iLength - 1
                If ii > UBound(receive_msg) Then
                    boOK = False
                End If

                'If array boundary test fail exit
                If boOK = False Then
                    sTmp = "?? Index Out Of Range 索引超出范围 " : sF1 = AddScriptOutput(sName, sTmp, "", boInclName) : GoTo EndInterp
                End If

                sF1 = "" : value = 0
                iStartByte = bStrtPos + iStartByte
                ii = iStartByte + iLength - 1

                For iPos = iStartByte To ii
                    sTmp = "00" & Trim(Hex(receive_msg(iPos)))
                    sTmp = Microsoft.VisualBasic.Right(sTmp, 2)
                    sF1 = sF1 & sTmp
                    value = value * 256 + receive_msg(iPos)
                Next

                'input string such as "{0=Desc|1=Desc|2=Desc}" groups(2)
                Groups(2) = Groups(2).Replace("{", "")
                Groups(2) = Groups(2).Replace("}", "")
                Values = Groups(2).Split("|")
                ii = UBound(Values)
                sF1 = ""
                For iPos = 0 To ii
                    sTmp = Trim(Values(iPos))
                    ' Entries without exactly one "=" are skipped. The left side is the bit
                    ' number, and 1 << it is the mask tested against value.
                    grpS = sTmp.Split("=")
                    grplen = UBound(grpS)
                    If grplen = 1 Then
                        i = Convert.ToInt32(grpS(0)) : i = 1 << i
                        ' The label uses the entry's position in the list, not its bit number. Str
                        ' also adds a space, so the first entry prints as " bit 0: Desc = 1;".
                        sF1 = sF1 & " bit" & Str(iPos) & ": " & Trim(grpS(1))
                        If (value And i) Then
                            sF1 = sF1 & " = 1;"
                        Else
                            sF1 = sF1 & " = 0;"
                        End If
                    End If
                Next

                'Delete last ";"
                iPos = Len(sF1)
                ' Removes only the final ";" so the flags read as a ";"-separated list.
                If iPos > 0 AndAlso Mid(sF1, iPos, 1) = ";" Then
                    sF1 = Mid(sF1, 1, iPos - 1)
                End If
                sF1 = AddScriptOutput(sName, sF1, "", boInclName)
            End If
        End If

' Every path that decodes a value comes here. sF1 holds the formatted text, the hex string, or an
' error text.
EndInterp:
        FRM1_sExtractFormula = sF1
    End Function
    '===================================================================================================================================================================
    Private Function AddScriptOutput(ByVal Desc As String, ByVal Val As String, ByVal Unit As String, ByVal boInclName As Boolean) As String
        ' With boInclName the result is "Name = value unit". Otherwise it is just the value. Trim
        ' removes the trailing space when the unit is empty.
        Dim sVar As String = ""
        If boInclName Then
            sVar = Desc & " = " & Val & " " & Unit
        Else
            sVar = Val
        End If
        Return Trim(sVar)
    End Function
    '===================================================================================================================================================================
    Private Sub ReplaceNoMathConstant(ByRef Src As String)
        Dim i, n As Integer
        Dim Num, TxtU, NewName As String
        Dim Names() As String

        ' Src is a comma-separated byte list. Each item is uppercased, and items containing C_ or
        ' A_ are replaced by their bytes when a table entry matches.
        Names = Src.Split(",")

        Num = "" : NewName = ""

        n = UBound(Names)

        For i = 0 To n
            ' Items that are not replaced are still uppercased, and their surrounding spaces are
            ' kept until the final cleanup.
            TxtU = UCase(Names(i))
            If InStr(TxtU, "C_") Then
                GetScriptConstantName(TxtU, NewName)
                If NewName = "" Then
                    Num = Num & " , " & TxtU
                Else
                    Num = Num & " , " & NewName
                End If
            ElseIf InStr(TxtU, "A_") Then
                GetScriptECUAddrName(TxtU, NewName)
                If NewName = "" Then
                    Num = Num & " , " & TxtU
                Else
                    Num = Num & " , " & NewName
                End If
            Else
                Num = Num & " , " & TxtU
            End If
        Next
        ' Items are joined as " , x", so the leading comma is removed afterwards. For example,
        ' with C_X = 0x1234, "10, c_x(u16)" becomes "10 , 12 , 34".
        Num = Num.Replace("  ", " ") : Num = Trim(Num)

        If Mid(Num, 1, 1) = "," Then
            Src = Trim(Mid(Num, 2))
        Else
            Src = Num
        End If

    End Sub
    '===================================================================================================================================================================
    Private Sub GetScriptConstantName(ByVal N As String, ByRef VStr As String)
        Dim sName As String = ""
        Dim boFind As Boolean
        Dim value, iLast, i, DL As Integer
        Dim TxtU As String

        TxtU = Trim(UCase(N)) : boFind = False

        ' ScriptConstantName must already be allocated, because UBound fails on an unset array.
        iLast = UBound(ScriptConstantName)
        ' Strips the (U8)/(U16)/(U24)/(U32) suffix from TxtU and sets the byte width before the
        ' name comparison. A bare name defaults to 8 bits.
        GetBitLength(TxtU, DL)

        value = 0
        For i = 0 To iLast
            sName = ScriptConstantName(i)
            ' The first empty slot ends the table, so later entries are never searched.
            If sName = "" Then value = 0 : boFind = False : Exit For
            If TxtU = sName Then
                value = ScriptConstantVal(i) : boFind = True : Exit For
            End If
        Next

        If boFind Then
            ' The lookup returns VStr="" when no name matched. ReplaceNoMathConstant tests for
            ' that empty string and keeps the original item instead.
            sName = value.ToString("X8") : VStr = BreakBytebyComma(value, DL)
        Else
            VStr = ""
        End If

    End Sub
    '===================================================================================================================================================================
    Private Sub GetScriptECUAddrName(ByVal N As String, ByRef VStr As String)
        Dim sName As String = ""
        Dim boFind As Boolean
        Dim value, iLast, i, DL As Integer
        Dim TxtU As String

        TxtU = Trim(UCase(N)) : boFind = False

        ' Same lookup as GetScriptConstantName, but against the ECU address tables.
        iLast = UBound(ScriptECUAddrName)
        GetBitLength(TxtU, DL)

        value = 0
        For i = 0 To iLast
            sName = ScriptECUAddrName(i)
            If sName = "" Then value = 0 : boFind = False : Exit For
            If TxtU = sName Then
                value = ScriptECUAddrVal(i) : boFind = True : Exit For
            End If
        Next

        If boFind Then
            sName = value.ToString("X8") : VStr = BreakBytebyComma(value, DL)
        Else
            VStr = ""
        End If

    End Sub
    '===================================================================================================================================================================
    Private Sub GetBitLength(ByRef N As String, ByRef DL As Integer)
        Dim TxtU As String
        Dim iPos As Integer

        ' Removes spaces inside the parentheses so forms like "( U16 )" are recognized too. N is
        ' rewritten in place without the suffix.
        N = N.Replace("( ", "(") : N = N.Replace("( ", "(") : N = N.Replace(" )", ")") : N = N.Replace(" )", ")")

        TxtU = Trim(N)
        iPos = InStr(TxtU, "(U16)")
        If iPos Then DL = 16 : N = Trim(TxtU.Replace("(U16)", "")) : Exit Sub
        iPos = InStr(TxtU, "(U24)")
        If iPos Then DL = 24 : N = Trim(TxtU.Replace("(U24)", "")) : Exit Sub
        iPos = InStr(TxtU, "(U32)")
        If iPos Then DL = 32 : N = Trim(TxtU.Replace("(U32)", "")) : Exit Sub
        ' Any other suffix is left in the name, and the width defaults to 8 bits.
        DL = 8 : N = Trim(TxtU.Replace("(U8)", ""))
    End Sub
    '===================================================================================================================================================================
    Private Function BreakBytebyComma(ByVal VInt As Integer, ByVal DL As Integer) As String
        Dim sVar As String = ""
        Dim value As String

        ' X8 always yields eight hex digits, so Mid offsets 1, 3, 5 and 7 select bytes from most
        ' to least significant. Negative values appear in two's complement.
        value = VInt.ToString("X8")

        ' Takes the low DL/8 bytes, most significant first. For example, 0x1234 with DL=16 gives
        ' "12 , 34", and with DL=8 gives "34". A DL below 8 returns "".
        If DL >= 8 Then sVar = Mid(value, 7, 2)
        If DL >= 16 Then sVar = Mid(value, 5, 2) & " , " & sVar
        If DL >= 24 Then sVar = Mid(value, 3, 2) & " , " & sVar
        If DL = 32 Then sVar = Mid(value, 1, 2) & " , " & sVar

        Return sVar
    End Function
    '===================================================================================================================================================================
    Private Sub RichTextBox_Result_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RichTextBox_Result.KeyPress
        'to enable "Copy", pressing Ctrl+C
        If Control.ModifierKeys = Keys.Control AndAlso e.KeyChar = Convert.ToChar(3) Then
            RichTextBox_Result.Copy()
        End If
    End Sub
    '===================================================================================================================================================================
    Private Sub RichTextBox_Result_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RichTextBox_Result.MouseDoubleClick
        ' A double-click selects the whole result so it can be copied in one step.
        RichTextBox_Result.SelectAll()
        RichTextBox_Result.Focus()
    End Sub
    'Option to get the Response Pending Value from outside configurable 
    '===================================================================================================================================================================
    Private Sub CB_ReqCorrRxRespPendWaitTimeExt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_ReqCorrRxRespPendWaitTimeExt.CheckedChanged

        ' Switches the shared response-pending wait time in UDS_Data_Layer between its extended
        ' and standard values.
        If (CB_ReqCorrRxRespPendWaitTimeExt.Checked = True) Then
            UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTime = UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTimeExt
        Else
            UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTime = UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTimeStd
        End If
    End Sub
    '===================================================================================================================================================================
    Private Sub btnScriptAbort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnScriptAbort.Click
        ' Clearing the flag is the abort signal. DoEvents lets pending window messages run right
        ' away.
        boScriptActive = False
        Application.DoEvents()
    End Sub
    '===================================================================================================================================================================
    Private Sub btnScriptAbort_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScriptAbort.MouseDown
        ' Handling MouseDown as well sets the flag as soon as the button is pressed, before Click
        ' fires.
        boScriptActive = False
        Application.DoEvents()
    End Sub
    '===================================================================================================================================================================
    Private Sub BTN_Save_MessToClipboard_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BTN_Save_MessToClipboard.MouseDown
        'Copy the text in the Display
        CopyDisplayToClipboard()
    End Sub
    '===================================================================================================================================================================
    Private Sub CopyDisplayToClipboard()
        Dim i As Integer
        Dim strTemp As String = ""

        ' Rebuilds the text line by line, so every line ends with CRLF, including the last one.
        For i = 0 To (RichTextBox_Result.Lines.Length - 1)
            strTemp += (RichTextBox_Result.Lines(i) & vbCrLf)
        Next
        ' Clipboard.SetText rejects an empty string, so an empty display is not copied.
        If strTemp <> "" Then
            Clipboard.SetText(strTemp, TextDataFormat.UnicodeText)
        End If
    End Sub
    '===================================================================================================================================================================
    Private Sub BTN_Clear_Mess1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BTN_Clear_Mess1.MouseDown
        'Clear the content
        RichTextBox_Result.Text = ""
    End Sub
    '===================================================================================================================================================================
End Class
