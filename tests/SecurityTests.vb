''' <summary>
''' Security access (issue 5): seed and key (typed or from the key library), loading and testing the key library,
''' the supplier access code. Message boxes are answered by AppHost with their first button; file dialogs with
''' the paths queued in FileAnswers.
''' </summary>
Public Class SecurityTests
    ''' <summary>
    ''' The later tests join this folder with each host's work directory, so every run gets its own
    ''' key folder and copies there cannot collide between runs.
    ''' </summary>
    Private Const KeyFolder As String = "C:\ProgramData\OBRETIX\UDS-2018\dll Key Files"
    ''' <summary>
    ''' Adds two seed types to the shared definition, so combo index 0 is 01 and index 1 is 03. It
    ''' also shows the library test button. The access-code template has B3..B0 slots that take the
    ''' four typed code bytes: "1A2B3C4D" goes out as 06,BB,01,1A,2B,3C,4D, where 06 counts the six
    ''' bytes after it.
    ''' </summary>
    Private Const Ini As String = DemoIni & "%RequestSeedType=01
%RequestSeedType=03
%DLLTestButton=TRUE
%CmdStrSupplierAccessCode=BB,01,B3,B2,B1,B0
"

    ''' <summary>Starts the program on Ini, online behind the licence check.</summary>
    Private Shared Function Start() As AppHost
        ' The definition file is handed to the host at start, and GoOnline comes only after the
        ' host exists. Tests that need the offline state build their AppHost directly instead.
        Dim app As New AppHost(NewWorkDir(), {WriteFile("sec.ini", Ini)})
        app.GoOnline()
        Return app
    End Function

    ''' <summary>Copies a library file into the key folder and loads it there with Load Key DLL.</summary>
    Private Shared Sub LoadInKeyFolder(ByVal app As AppHost, ByVal source As String, ByVal name As String)
        ' The target is already inside the key folder. The load then needs only the open-dialog
        ' answer, unlike the outside-source test, which must also queue a save path.
        Dim target = Path.Combine(app.WorkDir, KeyFolder, name)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, source), target)
        app.FileAnswers.Enqueue(target)
        ' The click goes through app.Ui so it runs on the form's thread, and it consumes the
        ' queued path.
        app.Ui(Sub() app.Form.btnLoadDLLKey.PerformClick())
    End Sub

    ''' <summary>The key the customer's library gives for a seed (hex) and seed type.</summary>
    Private Shared Function KeyFor(ByVal seedType As Byte, ByVal seed As String) As String
        ' The hex seed is padded with sixteen zeros before eight two-character pairs are parsed.
        ' For example, "11223344" becomes 11,22,33,44,00,00,00,00, and anything beyond sixteen
        ' characters is ignored.
        Dim b = Enumerable.Range(0, 8).Select(Function(i) Convert.ToByte((seed & "0000000000000000").Substring(2 * i, 2), 16)).ToArray()
        Dim calc As New Global.UDS.UDS_wCalcKey
        Dim key = ""
        ' The key arrives only through the keyObtained event, whose four bytes b0..b3 are joined
        ' as uppercase two-digit hex. If the event has not fired by the time GetKey returns, the
        ' function returns "".
        AddHandler calc.keyObtained, Sub(s As Object, e As Object) key = String.Concat({e.b0, e.b1, e.b2, e.b3}.Select(Function(x) CByte(x).ToString("X2")))
        calc.GetKey(seedType, b(0), b(1), b(2), b(3), b(4), b(5), b(6), b(7))
        Return key
    End Function

    ''' <summary>The ECU stand-in's output once it holds text (its lines reach the test just after the reply).</summary>
    Private Shared Function EcuSaid(ByVal ecu As EcuProcess, ByVal text As String) As String
        ' Polls every 100 ms for about five seconds. The output is returned even when the text
        ' never appears, so the caller's assertion reports what was actually said.
        For i = 1 To 50
            If ecu.Output.Contains(text) Then Exit For
            Thread.Sleep(100)
        Next
        Return ecu.Output
    End Function

    Private Shared Sub Click(ByVal app As AppHost, ByVal button As Button)
        app.Ui(Sub() button.PerformClick())
    End Sub

    <Fact>
    Public Sub GetSeedShowsTheSeedAndTheLibraryKeyWhichSendKeyGetsAccepted()
        Using ecu As New EcuProcess(), app = Start()
            LoadInKeyFolder(app, "KeyDll.dll", "KeyDll.dll")
            ' With auto key generation on, Get Seed also fills the key box from the loaded
            ' library.
            app.Ui(Sub() app.Form.chkAutoGenKey.Checked = True)
            Click(app, app.Form.btnGetSeed)
            ' Takes the last positive seed reply and drops its 14-character "TX 7E8: 67 01 "
            ' prefix and the spaces. For example, "TX 7E8: 67 01 11 22 33 44" gives "11223344".
            Dim seed = EcuSaid(ecu, "TX 7E8: 67 01 ").Split(CChar(vbLf)).Last(Function(l) l.StartsWith("TX 7E8: 67 01 ")).Substring(14).Replace(" ", "")
            Assert.Equal(seed, app.Ui(Function() app.Form.txtSeed.Text))
            Assert.Equal(KeyFor(1, seed), app.Ui(Function() app.Form.txtKey.Text))
            Click(app, app.Form.btnSendKey)
            Dim key = KeyFor(1, seed)
            ' Send Key uses sub-function 02, one above the seed request 01. The eight-character
            ' key is split into four bytes after the 06 byte count.
            Assert.Contains(String.Format("Req >>   06,27,02,{0},{1},{2},{3}", key.Substring(0, 2), key.Substring(2, 2), key.Substring(4, 2), key.Substring(6, 2)), app.Log())
            Assert.Contains("Ack >>   02 67 02", app.Log())
            Assert.Contains("security level 01 unlocked", EcuSaid(ecu, "unlocked"))
        End Using
    End Sub

    <Fact>
    Public Sub SendKeyTypedWrongKeyShowsTheNakNameAndTheRightKeyUnlocks()
        Using ecu As New EcuProcess(), app = Start()
            ' Index 1 is the second RequestSeedType line, 03, so the accepted reply later is 67
            ' 04.
            app.Ui(Sub() app.Form.comboSeedType.SelectedIndex = 1)
            Click(app, app.Form.btnGetSeed)
            ' No library loaded: the key box stays empty for the user to type in.
            Assert.Equal("", app.Ui(Function() app.Form.txtKey.Text))
            app.Ui(Sub() app.Form.txtKey.Text = "00000000")
            Click(app, app.Form.btnSendKey)
            ' 35 is the negative response code that the definition's NAK table names invalidKey,
            ' and the log shows both forms.
            Assert.Contains("7F 27 35", app.Log())
            Assert.Contains("invalidKey", app.Log())
            ' A fresh seed is fetched after the rejected key, and the right key is computed from
            ' that new seed.
            Click(app, app.Form.btnGetSeed)
            Dim seed = app.Ui(Function() app.Form.txtSeed.Text)
            ' The key is typed rather than generated, because this program has no library loaded.
            app.Ui(Sub() app.Form.txtKey.Text = KeyFor(3, seed))
            Click(app, app.Form.btnSendKey)
            Assert.Contains("Ack >>   02 67 04", app.Log())
            Assert.Contains("security level 03 unlocked", EcuSaid(ecu, "unlocked"))
        End Using
    End Sub

    <Fact>
    Public Sub LoadKeyLibraryCopiesItIntoTheKeyFolderAndTheNextStartReloadsIt()
        ' WriteFile creates a new empty temporary folder, so the library is placed outside the key
        ' folder.
        Dim source = Path.Combine(Path.GetDirectoryName(WriteFile("readme.txt", "")), "KeyDll.dll")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KeyDll.dll"), source)
        Dim dir As String
        Using app = Start()
            dir = app.WorkDir
            ' The open dialog picks the file outside the key folder; the program asks (message box) where
            ' to save it and the save dialog names the key folder.
            app.FileAnswers.Enqueue(source)
            app.FileAnswers.Enqueue(Path.Combine(dir, KeyFolder, "KeyDll.dll"))
            Click(app, app.Form.btnLoadDLLKey)
            Assert.StartsWith("Please select a folder or create a folder to save this DLL Key file !", app.Messages.Last())
            Assert.True(File.Exists(Path.Combine(dir, KeyFolder, "KeyDll.dll")))
            Assert.Equal("Key File: KeyDll.dll", app.Ui(Function() app.Form.lblDLLKeyFile.Text))
            ' The auto-key check box is shown only while a library is loaded.
            Assert.True(app.Ui(Function() app.Form.chkAutoGenKey.Visible))
            ' Leaving the Using closes the window, which writes the settings file.
        End Using
        ' This second host gets no definition file and reuses the first host's work directory.
        ' Label and check box state can only come from the settings written at the first close.
        Using app As New AppHost(dir)
            Assert.Equal("Key File: KeyDll.dll", app.Ui(Function() app.Form.lblDLLKeyFile.Text))
            Assert.True(app.Ui(Function() app.Form.chkAutoGenKey.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub LoadKeyLibraryRefusesAnotherVersionAndASaveOutsideTheKeyFolder()
        Using app = Start()
            ' Any other .NET library has another assembly version than 5.0.0.0.
            LoadInKeyFolder(app, "MathsFormula.dll", "OtherKey.dll")
            ' The version check runs on the copy inside the key folder and leaves the label
            ' unloaded.
            Assert.StartsWith("Incorrect DLL version file selected !" & vbCrLf & vbCrLf & "Expected version is V5.0.0.0", app.Messages.Last())
            Assert.Equal("Key File:  Not Loaded", app.Ui(Function() app.Form.lblDLLKeyFile.Text))
            Assert.False(app.Ui(Function() app.Form.chkAutoGenKey.Visible))
        End Using
        Using app = Start()
            app.FileAnswers.Enqueue(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KeyDll.dll"))
            ' The save path is the work directory itself, outside the key folder. The load is
            ' aborted and nothing is copied there.
            app.FileAnswers.Enqueue(Path.Combine(app.WorkDir, "KeyDll.dll"))
            Click(app, app.Form.btnLoadDLLKey)
            Assert.Equal("Load DLL Key file operation has aborted !", app.Messages.Last())
            Assert.False(File.Exists(Path.Combine(app.WorkDir, "KeyDll.dll")))
            Assert.Equal("Key File:  Not Loaded", app.Ui(Function() app.Form.lblDLLKeyFile.Text))
        End Using
    End Sub

    <Fact>
    Public Sub LibraryTestComputesTheKeyFromTheSeedBoxWithoutSending()
        Using app = Start()
            ' This button is visible because the definition sets DLLTestButton=TRUE.
            Assert.True(app.Ui(Function() app.Form.btnDLLTest.Visible))
            LoadInKeyFolder(app, "KeyDll.dll", "KeyDll.dll")
            app.Ui(Sub()
                       app.Form.chkAutoGenKey.Checked = True
                       app.Form.txtSeed.Text = "11223344"
                   End Sub)
            Click(app, app.Form.btnDLLTest)
            ' The test pads the eight-character seed box to sixteen characters, the same zero
            ' padding that KeyFor applies.
            Assert.Equal("1122334400000000", app.Ui(Function() app.Form.txtSeed.Text))
            Assert.Equal(KeyFor(1, "11223344"), app.Ui(Function() app.Form.txtKey.Text))
            ' No ECU process runs here, and the log must hold no request at all.
            Assert.DoesNotContain("Req >>", app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub SupplierAccessCodeGoesOutFromTheTemplateAndTheEyeShowsIt()
        Using ecu As New EcuProcess(), app = Start()
            Dim eye = app.Form.lblSupplierAccessCodeView
            app.Ui(Sub() app.Form.txtSupplierAccessCode.Text = "1A2B3C4D")
            ' OnMouseDown is protected, so it is invoked by reflection to simulate pressing the
            ' eye. While it is held, PasswordChar 0 shows the code in clear.
            app.Ui(Sub() GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(eye, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)}))
            Assert.Equal(ChrW(0), app.Ui(Function() app.Form.txtSupplierAccessCode.PasswordChar))
            ' Releasing the eye masks the code again with '*'.
            app.Ui(Sub() GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(eye, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)}))
            Assert.Equal("*"c, app.Ui(Function() app.Form.txtSupplierAccessCode.PasswordChar))
            Click(app, app.Form.btnSupplierAccessCodeSend)
            Assert.Contains("RX 7E0: BB 01 1A 2B 3C 4D", EcuSaid(ecu, "RX 7E0: BB"))
            Assert.Contains("Req >>   06,BB,01,1A,2B,3C,4D", app.Log())
            Assert.Contains("Ack >>   06 FB 01 1A 2B 3C 4D", app.Log())
            ' A code byte that reads like a later tag is sent as typed.
            app.Ui(Sub() app.Form.txtSupplierAccessCode.Text = "B1B2B3B0")
            Click(app, app.Form.btnSupplierAccessCodeSend)
            Assert.Contains("RX 7E0: BB 01 B1 B2 B3 B0", EcuSaid(ecu, "RX 7E0: BB 01 B"))
        End Using
    End Sub

    <Fact>
    Public Sub SupplierAccessCodeIsRefusedWhenShortOrOffline()
        ' Started without GoOnline, so the send can pass the length check and then meet the
        ' offline state.
        Using app As New AppHost(NewWorkDir(), {WriteFile("sec.ini", Ini)})
            app.Ui(Sub() app.Form.txtSupplierAccessCode.Text = "1A2B")
            Click(app, app.Form.btnSupplierAccessCodeSend)
            ' The eight-character length check comes before the online check, so "1A2B" never
            ' reaches the network warning.
            Assert.Equal("Supplier Access code is 8 Hex characters long !", app.Messages.Last())
            app.Ui(Sub() app.Form.txtSupplierAccessCode.Text = "1A2B3C4D")
            Click(app, app.Form.btnSupplierAccessCodeSend)
            Assert.Contains("Warning: CAN network is not On Line --> Service Aborted!!", app.Log())
        End Using
    End Sub
End Class
