' Edits a table of fingerprint fields, each row holding a description, a data type, a byte length
' and a data value, and turns it into a comma-separated hex byte string. Rows are loaded from and
' saved to a comma-separated file, or seeded from the brace section of the command template in
' Flash.mFA_sCmdStrUpdateFlashProgDateOEM when no file exists. The editor controls mirror the
' focused row through CopyToItemEdit and write back into it through UpdateSelectedItem. Edits end
' by calling updateCmdStr, which rebuilds the byte string through SortFPDataString and stores it
' back in Flash. A change flag drives the save prompt when the form closes.
Imports System.Convert

Public Class FormFP
    ''' <summary>
    ''' File holding one table row per line, as four comma-separated columns; read at load and
    ''' rewritten in full on save.
    ''' </summary>
    Private Const BLInfoFN As String = "C:\ProgramData\OBRETIX\UDS-2018\Bootloader\FingerPrintSetting.dat"

    ''' <summary>
    ''' Column indexes of the table, used by SortFPDataString; the other methods address the same
    ''' columns with the literals 0 to 3.
    ''' </summary>
    Const nColFieldDesc As Integer = 0
    Const nColDataType As Integer = 1
    Const nColDataLen As Integer = 2
    Const nColData As Integer = 3
    ''' <summary>
    ''' Set by every edit and by lvReset, cleared only by SaveBLInfoSetting; FormFP_FormClosed asks
    ''' to save while it is True.
    ''' </summary>
    Private boFPInfoChange As Boolean = False

    Private Sub FormFP_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim BLinfoFile As System.IO.StreamReader
        Dim sInfoStr As String, sToken() As String
        Dim n As Integer

        ' The folder is created before the file check, so SaveBLInfoSetting can later write there.
        If Dir("C:\ProgramData\OBRETIX\UDS-2018\Bootloader", vbDirectory) = "" Then
            MkDir("C:\ProgramData\OBRETIX\UDS-2018\Bootloader")
        End If

        n = 0
        If Dir(BLInfoFN) = "" Then
            ' With no saved file, the table is rebuilt from the command template and flagged as
            ' changed, so closing offers to save the defaults.
            lvReset()
        Else
            BLinfoFile = New System.IO.StreamReader(BLInfoFN)

            lvFingerPrintData.Items.Clear()
            Do
                sInfoStr = BLinfoFile.ReadLine
                If sInfoStr Is Nothing Then
                    Exit Do
                End If
                ' Each line must split into at least four tokens, one per column, and this is why
                ' a field value cannot itself contain a comma: the saved file joins the columns
                ' with commas.
                sToken = Split(sInfoStr, ",")

                lvFingerPrintData.Items.Add("")
                lvFingerPrintData.Items(n).SubItems.Add("")
                lvFingerPrintData.Items(n).SubItems.Add("")
                lvFingerPrintData.Items(n).SubItems.Add("")

                lvFingerPrintData.Items(n).SubItems(0).Text = sToken(0)
                lvFingerPrintData.Items(n).SubItems(1).Text = sToken(1)
                lvFingerPrintData.Items(n).SubItems(2).Text = sToken(2)
                lvFingerPrintData.Items(n).SubItems(3).Text = sToken(3)
                n = n + 1
            Loop

            BLinfoFile.Close()

            If n > 0 Then
                lvFingerPrintData.Items(0).Selected = True
                lvFingerPrintData.Items(0).Focused = True
            End If
            ' Loads the first row into the editor controls; the command string is refreshed only
            ' after this for both branches.
            CopyToItemEdit()
        End If

        updateCmdStr()
        lblCmdStr.Text = UDS_Data_Layer.Get_FlashProgDateOEMStr()
    End Sub

    Private Sub SaveBLInfoSetting()

        Dim BLFingerPrintInfoFS As System.IO.FileStream
        Dim FPInfoFile As System.IO.StreamWriter
        Dim i As Integer, n As Integer
        Dim sInfoStr As String

        If Dir("C:\ProgramData\OBRETIX\UDS-2018\Bootloader", vbDirectory) = "" Then
            MkDir("C:\ProgramData\OBRETIX\UDS-2018\Bootloader")
        End If
        ' FileMode.Create truncates an existing file, so the table is written in full each time,
        ' never appended.
        BLFingerPrintInfoFS = New System.IO.FileStream(BLInfoFN, System.IO.FileMode.Create)
        FPInfoFile = New System.IO.StreamWriter(BLFingerPrintInfoFS)

        n = lvFingerPrintData.Items.Count
        For i = 1 To n
            sInfoStr = lvFingerPrintData.Items(i - 1).SubItems(0).Text & ","
            sInfoStr = sInfoStr & lvFingerPrintData.Items(i - 1).SubItems(1).Text & ","
            sInfoStr = sInfoStr & lvFingerPrintData.Items(i - 1).SubItems(2).Text & ","
            ' CRLF endings give one row per line, matching the ReadLine loop in FormFP_Load.
            sInfoStr = sInfoStr & lvFingerPrintData.Items(i - 1).SubItems(3).Text & vbCrLf
            FPInfoFile.Write(sInfoStr)
        Next

        FPInfoFile.Close()
        boFPInfoChange = False
    End Sub

    Private Sub CopyToItemEdit()
        Dim item As Integer

        ' Lets pending window messages run before the selection is read.
        Application.DoEvents()

        ' From here any runtime error is skipped silently, so a missing focused item leaves the
        ' editor fields as they were.
        On Error Resume Next
        item = lvFingerPrintData.SelectedItems.Count
        If item = 0 Then
            Exit Sub
        End If

        item = lvFingerPrintData.FocusedItem.Index
        txtFieldDesc.Text = lvFingerPrintData.Items(item).SubItems(0).Text

        With lvFingerPrintData
            ' Type text maps back to a radio button: the numeral button's text, the literal
            ' "ASCII", and anything else, including unknown types, selects the date button.
            Select Case .Items(item).SubItems(1).Text
                Case rbTypeNumeral.Text
                    rbTypeNumeral.Checked = True
                Case "ASCII"
                    rbTypeAscii.Checked = True
                Case Else
                    rbTypeDate.Checked = True
            End Select
            txtByteLength.Text = .Items(item).SubItems(2).Text
            txtData.Text = .Items(item).SubItems(3).Text
        End With
    End Sub
    ''' <summary>
    ''' Inverse of CopyToItemEdit for the row at ItemIdx. The type column stores the radio button
    ''' text for numeral and date but the literal "ASCII", and SortFPDataString matches rows by
    ''' these same strings, so changing a button's text stops saved rows of that type from being
    ''' formatted.
    ''' </summary>
    Private Sub UpdateSelectedItem(ByVal ItemIdx As Integer)
        Dim sData As String

        sData = txtFieldDesc.Text
        lvFingerPrintData.Items(ItemIdx).SubItems(0).Text = sData

        If rbTypeNumeral.Checked Then
            sData = rbTypeNumeral.Text
        ElseIf rbTypeAscii.Checked Then
            sData = "ASCII"
        Else
            sData = rbTypeDate.Text
        End If
        lvFingerPrintData.Items(ItemIdx).SubItems(1).Text = sData

        sData = txtByteLength.Text
        lvFingerPrintData.Items(ItemIdx).SubItems(2).Text = sData

        sData = txtData.Text
        lvFingerPrintData.Items(ItemIdx).SubItems(3).Text = sData
    End Sub

    Private Sub updateCmdStr()
        Dim Str As String

        ' Built first because both branches below display it and Flash receives it unwrapped,
        ' including an "Err:" result.
        Str = SortFPDataString()

        ' When the template has braces, only the part inside them is replaced, so the label shows
        ' the result wrapped in braces; without braces the result stands for the whole command.
        If InStr(Flash.mFA_sCmdStrUpdateFlashProgDateOEM, "{") = 0 Then
            lblFPData.Text = "全指纹命令 Full Cmd:"
            lblFPData.Left = 14
            lblManualEntryStr.Text = Str
        Else
            lblFPData.Text = "指纹资料 FP Data:"
            lblFPData.Left = 32
            lblManualEntryStr.Text = "{" & Str & "}"
        End If
        Flash.mFA_sCmdStrManualEntryFingerPrintOEM = Str

        UDS_Data_Layer.HintUpdateOEMFPCmdStr()
    End Sub

    ''' <summary>
    ''' Builds the fingerprint byte list from the text between { and } in the OEM command template,
    ''' or from the whole template if it has no braces. Each comma token that, without its outer
    ''' spaces, matches a field name becomes that field's hex bytes. Any other token passes through
    ''' without its outer spaces. With mismatched braces, a warning is shown and an "Err:" string is
    ''' returned instead of bytes.
    ''' </summary>
    Private Function SortFPDataString() As String
        Dim ManEnterFD() As String
        Dim ret As String, sToken As String, FieldDesc As String
        Dim ByteLen As Integer, Data As String, DataType As String
        Dim FieldName As String, DataLen As String
        Dim nStartCharIdx As Integer, nEndCharIdx As Integer
        Dim fn As Integer
        Dim nFieldIdx As Integer

        ret = ""

        nStartCharIdx = InStr(Flash.mFA_sCmdStrUpdateFlashProgDateOEM, "{")
        nEndCharIdx = InStr(Flash.mFA_sCmdStrUpdateFlashProgDateOEM, "}")

        If nStartCharIdx = 0 And nEndCharIdx = 0 Then
            sToken = Flash.mFA_sCmdStrUpdateFlashProgDateOEM
        Else
            If nStartCharIdx = 0 Or nEndCharIdx = 0 Or nStartCharIdx > nEndCharIdx Then
                sToken = "错误使用 { } -> " & Flash.mFA_sCmdStrUpdateFlashProgDateOEM & vbCrLf & vbCrLf
                sToken = sToken & "Incorrect use of { } found in -> " & Flash.mFA_sCmdStrUpdateFlashProgDateOEM
                MsgBox(sToken, vbQuestion, "告示 Warning")
                Return "Err: 错误使用 { } - Improper use of { }"
            End If
            ' Only the text strictly between the first "{" and the first "}" is used; a later
            ' brace pair is ignored.
            sToken = Trim(Mid(Flash.mFA_sCmdStrUpdateFlashProgDateOEM, nStartCharIdx + 1, nEndCharIdx - nStartCharIdx - 1))
        End If

        If sToken = "" Then
            Return ret
        End If

        ManEnterFD = sToken.Split(",")
        ' nEndCharIdx is reused here as the last token index, and nStartCharIdx below as the row
        ' index.
        nEndCharIdx = UBound(ManEnterFD)

        fn = lvFingerPrintData.Items.Count - 1
        For nFieldIdx = 0 To nEndCharIdx
            sToken = Trim(ManEnterFD(nFieldIdx))
            FieldDesc = ""
            For nStartCharIdx = 0 To fn
                FieldName = lvFingerPrintData.Items(nStartCharIdx).SubItems(nColFieldDesc).Text
                DataType = lvFingerPrintData.Items(nStartCharIdx).SubItems(nColDataType).Text
                Data = lvFingerPrintData.Items(nStartCharIdx).SubItems(nColData).Text
                DataLen = lvFingerPrintData.Items(nStartCharIdx).SubItems(nColDataLen).Text

                ' Rows are scanned top down and Exit For stops at the first match, so with
                ' duplicate names only the top row counts. An unknown type or a length of 0 leaves
                ' FieldDesc empty, and the token then passes through as plain text.
                If sToken = FieldName Then
                    ' Val gives 0 for a blank or non-numeric length instead of throwing.
                    ByteLen = Val(DataLen)
                    Select Case DataType
                        Case rbTypeNumeral.Text
                            FieldDesc = FieldDesc & formTypeNumeral(ByteLen, Data)
                            Exit For
                        Case "ASCII"
                            FieldDesc = FieldDesc & formTypeAscii(ByteLen, Data)
                            Exit For
                        Case rbTypeDate.Text
                            FieldDesc = FieldDesc & formTypeDate(ByteLen, Data)
                            Exit For
                        Case Else
                            Exit For
                    End Select
                End If
            Next

            ' Every formatter puts a comma before each byte, and unmatched tokens get one here, so
            ' pieces join directly. Example: a row "F1" of numeral type, length 1, data "5" gives
            ' ",05"; a token "AA" with no row gives ",AA"; ret becomes ",05,AA".
            If FieldDesc = "" Then
                ret = ret & "," & sToken
            Else
                ret = ret & FieldDesc
            End If
        Next

        ' Drops the single leading comma from the first piece, so ",05,AA" becomes "05,AA".
        If Mid(ret, 1, 1) = "," Then
            ret = Mid(ret, 2)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Left-pads DataStr with "00" pairs, keeps the last Len*2 characters and splits them into
    ''' comma-prefixed pairs. Example: Len 2, "1A3" gives "00001A3", then "01A3", then ",01,A3".
    ''' Longer data loses its leftmost characters: Len 1 with "1234" gives ",34". Len 0 gives an
    ''' empty string.
    ''' </summary>
    Private Function formTypeNumeral(ByVal Len As Integer, ByVal DataStr As String) As String
        Dim idx As Integer
        Dim tmpStr As String
        Dim FormedStr As String

        tmpStr = ""
        FormedStr = ""
        tmpStr = ""
        For idx = 1 To Len
            tmpStr = tmpStr & "00"
        Next
        tmpStr = tmpStr & DataStr
        tmpStr = Microsoft.VisualBasic.Right(tmpStr, Len * 2)
        FormedStr = ""
        For idx = 1 To Len * 2 Step 2
            FormedStr = FormedStr & "," & Mid(tmpStr, idx, 2)
        Next

        Return FormedStr
    End Function

    ''' <summary>
    ''' Right-pads DataStr with spaces to Len characters, cutting longer text, and writes each
    ''' character's Asc code as two hex digits. Example: Len 3, "AB" gives "AB " and then
    ''' ",41,42,20".
    ''' </summary>
    Private Function formTypeAscii(ByVal Len As Integer, ByVal DataStr As String) As String
        Dim idx As Integer
        Dim tmpStr As String
        Dim FormedStr As String
        Dim code As Byte

        tmpStr = ""
        FormedStr = ""
        tmpStr = ""
        For idx = 1 To Len
            tmpStr = tmpStr & " "
        Next
        tmpStr = DataStr & tmpStr
        tmpStr = Microsoft.VisualBasic.Left(tmpStr, Len)

        FormedStr = ""
        For idx = 1 To Len
            code = Asc(Mid(tmpStr, idx, 1))
            FormedStr = FormedStr & "," & code.ToString("X2")
        Next

        Return FormedStr
    End Function

    ''' <summary>
    ''' With YY, MM and DD all present in the upper-cased pattern, each is replaced by today's date
    ''' as comma-prefixed two-digit pieces and other text is kept, so the output's byte count
    ''' follows the pattern and Len is not used. Otherwise the data is left-padded with spaces to
    ''' Len*2 characters and split into pairs, as in formTypeNumeral.
    ''' </summary>
    Private Function formTypeDate(ByVal Len As Integer, ByVal DataStr As String) As String
        Dim idx As Integer
        Dim tmpStr As String
        Dim FormedStr As String
        Dim dt As DateTime
        Dim YYYY As String, YY As String, MM As String, DD As String

        tmpStr = ""
        FormedStr = ""

        dt = DateTime.Now

        YYYY = dt.Year.ToString
        ' The year's last two digits; month and day are zero-padded to two digits by the Right
        ' calls below.
        YY = Mid(YYYY, 3, 2)
        MM = "00" & dt.Month.ToString
        DD = "00" & dt.Day.ToString

        YYYY = "," & Mid(YYYY, 1, 2) & "," & Mid(YYYY, 3, 2)
        YY = "," & YY
        MM = "," & Microsoft.VisualBasic.Right(MM, 2)
        DD = "," & Microsoft.VisualBasic.Right(DD, 2)

        FormedStr = ""
        DataStr = UCase(DataStr)
        If InStr(DataStr, "YY") <> 0 And InStr(DataStr, "MM") <> 0 And InStr(DataStr, "DD") <> 0 Then
            FormedStr = DataStr
            ' YYYY must be replaced before YY, or each half of it would be taken as a two-digit
            ' year.
            FormedStr = FormedStr.Replace("YYYY", YYYY)
            FormedStr = FormedStr.Replace("YY", YY)
            FormedStr = FormedStr.Replace("MM", MM)
            FormedStr = FormedStr.Replace("DD", DD)
        Else
            tmpStr = ""
            For idx = 1 To Len
                tmpStr = tmpStr & Space(2)
            Next
            tmpStr = tmpStr & DataStr
            tmpStr = Microsoft.VisualBasic.Right(tmpStr, Len * 2)
            FormedStr = ""
            For idx = 1 To Len * 2 Step 2
                FormedStr = FormedStr & "," & Mid(tmpStr, idx, 2)
            Next
        End If

        Return FormedStr
    End Function

    ''' <summary>
    ''' Moves the row by swapping column text rather than the ListViewItem objects. Selection and
    ''' focus follow the row, and the change flag is set only when a swap happens. With no focused
    ''' row nothing moves.
    ''' </summary>
    Private Sub ItemMoveUp()
        Dim t(3) As String
        Dim tn As Integer, fn As Integer

        tn = lvFingerPrintData.Items.Count
        If lvFingerPrintData.FocusedItem Is Nothing Then
            Exit Sub
        End If
        fn = lvFingerPrintData.FocusedItem.Index

        If fn > 0 Then
            t(0) = lvFingerPrintData.Items(fn - 1).SubItems(0).Text
            t(1) = lvFingerPrintData.Items(fn - 1).SubItems(1).Text
            t(2) = lvFingerPrintData.Items(fn - 1).SubItems(2).Text
            t(3) = lvFingerPrintData.Items(fn - 1).SubItems(3).Text

            lvFingerPrintData.Items(fn - 1).SubItems(0).Text = lvFingerPrintData.Items(fn).SubItems(0).Text
            lvFingerPrintData.Items(fn - 1).SubItems(1).Text = lvFingerPrintData.Items(fn).SubItems(1).Text
            lvFingerPrintData.Items(fn - 1).SubItems(2).Text = lvFingerPrintData.Items(fn).SubItems(2).Text
            lvFingerPrintData.Items(fn - 1).SubItems(3).Text = lvFingerPrintData.Items(fn).SubItems(3).Text

            lvFingerPrintData.Items(fn).SubItems(0).Text = t(0)
            lvFingerPrintData.Items(fn).SubItems(1).Text = t(1)
            lvFingerPrintData.Items(fn).SubItems(2).Text = t(2)
            lvFingerPrintData.Items(fn).SubItems(3).Text = t(3)
            lvFingerPrintData.Items(fn - 1).Selected = True
            lvFingerPrintData.Items(fn - 1).Focused = True
            boFPInfoChange = True
        End If
        ' The editor and the command string are refreshed even when nothing moved, since the field
        ' order sets the byte order.
        lvFingerPrintData.Focus()

        CopyToItemEdit()
        updateCmdStr()
    End Sub
    ''' <summary>
    ''' Mirror of ItemMoveUp: swaps the focused row's column text with the row below, and selection
    ''' and focus follow it. tn is the last index, so on the last row nothing moves.
    ''' </summary>
    Private Sub ItemMoveDown()
        Dim t(3) As String
        Dim tn As Integer, fn As Integer

        tn = lvFingerPrintData.Items.Count - 1
        If lvFingerPrintData.FocusedItem Is Nothing Then
            Exit Sub
        End If
        fn = lvFingerPrintData.FocusedItem.Index

        If fn < tn Then
            t(0) = lvFingerPrintData.Items(fn + 1).SubItems(0).Text
            t(1) = lvFingerPrintData.Items(fn + 1).SubItems(1).Text
            t(2) = lvFingerPrintData.Items(fn + 1).SubItems(2).Text
            t(3) = lvFingerPrintData.Items(fn + 1).SubItems(3).Text

            lvFingerPrintData.Items(fn + 1).SubItems(0).Text = lvFingerPrintData.Items(fn).SubItems(0).Text
            lvFingerPrintData.Items(fn + 1).SubItems(1).Text = lvFingerPrintData.Items(fn).SubItems(1).Text
            lvFingerPrintData.Items(fn + 1).SubItems(2).Text = lvFingerPrintData.Items(fn).SubItems(2).Text
            lvFingerPrintData.Items(fn + 1).SubItems(3).Text = lvFingerPrintData.Items(fn).SubItems(3).Text

            lvFingerPrintData.Items(fn).SubItems(0).Text = t(0)
            lvFingerPrintData.Items(fn).SubItems(1).Text = t(1)
            lvFingerPrintData.Items(fn).SubItems(2).Text = t(2)
            lvFingerPrintData.Items(fn).SubItems(3).Text = t(3)
            lvFingerPrintData.Items(fn + 1).Selected = True
            lvFingerPrintData.Items(fn + 1).Focused = True
            boFPInfoChange = True
        End If
        lvFingerPrintData.Focus()

        CopyToItemEdit()
        updateCmdStr()
    End Sub

    Private Sub PrefillFingerPrintField()
        Dim sFormatCmdStr As String
        Dim nStartCharIdx As Integer, nEndCharIdx As Integer, sData As String
        Dim Field() As String
        Dim i As Integer, n As Integer

        sFormatCmdStr = Flash.mFA_sCmdStrUpdateFlashProgDateOEM
        nStartCharIdx = InStr(sFormatCmdStr, "{")
        nEndCharIdx = InStr(sFormatCmdStr, "}")
        ' Nothing is added unless "{" is at position 7 or later and "}" at 9 or later.
        If nStartCharIdx < 7 Or nEndCharIdx < 9 Then
            Exit Sub
        End If

        sFormatCmdStr = Mid(sFormatCmdStr, nStartCharIdx + 1, (nEndCharIdx - nStartCharIdx) - 1)
        Field = sFormatCmdStr.Split(",")

        n = UBound(Field)
        ' Each brace token becomes a row named by it. Tokens containing "DATE" in any case get the
        ' date type, 3 bytes and "YYMMDD"; others get numeral, 1 byte, "0". Items(i) assumes the
        ' list was empty before, as lvReset ensures.
        For i = 0 To n
            sData = Trim(Field(i))

            lvFingerPrintData.Items.Add(sData)
            If InStr(UCase(sData), "DATE") <> 0 Then
                lvFingerPrintData.Items(i).SubItems.Add(rbTypeDate.Text)
                lvFingerPrintData.Items(i).SubItems.Add("3")
                lvFingerPrintData.Items(i).SubItems.Add("YYMMDD")
            Else
                lvFingerPrintData.Items(i).SubItems.Add(rbTypeNumeral.Text)
                lvFingerPrintData.Items(i).SubItems.Add("1")
                lvFingerPrintData.Items(i).SubItems.Add("0")
            End If
        Next
    End Sub

    Private Sub lvReset()
        Dim n As Integer

        lvFingerPrintData.Items.Clear()
        txtFieldDesc.Text = ""
        txtByteLength.Text = "1"
        txtData.Text = "0"
        rbTypeNumeral.Checked = True
        PrefillFingerPrintField()

        n = lvFingerPrintData.Items.Count
        If n > 0 Then
            lvFingerPrintData.Items(0).Selected = True
            lvFingerPrintData.Items(0).Focused = True
        End If
        ' The command string is rebuilt from the new default rows before the editor shows the
        ' first of them.
        updateCmdStr()
        CopyToItemEdit()

        boFPInfoChange = True
    End Sub

    Private Sub lvFingerPrintData_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvFingerPrintData.ItemSelectionChanged
        CopyToItemEdit()
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Dim msg As String
        Dim ans As Integer

        msg = "确认擦掉所有资料?" & vbCrLf & vbCrLf
        msg = msg & "Confirm to erase all data?"
        ans = MsgBox(msg, vbYesNo, "Warning")
        If ans = vbYes Then
            lvReset()
        End If
    End Sub
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveBLInfoSetting()
    End Sub
    ''' <summary>
    ''' Appends a row filled from the current editor values; selection and focus stay where they
    ''' were.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim item As Integer

        item = lvFingerPrintData.Items.Count

        lvFingerPrintData.Items.Add("")
        lvFingerPrintData.Items(item).SubItems.Add("")
        lvFingerPrintData.Items(item).SubItems.Add("")
        lvFingerPrintData.Items(item).SubItems.Add("")

        UpdateSelectedItem(item)
        updateCmdStr()
        boFPInfoChange = True
    End Sub
    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim item As Integer

        If lvFingerPrintData.FocusedItem Is Nothing Then
            Exit Sub
        End If
        item = lvFingerPrintData.FocusedItem.Index
        UpdateSelectedItem(item)
        updateCmdStr()

        boFPInfoChange = True
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim item As Integer, n As Integer

        If lvFingerPrintData.FocusedItem Is Nothing Then
            Exit Sub
        End If
        ' After removal the same index points at the row that followed; past the end it moves back
        ' to the new last row, and on an empty list it becomes -1 and nothing is selected.
        item = lvFingerPrintData.FocusedItem.Index
        If item < 0 Then
            Exit Sub
        End If

        lvFingerPrintData.Items(item).Remove()

        n = lvFingerPrintData.Items.Count - 1
        If item > n Then
            item = n
        End If

        If item >= 0 Then
            lvFingerPrintData.Items(item).Selected = True
            lvFingerPrintData.Items(item).Focused = True
        End If
        lvFingerPrintData.Focus()

        CopyToItemEdit()
        updateCmdStr()

        boFPInfoChange = True
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        ItemMoveUp()
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        ItemMoveDown()
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs after the form has closed, so the prompt offers only Yes or No; the window cannot be
    ''' kept open.
    ''' </summary>
    Private Sub FormFP_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim msg As String, ans As Integer

        If boFPInfoChange = True Then
            msg = "The Finger Print data has been changed, save the changes?" & vbCrLf & vbCrLf
            msg = msg & "﹔指纹数据有改變，保留新改资料？" & vbCrLf & vbCrLf
            ans = MsgBox(msg, vbYesNo, "Reminder 提醒")
            If ans = vbYes Then
                SaveBLInfoSetting()
            End If
        End If
    End Sub

End Class
