''' <summary>
''' Decides whether the attached CAN interface may be used. It restarts the CAN channel, reads the
''' EAN, serial number and customer data from the device, then closes the channel. For an EAN in the
''' recognised list, the device's customer data is dropped and an 8-byte key is loaded from a text
''' file in fileDeviceDataDir; the user may import that file through a file dialog.
''' GetAccessKeyFromFile finds the file by a name built from the EAN and serial, and
''' Verify_Device.Verify_Data gives the final answer.
''' </summary>
Module Module_DeviceKey

    Function Check_Device() As Boolean
        Dim DataObj As New Verify_Device
        Dim Mycustomer_key() As Byte
        Dim EAN_Num As ULong
        Dim SN As Long
        Check_Device = False

        ' A channel that is already open is closed first, so ActivateCAN starts from the form's
        ' current channel and bit-timing settings.
        If KF_ACTIVATED = True Then
            DeActivateCAN()
        End If
        ActivateCAN(Form1.hardwareChannel, Form1.baudrate, Form1.tseg1, Form1.tseg2, Form1.sjw, Form1.noOfSample)
        ' Request for Serial Number
        EAN_Num = Get_EAN_Number(Form1.hardwareChannel)
        SN = Get_Serial_Number(Form1.hardwareChannel)
        Mycustomer_key = Get_Customer_Data()

        ' The channel is closed and KF_ACTIVATED cleared before any dialog appears, so every
        ' return path leaves the CAN hardware inactive.
        DeActivateCAN()
        KF_ACTIVATED = False

        Dim ErrMsg As String
        Dim TmpPCI_name As String


        ' A zero EAN or serial number ends the check with a warning before any key lookup.
        If EAN_Num = 0 Or SN = 0 Or EAN_Num.Equals(Nothing) Or SN = Nothing Then
            ErrMsg = "Unidentified EAN or Serial number found!" & vbNewLine & vbNewLine
            ErrMsg = ErrMsg & "Please contact supplier for details."
            MsgBox(ErrMsg, vbCritical + vbOKOnly + vbDefaultButton1, "Warning")
            Return False
        End If

        ' PCI Access Key
        TmpPCI_name = ""

        ' Only EANs listed here set TmpPCI_name, and a non-empty name is what sends the code down
        ' the file-key path below.
        Select Case EAN_Num
            Case 2026405030277897
                TmpPCI_name = "PCIcanx 4xHS"
            Case 2026405030277910
                TmpPCI_name = "PCIcanx HS/HS"
            Case 2026405030277923
                TmpPCI_name = "PCIcanx HS"
            Case 2026405030277985
                TmpPCI_name = "PCI104 + HS/HS IDC"
            Case 2026405030278201
                TmpPCI_name = "PCIcanx II HS/HS"
            Case 2026405030278214
                TmpPCI_name = "PCIcanx II HS"
            Case 2026405030278433
                TmpPCI_name = "PCI104+ HS/HS"
            Case 2026405030281300
                TmpPCI_name = "PCIEcan HS/HS"
            Case 2026405030281797
                TmpPCI_name = "PCI104 HS/HS IDC"
            Case 2026405030281810
                TmpPCI_name = "PCIEcan HS"
            Case 2026405030282114
                TmpPCI_name = "PCI104 HS/HS"
            Case 2026405030291510
                Check_Device = True
                TmpPCI_name = "PCIEcan 4xHS"
            Case 2026405030291585
                TmpPCI_name = "Mini PCI Express HS"
            Case 2026405030294583
                TmpPCI_name = "Mini PCI Express 2xHS"
            Case Else
                ' Do Nothing
        End Select

        ' For a listed EAN the key read from the device is discarded so the key must come from a
        ' file. For an unlisted EAN the device key is kept, and a Nothing key returns False.
        If TmpPCI_name <> "" Then
            Mycustomer_key = Nothing
        End If

        ' Check Software Key in File
        If Mycustomer_key Is Nothing Then
            If TmpPCI_name <> "" Then
                If Not GetAccessKeyFromFile(EAN_Num, SN, Mycustomer_key) Then
                    ' No Such Access Key file
                    ' Request Access Key file from end Kvaser
                    ErrMsg = "EAN: " & Trim(Hex(EAN_Num)) & vbNewLine
                    ErrMsg = ErrMsg & "Serial No: " & Trim(Str(SN)) & vbNewLine & vbNewLine
                    ErrMsg = ErrMsg & "Access Key for device- " & TmpPCI_name & " not found!" & vbNewLine & vbNewLine
                    ErrMsg = ErrMsg & "Import Access Key file for the PCI card?"
                    Dim dgResult As Integer

                    ' Only a Yes answer opens the import dialog. No, or a cancelled dialog,
                    ' returns False.
                    dgResult = MsgBox(ErrMsg, vbYesNo, "OBRETIX UDS CAN Diagnostic")

                    If dgResult = vbYes Then
                        Dim FilePath As String
                        Dim strLineTxt As String
                        Dim iLoop As Int32

                        With Form1
                            .OpenFileDialog2.Title = "PCI Access Key (Import)"
                            .OpenFileDialog2.Filter = "Data file (*.txt)|*.TXT|All file (*.*)|*.*"
                            .OpenFileDialog2.DefaultExt = "txt"
                            .OpenFileDialog2.FileName = ""
                            .OpenFileDialog2.InitialDirectory = "C:\"
                        End With

                        If Form1.OpenFileDialog2.ShowDialog() <> DialogResult.OK Then
                            Return False ' Request Access Key file from end Kvaser
                        End If

                        FilePath = Form1.OpenFileDialog2.FileName
                        ' Scanning backwards to the last backslash leaves strLineTxt holding the
                        ' bare file name. The file is copied under that name into
                        ' fileDeviceDataDir, which is where GetAccessKeyFromFile searches.
                        For iLoop = Len(FilePath) To 1 Step -1
                            If Mid(FilePath, iLoop, 1) = "\" Then
                                strLineTxt = Mid(FilePath, iLoop + 1, Len(FilePath) - iLoop)
                                Exit For
                            End If
                        Next iLoop

                        FileCopy(FilePath, Form1.fileDeviceDataDir & "\" & strLineTxt)

                        ' The lookup is repeated after the copy and succeeds only if the imported
                        ' file's name contains the EAN-serial pattern and its first line holds the
                        ' serial.
                        If Not GetAccessKeyFromFile(EAN_Num, SN, Mycustomer_key) Then
                            Return False ' Request Access Key file from end Kvaser
                        End If

                    Else
                        Return False ' Request Access Key file from end Kvaser
                    End If
                End If

            Else
                Return False ' Request Access Key file from end Kvaser
            End If
        End If

        ' Check Data From PC
        If Mycustomer_key Is Nothing Then
            ' Request Access Key file from end Kvaser
            Return False
        End If

        ' The EAN, serial and the 8-byte key from the device or file are all passed on, and the
        ' result of Verify_Data is the function's result.
        If DataObj.Verify_Data(EAN_Num, SN, Mycustomer_key) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks for a .txt file in fileDeviceDataDir whose name contains the hex EAN and decimal
    ''' serial joined by a hyphen, and reads an 8-byte key from its first line into CustomerKey.
    ''' </summary>
    Private Function GetAccessKeyFromFile(ByVal EANNum As ULong, ByVal SerialNum As Long, ByRef CustomerKey() As Byte) As Boolean
        Dim EAN_Byte(7) As Byte
        Dim strSearch, FilePath As String

        ' Only the low 24 bits of the EAN are used, padded to six hex digits. For example, low
        ' bits &H1A2B and serial 12345 give "001A2B-12345", matched anywhere in the name without
        ' regard to case.
        strSearch = "000000" & Trim(Hex(EANNum And &HFFFFFF))
        strSearch = Microsoft.VisualBasic.Right(strSearch, 6)
        ' If Find File Name Exist
        Dim strCustomer_Data_FileName As String
        Dim FilIdx As String
        Dim strSerialNo As String

        ' The serial is masked to its low 28 bits before being turned into decimal text.
        strSerialNo = Trim(Str(SerialNum And &HFFFFFFF))
        strCustomer_Data_FileName = strSearch & "-" & strSerialNo
        FilIdx = Dir(Form1.fileDeviceDataDir & "\" & "*.txt", FileAttribute.Normal)

        ' Dir with a pattern starts the listing and Dir() with no argument returns the next match,
        ' ending with an empty string.
        While FilIdx <> ""
            If InStr(1, FilIdx, strCustomer_Data_FileName, CompareMethod.Text) Then
                ' Read the file
                Dim strLineTxt As String
                Dim iLoop As Int32

                FilePath = Form1.fileDeviceDataDir & "\" & FilIdx
                FileOpen(2, FilePath, OpenMode.Input, OpenAccess.Read, OpenShare.Default)
                strLineTxt = LineInput(2)      '"walk" to the next line
                FileClose(2)

                Dim NPos As Integer
                NPos = InStr(1, strLineTxt, strSerialNo, CompareMethod.Text)
                ' An empty first line, or one without the serial, ends the search with False
                ' instead of moving on to the next file.
                If strLineTxt = "" Or NPos = 0 Then ' End of FILE or file not found
                    Exit While
                Else
                    ' Get 1 line of string to double check  
                    Dim CountIdx As Int32
                    Dim tmpHexByte As String = ""

                    ' The key text starts one character after the serial and spans 24 characters.
                    ' It is read as eight two-digit hex pairs at positions 1, 4, 7 and so on, so
                    ' one separator follows each pair.
                    strLineTxt = Trim(Microsoft.VisualBasic.Mid(strLineTxt, NPos + Len(strSerialNo) + 1, 24))

                    CountIdx = 1

                    For iLoop = 1 To 8
                        tmpHexByte = "&H" & Microsoft.VisualBasic.Mid(strLineTxt, CountIdx, 2)
                        ' Val turns "&H" plus the pair into its number, for example "&H0A" gives
                        ' 10.
                        EAN_Byte(iLoop - 1) = CByte(Val(tmpHexByte))
                        CountIdx = CountIdx + 3
                    Next iLoop

                    CustomerKey = EAN_Byte
                    Return True
                End If

            End If
            FilIdx = Dir()
        End While

        Return False

    End Function

End Module
