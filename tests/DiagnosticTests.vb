''' <summary>Diagnostic requests against the ECU stand-in (issue 4).</summary>
Public Class DiagnosticTests
    <Fact>
    Public Sub ExecuteReadsAMultiFrameAsciiReply()
        Using ecu As New EcuProcess(), app As New AppHost(NewWorkDir(), {WriteFile("demo.ini", DemoIni)})
            app.GoOnline()
            app.Pick(app.Form.ComBox_Service_ID, 0)
            app.Ui(Sub() app.Form.BTN_ExecuteCommand.PerformClick())
            Assert.Contains("LWTUDS2018ECU0001", app.Log())
        End Using
    End Sub
End Class
