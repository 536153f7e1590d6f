''' <summary>Input files the tests make: a definition file for the ECU stand-in.</summary>
Public Module TestFiles
    ''' <summary>
    ''' Each line is %Key=value, and each service block runs from %Service to its %End. The NAK
    ''' block maps response codes to names, such as 35 to invalidKey, which the security tests find
    ''' in the log. Target 7E0 and Source 7E8 match the RX 7E0 and TX 7E8 lines of the ECU output.
    ''' </summary>
    Public Const DemoIni As String = "%OBDServiceType=UDS
// Definition file for the ECU stand-in
%Title=Demo ECU
%Target=7E0
%TesterTxIDAlt=7DF
%Source=7E8
%TesterPresentInterval=1000
%SeperateTime=50
%DiagMode=01,Default
%DiagMode=02,Programming
%DiagMode=03,Extended
%DiagMode=40,Supplier
%DTCReadStatusCountMask=FF
%DTCReadCurrentStatusMask=FF
%DTCClearInfoByStatusMask=FF,FF,FF
%Service=ReadDataByIdentifier
%SID=22
%option1=F190,VIN (ASCII),Word
%option1=F40D,Data:Speed(F;1;1;D;km/h):Temp(F;2;1;D-40;degC),Word
%option1=F199,Date (BCD),Word
%option1=F40D,State:Mode(V;1;1;{50=on|0=off}):Flags(B;2;1;{1=b1|2=b2}),Word
%option1=F40E,Missing,Word
%Parameter=%option1
%Descriptor=DID high,DID low
%End
%Service=WriteDataByIdentifier
%SID=2E
%option1=F40D,Data,Word
%Parameter=%option1,11,22
%Descriptor=DID high,DID low,Byte 1,Byte 2
%End
%Service=ReadDTCInformation
%SID=19
%option1=02,reportDTCByStatusMask,Byte
%option1=01,reportNumberOfDTCByStatusMask,Byte
%Parameter=%option1,FF
%Descriptor=Sub-function,Status mask
%End
%Service=ReadMemoryByAddress
%SID=23
%Parameter=00
%Descriptor=Format
%End
%Service=RoutineControl
%SID=31
%Parameter=01,FF,00,00,00,10,00,00,00,00,10
%Descriptor=Start,Id high,Id low,A3,A2,A1,A0,S3,S2,S1,S0
%End
%NAK
%NAKCode=11,serviceNotSupported
%NAKCode=31,requestOutOfRange
%NAKCode=35,invalidKey
%End
%Name=Battery voltage low,A10016
%Name=Wheel speed sensor,C12387
%Status=testFailed,01,01
%Status=confirmedDTC,08,08
"

    ''' <summary>Writes text to name in a new temporary folder and returns its path.</summary>
    Public Function WriteFile(ByVal name As String, ByVal text As String) As String
        ' A new GUID folder for each call keeps equal file names apart. SecurityTests relies on
        ' this to get an empty folder from the returned path.
        Dim dir = Path.Combine(Path.GetTempPath(), "uds-in-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim file = Path.Combine(dir, name)
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    Public Function NewWorkDir() As String
        ' Only a unique path is returned, and nothing is created here.
        Return Path.Combine(Path.GetTempPath(), "uds-run-" & Guid.NewGuid().ToString("N"))
    End Function
End Module
