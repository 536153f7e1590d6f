''' <summary>
''' Runs the ECU stand-in (stubs/ECU) on the tests' virtual CAN bus until Dispose; Output holds what
''' it printed, one line per request and reply.
''' </summary>
Public Class EcuProcess
    Implements IDisposable

    Private ReadOnly p As Process
    Private ReadOnly lines As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly ready As New ManualResetEventSlim(False)

    ''' <summary>
    ''' The arguments are passed straight to ECU.exe, which runs under mono with its output
    ''' redirected.
    ''' </summary>
    Public Sub New(ParamArray args() As String)
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ECU.exe")
        p = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}}
        AddHandler p.OutputDataReceived, Sub(s, e)
                                             ' Nothing marks the end of the stream.
                                             If e.Data Is Nothing Then Return
                                             lines.Enqueue(e.Data)
                                             ready.Set()
                                         End Sub
        p.Start()
        p.BeginOutputReadLine()
        ' The first printed line means the ECU is running. Without one within 30 s, the
        ' constructor throws.
        If Not ready.Wait(30000) Then Throw New TimeoutException("ECU stand-in did not start")
    End Sub

    Public ReadOnly Property Output As String
        Get
            Return String.Join(vbLf, lines)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill is skipped if the process has already exited.
        If Not p.HasExited Then p.Kill()
        p.WaitForExit(5000)
    End Sub
End Class
