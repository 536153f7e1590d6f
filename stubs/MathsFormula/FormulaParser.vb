' Stand-in for the outside library MathsFormula.dll: the formula parser that Form1.FormulaAndBootloader.vb calculation calls.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

''' <summary>
''' Splits an arithmetic formula into two-operand statements in evaluation order. Every function
''' returns 1 on success and 0 on failure.
''' Statement i reads "ResultI = Left Operator Right"; an operand is a decimal number (a leading
''' "-" folded in) or "ResultN" naming an earlier statement. A formula that is a single number gives
''' one statement holding just Left. Operators, from weakest: | then ^ (xor) then &amp; then + -
''' then * /, all left-associative; brackets group; unary - and + are allowed before any operand.
''' </summary>
Public Module MathsFormula

    ' Each field handed back by FormulaParserLib_GetStatement ends in this terminator, the way a C
    ' string buffer does; the caller cuts one character after RTrim.
    Private Const Terminator As Char = ChrW(0)

    Private Structure Statement
        Public LeftOperand As String
        Public RightOperand As String
        Public OperatorSymbol As String
    End Structure

    Private m_Formula As String = Nothing
    Private m_Statements As New List(Of Statement)
    Private m_Parsed As Boolean = False

    ' Parser state for one run over m_Formula.
    Private m_Pos As Integer
    Private m_Out As List(Of Statement)

    ''' <summary>Sets the formula text to check and parse. Returns 0 for Nothing.</summary>
    Public Function FormulaParserLib_SetFormula(ByVal formula As String) As Integer
        m_Statements.Clear()
        m_Parsed = False
        m_Formula = formula
        Return If(formula Is Nothing, 0, 1)
    End Function

    ''' <summary>Checks the syntax of the formula; message tells what is wrong, or "OK".</summary>
    Public Function FormulaParserLib_IsValid(ByRef message As String) As Integer
        Dim list As List(Of Statement) = Nothing
        message = Build(list)
        Return If(list Is Nothing, 0, 1)
    End Function

    ''' <summary>Splits the formula into statements.</summary>
    Public Function FormulaParserLib_Parse() As Integer
        Dim list As List(Of Statement) = Nothing
        Build(list)
        m_Statements.Clear()
        m_Parsed = list IsNot Nothing
        If m_Parsed Then m_Statements.AddRange(list)
        Return If(m_Parsed, 1, 0)
    End Function

    ''' <summary>Gives the number of statements of the parsed formula.</summary>
    Public Function FormulaParserLib_GetStatementNumber(ByRef number As Integer) As Integer
        If Not m_Parsed Then Return 0
        number = m_Statements.Count
        Return 1
    End Function

    ''' <summary>
    ''' Gives statement index: its left and right operands, its operator, its own name "ResultN"
    ''' and its text "ResultN=Left Op Right". Fields that do not apply (right operand and operator
    ''' of a single-number statement) hold only the terminator.
    ''' </summary>
    Public Function FormulaParserLib_GetStatement(ByVal index As Integer, ByRef leftOperand As String,
                                                  ByRef rightOperand As String, ByRef operatorSymbol As String,
                                                  ByRef resultName As String, ByRef statementText As String) As Integer
        If Not m_Parsed OrElse index < 0 OrElse index >= m_Statements.Count Then Return 0
        Dim s As Statement = m_Statements(index)
        Dim name As String = "Result" & index.ToString()
        leftOperand = s.LeftOperand & Terminator
        rightOperand = s.RightOperand & Terminator
        operatorSymbol = s.OperatorSymbol & Terminator
        resultName = name & Terminator
        statementText = name & "=" & s.LeftOperand & s.OperatorSymbol & s.RightOperand & Terminator
        Return 1
    End Function

    ' Parses m_Formula. On success list holds the statements and "OK" is returned; otherwise list
    ' is Nothing and the error message is returned.
    Private Function Build(ByRef list As List(Of Statement)) As String
        list = Nothing
        If m_Formula Is Nothing OrElse m_Formula.Trim().Length = 0 Then Return "Empty formula"
        m_Pos = 0
        m_Out = New List(Of Statement)
        Try
            Dim top As String = ParseBinary(1)
            SkipSpace()
            If m_Pos < m_Formula.Length Then
                If m_Formula(m_Pos) = ")"c Then Throw New FormatException("Unbalanced bracket ')' at position " & (m_Pos + 1).ToString())
                Throw New FormatException("Operator expected at position " & (m_Pos + 1).ToString())
            End If
            ' A formula that is one number still gives one statement to read.
            If m_Out.Count = 0 Then m_Out.Add(New Statement With {.LeftOperand = top, .RightOperand = "", .OperatorSymbol = ""})
            list = m_Out
            Return "OK"
        Catch ex As FormatException
            Return ex.Message
        Finally
            m_Out = Nothing
        End Try
    End Function

    Private Function Precedence(ByVal c As Char) As Integer
        Select Case c
            Case "|"c : Return 1
            Case "^"c : Return 2
            Case "&"c : Return 3
            Case "+"c, "-"c : Return 4
            Case "*"c, "/"c : Return 5
            Case Else : Return 0
        End Select
    End Function

    ' Precedence climbing: returns the operand (number text or "ResultN") holding the value.
    Private Function ParseBinary(ByVal minPrec As Integer) As String
        Dim lhs As String = ParseUnary()
        Do
            SkipSpace()
            If m_Pos >= m_Formula.Length Then Exit Do
            Dim op As Char = m_Formula(m_Pos)
            Dim prec As Integer = Precedence(op)
            If prec = 0 OrElse prec < minPrec Then Exit Do
            m_Pos += 1
            Dim rhs As String = ParseBinary(prec + 1)
            lhs = Emit(lhs, op.ToString(), rhs)
        Loop
        Return lhs
    End Function

    Private Function ParseUnary() As String
        SkipSpace()
        If m_Pos >= m_Formula.Length Then Throw New FormatException("Operand expected at end of formula")
        Dim c As Char = m_Formula(m_Pos)
        If c = "-"c Then
            m_Pos += 1
            Dim operand As String = ParseUnary()
            If operand.StartsWith("Result", StringComparison.Ordinal) Then Return Emit("0", "-", operand)
            Return If(operand.StartsWith("-", StringComparison.Ordinal), operand.Substring(1), "-" & operand)
        ElseIf c = "+"c Then
            m_Pos += 1
            Return ParseUnary()
        ElseIf c = "("c Then
            Dim open As Integer = m_Pos
            m_Pos += 1
            Dim inner As String = ParseBinary(1)
            SkipSpace()
            If m_Pos >= m_Formula.Length OrElse m_Formula(m_Pos) <> ")"c Then
                Throw New FormatException("Unbalanced bracket '(' at position " & (open + 1).ToString())
            End If
            m_Pos += 1
            Return inner
        ElseIf Char.IsDigit(c) OrElse c = "."c Then
            Dim start As Integer = m_Pos
            Dim digits As Integer = 0, points As Integer = 0
            While m_Pos < m_Formula.Length AndAlso (Char.IsDigit(m_Formula(m_Pos)) OrElse m_Formula(m_Pos) = "."c)
                If m_Formula(m_Pos) = "."c Then points += 1 Else digits += 1
                m_Pos += 1
            End While
            If digits = 0 OrElse points > 1 Then
                Throw New FormatException("Bad number '" & m_Formula.Substring(start, m_Pos - start) & "' at position " & (start + 1).ToString())
            End If
            Return m_Formula.Substring(start, m_Pos - start)
        ElseIf c = ")"c Then
            Throw New FormatException("Operand expected before ')' at position " & (m_Pos + 1).ToString())
        ElseIf Precedence(c) > 0 Then
            Throw New FormatException("Operand expected before '" & c & "' at position " & (m_Pos + 1).ToString())
        Else
            Throw New FormatException("Unexpected character '" & c & "' at position " & (m_Pos + 1).ToString())
        End If
    End Function

    Private Function Emit(ByVal lhs As String, ByVal op As String, ByVal rhs As String) As String
        m_Out.Add(New Statement With {.LeftOperand = lhs, .RightOperand = rhs, .OperatorSymbol = op})
        Return "Result" & (m_Out.Count - 1).ToString()
    End Function

    Private Sub SkipSpace()
        While m_Pos < m_Formula.Length AndAlso Char.IsWhiteSpace(m_Formula(m_Pos))
            m_Pos += 1
        End While
    End Sub

End Module
