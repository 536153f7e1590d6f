<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lb_ProductName As System.Windows.Forms.Label
    Friend WithEvents lb_Serial As System.Windows.Forms.Label
    Friend WithEvents lb_EAN As System.Windows.Forms.Label
    Friend WithEvents lb_Version As System.Windows.Forms.Label
    Friend WithEvents lb_Copyright As System.Windows.Forms.Label
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutBox))
        Me.lb_ProductName = New System.Windows.Forms.Label()
        Me.lb_Serial = New System.Windows.Forms.Label()
        Me.lb_EAN = New System.Windows.Forms.Label()
        Me.lb_Version = New System.Windows.Forms.Label()
        Me.lb_Copyright = New System.Windows.Forms.Label()
        Me.btn_ok = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lb_ProductName
        '
        Me.lb_ProductName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_ProductName.Location = New System.Drawing.Point(8, 8)
        Me.lb_ProductName.Name = "lb_ProductName"
        Me.lb_ProductName.Size = New System.Drawing.Size(248, 24)
        Me.lb_ProductName.TabIndex = 0
        Me.lb_ProductName.Text = "OBRETIX UDS CAN Ultilities"
        Me.lb_ProductName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lb_Serial
        '
        Me.lb_Serial.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_Serial.Location = New System.Drawing.Point(16, 40)
        Me.lb_Serial.Name = "lb_Serial"
        Me.lb_Serial.Size = New System.Drawing.Size(240, 23)
        Me.lb_Serial.TabIndex = 1
        Me.lb_Serial.Text = "Serial: "
        Me.lb_Serial.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lb_EAN
        '
        Me.lb_EAN.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_EAN.Location = New System.Drawing.Point(16, 72)
        Me.lb_EAN.Name = "lb_EAN"
        Me.lb_EAN.Size = New System.Drawing.Size(240, 23)
        Me.lb_EAN.TabIndex = 2
        Me.lb_EAN.Text = "EAN: "
        Me.lb_EAN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lb_Version
        '
        Me.lb_Version.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_Version.Location = New System.Drawing.Point(16, 104)
        Me.lb_Version.Name = "lb_Version"
        Me.lb_Version.Size = New System.Drawing.Size(240, 23)
        Me.lb_Version.TabIndex = 3
        Me.lb_Version.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lb_Copyright
        '
        Me.lb_Copyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_Copyright.Location = New System.Drawing.Point(16, 131)
        Me.lb_Copyright.Name = "lb_Copyright"
        Me.lb_Copyright.Size = New System.Drawing.Size(240, 23)
        Me.lb_Copyright.TabIndex = 4
        Me.lb_Copyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_ok
        '
        Me.btn_ok.Location = New System.Drawing.Point(386, 400)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(75, 23)
        Me.btn_ok.TabIndex = 5
        Me.btn_ok.Text = "OK"
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Font = New System.Drawing.Font("Microsoft JhengHei", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 168)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(449, 226)
        Me.Label2.TabIndex = 6
        '
        'AboutBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(473, 429)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.lb_Copyright)
        Me.Controls.Add(Me.lb_Serial)
        Me.Controls.Add(Me.lb_ProductName)
        Me.Controls.Add(Me.lb_EAN)
        Me.Controls.Add(Me.lb_Version)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AboutBox"
        Me.Text = "AboutBox"
        Me.ResumeLayout(False)

    End Sub

End Class
