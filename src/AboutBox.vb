''' <summary>
''' Shows an about dialog with the owner form's version, the CAN device's EAN and serial number, and
''' a fixed bilingual feature list. The Load handler reads UDS_nVersion and hardwareChannel from
''' Form1, which only the constructor taking sender sets, so that overload must be used.
''' Get_Version_Number returns the version Load stored.
''' </summary>
Public Class AboutBox

    ''' <summary>
    ''' Declared without a type, so calls through it are late-bound on whatever form was passed in.
    ''' </summary>
    Private Form1
    Dim version As String = Application.ProductVersion
    Dim assemblyInfoVersion As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Sub New(ByVal sender As System.Object)

        Me.Form1 = sender

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Application.DoEvents()

    End Sub

    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim ean As ULong
        Dim sn As Long

        Me.Text = "...关于  ...About"

        assemblyInfoVersion = Me.Form1.UDS_nVersion

        ' The channel is activated first so the EAN and serial queries below can read from it.
        Call ActivateCAN(CInt(Me.Form1.hardwareChannel), -2)
        ean = CType(Get_EAN_Number(CInt(Me.Form1.hardwareChannel)), ULong)
        sn = Get_Serial_Number(CInt(Me.Form1.hardwareChannel))

        ' A zero EAN or serial is shown as n/a rather than as a number.
        If ean.Equals(0UL) Then
            Me.lb_EAN.Text = "EAN: n/a"
        Else
            Me.lb_EAN.Text = "EAN: " & ean.ToString("X")
            ' The dashes group the hex digits, e.g. "EAN: 1234567890123" becomes "EAN:
            ' 12-34567-89012-3".
            Me.lb_EAN.Text = Me.lb_EAN.Text.Insert(7, "-")
            Me.lb_EAN.Text = Me.lb_EAN.Text.Insert(13, "-")
            Me.lb_EAN.Text = Me.lb_EAN.Text.Insert(19, "-")
        End If

        If sn = 0 Then
            Me.lb_Serial.Text = "CAN device S/N: n/a"
        Else
            Me.lb_Serial.Text = "CAN device S/N: " & sn.ToString()
        End If

        Me.lb_Version.Text = "Version: " & assemblyInfoVersion & " (Beta)"

        Me.lb_Copyright.Text = "Copyright 2020"

        Me.Label2.Text = "描述:" & vbCrLf & "* ISO14229-UDS CAN 实用程序"
        Me.Label2.Text &= vbCrLf & "* 可配置的 UDS 命令和设置"
        Me.Label2.Text &= vbCrLf & "* 引导加载程序用于 ECU 刷写"
        Me.Label2.Text &= vbCrLf & "* 支持 S19 和 Intel Hex 格式的数据文件"
        Me.Label2.Text &= vbCrLf & "* 脚本功能可增强可重复的自动测试操作"

        Me.Label2.Text &= vbCrLf & vbCrLf
        Me.Label2.Text &= "Description:" & vbCrLf & "* ISO14229-UDS CAN Utilities"
        Me.Label2.Text &= vbCrLf & "* Configurable UDS commands and settings"
        Me.Label2.Text &= vbCrLf & "* Bootloader operation for ECU Reflash"
        Me.Label2.Text &= vbCrLf & "* Supports S19 and Intel Hex formatted data file"
        Me.Label2.Text &= vbCrLf & "* Scripting feature to enhance repeatable Auto testing operation"

        Me.Label2.Text &= vbCrLf & vbCrLf & "Info: www.diagtools.example"

    End Sub

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns Nothing until the Load handler has run.
    ''' </summary>
    Public Function Get_Version_Number() As String

        Return assemblyInfoVersion

    End Function

End Class
