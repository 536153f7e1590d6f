' Drives one Kvaser CAN channel through canlib for the rest of the program. A caller initializes
' and opens the channel, sets the bit rate and goes bus-on, sends frames with Transmit, receives
' them with ScanMsg followed by RetrieveMessage, and ends with ClosePort. All channel calls share
' the module-level handle hnd0 and store their last canlib result in status. Every hardware path
' runs only when isKvaserCAN is True; otherwise the functions return False or do nothing. Received
' frames pass through the shared Can_Message buffer before being copied out, and optional debug
' text goes to Form1's result box.
Imports canlibCLSNET

Module Functions

    ''' <summary>
    ''' Holds one classic CAN frame; a fresh instance has no data array, so Redim_Data must run
    ''' before any byte is indexed.
    ''' </summary>
    Structure can_msg
        Dim timestamp As UInt64
        Dim id As UInt32
        Dim dlc As Int16
        Dim data() As Byte

        Sub Redim_Data()

            Me.id = 0
            Me.dlc = 0
            Me.timestamp = 0
            ' ReDim without Preserve gives data a new eight-byte array (indices 0 to 7), so a copy
            ' handed out earlier keeps its own bytes.
            ReDim data(7)

        End Sub


    End Structure

    Private Const appName As String = "UDS_CAN_DIAG"
    ''' <summary>
    ''' When True, ScanMsg and Transmit echo each frame as hex into Form1.RichTextBox_Result; Hex
    ''' drops leading zeros, so byte 05 shows as 5.
    ''' </summary>
    Private Fn_boDebugMultiFrame As Boolean = False
    ''' <summary>
    ''' Shared receive buffer: ScanMsg fills it and RetrieveMessage copies it out, so call them in
    ''' that order with no other ScanMsg in between.
    ''' </summary>
    Public Can_Message As can_msg
    '/////////////////////////////////////////////////////////


    Public xlstatus As Byte
    Public portHandle As UInt32 = Convert.ToUInt32(0)
    Public MaxAssignedChannels As Byte = 64
    Public incoming_msg As can_msg

    '//////////////////////////////////////////////////////////

    Public hnd0 As Integer
    ''' <summary>
    ''' Result of the most recent canlib call made by any function here; callers only get the
    ''' Boolean, so this is where the detailed code stays.
    ''' </summary>
    Public status As Canlib.canStatus
    ''' <summary>
    ''' Gates every hardware call in this module and is not set here, so the caller must set it
    ''' before InitDriverMan.
    ''' </summary>
    Public isKvaserCAN As Boolean
    Public hardware_Name As String
    Public accessMask As UInt64

    ''' <summary>
    ''' Initializes canlib and opens hwChan into hnd0; hardwareType plays no part. With isKvaserCAN
    ''' False the function falls through and returns the default False.
    ''' </summary>
    Public Function InitDriverMan(ByVal hwChan As Integer, ByVal hardwareType As Integer) As Boolean
        If isKvaserCAN Then
            Canlib.canInitializeLibrary()
            hnd0 = Canlib.canOpenChannel(hwChan, 0)

            ' A negative handle is canOpenChannel's error status.
            Return hnd0 >= 0

        End If

    End Function

    Public Function InitDriverAuto(ByVal hwChan As Integer) As Boolean

    End Function

    Public Function GetHardwareConfig() As Integer
        Return Nothing
    End Function

    Public Function ActivateChannel(ByVal bRate As UInt32) As Boolean

        If isKvaserCAN Then


            ' Only 100000, 500000 and 1000000 have a canlib preset here; the three checks are
            ' independent, and at most one can match.
            Dim bitrateValue As Int32
            If bRate.Equals(Convert.ToUInt32(100000)) Then
                bitrateValue = Canlib.canBITRATE_100K
            End If
            If bRate.Equals(Convert.ToUInt32(1000000)) Then
                bitrateValue = Canlib.canBITRATE_1M
            End If
            If bRate.Equals(Convert.ToUInt32(500000)) Then
                bitrateValue = Canlib.canBITRATE_500K
            End If
            ' Bus parameters must be set before canBusOn; a failure here returns before the
            ' channel goes on the bus.
            status = Canlib.canSetBusParams(hnd0, bitrateValue, 0, 0, 0, 0, 0)

            If Not status.Equals(canlibCLSNET.Canlib.canStatus.canOK) Then
                Return False
            End If


            status = Canlib.canBusOn(hnd0)
            If Not status.Equals(canlibCLSNET.Canlib.canStatus.canOK) Then
                Return False
            End If

            Return True

        End If
        Return False

    End Function

    ''' <summary>
    ''' Takes hnd0 off the bus but leaves it open, so ActivateChannel can bring it back on.
    ''' </summary>
    Public Function DeActivateChannel() As Boolean
        If isKvaserCAN Then
            status = Canlib.canBusOff(hnd0)
            If Not status.Equals(canlibCLSNET.Canlib.canStatus.canOK) Then
                Return False
            End If
            Return True
        End If
        Return False


    End Function

    Public Function setFilter(ByVal fromAddress As UInt32, ByVal toAddress As UInt32) As Boolean
        If isKvaserCAN Then
            ' Mask 4095 (&HFFF) requires the low 12 identifier bits of an accepted frame to equal
            ' those of toAddress; for example, toAddress &H7E8 lets only standard ID &H7E8
            ' through.
            status = Canlib.canSetAcceptanceFilter(hnd0, Convert.ToInt32(toAddress), 4095, 0)

            If status.Equals(canlibCLSNET.Canlib.canStatus.canOK) Then
                Return True
            End If
            Return False

        End If
        Return False
    End Function

    Public Sub ClosePort()
        ' Order matters: bus off first, then close the handle, then unload the library that owns
        ' it.
        DeActivateChannel()
        If isKvaserCAN Then
            Canlib.canClose(hnd0)
            Canlib.canUnloadLibrary()
        End If
    End Sub

    ''' <summary>
    ''' Reads at most one frame and succeeds only when its ID equals iScanMsgID; a frame with
    ''' another ID is consumed anyway, so callers poll repeatedly.
    ''' </summary>
    Public Function ScanMsg(ByVal iScanMsgID As Integer) As Boolean
        If isKvaserCAN Then
            Dim dlc, flag As Integer
            Dim tmp_id As Integer
            Dim tmp_buff(8) As Byte
            Dim tmp_time As Long
            status = Canlib.canRead(hnd0, tmp_id, tmp_buff, dlc, flag, tmp_time)

            ' The reset comes before the status check, so after any False return Can_Message holds
            ' zeroed data (and, on an ID mismatch, the other frame's ID).
            Can_Message.Redim_Data()
            If status.Equals(canlibCLSNET.Canlib.canStatus.canOK) Then

                Can_Message.id = Convert.ToUInt32(tmp_id)
                If Not (Can_Message.id = iScanMsgID) Then
                    Return False
                End If

                ' Eight bytes are copied whatever dlc is; dlc tells the caller how many of them
                ' count.
                Can_Message.data(0) = tmp_buff(0)
                Can_Message.data(1) = tmp_buff(1)
                Can_Message.data(2) = tmp_buff(2)
                Can_Message.data(3) = tmp_buff(3)
                Can_Message.data(4) = tmp_buff(4)
                Can_Message.data(5) = tmp_buff(5)
                Can_Message.data(6) = tmp_buff(6)
                Can_Message.data(7) = tmp_buff(7)

                Can_Message.dlc = dlc
                Can_Message.timestamp = Convert.ToUInt64(tmp_time)
                If Fn_boDebugMultiFrame Then

                    With Form1.RichTextBox_Result
                        .Text = .Text & "Rx Msg ID: " & Hex(Can_Message.id) & " (dlc=" & Hex(dlc) & ") "
                        .Text = .Text & " " & Hex(tmp_buff(0)) & " " & Hex(tmp_buff(1))
                        .Text = .Text & " " & Hex(tmp_buff(2)) & " " & Hex(tmp_buff(3))
                        .Text = .Text & " " & Hex(tmp_buff(4)) & " " & Hex(tmp_buff(5))
                        .Text = .Text & " " & Hex(tmp_buff(6)) & " " & Hex(tmp_buff(7)) & vbCrLf
                    End With

                End If

                Return True
            End If
            Return False
        End If

    End Function
    ''' <summary>
    ''' Copies the frame ScanMsg last stored, field by field; Redim_Data allocates a new array
    ''' first, so the returned value does not share bytes with Can_Message.
    ''' </summary>
    Public Function RetrieveMessage() As can_msg
        incoming_msg.Redim_Data()
        incoming_msg.timestamp = Can_Message.timestamp
        incoming_msg.id = Can_Message.id
        incoming_msg.dlc = Can_Message.dlc
        incoming_msg.data(0) = Can_Message.data(0)
        incoming_msg.data(1) = Can_Message.data(1)
        incoming_msg.data(2) = Can_Message.data(2)
        incoming_msg.data(3) = Can_Message.data(3)
        incoming_msg.data(4) = Can_Message.data(4)
        incoming_msg.data(5) = Can_Message.data(5)
        incoming_msg.data(6) = Can_Message.data(6)
        incoming_msg.data(7) = Can_Message.data(7)
        Return incoming_msg
    End Function

    Public Function Transmit(ByVal message As can_msg) As Boolean

        Dim Flag As Integer
        Dim tmp_str As String = ""

        ' IDs up to &H7FF fit in 11 bits and go out as standard frames; for example, &H7E0 is sent
        ' standard, while &H18DA10F1 is sent extended.
        If message.id <= &H7FFL Then
            Flag = Canlib.canMSG_STD
        Else
            Flag = Canlib.canMSG_EXT
        End If


        If isKvaserCAN Then

            If Fn_boDebugMultiFrame Then
                tmp_str = "Tx Msg ID: " & Hex(message.id) & " (dlc=" & Hex(message.dlc) & ") "
                tmp_str = tmp_str & " " & Hex(message.data(0)) & " " & Hex(message.data(1))
                tmp_str = tmp_str & " " & Hex(message.data(2)) & " " & Hex(message.data(3))
                tmp_str = tmp_str & " " & Hex(message.data(4)) & " " & Hex(message.data(5))
                tmp_str = tmp_str & " " & Hex(message.data(6)) & " " & Hex(message.data(7)) & vbCrLf
            End If

            ' tmp_str is filled only in debug mode, so the text box is written only then.
            If Not (tmp_str = "") Then
                With Form1.RichTextBox_Result
                    .Text = .Text & tmp_str
                End With
            End If

            ' message.data must already be allocated, for example by Redim_Data, since the array
            ' is handed to canWrite together with dlc.
            status = Canlib.canWrite(hnd0, Convert.ToInt32(message.id), message.data, message.dlc, Flag)
            If (Not status.Equals(canlibCLSNET.Canlib.canStatus.canOK)) Then
                Form1.DisplayStr(">>CAN Function Module: canlibCLSNET.Canlib.canStatus = Not OK")
                Return False
            End If
            Return True
        End If
        Return False
    End Function

    Public Function GetQueueLevel() As Long
        ' Frames waiting in the receive queue of hnd0, the one handle open while online.
        Dim level As Object = 0
        status = Canlib.canIoCtl(hnd0, Canlib.canIOCTL_GET_RX_BUFFER_LEVEL, level)
        Return level
    End Function

    Public Function GetErrorString(ByVal status As Byte) As String
        Return ""

    End Function

    ''' <summary>
    ''' Loads canlib without opening a channel, which lets CAN_NoOfChannel be called before any
    ''' channel is chosen.
    ''' </summary>
    Public Sub Kvaser_InitDriverMan()
        Canlib.canInitializeLibrary()

    End Sub

    Public Function CAN_NoOfChannel() As Integer
        Dim Channel_Count As Integer
        ' The count comes back through the ByRef argument; Channel_Count starts at 0, and that is
        ' what is returned if nothing is written.
        Canlib.canGetNumberOfChannels(Channel_Count)
        Return Channel_Count

    End Function

    Public Function flushKvaserQueue() As Integer
        Return Nothing
    End Function

End Module
