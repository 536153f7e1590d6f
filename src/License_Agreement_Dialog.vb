''' <summary>
''' Shows the license text from an RTF file in the program's root directory and reports the user's
''' answer through DialogResult. If the file is missing, the load handler warns and closes the
''' dialog at once, so ShowDialog returns Cancel.
''' </summary>
Public Class License_Agreement_Dialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub License_Agreement_Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The path joins Form1.RootDir with a fixed file name, so the file must sit directly in
        ' that directory.
        Dim str As String = Form1.RootDir + IO.Path.DirectorySeparatorChar + "EULA Full 101101 General.rtf"

        Me.Text = "End User License Agreement"

        If System.IO.File.Exists(str) = True Then
            RichTextBox1.LoadFile(str)
        Else
            str = "End User License Agreement not found on your computer" + vbNewLine + vbNewLine + _
            "Please reinstall this program or contact Solnolor at www.solnolor-hk.example for details"

            MsgBox(str, MsgBoxStyle.Critical, "Information")
            Me.Close()
        End If
    End Sub
End Class
