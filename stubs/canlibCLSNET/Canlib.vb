' Stand-in for the Kvaser CANlib .NET library (canlibCLSNET), written from the program's calls, driving a
' virtual CAN bus on loopback UDP.
'
' Only the members and constants that the program calls are here. The device is not rebuilt: every process on
' this machine joins one virtual CAN bus over UDP on 127.0.0.1. The base port comes from the environment
' variable CANLIB_STUB_PORT (default 47300). Each opened handle binds the first free port of base..base+15 and
' is one node on the bus; canWrite sends the frame to every other port of that range, and a background thread
' per handle puts received frames into the handle's receive queue while the handle is on bus and the frame
' passes its acceptance filter. A handle does not receive its own frames.
'
' One datagram is one frame, 21 bytes: "VCAN" (ASCII), identifier (Int32, little-endian), flags (Int32,
' little-endian, canMSG_STD or canMSG_EXT, plus canMSG_RTR / canMSG_WAKEUP), DLC (1 byte, 0..8), 8 data bytes
' (only the first DLC count). Other datagrams are ignored.
'
' Channels: 0 is a USB adapter (Leaf type, EAN 73-30130-00685-0, serial 10473), 1 and 2 are virtual channels.
' All channels are on the same virtual bus.
Option Strict On

Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace canlibCLSNET

    Public Class Canlib

        Public Enum canStatus As Integer
            canOK = 0
            canERR_PARAM = -1
            canERR_NOMSG = -2
            canERR_NOTFOUND = -3
            canERR_NOTINITIALIZED = -8
            canERR_NOHANDLES = -9
            canERR_INVHANDLE = -10
            ' The handle is not on bus, so a frame cannot be sent.
            canERR_BUSOFF = -11
        End Enum

        Public Const canMSG_RTR As Integer = 1
        Public Const canMSG_STD As Integer = 2
        Public Const canMSG_EXT As Integer = 4
        Public Const canMSG_WAKEUP As Integer = 8

        Public Const canBITRATE_1M As Integer = -1
        Public Const canBITRATE_500K As Integer = -2
        Public Const canBITRATE_250K As Integer = -3
        Public Const canBITRATE_125K As Integer = -4
        Public Const canBITRATE_100K As Integer = -5
        Public Const canBITRATE_62K As Integer = -6
        Public Const canBITRATE_50K As Integer = -7
        Public Const canBITRATE_83K As Integer = -8

        Public Const canHWTYPE_NONE As Integer = 0
        Public Const canHWTYPE_VIRTUAL As Integer = 1
        Public Const canHWTYPE_LAPCAN As Integer = 2
        Public Const canHWTYPE_CANPARI As Integer = 3
        Public Const canHWTYPE_PCCAN As Integer = 4
        Public Const canHWTYPE_PCICAN As Integer = 5
        Public Const canHWTYPE_USBCAN As Integer = 6
        Public Const canHWTYPE_PCICAN_II As Integer = 7
        Public Const canHWTYPE_USBCAN_II As Integer = 8
        Public Const canHWTYPE_SIMULATED As Integer = 9
        Public Const canHWTYPE_ACQUISITOR As Integer = 10
        Public Const canHWTYPE_LEAF As Integer = 11
        Public Const canHWTYPE_PC104_PLUS As Integer = 12
        Public Const canHWTYPE_PCICANX_II As Integer = 13
        Public Const canHWTYPE_MEMORATOR_II As Integer = 14
        Public Const canHWTYPE_USBCAN_PRO As Integer = 15
        Public Const canHWTYPE_IRIS As Integer = 16
        Public Const canHWTYPE_MEMORATOR_LIGHT As Integer = 17
        Public Const canHWTYPE_MINIHYDRA As Integer = 18

        Public Const canCHANNELDATA_CARD_TYPE As Integer = 1
        Public Const canCHANNELDATA_CARD_NUMBER As Integer = 2
        Public Const canCHANNELDATA_CARD_SERIAL_NO As Integer = 3
        Public Const canCHANNELDATA_CARD_UPC_NO As Integer = 4

        Public Const canNOTIFY_RX As Integer = 1

        Public Const canIOCTL_GET_RX_BUFFER_LEVEL As Integer = 8

        Private Const PortEnvName As String = "CANLIB_STUB_PORT"
        Private Const DefaultBasePort As Integer = 47300
        Private Const PortCount As Integer = 16
        Private Const FrameSize As Integer = 21
        Private Shared ReadOnly Magic As Byte() = Text.Encoding.ASCII.GetBytes("VCAN")

        ''' <summary>What the library knows about one channel of this machine.</summary>
        Private Class ChannelInfo
            Public CardType As Integer
            Public CardNumber As Integer
            ' The EAN as hex digits that read as the decimal EAN (0x7330130006850 is 73-30130-00685-0).
            Public Upc As ULong
            Public Serial As Long
            ' Nothing: the channel has no customer data area.
            Public CustomerData As Byte()

            Public Sub New(cardType As Integer, cardNumber As Integer, upc As ULong, serial As Long, customerData As Byte())
                Me.CardType = cardType
                Me.CardNumber = cardNumber
                Me.Upc = upc
                Me.Serial = serial
                Me.CustomerData = customerData
            End Sub
        End Class

        ' Channel 0: a USB adapter whose customer data area is blank (all 0xFF), so it holds no key.
        ' Channels 1 and 2: the two virtual channels of virtual card 0.
        Private Shared ReadOnly Channels As ChannelInfo() = {
            New ChannelInfo(canHWTYPE_LEAF, 0, &H7330130006850UL, 10473L,
                            New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}),
            New ChannelInfo(canHWTYPE_VIRTUAL, 0, 0UL, 0L, Nothing),
            New ChannelInfo(canHWTYPE_VIRTUAL, 0, 0UL, 0L, Nothing)}

        Private Class Frame
            Public Id As Integer
            Public Flags As Integer
            Public Dlc As Integer
            Public Data(7) As Byte
            Public Time As Long
        End Class

        ''' <summary>One open handle: a node on the virtual bus with its own port and receive queue.</summary>
        Private Class BusNode
            Public Channel As Integer
            Public BasePort As Integer
            Public Port As Integer
            Public Socket As Socket
            Public Receiver As Thread
            Public ReadOnly Queue As New List(Of Frame)
            ' Fields below are guarded by SyncLock Queue.
            Public OnBus As Boolean
            Public Closed As Boolean
            Public StdCode, StdMask, ExtCode, ExtMask As Integer

            Public Function Accepts(f As Frame) As Boolean
                If (f.Flags And canMSG_EXT) <> 0 Then
                    Return (f.Id And ExtMask) = (ExtCode And ExtMask)
                End If
                Return (f.Id And StdMask) = (StdCode And StdMask)
            End Function

            Public Sub ReceiveLoop()
                Dim buffer(63) As Byte
                Do
                    SyncLock Queue
                        If Closed Then Exit Do
                    End SyncLock
                    Dim n As Integer
                    Try
                        n = Socket.Receive(buffer)
                    Catch ex As SocketException
                        ' Receive timeout (to look at Closed again) or a port-unreachable report: go on.
                        Continue Do
                    Catch ex As ObjectDisposedException
                        Exit Do
                    End Try
                    Dim f As Frame = Decode(buffer, n)
                    If f Is Nothing Then Continue Do
                    f.Time = Clock.ElapsedMilliseconds
                    SyncLock Queue
                        If OnBus AndAlso Not Closed AndAlso Accepts(f) Then Queue.Add(f)
                    End SyncLock
                Loop
            End Sub
        End Class

        Private Shared ReadOnly Gate As New Object
        Private Shared ReadOnly Nodes As New Dictionary(Of Integer, BusNode)
        Private Shared ReadOnly Clock As Stopwatch = Stopwatch.StartNew()
        Private Shared Initialized As Boolean

        Private Shared Function BasePortFromEnvironment() As Integer
            Dim value As Integer
            Dim text As String = Environment.GetEnvironmentVariable(PortEnvName)
            If Integer.TryParse(text, value) AndAlso value >= 1 AndAlso value <= 65535 - PortCount + 1 Then
                Return value
            End If
            Return DefaultBasePort
        End Function

        Private Shared Function Encode(f As Frame) As Byte()
            Dim packet(FrameSize - 1) As Byte
            Magic.CopyTo(packet, 0)
            BitConverter.GetBytes(f.Id).CopyTo(packet, 4)
            BitConverter.GetBytes(f.Flags).CopyTo(packet, 8)
            packet(12) = CByte(f.Dlc)
            Array.Copy(f.Data, 0, packet, 13, 8)
            Return packet
        End Function

        Private Shared Function Decode(packet As Byte(), length As Integer) As Frame
            If length <> FrameSize OrElse packet(12) > 8 Then Return Nothing
            For i As Integer = 0 To Magic.Length - 1
                If packet(i) <> Magic(i) Then Return Nothing
            Next
            Dim f As New Frame
            f.Id = BitConverter.ToInt32(packet, 4)
            f.Flags = BitConverter.ToInt32(packet, 8)
            f.Dlc = packet(12)
            Array.Copy(packet, 13, f.Data, 0, f.Dlc)
            Return f
        End Function

        Private Shared Function FindNode(handle As Integer) As BusNode
            SyncLock Gate
                Dim node As BusNode = Nothing
                If Nodes.TryGetValue(handle, node) Then Return node
                Return Nothing
            End SyncLock
        End Function

        Private Shared Sub CloseNode(node As BusNode)
            SyncLock node.Queue
                node.Closed = True
                node.OnBus = False
                node.Queue.Clear()
            End SyncLock
            node.Socket.Close()
            node.Receiver.Join(2000)
        End Sub

        Public Shared Sub canInitializeLibrary()
            SyncLock Gate
                Initialized = True
            End SyncLock
        End Sub

        ''' <summary>Closes every handle this process still has open.</summary>
        Public Shared Function canUnloadLibrary() As canStatus
            Dim open As List(Of BusNode)
            SyncLock Gate
                open = New List(Of BusNode)(Nodes.Values)
                Nodes.Clear()
                Initialized = False
            End SyncLock
            For Each node As BusNode In open
                CloseNode(node)
            Next
            Return canStatus.canOK
        End Function

        Public Shared Function canGetNumberOfChannels(ByRef channelCount As Integer) As canStatus
            channelCount = Channels.Length
            Return canStatus.canOK
        End Function

        ''' <summary>
        ''' Answers card type and card number (Integer), EAN (ULong) and serial number (Long) in buffer. An unknown
        ''' channel answers canERR_NOTFOUND and leaves buffer as it was.
        ''' </summary>
        Public Shared Function canGetChannelData(channel As Integer, item As Integer, ByRef buffer As Object) As canStatus
            If channel < 0 OrElse channel >= Channels.Length Then Return canStatus.canERR_NOTFOUND
            Dim info As ChannelInfo = Channels(channel)
            Select Case item
                Case canCHANNELDATA_CARD_TYPE
                    buffer = info.CardType
                Case canCHANNELDATA_CARD_NUMBER
                    buffer = info.CardNumber
                Case canCHANNELDATA_CARD_UPC_NO
                    buffer = info.Upc
                Case canCHANNELDATA_CARD_SERIAL_NO
                    buffer = info.Serial
                Case Else
                    Return canStatus.canERR_PARAM
            End Select
            Return canStatus.canOK
        End Function

        ''' <summary>
        ''' Returns a handle (0 or more) that is a new node on the virtual bus, off bus, with no filter; or a
        ''' negative canStatus.
        ''' </summary>
        Public Shared Function canOpenChannel(channel As Integer, flags As Integer) As Integer
            SyncLock Gate
                If Not Initialized Then Return canStatus.canERR_NOTINITIALIZED
            End SyncLock
            If channel < 0 OrElse channel >= Channels.Length Then Return canStatus.canERR_NOTFOUND

            Dim basePort As Integer = BasePortFromEnvironment()
            Dim sock As Socket = Nothing
            Dim port As Integer = -1
            For p As Integer = basePort To basePort + PortCount - 1
                Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                Try
                    ' Mono turns SO_REUSEADDR on by default, which would let two nodes share one port.
                    s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, False)
                    s.Bind(New IPEndPoint(IPAddress.Loopback, p))
                    sock = s
                    port = p
                    Exit For
                Catch ex As SocketException
                    s.Close()
                End Try
            Next
            If sock Is Nothing Then Return canStatus.canERR_NOHANDLES
            sock.ReceiveTimeout = 200

            Dim node As New BusNode With {.Channel = channel, .BasePort = basePort, .Port = port, .Socket = sock}
            node.Receiver = New Thread(AddressOf node.ReceiveLoop) With {.IsBackground = True, .Name = "canlib rx " & port}
            Dim handle As Integer = 0
            SyncLock Gate
                While Nodes.ContainsKey(handle)
                    handle += 1
                End While
                Nodes.Add(handle, node)
            End SyncLock
            node.Receiver.Start()
            Return handle
        End Function

        Public Shared Function canClose(handle As Integer) As canStatus
            Dim node As BusNode
            SyncLock Gate
                node = FindNode(handle)
                If node Is Nothing Then Return canStatus.canERR_INVHANDLE
                Nodes.Remove(handle)
            End SyncLock
            CloseNode(node)
            Return canStatus.canOK
        End Function

        ''' <summary>
        ''' freq is one of the canBITRATE_ codes (the timing arguments are then not used) or a bit rate in bit/s.
        ''' All nodes share one virtual bus whatever their bit rate.
        ''' </summary>
        Public Shared Function canSetBusParams(handle As Integer, freq As Integer, tseg1 As Integer, tseg2 As Integer,
                                               sjw As Integer, noSamp As Integer, syncmode As Integer) As canStatus
            If FindNode(handle) Is Nothing Then Return canStatus.canERR_INVHANDLE
            If freq < canBITRATE_83K OrElse freq = 0 Then Return canStatus.canERR_PARAM
            If freq > 0 AndAlso (tseg1 < 0 OrElse tseg2 < 0 OrElse sjw < 0 OrElse noSamp < 0) Then Return canStatus.canERR_PARAM
            Return canStatus.canOK
        End Function

        Public Shared Function canBusOn(handle As Integer) As canStatus
            Return SetOnBus(handle, True)
        End Function

        Public Shared Function canBusOff(handle As Integer) As canStatus
            Return SetOnBus(handle, False)
        End Function

        Private Shared Function SetOnBus(handle As Integer, onBus As Boolean) As canStatus
            Dim node As BusNode = FindNode(handle)
            If node Is Nothing Then Return canStatus.canERR_INVHANDLE
            SyncLock node.Queue
                node.OnBus = onBus
            End SyncLock
            Return canStatus.canOK
        End Function

        ''' <summary>
        ''' A frame passes when (id And mask) = (code And mask). is_extended 0 sets the filter for standard
        ''' frames, any other value the one for extended frames; the other kind is not affected.
        ''' </summary>
        Public Shared Function canSetAcceptanceFilter(handle As Integer, code As Integer, mask As Integer, is_extended As Integer) As canStatus
            Dim node As BusNode = FindNode(handle)
            If node Is Nothing Then Return canStatus.canERR_INVHANDLE
            SyncLock node.Queue
                If is_extended = 0 Then
                    node.StdCode = code
                    node.StdMask = mask
                Else
                    node.ExtCode = code
                    node.ExtMask = mask
                End If
            End SyncLock
            Return canStatus.canOK
        End Function

        ''' <summary>No window messages are posted here; the caller reads the queue itself.</summary>
        Public Shared Function canSetNotify(handle As Integer, win_handle As IntPtr, flags As Integer) As canStatus
            If FindNode(handle) Is Nothing Then Return canStatus.canERR_INVHANDLE
            Return canStatus.canOK
        End Function

        ''' <summary>The virtual bus has no controller error state, so there is nothing to reset.</summary>
        Public Shared Function canResetBus(handle As Integer) As canStatus
            If FindNode(handle) Is Nothing Then Return canStatus.canERR_INVHANDLE
            Return canStatus.canOK
        End Function

        ''' <summary>
        ''' Sends one frame to the other nodes. dlc is 0..8 and msg must hold dlc bytes. With canMSG_EXT in flag
        ''' the identifier is 29 bits (up to &amp;H1FFFFFFF), otherwise 11 bits (up to &amp;H7FF).
        ''' </summary>
        Public Shared Function canWrite(handle As Integer, id As Integer, msg As Byte(), dlc As Integer, flag As Integer) As canStatus
            Dim node As BusNode = FindNode(handle)
            If node Is Nothing Then Return canStatus.canERR_INVHANDLE
            If dlc < 0 OrElse dlc > 8 Then Return canStatus.canERR_PARAM
            If dlc > 0 AndAlso (msg Is Nothing OrElse msg.Length < dlc) Then Return canStatus.canERR_PARAM
            Dim extended As Boolean = (flag And canMSG_EXT) <> 0
            Dim maxId As Integer = If(extended, &H1FFFFFFF, &H7FF)
            If id < 0 OrElse id > maxId Then Return canStatus.canERR_PARAM

            Dim f As New Frame
            f.Id = id
            f.Flags = (flag And (canMSG_RTR Or canMSG_WAKEUP)) Or If(extended, canMSG_EXT, canMSG_STD)
            f.Dlc = dlc
            If dlc > 0 Then Array.Copy(msg, f.Data, dlc)

            SyncLock node.Queue
                If Not node.OnBus Then Return canStatus.canERR_BUSOFF
            End SyncLock
            Dim packet As Byte() = Encode(f)
            For p As Integer = node.BasePort To node.BasePort + PortCount - 1
                If p = node.Port Then Continue For
                Try
                    node.Socket.SendTo(packet, New IPEndPoint(IPAddress.Loopback, p))
                Catch ex As SocketException
                    ' Nobody there: the frame is simply not received on that port.
                End Try
            Next
            Return canStatus.canOK
        End Function

        ''' <summary>
        ''' Takes the oldest queued frame, or answers canERR_NOMSG at once. Up to dlc bytes are copied into msg
        ''' (as many as it holds); time is in milliseconds since the library was loaded.
        ''' </summary>
        Public Shared Function canRead(handle As Integer, ByRef id As Integer, msg As Byte(), ByRef dlc As Integer,
                                       ByRef flag As Integer, ByRef time As Long) As canStatus
            Return TakeFrame(handle, Nothing, id, msg, dlc, flag, time)
        End Function

        ''' <summary>Takes the oldest queued frame with this identifier; frames with other identifiers stay queued.</summary>
        Public Shared Function canReadSpecific(handle As Integer, id As Integer, msg As Byte(), ByRef dlc As Integer,
                                               ByRef flag As Integer, ByRef time As Long) As canStatus
            Dim ignored As Integer
            Return TakeFrame(handle, id, ignored, msg, dlc, flag, time)
        End Function

        Private Shared Function TakeFrame(handle As Integer, wanted As Integer?, ByRef id As Integer, msg As Byte(),
                                          ByRef dlc As Integer, ByRef flag As Integer, ByRef time As Long) As canStatus
            Dim node As BusNode = FindNode(handle)
            If node Is Nothing Then Return canStatus.canERR_INVHANDLE
            If msg Is Nothing Then Return canStatus.canERR_PARAM
            Dim f As Frame = Nothing
            SyncLock node.Queue
                For i As Integer = 0 To node.Queue.Count - 1
                    If Not wanted.HasValue OrElse node.Queue(i).Id = wanted.Value Then
                        f = node.Queue(i)
                        node.Queue.RemoveAt(i)
                        Exit For
                    End If
                Next
            End SyncLock
            If f Is Nothing Then Return canStatus.canERR_NOMSG
            id = f.Id
            Array.Copy(f.Data, msg, Math.Min(f.Dlc, msg.Length))
            dlc = f.Dlc
            flag = f.Flags
            time = f.Time
            Return canStatus.canOK
        End Function

        Public Shared Function canFlushReceiveQueue(handle As Integer) As canStatus
            Dim node As BusNode = FindNode(handle)
            If node Is Nothing Then Return canStatus.canERR_INVHANDLE
            SyncLock node.Queue
                node.Queue.Clear()
            End SyncLock
            Return canStatus.canOK
        End Function

        ''' <summary>Only canIOCTL_GET_RX_BUFFER_LEVEL: buffer gets the number of frames in the handle's receive queue.</summary>
        Public Shared Function canIoCtl(handle As Integer, func As Integer, ByRef buffer As Object) As canStatus
            Dim node As BusNode = FindNode(handle)
            If node Is Nothing Then Return canStatus.canERR_INVHANDLE
            If func <> canIOCTL_GET_RX_BUFFER_LEVEL Then Return canStatus.canERR_PARAM
            SyncLock node.Queue
                buffer = node.Queue.Count
            End SyncLock
            Return canStatus.canOK
        End Function

        ''' <summary>canWrite sends at once, so there is never a frame to wait for.</summary>
        Public Shared Function canWriteSync(handle As Integer, timeout As Long) As canStatus
            If FindNode(handle) Is Nothing Then Return canStatus.canERR_INVHANDLE
            Return canStatus.canOK
        End Function

        ''' <summary>canWrite sends at once, so the transmit queue is always empty.</summary>
        Public Shared Function canFlushTransmitQueue(handle As Integer) As canStatus
            If FindNode(handle) Is Nothing Then Return canStatus.canERR_INVHANDLE
            Return canStatus.canOK
        End Function

        ''' <summary>
        ''' Copies the device's customer data (up to bufsiz bytes) into data. The USB adapter has one customer
        ''' data area, read whatever user and item number; a virtual channel has none (canERR_NOTFOUND).
        ''' </summary>
        Public Shared Function kvReadDeviceCustomerData(hnd As Integer, userNumber As Integer, itemNumber As Integer,
                                                        data As Byte(), bufsiz As Integer) As canStatus
            Dim node As BusNode = FindNode(hnd)
            If node Is Nothing Then Return canStatus.canERR_INVHANDLE
            If data Is Nothing OrElse bufsiz < 0 Then Return canStatus.canERR_PARAM
            Dim stored As Byte() = Channels(node.Channel).CustomerData
            If stored Is Nothing Then Return canStatus.canERR_NOTFOUND
            Array.Copy(stored, data, Math.Min(Math.Min(bufsiz, data.Length), stored.Length))
            Return canStatus.canOK
        End Function

    End Class

End Namespace
