''' <summary>
''' Holds one UDS diagnostic configuration in memory: the tester's transmit, alternate transmit and
''' receive CAN IDs, the diagnostic mode, timing values, and lists of services, diagnostic modes,
''' DTC status bytes, DTC entries, NAK responses and syntax errors. Callers mostly read it through
''' Get_ functions, which return the stored values or the same ArrayList objects. The CAN IDs are
''' turned into hex text by sCANID_IntToHex, which also rejects IDs wider than 29 bits. The scalar
''' settings and the diagnostic mode list are shared with Form1's Bkup_ fields. The parameterless
''' constructor reloads them from Form1, and bkupDataToForm1 writes them back. Flash command strings
''' are read for the OEM programming-date text and tooltip.
''' </summary>
Public Class UDS_Data_Layer

    ''' <summary>
    ''' The tester IDs are stored as unsigned 32-bit numbers and only leave the class as hex text
    ''' from sCANID_IntToHex; the alternate transmit ID is used instead of this one while
    ''' Form1.optTxIDAlt is checked.
    ''' </summary>
    Private UDS_iTesterTxID As UInt32                         'Diagnostic Tester Tx ID
    Private UDS_iTesterTxIDAlt As UInt32                         'Diagnostic Tester Tx ID
    Private UDS_iTesterRxID As UInt32                         'Diagnostic Tester Rx ID

    Private File_Name As String                 '12 Bytes File Name

    Private Diag_Mode As Byte                   'Diagnostic Mode
    Private Project_Title As String             '20 Bytes Data Field Title of the Project

    ''' <summary>
    ''' Pairs a mode byte with its text name; UDS_sGetDiagCode reads DM_Description and DM_Mode by
    ''' name from the items in UDS_abDiag_Mode.
    ''' </summary>
    Protected Structure Diagnostic_Mode
        Public Property DM_Mode() As Byte                   '1 Byte
            Get
                Return Mode
            End Get
            Set(ByVal Value As Byte)
                Mode = Value
            End Set
        End Property

        Public Property DM_Description() As String         '30 Bytes
            Get
                Return Description
            End Get
            Set(value As String)
                Description = value
            End Set
        End Property
        Private Mode As Byte
        Private Description As String
    End Structure

    ''' <summary>
    ''' Get_Service_Data hands out this same list object, so a caller that adds or removes items
    ''' changes the class's data directly.
    ''' </summary>
    Private UDS_Diag_Service_Data As New ArrayList

    ''' <summary>
    ''' One selectable option of a service; a service keeps a list of these in its DSD_Options.
    ''' </summary>
    Protected Structure Diagnostic_Options_Data
        Public Property DOD_Name() As String
            Get
                Return Option_Name
            End Get
            Set(value As String)
                Option_Name = value
            End Set
        End Property

        Public Property DOD_Type() As Boolean               'True if it is a fixed data, false if it is flexibility data
            Get
                Return Option_Type
            End Get
            Set(value As Boolean)
                Option_Type = value
            End Set
        End Property

        Public Property DOD_Value() As Integer
            Get
                Return Option_Value
            End Get
            Set(value As Integer)
                Option_Value = value
            End Set
        End Property

        Public Property DOD_Flag() As Integer
            Get
                Return Option_Flag
            End Get
            Set(value As Integer)
                Option_Flag = value
            End Set
        End Property

        Public Property DOD_TypeDL() As Byte
            Get
                Return Option_TypeDL
            End Get
            Set(value As Byte)
                Option_TypeDL = value
            End Set
        End Property


        Private Option_Name As String                       'Data with Option name
        Private Option_Type As Boolean
        Private Option_Value As Integer
        Private Option_Flag As String
        Private Option_TypeDL As Byte
    End Structure

    ''' <summary>
    ''' One diagnostic service entry: its name, ID byte, message and descriptor text arrays, and its
    ''' option list.
    ''' </summary>
    Protected Structure Diagnostic_Service_Data
        Public Property DSD_Name() As String
            Get
                Return Service_Name
            End Get
            Set(value As String)
                Service_Name = value
            End Set
        End Property

        Public Property DSD_ID() As Byte
            Get
                Return Service_ID
            End Get
            Set(value As Byte)
                Service_ID = value
            End Set
        End Property

        Public Property DSD_Message() As String()
            Get
                Return Service_Message
            End Get
            Set(value As String())
                Service_Message = value
            End Set
        End Property

        Public Property DSD_Descriptor() As String()
            Get
                Return Service_Descriptor
            End Get
            Set(value As String())
                Service_Descriptor = value
            End Set
        End Property

        Public Property DSD_Options() As ArrayList
            Get
                Return Service_Options
            End Get
            Set(value As ArrayList)
                Service_Options = value
            End Set
        End Property

        Private Service_Name As String                      'Diagnostics Service ID Name
        Private Service_ID As String                        '1 Byte
        Private Service_Message As String()
        Private Service_Descriptor As String()
        Private Service_Options As ArrayList
    End Structure

    'Functions
    Public Function Get_Service_Data() As ArrayList
        Get_Service_Data = UDS_Diag_Service_Data
    End Function

    Public Function Get_Project_Title() As String
        Get_Project_Title = Project_Title
    End Function



    ''' <summary>
    ''' Picks the alternate or the standard transmit ID according to the Form1 radio button at the
    ''' moment of the call, so the result can change between calls without this class changing.
    ''' </summary>
    Public Function Get_UDSTesterTx_IDActive() As String
        Dim sTmp As String

        If Form1.optTxIDAlt.Checked Then
            sTmp = sCANID_IntToHex(UDS_iTesterTxIDAlt)
        Else
            sTmp = sCANID_IntToHex(UDS_iTesterTxID)
        End If

        Return (sTmp)
    End Function

    Public Function Get_UDSTesterTx_ID() As String
        Dim sTmp As String

        sTmp = sCANID_IntToHex(UDS_iTesterTxID)
        Return (sTmp)
    End Function

    Public Function Get_UDSTesterTx_IDAlt() As String
        Dim sTmp As String

        sTmp = sCANID_IntToHex(UDS_iTesterTxIDAlt)
        Return (sTmp)
    End Function
    Public Function Get_UDSTesterRx_ID() As String
        Dim sTmp As String

        sTmp = sCANID_IntToHex(UDS_iTesterRxID)
        Return sTmp

    End Function


    ''' <summary>
    ''' Formats a CAN ID as big-endian hex. A value that fits in 11 bits gives 3 digits, any other
    ''' valid value gives 8 digits, and one using bits above bit 28 gives "00000000" after a warning
    ''' is shown on Form1.
    ''' </summary>
    Private Function sCANID_IntToHex(ByVal CanID As Integer) As String
        Dim tmpBytes() As Byte
        Dim sTMP As String

        tmpBytes = System.BitConverter.GetBytes(CanID)  'BitConverter.GetBytes returns Little-Endian bytes

        ' The four little-endian bytes are written from highest to lowest, for example 0x7E0
        ' (2016) gives bytes E0 07 00 00 and the text "000007E0".
        sTMP = tmpBytes(3).ToString("X2")
        sTMP = sTMP + tmpBytes(2).ToString("X2")
        sTMP = sTMP + tmpBytes(1).ToString("X2")
        sTMP = sTMP + tmpBytes(0).ToString("X2")

        ' The top three bits of the highest byte are bits 29 to 31 of the ID; 0x18DA10F1 has top
        ' byte 0x18, which passes, while 0x20000000 or any negative value fails here.
        If (tmpBytes(3) And &HE0) Then  'Ext frame: ID 0..0x1FFFFFFF
            sTMP = "... Warning警报: CAN ID " + sTMP + "h exceed 29 bits 识别码超过29位"
            Form1.DisplayStr(sTMP)
            sCANID_IntToHex = "00000000"
            Exit Function
        End If

        ' Standard 11-bit IDs keep only their last three digits, so "000007E0" becomes "7E0"; this
        ' check comes after the width test, so negative inputs never reach it.
        If CanID <= 2047 Then
            sTMP = Strings.Right(sTMP, 3)
        End If
        sCANID_IntToHex = sTMP

    End Function


    ''' <summary>
    ''' Builds display text from the Flash OEM programming-date command and its DID with commas
    ''' stripped, for example a DID of "F1,99" shows as "(DID=F199)".
    ''' </summary>
    Public Function Get_FlashProgDateOEMStr() As String
        Dim sTmp As String
        'Continue to add if more type of Data Format to be supported

        sTmp = Flash.mFA_sCmdStrUpdateFlashProgDateOEM + " (DID=" + Flash.mFA_sDIDUpdateFlashProgDateOEM.Replace(",", "") + ")"
        Get_FlashProgDateOEMStr = sTmp

    End Function

    Public Function Get_Diag_Mode() As String
        ' Hex gives no leading zero, so mode 3 returns "3" and not "03".
        Get_Diag_Mode = Hex(Diag_Mode)
    End Function

    Public Function Get_Diag_Mode_List() As ArrayList
        ' Returns UDS_Diag_Mode, declared near the constructors, which is a different list from
        ' UDS_abDiag_Mode searched by UDS_sGetDiagCode.
        Get_Diag_Mode_List = UDS_Diag_Mode

    End Function

    Protected Structure DTC_Status_Byte
        Public Property DTCSB_Description() As String
            Get
                Return Description
            End Get
            Set(value As String)
                Description = value
            End Set
        End Property

        Public Property DTCSB_Status_Byte() As Byte
            Get
                Return Status_Byte
            End Get
            Set(value As Byte)
                Status_Byte = value
            End Set
        End Property

        Public Property DTCSB_Check_Byte() As Byte
            Get
                Return Check_Byte
            End Get
            Set(value As Byte)
                Check_Byte = value
            End Set
        End Property
        Private Description As String
        Private Status_Byte As Byte
        Private Check_Byte As Byte
    End Structure

    ''' <summary>
    ''' List of DTC status byte entries handed out by reference through Get_DTC_Status_Byte.
    ''' </summary>
    Private UDS_DTC_Status_Byte As New ArrayList

    Public Function Get_DTC_Status_Byte() As ArrayList
        Get_DTC_Status_Byte = UDS_DTC_Status_Byte
    End Function

    Protected Structure DTC_Data
        Public Property DTCD_Name() As String
            Get
                Return DTC_Name
            End Get
            Set(value As String)
                DTC_Name = value
            End Set
        End Property

        Public Property DTCD_Code() As String
            Get
                Return DTC_Code
            End Get
            Set(value As String)
                DTC_Code = value
            End Set
        End Property
        Private DTC_Name As String
        Private DTC_Code As String
        Private DTC_Status As ArrayList
    End Structure

    ''' <summary>
    ''' DTC entries handed out by reference through Get_DTC_Data.
    ''' </summary>
    Private UDS_DTC_Data As New ArrayList

    Public Function Get_DTC_Data() As ArrayList
        Get_DTC_Data = UDS_DTC_Data
    End Function

    Private UDS_Nak_Response As New ArrayList
    Public Function Get_NAK_Data() As ArrayList
        Get_NAK_Data = UDS_Nak_Response
    End Function

    ''' <summary>
    ''' These defaults hold only for an instance made with a file name; the parameterless
    ''' constructor replaces them with Form1's backed-up values.
    ''' </summary>
    Private Tester_Present As Integer = 5000
    Private SecurityFunction As Boolean = False
    Private SeperateTime As Integer = 500

    Public Function Get_Tester_Present() As Integer
        Get_Tester_Present = Tester_Present
    End Function

    Public Function Get_Seperate_Time() As Integer
        Get_Seperate_Time = SeperateTime
    End Function
    Public Function Get_Security_Function_Status() As Boolean
        Get_Security_Function_Status = SecurityFunction
    End Function

    Public Sub UpdateTesterTxID(ByVal ID As Long)
        ' The Long is narrowed to UInt32 on assignment, so a negative value or one above 32 bits
        ' raises an overflow instead of being stored.
        UDS_iTesterTxID = ID
    End Sub
    Public Sub UpdateTesterTxIDAlt(ByVal ID As Long)  'update Tester_ID   (Used for setting CAN ID suitable for other-than-standard)
        UDS_iTesterTxIDAlt = ID
    End Sub
    Public Sub UpdateTesterRxID(ByVal ID As Long)  'update Tester_ID   (Used for setting CAN ID suitable for other-than-standard)
        UDS_iTesterRxID = ID
    End Sub

    ''' <summary>
    ''' Directive names, each starting with "%", that mark the sections and settings of a
    ''' configuration text.
    ''' </summary>
    Private ReadOnly keywords() As String = _
                                {"%Title", "%Target", "%Source", "%DiagMode", "%TesterPresentInterval", "%SeperateTime", _
                                "%EEAccessFnCode", _
                                "%NAK", "%SID", "%NAKCode", _
                                "%DTC_Status", "%Status", _
                                "%DTC_ID", "%Name", _
                                "%Service", "%option", "%Descriptor", "%Parameter", "%RdDataIDAscii"}
    ''' <summary>
    ''' Collected syntax error entries, returned by reference through Get_Syntax_Error.
    ''' </summary>
    Private syntaxError As New ArrayList
    Public Function Get_Syntax_Error() As ArrayList
        Get_Syntax_Error = syntaxError
    End Function

    ''' <summary>
    ''' Backed up to and restored from Form1 together with the timing fields.
    ''' </summary>
    Public UDS_iDefaultDownloadDataXferSize As Integer = 514

    ''' <summary>
    ''' Sets the tooltip of Form1's OEM update button to the command, its DID and the fingerprint
    ''' state, then shows the button; the button is made visible even when no command is set, in
    ''' which case the tooltip holds only the first line.
    ''' </summary>
    Public Sub HintUpdateOEMFPCmdStr()
        Dim myStr As String

        myStr = Flash.mFA_sCmdStrUpdateFlashProgDateOEM
        myStr = myStr + "  -->  (DID= " + Flash.mFA_sDIDUpdateFlashProgDateOEM.Replace(",", "") + ")" + vbCrLf
        If Not (Flash.mFA_sCmdStrUpdateFlashProgDateOEM = "") Then
            If (Flash.mFA_sCmdStrManualEntryFingerPrintOEM = "") Then
                myStr = myStr + "指纹 Finger Print= (尚未输入 Not Yet Entered)"
            Else
                ' A "{" in the command marks it as taking the entered fingerprint as inserted
                ' data, so the entry is shown in braces; otherwise the entry is shown as a
                ' complete command.
                If (InStr(Flash.mFA_sCmdStrUpdateFlashProgDateOEM, "{") <> 0) Then
                    myStr = myStr + "指定数据 Specified Data = {" + Flash.mFA_sCmdStrManualEntryFingerPrintOEM + "}"
                Else
                    myStr = myStr + "全指纹命令 Full Command = " + Flash.mFA_sCmdStrManualEntryFingerPrintOEM
                End If
            End If
        End If

        Form1.ToolTipLoadHexFile.SetToolTip(Form1.btnProgramUpdateDateOEM, myStr)
        Form1.btnProgramUpdateDateOEM.Visible = True
    End Sub

    ''' <summary>
    ''' Current wait time used for response-pending replies; it starts equal to the standard value,
    ''' and UDS_UpdateRCRRP_WaitTimeExt switches it to the extended one.
    ''' </summary>
    Public UDS_iReqCorrRxRespPendWaitTime As Integer = 2500
    Public UDS_iReqCorrRxRespPendWaitTimeStd As Integer = 2500
    Public UDS_iReqCorrRxRespPendWaitTimeExt As Integer = 5000

    ''' <summary>
    ''' Works only through its side effect on the current wait time; no result is assigned, so
    ''' callers receive 0.
    ''' </summary>
    Public Function UDS_UpdateRCRRP_WaitTimeExt() As Integer
        UDS_iReqCorrRxRespPendWaitTime = UDS_iReqCorrRxRespPendWaitTimeExt
    End Function

    '   <RCRRP handling for Diagnostic DLL. Need the ExtCmnd setting of each diagnostic session to delay/continue the while-loop reply condition.>
    Public UDS_abDiag_Mode As New ArrayList

    'Inputdata "Diag" input original string content (e.g. 0x0B, or "EXTENDED MODE")
    'Outputdata "sDiagCode" return in hex string code without the "0x".
    '   if input diagnotic code in string ASCII is unknown, return "00".
    Public Function UDS_sGetDiagCode(ByVal Diag As String) As String
        Dim i As Integer, iSize As Integer
        Dim sDiagCode As String = ""
        Dim sStr As String

        ' Both sides are upper-cased, so the match on mode names ignores case.
        Diag = UCase(Diag)
        ' With no mode list loaded the function returns an empty string.
        If UDS_abDiag_Mode Is Nothing OrElse UDS_abDiag_Mode.Count = 0 Then
            GoTo UDS_sGetDiagCode_End
        End If
        iSize = UDS_abDiag_Mode.Count - 1
        For i = 0 To iSize
            ' Items are read late-bound, so every item must expose DM_Description and DM_Mode or
            ' this call fails at run time.
            sStr = UCase(UDS_abDiag_Mode.Item(i).DM_Description)
            If sStr = Diag Then
                ' Prefixing "00" and keeping two characters pads the code, for example mode 3
                ' gives "003" and then "03", and mode 0x10 gives "10"; the first matching name
                ' wins and a name with no match leaves the result empty.
                sDiagCode = "00" + Hex(UDS_abDiag_Mode.Item(i).DM_Mode)
                sDiagCode = Strings.Right(sDiagCode, 2)
                Exit For
            End If
        Next

