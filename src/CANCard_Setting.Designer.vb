<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CANCard_Setting
    Inherits System.Windows.Forms.Form

    Friend WithEvents CB_SamplingPoint As System.Windows.Forms.ComboBox
    Friend WithEvents CB_SJW As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Try

            Catch ex As Exception
                System.Windows.Forms.Application.DoEvents()
            End Try
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.btn_hardwareScan = New System.Windows.Forms.Button
        Me.CB_Hardware = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.CB_Baudrate = New System.Windows.Forms.ComboBox
        Me.Label81 = New System.Windows.Forms.Label
        Me.CB_SamplingPoint = New System.Windows.Forms.ComboBox
        Me.CB_SJW = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(328, 96)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(134, 20)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'btn_hardwareScan
        '
        Me.btn_hardwareScan.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_hardwareScan.Location = New System.Drawing.Point(328, 43)
        Me.btn_hardwareScan.Name = "btn_hardwareScan"
        Me.btn_hardwareScan.Size = New System.Drawing.Size(134, 22)
        Me.btn_hardwareScan.TabIndex = 12
        Me.btn_hardwareScan.Text = "Rescan Hardware"
        '
        'CB_Hardware
        '
        Me.CB_Hardware.Location = New System.Drawing.Point(84, 12)
        Me.CB_Hardware.Name = "CB_Hardware"
        Me.CB_Hardware.Size = New System.Drawing.Size(378, 22)
        Me.CB_Hardware.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 14)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Hardware:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CB_Baudrate
        '
        Me.CB_Baudrate.Items.AddRange(New Object() {"50K", "62K", "83K", "100K", "125K", "250K", "500K", "1M"})
        Me.CB_Baudrate.Location = New System.Drawing.Point(84, 40)
        Me.CB_Baudrate.Name = "CB_Baudrate"
        Me.CB_Baudrate.Size = New System.Drawing.Size(160, 22)
        Me.CB_Baudrate.TabIndex = 9
        '
        'Label81
        '
        Me.Label81.Location = New System.Drawing.Point(13, 43)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(65, 19)
        Me.Label81.TabIndex = 8
        Me.Label81.Text = "Baudrate:"
        Me.Label81.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CB_SamplingPoint
        ' 
        Me.CB_SamplingPoint.Items.AddRange(New Object() {"50%", "56.3%", "62.5%", "68.8%", "75%", "81.3%", "87.5%"})
        Me.CB_SamplingPoint.Location = New System.Drawing.Point(84, 68)
        Me.CB_SamplingPoint.Name = "CB_SamplingPoint"
        Me.CB_SamplingPoint.Size = New System.Drawing.Size(160, 22)
        Me.CB_SamplingPoint.TabIndex = 13
        '
        'CB_SJW
        '
        Me.CB_SJW.Items.AddRange(New Object() {"1", "2", "3", "4"})
        Me.CB_SJW.Location = New System.Drawing.Point(84, 96)
        Me.CB_SJW.Name = "CB_SJW"
        Me.CB_SJW.Size = New System.Drawing.Size(160, 22)
        Me.CB_SJW.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(-2, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 19)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Sampling Point:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(13, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 19)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "SJW:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CANCard_Setting
        '
        Me.AcceptButton = Me.OK_Button
        Me.ClientSize = New System.Drawing.Size(474, 142)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CB_SJW)
        Me.Controls.Add(Me.CB_SamplingPoint)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.btn_hardwareScan)
        Me.Controls.Add(Me.CB_Hardware)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CB_Baudrate)
        Me.Controls.Add(Me.Label81)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CANCard_Setting"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Hardware Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents btn_hardwareScan As System.Windows.Forms.Button
    Friend WithEvents CB_Hardware As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CB_Baudrate As System.Windows.Forms.ComboBox
    Friend WithEvents Label81 As System.Windows.Forms.Label

End Class
