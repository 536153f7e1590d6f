<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formXferWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formXferWindow))
        Me.richtxtboxDisplay = New System.Windows.Forms.RichTextBox()
        Me.BTN_Save_MessToClipboard = New System.Windows.Forms.Button()
        Me.BTN_Clear_Mess1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'richtxtboxDisplay
        '
        Me.richtxtboxDisplay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.richtxtboxDisplay.BackColor = System.Drawing.Color.WhiteSmoke
        Me.richtxtboxDisplay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.richtxtboxDisplay.CausesValidation = False
        Me.richtxtboxDisplay.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.richtxtboxDisplay.Location = New System.Drawing.Point(23, 14)
        Me.richtxtboxDisplay.Name = "richtxtboxDisplay"
        Me.richtxtboxDisplay.ReadOnly = True
        Me.richtxtboxDisplay.Size = New System.Drawing.Size(577, 483)
        Me.richtxtboxDisplay.TabIndex = 11
        Me.richtxtboxDisplay.Text = ""
        '
        'BTN_Save_MessToClipboard
        '
        Me.BTN_Save_MessToClipboard.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BTN_Save_MessToClipboard.BackColor = System.Drawing.Color.DarkGray
        Me.BTN_Save_MessToClipboard.Font = New System.Drawing.Font("Times New Roman", 8.25!)
        Me.BTN_Save_MessToClipboard.ForeColor = System.Drawing.Color.Black
        Me.BTN_Save_MessToClipboard.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.BTN_Save_MessToClipboard.Location = New System.Drawing.Point(329, 513)
        Me.BTN_Save_MessToClipboard.Name = "BTN_Save_MessToClipboard"
        Me.BTN_Save_MessToClipboard.Size = New System.Drawing.Size(145, 25)
        Me.BTN_Save_MessToClipboard.TabIndex = 35
        Me.BTN_Save_MessToClipboard.Text = "Copy Display To Clipboard"
        Me.BTN_Save_MessToClipboard.UseVisualStyleBackColor = False
        '
        'BTN_Clear_Mess1
        '
        Me.BTN_Clear_Mess1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BTN_Clear_Mess1.BackColor = System.Drawing.Color.DarkGray
        Me.BTN_Clear_Mess1.Font = New System.Drawing.Font("Times New Roman", 8.25!)
        Me.BTN_Clear_Mess1.ForeColor = System.Drawing.Color.Black
        Me.BTN_Clear_Mess1.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.BTN_Clear_Mess1.Location = New System.Drawing.Point(480, 513)
        Me.BTN_Clear_Mess1.Name = "BTN_Clear_Mess1"
        Me.BTN_Clear_Mess1.Size = New System.Drawing.Size(120, 24)
        Me.BTN_Clear_Mess1.TabIndex = 34
        Me.BTN_Clear_Mess1.Text = "Clear Display"
        Me.BTN_Clear_Mess1.UseVisualStyleBackColor = False
        '
        'formXferWindow
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(612, 550)
        Me.Controls.Add(Me.BTN_Save_MessToClipboard)
        Me.Controls.Add(Me.BTN_Clear_Mess1)
        Me.Controls.Add(Me.richtxtboxDisplay)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "formXferWindow"
        Me.Text = "数据传输状态 Data Transfer Status"
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents richtxtboxDisplay As System.Windows.Forms.RichTextBox
    Public WithEvents BTN_Save_MessToClipboard As System.Windows.Forms.Button
    Public WithEvents BTN_Clear_Mess1 As System.Windows.Forms.Button
End Class
