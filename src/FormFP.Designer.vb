<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFP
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormFP))
        Me.lvFingerPrintData = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.gbItemData = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rbTypeDate = New System.Windows.Forms.RadioButton()
        Me.rbTypeAscii = New System.Windows.Forms.RadioButton()
        Me.rbTypeNumeral = New System.Windows.Forms.RadioButton()
        Me.txtData = New System.Windows.Forms.TextBox()
        Me.txtByteLength = New System.Windows.Forms.TextBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.txtFieldDesc = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblCmdStr = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.lblManualEntryStr = New System.Windows.Forms.Label()
        Me.lblFPData = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.gbItemData.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvFingerPrintData
        '
        Me.lvFingerPrintData.BackColor = System.Drawing.Color.AntiqueWhite
        Me.lvFingerPrintData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvFingerPrintData.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        resources.ApplyResources(Me.lvFingerPrintData, "lvFingerPrintData")
        Me.lvFingerPrintData.FullRowSelect = True
        Me.lvFingerPrintData.GridLines = True
        Me.lvFingerPrintData.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {CType(resources.GetObject("lvFingerPrintData.Groups"), System.Windows.Forms.ListViewGroup), CType(resources.GetObject("lvFingerPrintData.Groups1"), System.Windows.Forms.ListViewGroup)})
        Me.lvFingerPrintData.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvFingerPrintData.HideSelection = False
        Me.lvFingerPrintData.MultiSelect = False
        Me.lvFingerPrintData.Name = "lvFingerPrintData"
        Me.lvFingerPrintData.UseCompatibleStateImageBehavior = False
        Me.lvFingerPrintData.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'gbItemData
        '
        Me.gbItemData.BackColor = System.Drawing.Color.LightGray
        Me.gbItemData.Controls.Add(Me.Panel1)
        Me.gbItemData.Controls.Add(Me.txtData)
        Me.gbItemData.Controls.Add(Me.txtByteLength)
        Me.gbItemData.Controls.Add(Me.btnAdd)
        Me.gbItemData.Controls.Add(Me.btnUpdate)
        Me.gbItemData.Controls.Add(Me.txtFieldDesc)
        Me.gbItemData.Controls.Add(Me.Label4)
        Me.gbItemData.Controls.Add(Me.Label1)
        Me.gbItemData.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.gbItemData, "gbItemData")
        Me.gbItemData.Name = "gbItemData"
        Me.gbItemData.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.rbTypeDate)
        Me.Panel1.Controls.Add(Me.rbTypeAscii)
        Me.Panel1.Controls.Add(Me.rbTypeNumeral)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'rbTypeDate
        '
        resources.ApplyResources(Me.rbTypeDate, "rbTypeDate")
        Me.rbTypeDate.Name = "rbTypeDate"
        Me.rbTypeDate.UseVisualStyleBackColor = True
        '
        'rbTypeAscii
        '
        resources.ApplyResources(Me.rbTypeAscii, "rbTypeAscii")
        Me.rbTypeAscii.Name = "rbTypeAscii"
        Me.rbTypeAscii.UseVisualStyleBackColor = True
        '
        'rbTypeNumeral
        '
        resources.ApplyResources(Me.rbTypeNumeral, "rbTypeNumeral")
        Me.rbTypeNumeral.Checked = True
        Me.rbTypeNumeral.Name = "rbTypeNumeral"
        Me.rbTypeNumeral.TabStop = True
        Me.rbTypeNumeral.UseVisualStyleBackColor = True
        '
        'txtData
        '
        resources.ApplyResources(Me.txtData, "txtData")
        Me.txtData.Name = "txtData"
        '
        'txtByteLength
        '
        resources.ApplyResources(Me.txtByteLength, "txtByteLength")
        Me.txtByteLength.Name = "txtByteLength"
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.ForeColor = System.Drawing.Color.DarkGreen
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        resources.ApplyResources(Me.btnUpdate, "btnUpdate")
        Me.btnUpdate.ForeColor = System.Drawing.Color.DarkGreen
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'txtFieldDesc
        '
        resources.ApplyResources(Me.txtFieldDesc, "txtFieldDesc")
        Me.txtFieldDesc.Name = "txtFieldDesc"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'lblCmdStr
        '
        resources.ApplyResources(Me.lblCmdStr, "lblCmdStr")
        Me.lblCmdStr.Name = "lblCmdStr"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label5.Name = "Label5"
        '
        'btnDown
        '
        Me.btnDown.BackgroundImage = My.Resources.Resources.FPArrowDown
        resources.ApplyResources(Me.btnDown, "btnDown")
        Me.btnDown.FlatAppearance.BorderSize = 0
        Me.btnDown.Name = "btnDown"
        Me.btnDown.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.ForeColor = System.Drawing.Color.DarkGreen
        Me.btnSave.Name = "btnSave"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        resources.ApplyResources(Me.btnRemove, "btnRemove")
        Me.btnRemove.BackgroundImage = My.Resources.Resources.FPCut
        Me.btnRemove.FlatAppearance.BorderSize = 0
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        resources.ApplyResources(Me.btnClear, "btnClear")
        Me.btnClear.ForeColor = System.Drawing.Color.DarkRed
        Me.btnClear.Name = "btnClear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnUp
        '
        resources.ApplyResources(Me.btnUp, "btnUp")
        Me.btnUp.BackgroundImage = My.Resources.Resources.FPArrowUp
        Me.btnUp.FlatAppearance.BorderSize = 0
        Me.btnUp.Name = "btnUp"
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'lblManualEntryStr
        '
        resources.ApplyResources(Me.lblManualEntryStr, "lblManualEntryStr")
        Me.lblManualEntryStr.Name = "lblManualEntryStr"
        '
        'lblFPData
        '
        resources.ApplyResources(Me.lblFPData, "lblFPData")
        Me.lblFPData.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblFPData.Name = "lblFPData"
        Me.lblFPData.UseCompatibleTextRendering = True
        '
        'btnExit
        '
        resources.ApplyResources(Me.btnExit, "btnExit")
        Me.btnExit.ForeColor = System.Drawing.Color.DarkRed
        Me.btnExit.Name = "btnExit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'FormFP
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.lblFPData)
        Me.Controls.Add(Me.lblManualEntryStr)
        Me.Controls.Add(Me.btnDown)
        Me.Controls.Add(Me.btnUp)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.lblCmdStr)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.gbItemData)
        Me.Controls.Add(Me.lvFingerPrintData)
        Me.Name = "FormFP"
        Me.gbItemData.ResumeLayout(False)
        Me.gbItemData.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvFingerPrintData As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents gbItemData As System.Windows.Forms.GroupBox
    Friend WithEvents txtData As System.Windows.Forms.TextBox
    Friend WithEvents txtByteLength As System.Windows.Forms.TextBox
    Friend WithEvents rbTypeDate As System.Windows.Forms.RadioButton
    Friend WithEvents rbTypeAscii As System.Windows.Forms.RadioButton
    Friend WithEvents rbTypeNumeral As System.Windows.Forms.RadioButton
    Friend WithEvents txtFieldDesc As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblCmdStr As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lblManualEntryStr As System.Windows.Forms.Label
    Friend WithEvents lblFPData As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnExit As System.Windows.Forms.Button
End Class
