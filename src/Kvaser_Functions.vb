' Wraps the canlib .NET API around one CAN channel. ActivateCAN initializes the library, opens a
' channel, sets bus parameters and goes on bus, keeping the handle in hnd0. Every read, write,
' filter, notify, flush and reset helper then uses that handle. DeActivateCAN takes the channel
' off bus, closes it and unloads the library, so ActivateCAN must run again before more traffic.
' The last library status is kept in can_status, and received frames pass through the shared
' incoming_msg. Hardware_Type runs its own library session to list the installed channels as
' display strings, naming known products through the parallel Product_Name and EAN tables.
Imports canlibCLSNET
Module Kvaser_Functions

    ''' <summary>
    ''' Holds one frame as filled by canRead or canReadSpecific. As a structure it is copied on
    ''' return, but data is an array reference, so copies share its bytes until Redim_Data gives the
    ''' field a new array.
    ''' </summary>
    Public Structure Kvaser_CAN_Msg
        Dim timestamp As Long
        Dim id As Int32
        Dim dlc As Int32
        Dim data As Byte()
        Dim flag As Integer

        ''' <summary>
        ''' ReDim without Preserve replaces data with a fresh, zeroed 8-element array (indices 0 to
        ''' 7), which is the largest payload a classic CAN frame carries.
        ''' </summary>
        Public Sub Redim_Data()
            ReDim data(7)
        End Sub
    End Structure


    ''' <summary>
    ''' Parallel to EAN: entry n names the product whose number is EAN entry n. Hardware_Type
    ''' reaches names only through that shared index, so both arrays must keep the same order and
    ''' length, which is 60 entries each.
    ''' </summary>
    Public Product_Name() As String = _
                                    {"Leaf Light HS", _
                                     "Leaf Light HS GI", _
                                     "Leaf Light HS OBDII", _
                                     "Leaf Light HS Rugged", _
                                     "Leaf Light Professional HS", _
                                     "Leaf Professional HS OBDII", _
                                     "Leaf Professional LS", _
                                     "Leaf Professional Rugged HS", _
                                     "Leaf Professional SWC", _
                                     "Leaf SemiPro HS", _
                                     "Leaf SemiPro LS", _
                                     "Leaf SemiPro Rugged HS", _
                                     "Leaf SemiPro SWC", _
                                     "Leaf Light V2", _
                                     "Leaf Light HS V2 J1939-13", _
                                     "Kvaser Leaf Pro HS v2", _
                                     "Kvaser Leaf Pro HS v2 OBDII", _
                                     "Leaf Light HS V2 OBDII", _
                                     "Leaf Professional LIN", _
                                     "USBcan II HS/HS", _
                                     "USBcan II HS/LS", _
                                     "USBcan II HS/SWC", _
                                     "USBcan Professional", _
                                     "USBcan Professional RJ45", _
                                     "USBcan R", _
                                     "USBcan Rugged HS", _
                                     "USBcan Rugged HS/HS", _
                                     "USBcan Light 2xHS", _
                                     "USBcan Pro 2xHS V2", _
                                     "USBcan Pro 5xHS", _
                                     "USBcan Pro 4xHS", _
                                     "BlackBird SemiPro 3xHS", _
                                     "BlackBird SemiPro HS", _
                                     "BlackBird SemiPro HS/HS", _
                                     "BlackBird V2", _
                                     "Eagle", _
                                     "Memorator HS/HS", _
                                     "Memorator HS/LS", _
                                     "Memorator HS/SWC", _
                                     "Memorator Light HS", _
                                     "Memorator Professional HS/HS", _
                                     "Memorator Professional HS/LS", _
                                     "Memorator R SemiPro", _
                                     "Memorator Professional 5xHS", _
                                     "PC104+ HS/HS", _
                                     "PC104+ HS/HS IDC", _
                                     "PCI104 HS/HS", _
                                     "PCI104 HS/HS IDC", _
                                     "PCIcan HS", _
                                     "PCIcanx 4xHS", _
                                     "PCIcanx HS", _
                                     "PCIcanx HS/HS", _
                                     "PCIcanx II HS", _
                                     "PCIcanx II HS/HS", _
                                     "PCIEcan HS", _
                                     "PCIEcan HS/HS", _
                                     "PCIEcan 4xHS", _
                                     "Mini PCI Express HS", _
                                     "Mini PCI Express 2xHS", _
                                     "立富L"}

    ''' <summary>
    ''' Compared as exact strings against the uppercase hexadecimal form of the number read from
    ''' each channel, so entries must use the same digits with no separators.
    ''' </summary>
    Public EAN() As String = _
                                    {"7330130002418", _
                                    "7330130004115", _
                                    "7330130004023", _
                                    "7330130004276", _
                                    "7330130002432", _
                                     "7330130004047", _
                                     "7330130002616", _
                                     "7330130005099", _
                                     "7330130002647", _
                                     "7330130002425", _
                                     "7330130002609", _
                                     "7330130005068", _
                                     "7330130002630", _
                                     "7330130006850", _
                                     "7330130007871", _
                                     "7330130008434", _
                                     "7330130008496", _
                                     "7330130007321", _
                                     "7330130002692", _
                                     "7330130001596", _
                                     "7330130001749", _
                                     "7330130002319", _
                                     "7330130003576", _
                                     "7330130004139", _
                                     "7330130005792", _
                                     "7330130001800", _
                                     "7330130001817", _
                                     "7330130007147", _
                                     "7330130007529", _
                                     "7330130007796", _
                                     "7330130008311", _
                                     "7330130004467", _
                                     "7330130004412", _
                                     "7330130004535", _
                                     "7330130006713", _
                                     "7330130005679", _
                                     "7330130001756", _
                                     "7330130001701", _
                                     "7330130002340", _
                                     "7330130005136", _
                                     "7330130003514", _
                                     "7330130004177", _
                                     "7330130004900", _
                                     "7330130007789", _
                                     "7330130003521", _
                                     "7330130003361", _
                                     "7330130004382", _
                                     "7330130004245", _
                                     "7330130000827", _
                                     "7330130003309", _
                                     "7330130003323", _
                                     "7330130003316", _
                                     "7330130003446", _
                                     "7330130003439", _
                                     "7330130004252", _
                                     "7330130004054", _
                                     "7330130006836", _
                                     "7330130006881", _
                                     "7330130007437", _
                                     "7330130004351"}

    ''' <summary>
    ''' Set only by the six-argument ActivateCAN; the two-argument overload and DeActivateCAN leave
    ''' it unchanged.
    ''' </summary>
    Public KF_ACTIVATED As Boolean = False
    ''' <summary>
    ''' Handle of the one open channel that every helper below acts on; a second ActivateCAN call
    ''' overwrites it.
    ''' </summary>
    Public hnd0 As Integer
    ''' <summary>
    ''' Reused receive buffer: CAN_Read fills whatever data array it already holds, while
    ''' CAN_Read_Specific gives it a new array first.
    ''' </summary>
    Public incoming_msg As Kvaser_CAN_Msg
    ''' <summary>
    ''' Status of the most recent library call made by these helpers, left for callers to inspect
    ''' after a False or Nothing result.
    ''' </summary>
    Public can_status As Canlib.canStatus

    ''' <summary>
    ''' Bus parameters must be set before going on bus, and a failure at either step returns False
    ''' with KF_ACTIVATED cleared. After any exception the message box is shown and the function
    ''' ends without a Return, so it yields False.
    ''' </summary>
    Function ActivateCAN(ByVal hwChan As Integer, ByVal bRate As Integer, ByVal tseg1 As Integer, _
                         ByVal tseg2 As Integer, ByVal sjw As Integer, ByVal noOfSample As Integer) As Boolean
        Try
            Canlib.canInitializeLibrary()
            hnd0 = Canlib.canOpenChannel(hwChan, 0)                                    ' Open channel, set parameters and go on bus
            can_status = Canlib.canSetBusParams(hnd0, bRate, tseg1, tseg2, sjw, noOfSample, 0)
            If can_status <> Canlib.canStatus.canOK Then
                KF_ACTIVATED = False
                Return False
            End If

            can_status = Canlib.canBusOn(hnd0)
            If can_status <> Canlib.canStatus.canOK Then
                KF_ACTIVATED = False
                Return False
            End If

            KF_ACTIVATED = True
            Return True
        Catch ex As Exception
            MessageBox.Show("Invalid Device Firmware/Driver Version:" + vbCrLf + "- Device Firmware must be version 2.0 or above" + vbCrLf + "- Driver must be version 4.2 or above", "Check Firmware/Driver Version", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same open sequence but passes only bRate, with zeros for the timing arguments;
    ''' exceptions reach the caller, and KF_ACTIVATED is not changed.
    ''' </summary>
    Function ActivateCAN(ByVal hwChan As Integer, ByVal bRate As Integer) As Boolean
        Canlib.canInitializeLibrary()
        hnd0 = Canlib.canOpenChannel(hwChan, 0)                                    ' Open channel, set parameters and go on bus
        can_status = Canlib.canSetBusParams(hnd0, bRate, 0, 0, 0, 0, 0)
        If can_status <> Canlib.canStatus.canOK Then Return False

        can_status = Canlib.canBusOn(hnd0)
        If can_status <> Canlib.canStatus.canOK Then Return False

        Return True
    End Function

    Function DeActivateCAN() As Boolean
        ' If going off bus fails, the function returns before closing, so the handle and library
        ' stay loaded and the call can be retried.
        can_status = Canlib.canBusOff(hnd0)
        If can_status <> Canlib.canStatus.canOK Then Return False

        Canlib.canClose(hnd0)
        ' Once unloaded, the library must be initialized again before use, which ActivateCAN and
        ' Hardware_Type both do.
        Canlib.canUnloadLibrary()
        Return True
    End Function

    Function setAcceptFilter(ByVal code As Integer, ByVal mask As Integer) As Boolean
        ' code and mask pass through unchanged; the final 0 applies the filter to standard 11-bit
        ' identifiers.
        can_status = Canlib.canSetAcceptanceFilter(hnd0, code, mask, 0)
        If can_status <> Canlib.canStatus.canOK Then Return False
        Return True
    End Function

    Function setNotify(ByVal win_handle As IntPtr) As Boolean
        ' Registers win_handle for receive events only, so a form can call CAN_Read when notified
        ' instead of polling.
        can_status = Canlib.canSetNotify(hnd0, win_handle, Canlib.canNOTIFY_RX)
        If can_status <> Canlib.canStatus.canOK Then Return False
        Return True
    End Function

    Function resetCANBUS() As Boolean
        can_status = Canlib.canResetBus(hnd0)
        If can_status <> Canlib.canStatus.canOK Then Return False
        Return True
    End Function

    Function CAN_Write(ByVal id As Integer, ByVal msg As Byte()) As Boolean
        ' Always sends 8 bytes as a standard-identifier frame, so msg must hold at least 8 bytes;
        ' shorter payloads need the four-argument overload.
        can_status = Canlib.canWrite(hnd0, id, msg, 8, canlibCLSNET.Canlib.canMSG_STD)
        If can_status <> Canlib.canStatus.canOK Then Return False
        Return True
    End Function

    Function CAN_Write(ByVal id As Integer, ByVal dlc As Integer, ByVal msg As Byte(), ByVal flag As Integer) As Boolean
        can_status = Canlib.canWrite(hnd0, id, msg, dlc, flag)
        ' Waits until the frame has left, so the flush drops nothing that was just queued.
        If can_status = Canlib.canStatus.canOK Then can_status = Canlib.canWriteSync(hnd0, 100)
        ' Runs even when the write failed, so nothing stays queued after this call; the result
        ' still reflects the write or sync status.
        Canlib.canFlushTransmitQueue(hnd0)
        If can_status <> Canlib.canStatus.canOK Then Return False
        Return True
    End Function

    Function CAN_Read() As Kvaser_CAN_Msg

        ' No array is allocated here: incoming_msg.data is passed as it stands, so every message
        ' this returns shares that one array.
        can_status = Canlib.canRead(hnd0, incoming_msg.id, incoming_msg.data, incoming_msg.dlc, incoming_msg.flag, incoming_msg.timestamp)
        If can_status = Canlib.canStatus.canOK Then
            Return incoming_msg
        Else
            ' Nothing yields the zero-valued structure, with id, dlc and timestamp at 0 and data
            ' set to Nothing, which callers can test.
            Return Nothing
        End If
    End Function

    Function CAN_Read_Specific(ByVal id As Integer) As Kvaser_CAN_Msg
        ' A fresh array for each read means a message returned earlier keeps its own bytes.
        incoming_msg.Redim_Data()
        ' id is copied in here because canReadSpecific only takes it as input; that call reads a
        ' queued frame with that identifier only.
        incoming_msg.id = id
        can_status = Canlib.canReadSpecific(hnd0, id, incoming_msg.data, incoming_msg.dlc, incoming_msg.flag, incoming_msg.timestamp)
        If can_status = Canlib.canStatus.canOK Then
            Return incoming_msg
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Initializes and later unloads the library itself, so no open channel is needed. Each string
    ''' holds the type name, an optional product name, the last six hex digits of the product
    ''' number, the serial and a per-card channel label, e.g. "Leaf : Leaf Light HS - 002418-12345
    ''' (Ch1)".
    ''' </summary>
    Function Hardware_Type() As String()
        Dim [type], channel_count As Integer
        Dim count As Integer = 0
        Dim temp As Object = 0
        Dim hw_name As String
        Dim part_num As ULong
        Dim serial_num As ULong

        Canlib.canInitializeLibrary()

        Canlib.canGetNumberOfChannels(channel_count)
        ' The array holds channel_count - 2 entries, so the last two channels reported are never listed.
        ' With channel_count = 6, channels 0 to 3 are returned.
        Dim channel_list(channel_count - 3) As String

        For i As Integer = 0 To channel_count - 3

            Dim old_card_data As Object = 0
            Dim old_card As Integer = 0
            Dim card_data As Object = 0
            Dim card As Integer = 0
            Dim channel_str As String = ""
            ' First the type
            can_status = Canlib.canGetChannelData(i, canlibCLSNET.Canlib.canCHANNELDATA_CARD_TYPE, temp)
            [type] = temp

            ' Channel labels restart on each card: the card number is compared with that of
            ' channel i - 1, and a change resets count. With channels 0 and 1 on card 0 and
            ' channel 2 on card 1, the labels are Ch1, Ch2, Ch1.
            can_status = Canlib.canGetChannelData(i, canlibCLSNET.Canlib.canCHANNELDATA_CARD_NUMBER, card_data)
            can_status = Canlib.canGetChannelData(i - 1, canlibCLSNET.Canlib.canCHANNELDATA_CARD_NUMBER, old_card_data)
            old_card = CInt(old_card_data)
            card = CInt(card_data)
            If old_card <> card Then
                count = 0
            End If

            count = count + 1

            ' Str puts a leading space before positive numbers, which Trim removes, giving e.g.
            ' "(Ch1)".
            channel_str = "(Ch" + Trim(Str(count)) + ")"

            hw_name = ""

            Select Case [type]
                Case Canlib.canHWTYPE_NONE
                    hw_name = "Kvaser"
                ' Virtual channels keep an empty type name, so their string begins directly with "
                ' : " or " - ".
                Case Canlib.canHWTYPE_VIRTUAL

                Case Canlib.canHWTYPE_LAPCAN
                    hw_name = "LAPcan"
                Case Canlib.canHWTYPE_CANPARI
                    hw_name = "CANPARI"
                Case Canlib.canHWTYPE_PCCAN
                    hw_name = "PCcan"
                Case Canlib.canHWTYPE_PCICAN
                    hw_name = "PCIcan"
                Case Canlib.canHWTYPE_USBCAN
                    hw_name = "USBcan"
                Case Canlib.canHWTYPE_PCICAN_II
                    hw_name = "PCIcanII"
                Case Canlib.canHWTYPE_USBCAN_II
                    hw_name = "USBcanII"
                Case Canlib.canHWTYPE_SIMULATED
                    hw_name = "Simulated"
                Case Canlib.canHWTYPE_ACQUISITOR
                    hw_name = "Acquisitor"
                Case Canlib.canHWTYPE_LEAF
                    hw_name = "Leaf"
                Case Canlib.canHWTYPE_PC104_PLUS
                    hw_name = "PC104+"
                Case Canlib.canHWTYPE_PCICANX_II
                    hw_name = "PCIcanX"
                Case Canlib.canHWTYPE_MEMORATOR_II
                    hw_name = "Memorator"
                Case Canlib.canHWTYPE_USBCAN_PRO
                    hw_name = "USBcan"
                Case Canlib.canHWTYPE_IRIS
                    hw_name = "Iris"
                Case Canlib.canHWTYPE_MEMORATOR_LIGHT
                    hw_name = "Memorator"
                Case Canlib.canHWTYPE_MINIHYDRA
                    hw_name = "Minihydra"
                Case Else
                    hw_name = "Kvaser"
            End Select

            ' A failed EAN read returns Nothing, which converts to 0 here and formats as "0", so
            ' no product name is matched and "0" is shown.
            part_num = Get_EAN_Number(i)
            serial_num = Get_Serial_Number(i)

            ' For a value whose hex form is 7330130002418, IndexOf finds EAN entry 0 and adds
            ' "Leaf Light HS", and Right then keeps "002418".
            Dim hex_part_num As String = part_num.ToString("X")
            Dim part_index As Integer = Array.IndexOf(EAN, hex_part_num)

            If (part_index >= 0) Then
                hw_name = hw_name & " : " & Product_Name(part_index)
            End If

            hw_name = hw_name & " - " & Right(hex_part_num, 6)
            hw_name = hw_name & "-" & Trim(Str(serial_num))
            hw_name = hw_name & "  " & channel_str

            ' Index i is the hardware channel number, so a list position can be passed straight to
            ' ActivateCAN as hwChan.
            channel_list(i) = hw_name
        Next

        Canlib.canUnloadLibrary()
        Return channel_list
    End Function

    ''' <summary>
    ''' Each case tests equality with a single constant, so a flag word that carries more than one
    ''' bit returns an empty string.
    ''' </summary>
    Function Message_Flag(ByVal flag As Integer) As String
        Dim result As String = ""

        Select Case flag
            Case Canlib.canMSG_RTR
                result = "remote request"
            Case Canlib.canMSG_STD
                result = "Standard"
            Case Canlib.canMSG_EXT
                result = "Extended"
            Case Canlib.canMSG_WAKEUP
                result = "WAKEUP"
            Case Else
                result = ""
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Unknown values fall back to "50K", the same text as canBITRATE_50K, so the result cannot
    ''' show that index was unrecognised.
    ''' </summary>
    Function Baudrate_Type(ByVal index As Integer) As String
        Select Case index
            Case Canlib.canBITRATE_50K
                Return "50K"
            Case Canlib.canBITRATE_62K
                Return "62K"
            Case Canlib.canBITRATE_83K
                Return "83K"
            Case Canlib.canBITRATE_100K
                Return "100K"
            Case Canlib.canBITRATE_125K
                Return "125K"
            Case Canlib.canBITRATE_250K
                Return "250K"
            Case Canlib.canBITRATE_500K
                Return "500K"
            Case Canlib.canBITRATE_1M
                Return "1M"
            Case Else
                Return "50K"
        End Select
    End Function

    Sub Flush_Receive_Queue()
        ' Discards received frames on hnd0 that have not been read yet.
        Canlib.canFlushReceiveQueue(hnd0)
    End Sub

    Sub Flush_Transmit_Queue()
        canlibCLSNET.Canlib.canFlushTransmitQueue(hnd0)
    End Sub

    Function Get_Serial_Number(ByVal hardware_channel As Integer) As Long
        Dim temp As Object = 0
        ' The status is not checked, so a failed read returns whatever temp then holds, starting
        ' from 0; the Object is converted to Long on return.
        Canlib.canGetChannelData(hardware_channel, Canlib.canCHANNELDATA_CARD_SERIAL_NO, temp)
        Return temp
    End Function

    ''' <summary>
    ''' Returns Object so failure can be signalled with Nothing; Hardware_Type converts both
    ''' outcomes to ULong.
    ''' </summary>
    Function Get_EAN_Number(ByVal hardware_channel As Integer) As Object
        Dim temp As Object = 0
        can_status = Canlib.canGetChannelData(hardware_channel, canlibCLSNET.Canlib.canCHANNELDATA_CARD_UPC_NO, temp)
        If can_status = Canlib.canStatus.canOK Then
            Return temp
        Else
            Return Nothing
        End If
    End Function

    Function Get_Customer_Data() As Byte()
        Dim buffer(7) As Byte
        ' Reads into a fixed 8-byte buffer on the open channel, passing 100 and 0 as the leading
        ' numeric arguments; any non-OK status returns Nothing instead of the buffer.
        can_status = Canlib.kvReadDeviceCustomerData(hnd0, 100, 0, buffer, buffer.Length)
        If can_status = Canlib.canStatus.canOK Then
            Return buffer
        Else
            Return Nothing
        End If
    End Function

End Module
