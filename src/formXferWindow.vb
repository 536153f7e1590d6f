''' <summary>
''' Shows diagnostic text in a monospaced rich text box and lets the user copy or clear it. Other
''' code appends lines through DisplayStr, and the buttons, Ctrl+C and double-click all act on the
''' same box.
''' </summary>
Public Class formXferWindow

    Private Sub FormXferWindow_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        richtxtboxDisplay.Font = New Font("Courier New", 9, FontStyle.Regular, _
                        GraphicsUnit.Point, Convert.ToByte(0)) 'Source Font Reset

    End Sub
    Sub DisplayStr(ByVal T As String) 'Diagnostic Display


        ' Each message gets its own CR LF line end, and DoEvents lets the box repaint while a long
        ' loop on the UI thread keeps calling this.
        richtxtboxDisplay.AppendText(T & vbCr & vbLf)

        Application.DoEvents()

    End Sub

    Private Sub BTN_Save_MessToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Save_MessToClipboard.Click
        Dim IntCount As Integer
        Dim strCopytext As String = ""

        ' Rebuilds the text line by line with CR LF endings; an empty box gives an empty string,
        ' so nothing is sent to the clipboard.
        For IntCount = 0 To richtxtboxDisplay.Lines.Length - 1
            strCopytext = strCopytext & richtxtboxDisplay.Lines(IntCount) & vbCr & vbLf
        Next

        If strCopytext <> "" Then
            Clipboard.SetText(strCopytext, TextDataFormat.UnicodeText)
        End If


    End Sub

    Private Sub BTN_Clear_Mess1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Clear_Mess1.Click

        richtxtboxDisplay.Clear()

    End Sub

    Private Sub richtxtboxDisplay_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles richtxtboxDisplay.KeyPress
        ' Keys.C is 67, and 67 minus 64 gives 3, the character KeyPress reports for Ctrl+C;
        ' ModifierKeys must be exactly Control, so Ctrl+Shift+C is ignored.
        If (Control.ModifierKeys = Keys.Control) AndAlso (e.KeyChar = Convert.ToChar(Keys.C - 64)) Then
            richtxtboxDisplay.Copy()
        End If

    End Sub


    Private Sub richtxtboxDisplay_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles richtxtboxDisplay.MouseDoubleClick
        ' Double-click selects the whole log so it can be copied in one step.
        richtxtboxDisplay.SelectAll()
        richtxtboxDisplay.Focus()

    End Sub

End Class
