''' <summary>Hardware setting dialog, About, EULA, settings kept between starts (issue 3).</summary>
Public Class SettingTests
    ''' <summary>
    ''' Each host's work directory is joined with this path, which gives every run its own settings
    ''' file.
    ''' </summary>
    Private Const SettingsFile As String = "C:\ProgramData\OBRETIX\UDS-2018\OBRETIX-2018 UDS Utilities.dat"

    Private Shared Function NewDir() As String
        ' Only a fresh path is returned; the folder is not created here.
        Return Path.Combine(Path.GetTempPath(), "uds-set-" & Guid.NewGuid().ToString("N"))
    End Function

    <Fact>
    Public Sub HardwareSettingListsTheAdapterSetsBusParamsAndRefusesTheDevice()
        Using app As New AppHost(NewDir())
            Dim dlg = app.ShowModal(Of CANCard_Setting)(Sub() app.Form.MI_HardwareSetting.PerformClick())
            ' Only messages raised after this count are checked, which skips any from start-up.
            Dim before = app.Messages.Count
            app.Ui(Sub()
                       dlg.btn_hardwareScan.PerformClick()
                       dlg.CB_Baudrate.SelectedIndex = 5
                       dlg.CB_SamplingPoint.SelectedIndex = 5
                       dlg.CB_SJW.SelectedIndex = 1
                       ' Moving to -1 and back to 0 makes the index really change, so the channel
                       ' handler runs even if 0 was already selected.
                       dlg.CB_Hardware.SelectedIndex = -1
                       dlg.CB_Hardware.SelectedIndex = 0
                   End Sub)
            ' Lets queued UI work, including the device check, finish before the form fields are
            ' read.
            app.Pump(500)
            Assert.Equal(1, app.Ui(Function() dlg.CB_Hardware.Items.Count))
            Assert.StartsWith("1 - Leaf", app.Ui(Function() dlg.CB_Hardware.Items(0).ToString()))
            ' SJW shows index plus one: index 1 gives 2 here, and index 3 gives 4 after the
            ' restart in the settings test.
            Assert.Equal("Baudrate: 250K", app.Form.TSSL_Baudrate.Text)
            Assert.Equal(canlibCLSNET.Canlib.canBITRATE_250K, app.Form.baudrate)
            Assert.Equal({12, 3}, {app.Form.tseg1, app.Form.tseg2})
            Assert.Equal("SJW: 2", app.Form.TSSL_SJW.Text)
            ' Picking the channel runs the device-key check, which the stand-in device fails.
            Assert.Contains("Invalid customer ID/Access Key on selected device", app.Messages.Skip(before))
            ' The failed device check leaves the Online menu disabled.
            Assert.False(app.Ui(Function() app.Form.OnlineToolStripMenuItem.Enabled))
            app.Ui(Sub() dlg.OK_Button.PerformClick())
            Assert.False(app.Ui(Function() dlg.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsVersionEanAndSerialOfTheDevice()
        Using app As New AppHost(NewDir())
            Dim dlg = app.ShowModal(Of AboutBox)(Sub() app.Form.MenuHelpAbout.PerformClick())
            Assert.Equal("EAN: 73-30130-00685-0", app.Ui(Function() dlg.lb_EAN.Text))
            Assert.Equal("CAN device S/N: 10473", app.Ui(Function() dlg.lb_Serial.Text))
            Assert.Contains("2.1.5.220826", app.Ui(Function() dlg.lb_Version.Text))
            ' Closes the modal box so the host can shut down.
            app.Ui(Sub() dlg.Close())
        End Using
    End Sub

    <Fact>
    Public Sub EulaShowsTheLicenceFileFromTheStartFolder()
        Using app As New AppHost(NewDir())
            Dim dlg = app.ShowModal(Of License_Agreement_Dialog)(Sub() app.Form.MenuHelpEULA.PerformClick())
            Assert.Contains("End User License Agreement", app.Ui(Function() dlg.RichTextBox1.Text))
            app.Ui(Sub() dlg.OK_Button.PerformClick())
        End Using
    End Sub

    <Fact>
    Public Sub SettingsWrittenOnExitAreReadAtTheNextStart()
        Dim dir = NewDir()
        Using app As New AppHost(dir)
            Dim dlg = app.ShowModal(Of CANCard_Setting)(Sub() app.Form.MI_HardwareSetting.PerformClick())
            app.Ui(Sub()
                       ' Baud index 4 is checked after the restart as 125K, and SJW index 3 as sjw
                       ' 4.
                       dlg.CB_Baudrate.SelectedIndex = 4
                       dlg.CB_SJW.SelectedIndex = 3
                       app.Form.chkAutoGenKey.Checked = True
                       app.Form.OptEraseAllSegment.Checked = True
                       dlg.OK_Button.PerformClick()
                   End Sub)
            ' The dialog's loop ends before File > Exit is clicked.
            app.Pump(300)
            ' BeginInvoke only queues the Exit click on the form's thread and does not wait for
            ' it, so the window closes as the host is disposed.
            app.Form.BeginInvoke(New Action(Sub() app.Form.Menu_Exit.PerformClick()))
        End Using
        ' The settings file exists only once Exit has run; values are stored as "Name: value"
        ' lines.
        Dim settings = File.ReadAllText(Path.Combine(dir, SettingsFile))
        Assert.Contains("DeviceBaudrateIdx: 4", settings)
        Assert.Contains("AutoKeyGenOpt: True", settings)
        Using app As New AppHost(dir)
            Assert.Equal("Baudrate: 125K", app.Form.TSSL_Baudrate.Text)
            Assert.Equal(4, app.Form.sjw)
            Assert.True(app.Ui(Function() app.Form.chkAutoGenKey.Checked))
            Assert.True(app.Ui(Function() app.Form.OptEraseAllSegment.Checked))
        End Using
    End Sub
End Class
