' Edits, stores and launches an ECU flashing command sequence held in a TreeView of eight fixed
' top-level nodes: index 0 is Startup, 1 to 6 are Data Tab0 to Tab5, and 7 is Ending. Each node
' holds command texts picked from the listboxCmdList palette. The load and save methods translate
' between that tree and an .fcs text file of "header=command" lines, while boCmdDataChange records
' unsaved edits so that closing can offer to save. Every load first rebuilds the empty tabs
' through Form2_tvBootLoaderReset, then appends nodes in file order. Running copies each tab's
' title and command texts into two arrays, passes them to Form1.frm1_vInitAutoCmdBuffer and
' enables Form1.TimerDownloadOp.
Option Explicit On

Imports System.IO

Public Class Form2

    ''' <summary>
    ''' Form2_boCmdSeqFileCheck accepts a file when any line equals this whole string. When the
    ''' loader later splits that line on "=", its header "%FileType" matches no tab case, so the
    ''' line adds no node.
    ''' </summary>
    Public Const CmdFileTypeID = "%FileType=OBRETIX ECU Flashing- List Tree Command Sequence"
    Public Const CmdECUColdReset = "ECU Cold Reset : 硬件复位"
    Public Const CmdECUSelectTargetID = "Select Target ECU ID : 选用物理寻址"
    Public Const CmdECUSelectBroadcastID = "Select Broadcast ID : 选用功能寻址"
    Public Const CmdDefaultSession = "Default Session : 进入默认诊断会话"
    Public Const CmdExtendedSession = "Extended Session : 进入扩展诊断会话"
    Public Const CmdSupplierSession = "Supplier Session : 进入供应商诊断会话"
    Public Const CmdExtSecurityAccess = "Security Access-Ext. Session : 扩展诊断会话安全访问"
    Public Const CmdDisableDTC = "Disable DTC : 诊断故障码设置控制请求:关闭"
    Public Const CmdEnableDTC = "Enable DTC : 诊断故障码设置控制请求:启动"
    Public Const CmdStopComm = "Stop Communication : 通讯控制请求:禁止接收和发送"
    Public Const CmdStartComm = "Start Communication : 通讯控制请求:启动接收和发送"
    Public Const CmdBlankCheck = "Blank Check : 检验内存空白"
    Public Const CmdEraseMemory = "Erase Memory : 擦除全体内存"
    Public Const CmdEraseMemoryEachSeg = "Erase Each Segment Memory: 擦除每个分节内存"
    Public Const CmdCheckPreCond = "Check Pre-Condition : 检验刷写安全条件"
    Public Const CmdProgramSession = "Programming Session : 进入编程诊断会话"
    Public Const CmdProgSecurityAccess = "Security Access-Prog. Session : 编程诊断安全访问"
    Public Const CmdDownLoadDataCRCCheck = "Download + Seg CRC Check) : 下载数据(包含分段CRC校验和)"
    Public Const CmdDownLoadDataNoCRCCheck = "Download - No CRC Check : 下载数据(不含CRC校验和)"
    Public Const CmdCheckTabPageTotalCRC = "Check Tab Page Total CRC : 检验签页总CRC校验和"
    Public Const CmdCheckIntegrity = "Check Integrity : 检验刷写可靠性"
    Public Const CmdCheckDependency = "Check Dependency: 检验应用程序有效性"
    Public Const CmdDateCodeSupplier = "Supplier Program Data : 供应商写入数据(指纹)"
    Public Const CmdDateCodeOEM = "OEM Program Data : 主机厂写入数据(指纹)"
    Public Const CmdReadBLVer = "Get Bootloader Version : 检查刷写软件版本号"
    Public Const CmdReadHardwareVerNum = "Read Hardware Version Number 读取下位机硬件版本号"
    Public Const CmdReadSoftwareVerNum = "Read Software Version Number 读取下位机软件版本号"
    Public Const CmdReadOEMProgramDateCode = "Get OEM Date Code : 查询主机厂写入数据(指纹)"
    Public Const CmdWaitConfirmToContinue = "Confirm to contiue : 确认继续下个指令"
    Public Const CmdReqCorrRxRespPendStd = "RCRRP Standard Time : 请求正确接收-响应待处理标准时间"
    Public Const CmdReqCorrRxRespPendExt = "RCRRP Extention Time : 请求正确接收-响应待处理扩长时间"
    Public Const CmdOBAFSReadCurrentDTC = "Read Current DTC : 读取当前诊断故障码"
    Public Const CmdOBAFSReadAllDTC = "Read All DTC : 读取所有诊断故障码"
    Public Const CmdOBAFSClearDTC = "Clear DTC : 清除诊断故障码"
    Public Const CmdWait100ms = "Wait 100ms : 等候100毫秒"
    Public Const CmdWait500ms = "Wait 500ms : 等候500毫秒"
    Public Const CmdWait1Sec = "Wait 1 sec : 等候1秒"
    Public Const CmdWait2Sec = "Wait 2 sec : 等候2秒"
    Public Const CmdWait3Sec = "Wait 3 sec : 等候3秒"
    Public Const CmdWait4Sec = "Wait 4 sec : 等候4秒"
    Public Const CmdWait5Sec = "Wait 5 sec : 等候5秒"

    ''' <summary>
    ''' This flag is True after any tab reset, reorder, removal, copy or check change. It is False
    ''' after a save, after the remembered file is reloaded at start, and at the end of Form2_Load.
    ''' Form2_FormClosed asks to save only while it is True.
    ''' </summary>
    Dim boCmdDataChange As Boolean = False

    'Bootloader Command Buffer
    Public Const nTreeViewSize As Integer = 8
    ''' <summary>
    ''' VB bounds are inclusive, so this holds tabs 0 to 8 and slots 0 to 30 at first. A run with
    ''' a longer tab widens the slots to that tab's command count.
    ''' </summary>
    Dim abAutoCommands(nTreeViewSize, 30) As String
    ''' <summary>
    ''' Row i mirrors top-level node i. btnRunAutoFlash_Click fills only column 0 with the node's
    ''' text, and its loop leaves row 8 unset.
    ''' </summary>
    Dim abAutoTabTitle(nTreeViewSize, 1) As String

    '*******************************************************************************
    '*******************************************************************************
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim FileName As String

        ' Places this window near Form1, 100 pixels lower. When Form1.Left exceeds 300 it sits 300
        ' pixels to the left of Form1; otherwise it sits 100 pixels in from Form1's right edge.
        ' For example, Form1.Left 500 gives Left 200, while Form1.Left 100 with Width 800 gives
        ' Left 800.
        Me.Top = Form1.Top + 100
        If Form1.Left > 300 Then
            Me.Left = Form1.Left - 300
        Else
            Me.Left = Form1.Left + Form1.Width - 100
        End If

        Me.Width = 530
        Me.Text = "ECU 刷写流程管理工具 Bootloader Command Management"

        btnChangeScreenWidth.Text = "More 扩大 >>"
        btnCopyNode.Visible = False

        ' The tabs must exist before the default commands below are added to Nodes(0), Nodes(1)
        ' and Nodes(7).
        Call Form2_tvBootLoaderReset()

        ' The palette order here, not the constant order, is what the user sees; btnCopyNode_Click
        ' inserts the selected entry's text into the tree.
        listboxCmdList.Items.Clear()
        listboxCmdList.Items.Add(CmdECUColdReset)
        listboxCmdList.Items.Add(CmdECUSelectTargetID)
        listboxCmdList.Items.Add(CmdECUSelectBroadcastID)
        listboxCmdList.Items.Add(CmdDefaultSession)
        listboxCmdList.Items.Add(CmdExtendedSession)
        listboxCmdList.Items.Add(CmdProgramSession)
        listboxCmdList.Items.Add(CmdSupplierSession)

        listboxCmdList.Items.Add(CmdExtSecurityAccess)
        listboxCmdList.Items.Add(CmdProgSecurityAccess)
        listboxCmdList.Items.Add(CmdEnableDTC)
        listboxCmdList.Items.Add(CmdDisableDTC)
        listboxCmdList.Items.Add(CmdStartComm)
        listboxCmdList.Items.Add(CmdStopComm)
        listboxCmdList.Items.Add(CmdCheckPreCond)
        listboxCmdList.Items.Add(CmdBlankCheck)

        listboxCmdList.Items.Add(CmdEraseMemory)
        listboxCmdList.Items.Add(CmdEraseMemoryEachSeg)
        listboxCmdList.Items.Add(CmdDownLoadDataCRCCheck)
        listboxCmdList.Items.Add(CmdDownLoadDataNoCRCCheck)
        listboxCmdList.Items.Add(CmdCheckTabPageTotalCRC)
        listboxCmdList.Items.Add(CmdCheckIntegrity)
        listboxCmdList.Items.Add(CmdCheckDependency)

        listboxCmdList.Items.Add(CmdDateCodeSupplier)
        listboxCmdList.Items.Add(CmdDateCodeOEM)
        listboxCmdList.Items.Add(CmdReadBLVer)
        listboxCmdList.Items.Add(CmdReadHardwareVerNum)
        listboxCmdList.Items.Add(CmdReadSoftwareVerNum)
        listboxCmdList.Items.Add(CmdReadOEMProgramDateCode)
        listboxCmdList.Items.Add(CmdWaitConfirmToContinue)
        listboxCmdList.Items.Add(CmdReqCorrRxRespPendStd)
        listboxCmdList.Items.Add(CmdReqCorrRxRespPendExt)

        listboxCmdList.Items.Add(CmdOBAFSReadCurrentDTC)
        listboxCmdList.Items.Add(CmdOBAFSReadAllDTC)
        listboxCmdList.Items.Add(CmdOBAFSClearDTC)

        listboxCmdList.Items.Add(CmdWait100ms)
        listboxCmdList.Items.Add(CmdWait500ms)
        listboxCmdList.Items.Add(CmdWait1Sec)
        listboxCmdList.Items.Add(CmdWait2Sec)
        listboxCmdList.Items.Add(CmdWait3Sec)
        listboxCmdList.Items.Add(CmdWait4Sec)
        listboxCmdList.Items.Add(CmdWait5Sec)

        'Bootloader OBAFS Commands Structure
        tvBootloader.Nodes(0).Nodes.Add(CmdDefaultSession)
        tvBootloader.Nodes(0).Nodes.Add(CmdECUSelectTargetID)
        tvBootloader.Nodes(0).Nodes.Add(CmdECUSelectBroadcastID)
        tvBootloader.Nodes(0).Nodes.Add(CmdReadBLVer)
        tvBootloader.Nodes(0).Nodes.Add(CmdExtendedSession)
        tvBootloader.Nodes(0).Nodes.Add(CmdExtSecurityAccess)
        tvBootloader.Nodes(0).Nodes.Add(CmdSupplierSession)
        tvBootloader.Nodes(0).Nodes.Add(CmdDisableDTC)
        tvBootloader.Nodes(0).Nodes.Add(CmdStopComm)
        tvBootloader.Nodes(0).Nodes.Add(CmdCheckPreCond)
        tvBootloader.Nodes(0).Nodes.Add(CmdWait1Sec)
        tvBootloader.Nodes(0).Nodes.Add(CmdProgramSession)
        tvBootloader.Nodes(0).Nodes.Add(CmdProgSecurityAccess)

        ' Index 1 is Data Tab0 and index 7 is Ending, following the order in which
        ' Form2_tvBootLoaderReset adds them.
        tvBootloader.Nodes(1).Nodes.Add(CmdDownLoadDataNoCRCCheck)
        tvBootloader.Nodes(1).Nodes.Add(CmdCheckIntegrity)

        tvBootloader.Nodes(7).Nodes.Add(CmdReadOEMProgramDateCode)

        ' When the remembered .fcs file exists and passes the type check, loading it resets the
        ' tree, so these defaults are replaced. On a failed check the defaults stay.
        FileName = Form1.BootloaderCmdSeqFileName
        If IO.File.Exists(FileName) Then
            Call Form2_vReloadBLCmdSeq(Form1.BootloaderCmdSeqFileName)
        End If

        ' Cleared last because the reset and the default adds above set the flag; this way a form
        ' closed without edits does not prompt.
        boCmdDataChange = False
        tvBootloader.ExpandAll()
    End Sub

    '*****************************************************************************************
    '格式化重设cmd 清单
    Private Sub Form2_tvBootLoaderReset()
        tvBootloader.Nodes.Clear()
        ' The order of these Adds fixes the index each header maps to when loading, saving and
        ' running, so it must stay Startup, six data tabs, Ending. Keys are given here, but the
        ' code reaches the nodes by index.
        tvBootloader.Nodes.Add("Startup", "Startup Initialization 刷写启动及引导程式")
        tvBootloader.Nodes.Add("DataTab0", "Data Tab0:-----")
        tvBootloader.Nodes.Add("DataTab1", "Data Tab1:-----")
        tvBootloader.Nodes.Add("DataTab2", "Data Tab2:-----")
        tvBootloader.Nodes.Add("DataTab3", "Data Tab3:-----")
        tvBootloader.Nodes.Add("DataTab4", "Data Tab4:-----")
        tvBootloader.Nodes.Add("DataTab5", "Data Tab5:-----")
        tvBootloader.Nodes.Add("Ending", "Ending Sequence 完结刷写及退出程式")

        '更新刷写档案名称
        Form2_vAddNodeTitle(1, Form1.lblTab0S19DataFile.Text)
        ' Form2_vAddNodeTitle maps node index n to the title "Data Tab(n-1):" followed by the file
        ' name part of Form1's label.
        Form2_vAddNodeTitle(2, Form1.lblTab1S19DataFile.Text)
        Form2_vAddNodeTitle(3, Form1.lblTab2S19DataFile.Text)
        Form2_vAddNodeTitle(4, Form1.lblTab3S19DataFile.Text)
        Form2_vAddNodeTitle(5, Form1.lblTab4S19DataFile.Text)
        Form2_vAddNodeTitle(6, Form1.lblTab5S19DataFile.Text)

        ' Marks the sequence changed, so a New or Reset followed by closing asks whether to save
        ' the empty tabs.
        boCmdDataChange = True
    End Sub

    '*****************************************************************************
    'Debug TreeView 工具
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim instr As String

        ' FullPath joins the texts from the top-level node down to the selection with the tree's
        ' PathSeparator, and the result goes to Form1's display.
        instr = tvBootloader.SelectedNode.FullPath
        Form1.DisplayStr("Debug Tree View seleted Path: " & instr)

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim s As String
        Dim fidx As Integer

        ' Lists only the Startup tab. Str gives non-negative numbers a leading space, so the index
        ' shows as " 0", " 1" and so on.
        For fidx = 0 To tvBootloader.Nodes(0).Nodes.Count - 1
            s = tvBootloader.Nodes(0).Nodes(fidx).Text
            Form1.DisplayStr("Debug Tree View seleted item:" & Str(fidx) & ": " & s)
        Next
    End Sub

    '********************************   End Of Debug Tools
    '*****************************************************************************************
    Private Sub NewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewToolStripMenuItem.Click
        Call Form2_tvBootLoaderReset()
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        ' The stored name only seeds the dialog's folder. Because the parameter is ByRef, a file
        ' accepted by the dialog is written back to Form1.BootloaderCmdSeqFileName.
        Call Form2_vLoadBLCmdSeq(Form1.BootloaderCmdSeqFileName)
    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
        Call Form2_vSaveAutoCmdSeq()
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        Call Form2_vSaveAsAutoCmdSeq()
    End Sub

    '*******************************************************************************
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click

        ' While Form1's bootloader group is visible the window is only minimized, which keeps the
        ' tree and its edits. Form2_FormClosing applies the same rule to other ways of closing.
        If Form1.gbBootloader.Visible Then
            Me.WindowState = FormWindowState.Minimized
        Else
            Me.Close()
        End If

    End Sub

    '*****************************************************************************
    Public Sub Form2_vLoadBLCmdSeq(ByRef BLCmdSeqFN As String)

        Dim strPrevPath As String = ""
        Dim strCurPath As String
        Dim CmdSeqOpenFileDialog1 As New OpenFileDialog

        '----------------------------------------------------------------------------------
        'Read Auto Command 

        If BLCmdSeqFN <> "" Then
            ' LastIndexOf is zero-based and Mid's start is one-based, so this length yields the
            ' folder part without the trailing separator. For "C:\seq\a.fcs" the last separator is
            ' at 6, giving "C:\seq".
            strPrevPath = Mid(BLCmdSeqFN, 1, BLCmdSeqFN.LastIndexOf(IO.Path.DirectorySeparatorChar))
        End If

        If strPrevPath = "" Then
            ' CurDir is the process working folder, used when no previous file name supplies a
            ' folder.
            strCurPath = CurDir()
        Else
            strCurPath = strPrevPath
        End If

        CmdSeqOpenFileDialog1.DefaultExt = "*.fcs"
        CmdSeqOpenFileDialog1.Filter = "Command Sequence File (*.fcs)|*.fcs|All Files (*.*)|*.*"
        CmdSeqOpenFileDialog1.InitialDirectory = strCurPath

        If CmdSeqOpenFileDialog1.ShowDialog() = DialogResult.OK And CmdSeqOpenFileDialog1.FileName.Length > 0 Then

            'Check the Auto Command File'
            If Form2_boCmdSeqFileCheck(CmdSeqOpenFileDialog1.FileName) = False Then
                ' On a failed type check the tree and the stored file name are left as they were.
                MsgBox("The selected file is not in OBRETIX Bootloader Auto Command Sequence format", vbExclamation, "Warning!")
                Exit Sub
            End If

            ' Form2_vLoadDataToTab resets the tree, which sets boCmdDataChange, and this path does
            ' not clear it, so closing after Open asks to save.
            BLCmdSeqFN = CmdSeqOpenFileDialog1.FileName
            Call Form2_vLoadDataToTab(BLCmdSeqFN)
        End If

    End Sub

    '**************************************************************
    Private Sub Form2_vReloadBLCmdSeq(ByVal BLCmdSeqFN As String)
        Dim instr As String

        '----------------------------------------------------------------------------------
        'Reload Bootloader File 

        If Form2_boCmdSeqFileCheck(BLCmdSeqFN) = False Then
            ' This runs during Form2_Load, so the message goes to Form1's display and the tree
            ' keeps the default commands.
            instr = "...Warning: the default .fcs file is corrupted !"
            Form1.DisplayStr(instr)
            Exit Sub
        End If

        Call Form2_vLoadDataToTab(BLCmdSeqFN)
        ' The reset inside the load and the check marks it restores both set the flag, so it is
        ' cleared for a just-loaded file.
        boCmdDataChange = False

    End Sub

    '*******************************************************************************
    '**************************************************************
    Private Sub Form2_vLoadDataToTab(ByVal FN As String)

        ' FileMode.Open needs an existing file. The StreamReader uses its default UTF-8 decoding,
        ' the same encoding the StreamWriter uses when saving, so the Chinese command texts
        ' round-trip.
        Dim fs As New IO.FileStream(FN, FileMode.Open)
        Dim bReader As New IO.StreamReader(fs)
        Dim Token() As String
        Dim TokenSize As Integer
        Dim sCmdline As String
        Dim sDesc As String
        Dim iNode As Integer
        Dim boChk As Boolean

        ' Resetting first makes the file replace the tree instead of adding to it. It also
        ' rewrites the data tab titles from Form1's labels, since the file stores no titles.
        Call Form2_tvBootLoaderReset()

        Do While bReader.EndOfStream = False
            sCmdline = bReader.ReadLine()

            'Command Line Decode
            Token = sCmdline.Split("="c)
            ' UBound is 0 for a line without "=", such as the blank line after the header, so
            ' those lines are skipped. Only Token(1) is kept, so in "%DataTab0=A=B" the command
            ' text becomes "A".
            TokenSize = UBound(Token)
            If TokenSize > 0 Then
                ' Trim strips leading and trailing spaces, so a saved text that began or ended
                ' with spaces reloads without them.
                sDesc = Trim(Token(1))
                boChk = False
                ' The marker is the suffix Form2_sWriteCmdToFile appends to checked commands. It
                ' is removed from the text and restored as the node's check box.
                If InStr(sDesc, "<Checked>", CompareMethod.Text) <> 0 Then
                    sDesc = sDesc.Replace("<Checked>", "")
                    boChk = True
                End If

                ' Each header selects the top-level index in the order made by
                ' Form2_tvBootLoaderReset. Lines with any other header, including "%FileType", are
                ' ignored. Within each tab, commands keep their order from the file.
                Select Case Trim(Token(0))
                    Case "%StartupTab"
                        iNode = 0
                        Call AddListTreeData(iNode, sDesc, boChk)
                    Case "%DataTab0"
                        iNode = 1
                        Call AddListTreeData(iNode, sDesc, boChk)
                    Case "%DataTab1"
                        iNode = 2
                        Call AddListTreeData(iNode, sDesc, boChk)
                    Case "%DataTab2"
                        iNode = 3
                        Call AddListTreeData(iNode, sDesc, boChk)
                    Case "%DataTab3"
                        iNode = 4
                        Call AddListTreeData(iNode, sDesc, boChk)
                    Case "%DataTab4"
                        iNode = 5
                        Call AddListTreeData(iNode, sDesc, boChk)
                    Case "%DataTab5"
                        iNode = 6
                        Call AddListTreeData(iNode, sDesc, boChk)
                    Case "%EndingTab"
                        iNode = 7
                        Call AddListTreeData(iNode, sDesc, boChk)
                End Select
            End If
        Loop

        ' Closing the reader also closes the FileStream beneath it.
        bReader.Close()
    End Sub

    '********************************************************************************
    Private Function Form2_boCmdSeqFileCheck(ByVal Fn As String) As Boolean
        Dim sCmdLine As String = ""
        Dim ThisFileIsOK As Boolean

        ' Opens the file under legacy file number 2 in read-only input mode; both return paths
        ' close it before leaving.
        FileOpen(2, Fn, OpenMode.Input, OpenAccess.Read)

        ' Scans the whole file, so the type line may stand anywhere, not only first. An empty
        ' file, or one with no exact match, gives False.
        While Not EOF(2)
            sCmdLine = LineInput(2)
            If sCmdLine = CmdFileTypeID Then
                ThisFileIsOK = True
                FileClose(2)
                Return ThisFileIsOK
            End If
        End While

        FileClose(2)
        ThisFileIsOK = False

        Return ThisFileIsOK

    End Function

    '********************************************************************************
    Private Sub AddListTreeData(ByVal TabIdx As Integer, ByVal Desc As String, ByVal boChk As Boolean)
        Dim iNodeIdx As Integer

        ' Add appends, so the new node is the last child and Count - 1 is its index.
        tvBootloader.Nodes(TabIdx).Nodes.Add(Desc)
        iNodeIdx = tvBootloader.Nodes(TabIdx).Nodes.Count - 1
        ' Checking a node here raises tvBootloader_AfterCheck, which sets boCmdDataChange. These
        ' children are at level 1, so no cascade follows.
        tvBootloader.Nodes(TabIdx).Nodes(iNodeIdx).Checked = boChk
    End Sub


    '**************************************************************
    'Move the Tree Node Up
    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        ' The target index is one above the current one. For the first child it is -1 and nothing
        ' moves. For example, a command at index 3 is removed and reinserted at 2.
        Dim idx As Integer = tvBootloader.SelectedNode.Index - 1
        Dim node As TreeNode = tvBootloader.SelectedNode

        If idx >= 0 Then
            ' Top-level tabs have no parent and are never moved, which preserves the index mapping
            ' used by load, save and run.
            If node.Parent Is Nothing Then
                Return
            End If
            Dim n As TreeNodeCollection = node.Parent.Nodes
            n.Remove(node)
            n.Insert(idx, node)
            tvBootloader.SelectedNode = node
            tvBootloader.Refresh()
            boCmdDataChange = True
        End If

        tvBootloader.DrawMode = TreeViewDrawMode.Normal
        tvBootloader.Focus()
    End Sub

    '**************************************************************
    'Move the Tree Node Down
    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        ' The index is taken before the removal. With five children and the node at 2, removing it
        ' shifts the next node to 2, and inserting at 3 puts the node after it.
        Dim idx As Integer = tvBootloader.SelectedNode.Index + 1
        Dim node As TreeNode = tvBootloader.SelectedNode

        ' A last child has no NextNode, so nothing moves; a top-level tab is stopped by the parent
        ' test below.
        If node.NextNode IsNot Nothing Then
            If node.Parent Is Nothing Then
                Return
            End If
            Dim n As TreeNodeCollection = node.Parent.Nodes
            n.Remove(node)
            n.Insert(idx, node)
            tvBootloader.SelectedNode = node
            tvBootloader.Refresh()
            boCmdDataChange = True
        End If

        tvBootloader.DrawMode = TreeViewDrawMode.Normal
        tvBootloader.Focus()
    End Sub

    '**************************************************************
    'Remove the Tree Node 
    Private Sub btnRemoveNode_Click(sender As Object, e As EventArgs) Handles btnRemoveNode.Click
        Dim idx As Integer = tvBootloader.SelectedNode.Index
        Dim node As TreeNode = tvBootloader.SelectedNode
        Dim n As TreeNodeCollection
        Dim TabName As String
        Dim xRes As Integer
        Dim SubItemCount As Integer
        Dim instr As String

        ' Selecting a tab clears all its commands after a Yes, but the tab node itself is kept.
        ' Selecting a command removes just that node, with no prompt.
        If node.Parent Is Nothing Then
            ' Count - 1 is -1 for an empty tab, which exits without prompting and without marking
            ' a change.
            SubItemCount = tvBootloader.SelectedNode.Nodes.Count - 1
            If SubItemCount = -1 Then
                Exit Sub
            End If
            TabName = node.Text
            instr = "删除这分支所有命令 Erase all commands in this TAB: " & TabName & " ?"
            xRes = MsgBox(instr, vbYesNo, "警示 Warning")
            If xRes = vbNo Then
                Exit Sub
            End If
            tvBootloader.SelectedNode.Nodes.Clear()
        Else
            n = node.Parent.Nodes
            n.Remove(node)
        End If

        tvBootloader.Refresh()
        tvBootloader.DrawMode = TreeViewDrawMode.Normal
        tvBootloader.Focus()
        boCmdDataChange = True

    End Sub

    '**************************************************************
    'Copy the Tree Node
    Private Sub btnCopyNode_Click(sender As Object, e As EventArgs) Handles btnCopyNode.Click
        Dim idx As Integer = tvBootloader.SelectedNode.Index
        Dim node As TreeNode = tvBootloader.SelectedNode
        Dim n As TreeNodeCollection
        Dim s As String

        'Add new command
        s = listboxCmdList.SelectedItem
        ' On a tab, the palette entry is appended to the end. On a command, it is inserted at that
        ' command's index, so it lands just above it. btnCopyNode is visible only in the wide
        ' layout.
        If node.Parent Is Nothing Then
            tvBootloader.Nodes(idx).Nodes.Add(s)
        Else
            n = node.Parent.Nodes
            n.Insert(idx, s)
        End If

        tvBootloader.Refresh()
        tvBootloader.DrawMode = TreeViewDrawMode.Normal
        tvBootloader.Focus()
        boCmdDataChange = True

    End Sub

    '*****************************************************************************

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Dim xRes As Integer
        Dim instr As String

        ' After a Yes, all eight tabs are rebuilt empty; the default commands set up in Form2_Load
        ' are not restored.
        instr = "删除所有分支 Erase all TABs  ?"
        xRes = MsgBox(instr, vbYesNo, "警示 Warning")
        If xRes = vbNo Then
            Exit Sub
        End If
        Call Form2_tvBootLoaderReset()

    End Sub

    '*****************************************************************************
    ' Change Screen Width
    Private Sub btnChangeScreenWidth_Click(sender As Object, e As EventArgs) Handles btnChangeScreenWidth.Click

        ' Any width over 550 counts as wide. The toggle switches between 530 and 960 and moves
        ' this button to btnReset's or btnCopyNode's position.
        If Me.Width > 550 Then
            Me.Width = 530
            btnChangeScreenWidth.Text = "扩大 More >>"
            btnCopyNode.Visible = False
            btnChangeScreenWidth.Left = btnReset.Left
        Else
            Me.Width = 960
            btnChangeScreenWidth.Text = "<< 缩小 Less"
            btnCopyNode.Visible = True
            btnChangeScreenWidth.Left = btnCopyNode.Left
        End If

    End Sub

    '*****************************************************************************
    'Saving BL Command Sequence to File

    Private Sub Form2_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' FormClosed runs only when Form2_FormClosing did not cancel, so the save prompt appears
        ' only while Form1.gbBootloader is hidden.
        Dim fn As String = Form1.BootloaderCmdSeqFileName
        Dim CmdSeqSaveFileDialog1 As New SaveFileDialog
        Dim strPrevPath As String
        Dim strCurPath As String
        Dim xRes As Integer
        Dim instr As String

        strPrevPath = ""
        strCurPath = ""
        strPrevPath = fn.LastIndexOf(IO.Path.DirectorySeparatorChar)
        If strPrevPath = "" Then
            strCurPath = CurDir()
        Else
            strCurPath = strPrevPath
        End If

        ' Yes goes through Form2_vSaveAutoCmdSeq, which overwrites the remembered file when it
        ' exists and otherwise shows a save dialog. No leaves the file as it was.
        If boCmdDataChange Then
            instr = "The ECU  Auto Flashing Sequence has been changed, save the changes?" & vbCrLf & vbCrLf
            instr += "ECU 刷写自动程式 有改變，保留新改程式？" & vbCrLf & vbCrLf

            xRes = MsgBox(instr, vbYesNo, "Reminder 提醒")
            If xRes = vbYes Then
                Call Form2_vSaveAutoCmdSeq()
            End If
        End If

    End Sub

    Private Sub Form2_vSaveAutoCmdSeq()
        Dim fn As String = Form1.BootloaderCmdSeqFileName
        Dim CmdSeqSaveFileDialog1 As New SaveFileDialog
        Dim strPrevPath As String
        Dim strCurPath As String

        strPrevPath = ""
        strCurPath = ""
        ' pos is the zero-based index of the last separator, or -1 when there is none, as for an
        ' empty stored name.
        Dim pos As Integer = fn.LastIndexOf(IO.Path.DirectorySeparatorChar)
        Dim length As Integer

        ' With no separator, the dialog starts in the working folder with an empty file name.
        If pos = -1 Then
            strPrevPath = CurDir()
        Else
            ' Mid is one-based, so the folder is the first pos characters and the name starts at
            ' pos + 2. For "C:\seq\a.fcs", pos 6 gives folder "C:\seq", start 8 and length 12 - 8
            ' + 1 = 5, so the name is "a.fcs".
            strPrevPath = Mid(fn, 1, pos)
            pos = pos + 2
            length = Len(fn) - pos + 1
            strCurPath = Mid(fn, pos, length)
        End If

        ' An existing file is overwritten with no dialog. Otherwise a dialog pre-filled with the
        ' split name asks for one; cancelling saves nothing and leaves boCmdDataChange as it was.
        If IO.File.Exists(fn) = False Then
            CmdSeqSaveFileDialog1.FileName = strCurPath
            CmdSeqSaveFileDialog1.DefaultExt = "*.fcs"
            CmdSeqSaveFileDialog1.Filter = "Command Sequence File (*.fcs)|*.fcs"
            CmdSeqSaveFileDialog1.InitialDirectory = strPrevPath
            If CmdSeqSaveFileDialog1.ShowDialog() = DialogResult.OK And CmdSeqSaveFileDialog1.FileName.Length > 0 Then
                fn = CmdSeqSaveFileDialog1.FileName
                Call Form2_vSaveCmdSeqToFile(fn)
            End If
            Exit Sub
        End If

        Call Form2_vSaveCmdSeqToFile(fn)
    End Sub

    Private Sub Form2_vSaveAsAutoCmdSeq()
        Dim fn As String = Form1.BootloaderCmdSeqFileName
        Dim CmdSeqSaveFileDialog1 As New SaveFileDialog
        Dim strPrevPath As String
        Dim strCurPath As String

        strPrevPath = ""
        strCurPath = ""
        Dim pos As Integer = fn.LastIndexOf(IO.Path.DirectorySeparatorChar)
        Dim length As Integer

        If pos = -1 Then
            strPrevPath = CurDir()
        Else
            strPrevPath = Mid(fn, 1, pos)
            pos = pos + 2
            length = Len(fn) - pos + 1
            strCurPath = Mid(fn, pos, length)
        End If

        ' Same split as Form2_vSaveAutoCmdSeq, but the dialog is shown even when the file exists.
        ' This lets the sequence go to a new name, which then becomes Form1's stored name.
        CmdSeqSaveFileDialog1.FileName = strCurPath
        CmdSeqSaveFileDialog1.DefaultExt = "*.fcs"
        CmdSeqSaveFileDialog1.Filter = "Command Sequence File (*.fcs)|*.fcs"
        CmdSeqSaveFileDialog1.InitialDirectory = strPrevPath
        If CmdSeqSaveFileDialog1.ShowDialog() = DialogResult.OK And CmdSeqSaveFileDialog1.FileName.Length > 0 Then
            fn = CmdSeqSaveFileDialog1.FileName
            Call Form2_vSaveCmdSeqToFile(fn)
        End If
    End Sub


    '*****************************************************************************
    Private Sub Form2_vSaveCmdSeqToFile(ByVal FN As String)
        Dim CmdLine As String = ""
        ' FileMode.Create replaces any existing file's contents.
        Dim fs As New IO.FileStream(FN, FileMode.Create)
        Dim bWriter As New IO.StreamWriter(fs)

        ' This header text must stay identical to CmdFileTypeID, because Form2_boCmdSeqFileCheck
        ' accepts a file only if some line equals that constant exactly.
        bWriter.Write("%FileType=OBRETIX ECU Flashing- List Tree Command Sequence" & vbCrLf & vbCrLf)  'Add File Type ID

        'Startup Init
        CmdLine = Form2_sWriteCmdToFile(0)
        ' Empty tabs return "" and write nothing. Each non-empty block ends with its own line
        ' break plus this one, so tabs are separated by a blank line.
        If CmdLine <> "" Then
            bWriter.Write(CmdLine & vbCrLf)
        End If

        'Data Tab0
        CmdLine = Form2_sWriteCmdToFile(1)
        If CmdLine <> "" Then
            bWriter.Write(CmdLine & vbCrLf)
        End If

        'Data Tab1
        CmdLine = Form2_sWriteCmdToFile(2)
        If CmdLine <> "" Then
            bWriter.Write(CmdLine & vbCrLf)
        End If

        'Data Tab2
        CmdLine = Form2_sWriteCmdToFile(3)
        If CmdLine <> "" Then
            bWriter.Write(CmdLine & vbCrLf)
        End If

        'Data Tab3
        CmdLine = Form2_sWriteCmdToFile(4)
        If CmdLine <> "" Then
            bWriter.Write(CmdLine & vbCrLf)
        End If

        'Data Tab4
        CmdLine = Form2_sWriteCmdToFile(5)
        If CmdLine <> "" Then
            bWriter.Write(CmdLine & vbCrLf)
        End If

        'Data Tab5
        CmdLine = Form2_sWriteCmdToFile(6)
        If CmdLine <> "" Then
            bWriter.Write(CmdLine & vbCrLf)
        End If

        'Ending Tab
        CmdLine = Form2_sWriteCmdToFile(7)
        If CmdLine <> "" Then
            bWriter.Write(CmdLine & vbCrLf)
        End If

        ' Closing the writer flushes its buffer to the file and closes the stream.
        bWriter.Close()

        ' Storing the name makes a later Save overwrite this file without a dialog, and makes the
        ' next Form2_Load reload it.
        Form1.BootloaderCmdSeqFileName = FN
        boCmdDataChange = False
    End Sub

    '*****************************************************************************
    Private Function Form2_sWriteCmdToFile(ByVal iNode As Integer) As String
        Dim i As Integer
        Dim NodeCounts As Integer
        Dim SaveCmdLine As String = ""
        Dim instr As String
        Dim CmdHeaderText As String = ""
        Dim CmdName As String
        Dim CheckedStr As String

        ' Indexes 0 and 7 get fixed headers. Indexes 1 to 6 become "%DataTab0" to "%DataTab5"
        ' through iNode - 1, with Trim removing the leading space Str puts before non-negative
        ' numbers. For iNode 3 the header is "%DataTab2".
        Select Case iNode
            Case 0
                CmdHeaderText = "%StartupTab"
            Case 1
                CmdHeaderText = "%DataTab" & Trim(Str(iNode - 1))
            Case 2
                CmdHeaderText = "%DataTab" & Trim(Str(iNode - 1))
            Case 3
                CmdHeaderText = "%DataTab" & Trim(Str(iNode - 1))
            Case 4
                CmdHeaderText = "%DataTab" & Trim(Str(iNode - 1))
            Case 5
                CmdHeaderText = "%DataTab" & Trim(Str(iNode - 1))
            Case 6
                CmdHeaderText = "%DataTab" & Trim(Str(iNode - 1))
            Case 7
                CmdHeaderText = "%EndingTab"
        End Select

        instr = ""
        CheckedStr = ""
        ' For a tab with no commands this is -1, so the loop does not run and "" is returned.
        NodeCounts = tvBootloader.Nodes(iNode).Nodes.Count - 1

        For i = 0 To NodeCounts
            CmdName = tvBootloader.Nodes(iNode).Nodes(i).Text
            If tvBootloader.Nodes(iNode).Nodes(i).Checked Then
                CheckedStr = "<Checked>"
            Else
                CheckedStr = ""
            End If
            ' Each line has the form the loader parses, for example "%StartupTab=Wait 1 sec :
            ' 等候1秒<Checked>" for a checked node.
            instr += CmdHeaderText & "=" & CmdName & CheckedStr & vbCrLf
        Next

        Form2_sWriteCmdToFile = instr

    End Function


    Public Sub Form2_vAddNodeTitle(iNode As Integer, ByVal D As String)
        Dim Dname As String
        Dim strTitle As String
        Dim length As Integer

        ' Acts only for node indexes 1 to 7 and leaves index 0 untouched.
        If iNode > 0 And iNode < 8 Then

            ' The name part starts after the last separator. For "C:\d\f.s19" the index is 4,
            ' giving start 6 and length 10 - 6 + 1 = 5, so the name is "f.s19". With no separator
            ' the index is -1, the start is 1, and the whole string is kept.
            length = D.LastIndexOf(IO.Path.DirectorySeparatorChar)
            If length = 0 Then
                Dname = D
            Else
                length = length + 2
                Dname = Mid(D, length, Len(D) - length + 1)
            End If

            ' The old title is replaced entirely; the prefix matches the one
            ' Form2_tvBootLoaderReset gives before any file name is known.
            strTitle = "Data Tab" & Trim(Str(iNode - 1)) & ":" & Dname
            tvBootloader.Nodes(iNode).Text = strTitle
        End If
    End Sub

    Private Sub Form2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Cancelling keeps the form alive, minimized, while Form1's bootloader group is shown, so
        ' Form2_FormClosed and its save prompt are skipped in that case.
        If Form1.gbBootloader.Visible Then
            Me.WindowState = FormWindowState.Minimized
            e.Cancel = True
            Exit Sub
        End If

    End Sub
    '*******************************************************************************
    'RunAutoFlash functions
    Private Sub btnRunAutoFlash_Click(sender As Object, e As EventArgs) Handles btnRunAutoFlash.Click
        Dim Cmd As String
        Dim NodeCounts As Integer
        Dim i, j As Integer

        '*****************************************************************
        '*****************************************************************
        'Init Display Window
        If formXferWindow.Visible = False Then
            formXferWindow.Activate()
            formXferWindow.Show()
        End If

        ' When Form1 is not online nothing else runs, and the buffers and Flash state are left
        ' untouched.
        If Form1.isOnline = False Then
            Cmd = ">> CAN总线环未在线 CAN connection is currently Off-Line" & vbCrLf
            formXferWindow.DisplayStr(Cmd)
            Exit Sub
        End If

        ' Initialize the Timer and the Buffer'
        Flash.Flash_bo1BtnXferWithCRC = False
        ' The Flash state is prepared before the buffers are filled and before Form1's timer is
        ' enabled at the end.
        Call Flash.Flash_vDownloadInit()

        '-----------------------------------------------------------------------------------------------------
        'Initialize Auto Command Buffer'

        Array.Clear(abAutoCommands, 0, abAutoCommands.Length)
        ' Array.Clear with Length covers every element of the two-dimensional array, so slots left
        ' from a longer tab in an earlier run become Nothing. This loop then fills rows 0 to 7
        ' from the tree, and row 8 stays empty.
        For i = 0 To nTreeViewSize - 1
            abAutoTabTitle(i, 0) = tvBootloader.Nodes(i).Text
            NodeCounts = tvBootloader.Nodes(i).Nodes.Count - 1
            ' A tab of more commands than the slots widens the buffer for every tab.
            If NodeCounts > UBound(abAutoCommands, 2) Then ReDim Preserve abAutoCommands(nTreeViewSize, NodeCounts)

            ' Only node text is copied; check marks do not reach the buffers. A Startup tab with
            ' 13 commands fills slots 0 to 12 of row 0 and leaves 13 to 30 as Nothing.
            For j = 0 To NodeCounts
                'Read Command'
                Cmd = tvBootloader.Nodes(i).Nodes(j).Text
                abAutoCommands(i, j) = Cmd
            Next
        Next

        ' Form1 receives both arrays here, before its TimerDownloadOp is enabled below.
        Form1.frm1_vInitAutoCmdBuffer(abAutoTabTitle, abAutoCommands)

        '-----------------------------------------------------------------------------------------------------'
        If formXferWindow.Visible = False Then
            formXferWindow.Activate()
            formXferWindow.Show()
        End If

        ' Clear Display Window
        formXferWindow.richtxtboxDisplay.Clear()

        Cmd = Flash.GetTimeString() & " *** 开始自动刷写全部程式 Start of Auto Flashing of all Tabs" & vbCrLf
        formXferWindow.DisplayStr(Cmd)

        ' This handler returns right after enabling Form1.TimerDownloadOp; no command of the
        ' sequence is sent from this form.
        Form1.TimerDownloadOp.Enabled = True


    End Sub

    '*****************************************************************************
    'General subroutine
    Private Sub listboxCmdList_MouseClick(sender As Object, e As MouseEventArgs) Handles listboxCmdList.MouseClick
        tvBootloader.DrawMode = TreeViewDrawMode.Normal
        tvBootloader.Focus()
    End Sub

    '*****************************************************************
    'Add Support of Multi-Items Select
    'Using the TreeView CheckBoxs Feature
    'Sub Routine

    '*****************************************************************************
    Private Sub vSubNodesSelectAllChecked(iNode As Integer)
        Dim i As Integer
        Dim NodeCounts As Integer

        ' The guard keeps iNode within the eight top-level nodes. Each child's new check state
        ' raises tvBootloader_AfterCheck at level 1, which only sets the flag.
        If iNode < nTreeViewSize Then
            NodeCounts = tvBootloader.Nodes(iNode).Nodes.Count - 1

            For i = 0 To NodeCounts
                tvBootloader.Nodes(iNode).Nodes(i).Checked = True
            Next
        End If

    End Sub

    Private Sub vSubNodesClearAllChecked(iNode As Integer)
        Dim i As Integer
        Dim NodeCounts As Integer

        If iNode < nTreeViewSize Then
            NodeCounts = tvBootloader.Nodes(iNode).Nodes.Count - 1

            For i = 0 To NodeCounts
                tvBootloader.Nodes(iNode).Nodes(i).Checked = False
            Next
        End If

    End Sub

    Private Sub tvBootloader_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles tvBootloader.AfterCheck
        Dim iNode As Integer

        ' Only a tab's own check box cascades: checking it checks all its commands, and unchecking
        ' clears them all. Checking a command never changes its tab's box.
        If e.Node.Level = 0 Then
            iNode = e.Node.Index
            If e.Node.Checked Then
                Call vSubNodesSelectAllChecked(iNode)
            Else
                Call vSubNodesClearAllChecked(iNode)
            End If
        End If

        ' Any check change sets the flag, including changes made by code while loading.
        ' Form2_vReloadBLCmdSeq clears it after its load.
        boCmdDataChange = True
    End Sub

    Private Sub btnRCRRPDebug_Click(sender As Object, e As EventArgs) Handles btnRCRRPDebug.Click
        UDS_Data_Layer.RCRRPData_Debug()
    End Sub
End Class
