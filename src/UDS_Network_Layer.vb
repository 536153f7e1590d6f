''' <summary>
''' ISO 15765-2 (ISO-TP) transport between UDS_Process_Layer and Kvaser_Functions: sends the
''' frames Execute_Command builds and collects the reply frames into one message. It never pumps
''' messages while waiting, so the tester-present timer cannot flush the queue under it.
''' </summary>
Public Class UDS_Network_Layer
    Private data_layer As UDS_Data_Layer
    ''' <summary>
    ''' Milliseconds to wait for a reply (P2), for a flow control (N_Bs) and for the next
    ''' consecutive frame (N_Cr).
    ''' </summary>
    Private Const nReplyTimeoutMs As Integer = 1000

    Public Sub New(ByVal Diag_Data As UDS_Data_Layer)
        data_layer = Diag_Data
    End Sub

    ''' <summary>
    ''' message holds a single frame (element 0 = length), or an 8-byte first frame followed by its
    ''' consecutive frames back to back, the last one short. Each goes out as an 8-byte CAN frame.
    ''' </summary>
    Function Transmit_Message(ByVal message() As Byte) As Boolean
        Dim iBlockCount As Integer = 0
        Dim iBlockSize As Integer = 0
        Dim iSTmin As Integer = 0

        If Not Send_Frame(message, 0) Then Return False
        If (message(0) And &HF0) <> &H10 Then Return True

        For iOffset As Integer = 8 To message.Length - 1 Step 8
            ' A flow control is awaited after the first frame and after each full block.
            If iBlockCount = 0 Then
                If Not Wait_Flow_Control(iBlockSize, iSTmin) Then Return False
                iBlockCount = iBlockSize
            Else
                Threading.Thread.Sleep(iSTmin)
            End If
            If Not Send_Frame(message, iOffset) Then Return False
            If iBlockSize > 0 Then iBlockCount -= 1 Else iBlockCount = -1
        Next
        Return True
    End Function

    ''' <summary>
    ''' Fills receive_msg with element 0 = Min(length, 255) and elements 1.. = SID and data, and sets
    ''' Form1.UDS_iRxDataLen to the full length. A response-pending reply (7F xx 78) is not
    ''' returned; the wait then runs on UDS_iReqCorrRxRespPendWaitTime. False when nothing arrives.
    ''' </summary>
    Function Receive_Message(ByRef receive_msg() As Byte) As Boolean
        Dim frame() As Byte
        Dim iLength, iCount As Integer
        Dim iWaitMs As Integer = nReplyTimeoutMs

        Do
            frame = Read_Frame(iWaitMs)
            If frame Is Nothing Then Return False
            Select Case frame(0) And &HF0
                Case &H0
                    iLength = frame(0) And &HF
                    If iLength = 3 AndAlso frame(1) = &H7F AndAlso frame(3) = &H78 Then
                        iWaitMs = UDS_Data_Layer.UDS_iReqCorrRxRespPendWaitTime
                        Continue Do
                    End If
                    Array.Copy(frame, 1, receive_msg, 1, iLength)
                Case &H10
                    iLength = ((frame(0) And &HF) << 8) Or frame(1)
                    Array.Copy(frame, 2, receive_msg, 1, 6)
                    iCount = 6
                    If Not Send_Frame(New Byte() {&H30, 0, 0, 0, 0, 0, 0, 0}, 0) Then Return False
                    Do While iCount < iLength
                        frame = Read_Frame(nReplyTimeoutMs)
                        If frame Is Nothing Then Return False
                        If (frame(0) And &HF0) = &H20 Then
                            Array.Copy(frame, 1, receive_msg, iCount + 1, Math.Min(7, iLength - iCount))
                            iCount += 7
                        End If
                    Loop
                Case Else
                    Continue Do
            End Select
            receive_msg(0) = CByte(Math.Min(iLength, 255))
            Form1.UDS_iRxDataLen = iLength
            Return True
        Loop
    End Function

    ''' <summary>
    ''' Waits for the ECU's flow control: 30 BS STmin goes on, 31 waits again, 32 (overflow) or
    ''' no answer fails.
    ''' </summary>
    Private Function Wait_Flow_Control(ByRef iBlockSize As Integer, ByRef iSTmin As Integer) As Boolean
        Dim frame() As Byte
        Do
            frame = Read_Frame(nReplyTimeoutMs)
            If frame Is Nothing Then Return False
            Select Case frame(0)
                Case &H30
                    iBlockSize = frame(1)
                    ' 00-7F is milliseconds; F1-F9 (100-900 us) and reserved values wait none.
                    iSTmin = If(frame(2) <= &H7F, CInt(frame(2)), 0)
                    Return True
                Case &H32
                    Return False
            End Select
        Loop
    End Function

    ''' <summary>
    ''' Sends up to 8 bytes of message from iOffset, padded to 8, on the active tester Tx ID; an ID
    ''' above 7FF goes as an extended frame.
    ''' </summary>
    Private Function Send_Frame(ByVal message() As Byte, ByVal iOffset As Integer) As Boolean
        Dim frame(7) As Byte
        Dim iTxID As Integer = Convert.ToInt32(data_layer.Get_UDSTesterTx_IDActive(), 16)

        Array.Copy(message, iOffset, frame, 0, Math.Min(8, message.Length - iOffset))
        Return Kvaser_Functions.CAN_Write(iTxID, 8, frame, If(iTxID > &H7FF, canlibCLSNET.Canlib.canMSG_EXT, canlibCLSNET.Canlib.canMSG_STD))
    End Function

    ''' <summary>
    ''' The next frame on the tester Rx ID, or Nothing when none arrives within iWaitMs.
    ''' </summary>
    Private Function Read_Frame(ByVal iWaitMs As Integer) As Byte()
        Dim msg As Kvaser_Functions.Kvaser_CAN_Msg
        Dim iRxID As Integer = Convert.ToInt32(data_layer.Get_UDSTesterRx_ID(), 16)
        Dim lDeadline As Long = GetTickCount() + iWaitMs

        Do
            msg = Kvaser_Functions.CAN_Read_Specific(iRxID)
            If msg.data IsNot Nothing Then Return msg.data
            Threading.Thread.Sleep(1)
        Loop While GetTickCount() < lDeadline
        Return Nothing
    End Function
End Class
