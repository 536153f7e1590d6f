''' <summary>
''' Runs the program on an STA thread of its own exactly as Form1.Main does (Application.Run of the
''' My.Forms default instance) in a work folder holding the files CheckSystemEssential asks for,
''' and answers its modal dialogs: a Timer on that thread keeps ticking inside their message loops.
''' </summary>
Public Class AppHost
    Implements IDisposable

    ''' <summary>Paths to pick in the next file dialogs; an empty queue or Nothing cancels.</summary>
    Public ReadOnly FileAnswers As New ConcurrentQueue(Of String)
    ''' <summary>Button indexes for the next message boxes; an empty queue presses the first.</summary>
    Public ReadOnly MessageAnswers As New ConcurrentQueue(Of Integer)
    ''' <summary>The text of every message box shown, in order.</summary>
    Public ReadOnly Messages As New ConcurrentQueue(Of String)
    Public ReadOnly WorkDir As String
    Public Form As Form1
    Private ReadOnly shown As New ManualResetEventSlim(False)
    Private ReadOnly uiThread As Thread

    Public Sub New(ByVal workDir As String, Optional ByVal answers() As String = Nothing)
        Me.WorkDir = workDir
        Directory.CreateDirectory(workDir)
        For Each f In {"canlibCLSNET.dll", "MathsFormula.dll", "EULA Full 101101 General.rtf"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(workDir, f), True)
        Next
        If answers IsNot Nothing Then
            For Each a In answers
                FileAnswers.Enqueue(a)
            Next
        End If
        Environment.CurrentDirectory = workDir
        uiThread = New Thread(AddressOf Run)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        If Not shown.Wait(60000) Then Throw New TimeoutException("Form1 did not start")
    End Sub

    Private Sub Run()
        Dim t As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick, AddressOf AnswerDialogs
        t.Start()
        Form = WT_UDS_CAN_Diagnostic_Tool.My.MyProject.Forms.Form1
        AddHandler Form.Shown, Sub() shown.Set()
        Application.Run(Form)
        t.Stop()
        shown.Set()
    End Sub

    Private Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = o.GetType()
        Do Until t Is Nothing
            Dim f = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        Loop
        Return Nothing
    End Function

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        ' Under Mono the message loop of a closed Form1 now and then keeps running; its timer then
        ' stops, so it can't touch the dialogs of the next start, which run on another thread.
        If Form.IsDisposed Then CType(sender, System.Windows.Forms.Timer).Stop() : Return
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not f.Visible Then Continue For
            Select Case f.GetType().Name
                Case "DialogForm"
                    Dim dialog = Field(f, "owner")
                    If Not TypeOf dialog Is FileDialog Then Continue For
                    Dim answer As String = Nothing
                    FileAnswers.TryDequeue(answer)
                    If answer Is Nothing Then
                        CType(Field(dialog, "cancelButton"), Button).PerformClick()
                    Else
                        CType(Field(dialog, "fileNameComboBox"), ComboBox).Text = answer
                        CType(Field(dialog, "openSaveButton"), Button).PerformClick()
                    End If
                Case "MessageBoxForm"
                    Messages.Enqueue(CStr(Field(f, "msgbox_text")))
                    Dim index As Integer = 0
                    MessageAnswers.TryDequeue(index)
                    CType(Field(f, "buttons"), Button())(index).PerformClick()
            End Select
        Next
    End Sub

    ''' <summary>Runs action on the program's thread and returns when it is done.</summary>
    Public Sub Ui(ByVal action As Action)
        Form.Invoke(action)
    End Sub

    Public Function Ui(Of T)(ByVal func As Func(Of T)) As T
        Return CType(Form.Invoke(func), T)
    End Function

    ''' <summary>
    ''' Starts click on the program's thread without waiting for it, and returns the modal form of
    ''' type T that it opens; the test then works that form through Ui and closes it.
    ''' </summary>
    Public Function ShowModal(Of T As Form)(ByVal click As Action) As T
        Form.BeginInvoke(click)
        For i = 1 To 300
            ' Ready once it is the top form twice in a row: a message box shown from its Load
            ' handler runs its own loop (where this check also runs) before Load goes on.
            Dim found = Ui(Function() TopForm())
            Thread.Sleep(200)
            If TypeOf found Is T AndAlso found Is Ui(Function() TopForm()) Then Return CType(found, T)
        Next
        Throw New TimeoutException(GetType(T).Name & " did not open")
    End Function

    Private Shared Function TopForm() As Form
        Return Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
    End Function

    ''' <summary>
    ''' Goes online the way OnlineToolStripMenuItem_Click does once Check_Device has passed, through the program's
    ''' own members: the check itself refuses the stand-in device and stays in force.
    ''' </summary>
    Public Sub GoOnline()
        Ui(Sub()
               ActivateCAN(Form.hardwareChannel, Form.baudrate, Form.tseg1, Form.tseg2, Form.sjw, Form.noOfSample)
               Flush_Receive_Queue()
               Form.OnlineToolStripMenuItem.Text = "Offline 离线"
               Form.MI_HardwareSetting.Enabled = False
               Form.isOnline = True
               Flash.Flash_vDownloadInit()
               Form.TimerDownloadOp.Interval = 50
               Form.TimerDownloadOp.Enabled = True
               GetType(Form1).GetMethod("EnableButton", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {True})
           End Sub)
    End Sub

    ''' <summary>Picks an item as a user does, which raises SelectionChangeCommitted.</summary>
    Public Sub Pick(ByVal combo As ComboBox, ByVal index As Integer)
        Ui(Sub()
               combo.SelectedIndex = index
               GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(combo, {EventArgs.Empty})
           End Sub)
    End Sub

    ''' <summary>The log panel's text.</summary>
    Public Function Log() As String
        Return Ui(Function() Form.RichTextBox_Result.Text)
    End Function

    ''' <summary>Lets the program's thread run queued work (timers, BeginInvoke) for a while.</summary>
    Public Sub Pump(ByVal ms As Integer)
        Thread.Sleep(ms)
        Ui(Sub() Application.DoEvents())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes the top form until the program's thread ends: open dialogs first, then Form1.
        For i = 1 To 100
            If uiThread.Join(300) OrElse Form.IsDisposed Then Exit For
            Try
                Form.BeginInvoke(New Action(Sub() TopForm()?.Close()))
            Catch ex As InvalidOperationException
            End Try
        Next
    End Sub
End Class
