' Lets the user pick a CAN interface, bit rate, sampling point and SJW, and writes each choice
' straight into the owning form's fields and status-bar labels. The combo-box change handlers do
' all the writing. The constructor, the Load handler and the hardware scan only set the
' selections, which then fire those handlers. The owner also stores the selected indices, so the
' dialog can restore the same choices the next time it opens.
Imports canlibCLSNET.Canlib

Public Class CANCard_Setting
    Dim dataLayer As UDS_Data_Layer
    Dim isOpen As Boolean
    Dim hwChan As Integer = 0
    Dim hwType As Integer = 15
    Dim baudrate As Integer = 500000
    ''' <summary>
    ''' Held as Object, so members such as baudrate, tseg1 and TSSL_Status are bound late and
    ''' resolved only at run time.
    ''' </summary>
    Private Form1 As Object
    Private windowsSender As Object
    ''' <summary>
    ''' The owner is passed as sender and must be set before InitializeComponent, because every
    ''' later handler writes through it.
    ''' </summary>
    Public Sub New(sender As Object, ByVal data_Layer As UDS_Data_Layer)

        dataLayer = data_Layer
        Form1 = sender
        InitializeComponent()
        Form1.TSSL_Status.Text = "Connection status : Offline"

        ' Scanning first fills CB_Hardware, so the saved hardware index has items to select.
        btn_hardwareScan_Click(Me, EventArgs.Empty)
        ' Setting each SelectedIndex raises its change handler, which writes the matching values
        ' back into the owner.
        CB_Baudrate.SelectedIndex = Form1.BaudrateIdx
        Application.DoEvents()

        CB_SamplingPoint.SelectedIndex = Form1.SamplingPointIdx
        Application.DoEvents()

        CB_SJW.SelectedIndex = Form1.SJWIdx
        Application.DoEvents()

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btn_hardwareScan_Click(sender As Object, e As EventArgs) Handles btn_hardwareScan.Click
        CB_Hardware.Text = ""
        CB_Hardware.Items.Clear()
        CB_Hardware.Items.AddRange(Hardware_Type())
        ' Prefixes each device with its 1-based position, so two items "A" and "B" become "1 - A"
        ' and "2 - B".
        For hw_ctr As Integer = 1 To CB_Hardware.Items.Count
            CB_Hardware.Items(hw_ctr - 1) = hw_ctr.ToString & " - " & CB_Hardware.Items(hw_ctr - 1).ToString
        Next

        If CB_Hardware.Items.Count <> 0 Then
            ' Guards a saved channel that no longer exists: with 2 devices found and
            ' hardwareChannel = 3, the first device is selected and the channel resets to 0.
            If Form1.hardwareChannel >= CB_Hardware.Items.Count Then
                CB_Hardware.SelectedIndex = 0
                Form1.hardwareChannel = 0
            Else
                CB_Hardware.SelectedIndex = Form1.hardwareChannel
            End If
        Else
            Form1.TSSL_Hardware_Type.Text = "Hardware Not Detected"
        End If
    End Sub

    Private Sub CANCard_Setting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs the scan again and then selects by stored value rather than by index, so the
        ' owner's current settings are shown.
        btn_hardwareScan_Click(sender, e)
        Form1.TSSL_Status.Text = "Connection status : Offline"

        CB_Baudrate.SelectedItem = Baudrate_Type(Form1.baudrate)
        CB_SamplingPoint.SelectedItem = Form1.sample
        CB_SJW.SelectedItem = Form1.sjw.ToString


    End Sub

    Private Sub CB_Baudrate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Baudrate.SelectedIndexChanged
        ' Each index maps to a canlib bit-rate constant and a matching status-bar label.
        Select Case CB_Baudrate.SelectedIndex
            Case 0
                Form1.baudrate = canBITRATE_50K
                Form1.TSSL_Baudrate.Text = "Baudrate: 50K"
            Case 1
                Form1.baudrate = canBITRATE_62K
                Form1.TSSL_Baudrate.Text = "Baudrate: 62K"
            Case 2
                Form1.baudrate = canBITRATE_83K
                Form1.TSSL_Baudrate.Text = "Baudrate: 83K"
            Case 3
                Form1.baudrate = canBITRATE_100K
                Form1.TSSL_Baudrate.Text = "Baudrate: 100K"
            Case 4
                Form1.baudrate = canBITRATE_125K
                Form1.TSSL_Baudrate.Text = "Baudrate: 125K"
            Case 5
                Form1.baudrate = canBITRATE_250K
                Form1.TSSL_Baudrate.Text = "Baudrate: 250K"
            Case 6
                Form1.baudrate = canBITRATE_500K
                Form1.TSSL_Baudrate.Text = "Baudrate: 500K"
            Case 7
                Form1.baudrate = canBITRATE_1M
                Form1.TSSL_Baudrate.Text = "Baudrate: 1M"
            ' Any other index, including -1 when nothing is selected, falls back to 500K.
            Case Else
                Form1.baudrate = canBITRATE_500K
                Form1.TSSL_Baudrate.Text = "Baudrate: 500K"
        End Select
        Form1.BaudrateIdx = CB_Baudrate.SelectedIndex
    End Sub

    Private Sub CB_Hardware_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Hardware.SelectedIndexChanged
        ' The list position doubles as the hardware channel number.
        Form1.hardwareChannel = CB_Hardware.SelectedIndex
        ' Only a device that passes Check_Device enables the owner's Online menu item.
        If Check_Device() = True Then
            Form1.OnlineToolStripMenuItem.Enabled = True
            Form1.TSSL_Hardware_Type.Text = "Hardware Type: " & CB_Hardware.SelectedItem.ToString
        Else
            Form1.OnlineToolStripMenuItem.Enabled = False
            Form1.TSSL_Hardware_Type.Text = "Invalid customer ID/Access Key on device"
            MessageBox.Show("Invalid customer ID/Access Key on selected device", "Invalid Device", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    Private Sub CB_SamplingPoint_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_SamplingPoint.SelectedIndexChanged
        ' The sample point is (1 + tseg1) / (1 + tseg1 + tseg2) in time quanta. For example, tseg1
        ' = 3 and tseg2 = 4 give 4 / 8 = 50%, and tseg1 = 8 and tseg2 = 7 give 9 / 16 ≈ 56.3%.
        Select Case CB_SamplingPoint.SelectedIndex
            Case 0
                Form1.tseg1 = 3
                Form1.tseg2 = 4
                Form1.TSSL_Sample.Text = "S/P: 50%"
                Form1.sample = "50%"
            Case 1
                Form1.tseg1 = 8
                Form1.tseg2 = 7
                Form1.TSSL_Sample.Text = "S/P: 56.3%"
                Form1.sample = "56.3%"
            Case 2
                Form1.tseg1 = 4
                Form1.tseg2 = 3
                Form1.TSSL_Sample.Text = "S/P: 62.5%"
                Form1.sample = "62.5%"
            Case 3
                Form1.tseg1 = 10
                Form1.tseg2 = 5
                Form1.TSSL_Sample.Text = "S/P: 68.8%"
                Form1.sample = "68.8%"
            Case 4
                Form1.tseg1 = 5
                Form1.tseg2 = 2
                Form1.TSSL_Sample.Text = "S/P: 75%"
                Form1.sample = "75%"
            Case 5
                Form1.tseg1 = 12
                Form1.tseg2 = 3
                Form1.TSSL_Sample.Text = "S/P: 81.3%"
                Form1.sample = "81.3%"
            Case 6
                Form1.tseg1 = 13
                Form1.tseg2 = 2
                Form1.TSSL_Sample.Text = "S/P: 87.5%"
                Form1.sample = "87.5%"
            ' An unlisted index leaves tseg1, tseg2 and the sample text as they were, but the
            ' index is still stored below.
            Case Else
        End Select
        Form1.SamplingPointIdx = CB_SamplingPoint.SelectedIndex
    End Sub

    Private Sub CB_SJW_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_SJW.SelectedIndexChanged
        ' The SJW value is the selected index plus one, from 1 to 4.
        Select Case CB_SJW.SelectedIndex
            Case 0
                Form1.sjw = 1
                Form1.TSSL_SJW.Text = "SJW: 1"
            Case 1
                Form1.sjw = 2
                Form1.TSSL_SJW.Text = "SJW: 2"
            Case 2
                Form1.sjw = 3
                Form1.TSSL_SJW.Text = "SJW: 3"
            Case 3
                Form1.sjw = 4
                Form1.TSSL_SJW.Text = "SJW: 4"
            Case Else
        End Select
        ' The stored index lets the constructor reselect this entry the next time the dialog
        ' opens.
        Form1.SJWIdx = CB_SJW.SelectedIndex
    End Sub
End Class