UDS_sGetDiagCode_End:
        UDS_sGetDiagCode = sDiagCode
    End Function

    'Test code only, not for production
    Public Sub RCRRPData_Debug()
        Dim iTmp As Integer

        ' Switches the current wait to the extended value, then loads each related value into iTmp
        ' in turn; each read replaces the previous one and nothing is returned.
        UDS_iReqCorrRxRespPendWaitTime = UDS_iReqCorrRxRespPendWaitTimeExt
        iTmp = UDS_iReqCorrRxRespPendWaitTimeStd
        iTmp = UDS_iReqCorrRxRespPendWaitTimeExt
        iTmp = Form1.Bkup_UDS_iReqCorrRxRespPendWaitTimeStd
        iTmp = Form1.Bkup_UDS_iReqCorrRxRespPendWaitTimeExt
    End Sub

    ''' <summary>
    ''' Restores the settings saved on Form1, so a new instance continues from the last backed-up
    ''' state rather than from the field defaults.
    ''' </summary>
    Sub New()
        Call ResumeDataFromForm1()
    End Sub

    ''' <summary>
    ''' Keeps the field defaults and only records the file name; nothing is read from Form1.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        File_Name = fileName
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Mode list returned by Get_Diag_Mode_List; it is not part of the Form1 backup.
    ''' </summary>
    Private UDS_Diag_Mode As New ArrayList


    ''' <summary>
    ''' Copies the scalar settings and the diagnostic mode list to Form1. Diag_Mode and the service,
    ''' DTC, NAK and syntax error lists are not included.
    ''' </summary>
    Private Sub bkupDataToForm1()
        Form1.Bkup_UDS_iTesterTxID = UDS_iTesterTxID
        Form1.Bkup_UDS_iTesterTxIDAlt = UDS_iTesterTxIDAlt
        Form1.Bkup_UDS_iTesterRxID = UDS_iTesterRxID

        Form1.Bkup_Tester_Present = Tester_Present
        Form1.Bkup_Tester_Present = Tester_Present
        Form1.Bkup_SecurityFunction = SecurityFunction
        Form1.Bkup_SeperateTime = SeperateTime
        Form1.Bkup_UDS_iReqCorrRxRespPendWaitTime = UDS_iReqCorrRxRespPendWaitTime
        Form1.Bkup_UDS_iReqCorrRxRespPendWaitTimeStd = UDS_iReqCorrRxRespPendWaitTimeStd
        Form1.Bkup_UDS_iReqCorrRxRespPendWaitTimeExt = UDS_iReqCorrRxRespPendWaitTimeExt

        Form1.Bkup_UDS_iDefaultDownloadDataXferSize = UDS_iDefaultDownloadDataXferSize
        ' ArrayList is a reference type, so Form1 keeps the same list object, not a copy, and
        ' later edits on either side are seen by both.
        Form1.Bkup_UDS_abDiag_Mode = UDS_abDiag_Mode
    End Sub
    ''' <summary>
    ''' Reverse of bkupDataToForm1, field for field, and it must stay in step with it when a field
    ''' is added.
    ''' </summary>
    Private Sub ResumeDataFromForm1()
        UDS_iTesterTxID = Form1.Bkup_UDS_iTesterTxID
        UDS_iTesterTxIDAlt = Form1.Bkup_UDS_iTesterTxIDAlt
        UDS_iTesterRxID = Form1.Bkup_UDS_iTesterRxID

        Tester_Present = Form1.Bkup_Tester_Present
        SecurityFunction = Form1.Bkup_SecurityFunction
        SeperateTime = Form1.Bkup_SeperateTime

        UDS_iReqCorrRxRespPendWaitTime = Form1.Bkup_UDS_iReqCorrRxRespPendWaitTime
        UDS_iReqCorrRxRespPendWaitTimeStd = Form1.Bkup_UDS_iReqCorrRxRespPendWaitTimeStd
        UDS_iReqCorrRxRespPendWaitTimeExt = Form1.Bkup_UDS_iReqCorrRxRespPendWaitTimeExt

        UDS_iDefaultDownloadDataXferSize = Form1.Bkup_UDS_iDefaultDownloadDataXferSize
        ' The instance takes Form1's list object itself, so every instance created this way shares
        ' one mode list with Form1.
        UDS_abDiag_Mode = Form1.Bkup_UDS_abDiag_Mode
    End Sub
End Class
