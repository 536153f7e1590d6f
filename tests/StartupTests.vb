<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartupTests
    Private Const SettingsFile As String = "C:\ProgramData\OBRETIX\UDS-2018\OBRETIX-2018 UDS Utilities.dat"

    <Fact>
    Public Sub StartsRefusesTheStandInDeviceAndWritesSettingsOnClose()
        Dim dir = Path.Combine(Path.GetTempPath(), "uds-start-" & Guid.NewGuid().ToString("N"))
        ' The INI dialog that Form1_Load opens is cancelled (no answer queued); the licence
        ' refusal box is answered with OK by the host.
        Using app As New AppHost(dir)
            Assert.Contains("Invalid customer ID/Access Key on selected device", app.Messages)
            Assert.False(app.Ui(Function() app.Form.OnlineToolStripMenuItem.Enabled))
            Assert.Contains("Leaf", Kvaser_Functions.Hardware_Type()(0))
            Assert.True(Directory.Exists(Path.Combine(dir, "C:\ProgramData\OBRETIX\Kvaser Device Data\Access Key")))
        End Using
        Dim settings = File.ReadAllText(Path.Combine(dir, SettingsFile))
        Assert.Contains("DeviceBaudrateIdx: 6", settings)
    End Sub
End Class
