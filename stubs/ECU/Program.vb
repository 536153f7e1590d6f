' Stand-in for the ECU at the other end of the CAN bus, written from what the program sends and how it reads the
' replies (UDS_Network_Layer.vb, UDS_Process_Layer.vb Read_Message, Form1.8/10/13, Module_EE_Data.vb, Flash*.vb).
'
' Start:  mono ECU.exe [REQUEST_ID [REPLY_ID [MORE_REQUEST_IDS...]]] [--access=SID] [--busy-writes=N] [--pending=MS]
'         [--running=N] [--block-length=HEX] [--fail-block=N] [--drop-did=HEX] [--stray-writes=N]
'         IDs in hex; defaults 7E0 (physical requests), 7E8 (replies), 7DF (functional requests, the
'         %TesterTxIDAlt broadcast ID; used when no more IDs are given). An ID above 7FF is an extended frame.
'         --access names the SID of the supplier access-code request (%CmdStrSupplierAccessCode, e.g.
'         BB,01,B3,B2,B1,B0), default BB; it is answered with SID + 40h and the rest of the request, any code.
'         --busy-writes=N answers the first N EEPROM writes (BC) with 7F BC 21 (busy) and leaves the store as it is.
'         --stray-writes=N answers the first N EEPROM writes with 7E 00, a reply to another request, and leaves the
'         store as it is.
'         --pending sets how long (decimal ms, default 300) the erase routine takes after its 7F 31 78.
'         --running makes 31 03 answer 03 (still running) N times after each routine start before 02 (completed).
'         --block-length sets the maximum block length that 74 reports (default 402), in as few bytes as hold it, at
'         least two. --fail-block=N answers the Nth 36 block since the start with 7F 36 72 (programming failure).
'         --drop-did leaves that DID out of the store: 22 answers it with 7F 22 31 until a 2E writes it.
' It joins the virtual bus of the canlibCLSNET stand-in (channel 0, CANLIB_STUB_PORT) and runs until killed,
' printing one line per request and reply.
'
' ISO-TP both ways, frames padded to 8 bytes with 00: after a first frame it sends flow control 30 00 00; before
' the consecutive frames of a long reply it waits (1 s) for the tester's 30 BS STmin and keeps to BS and STmin.
'
' Everything it answers comes from its store, and writes change it:
'   DIDs    (22 / 2E)  version strings, VIN, serial, F40D, programming dates; 2E may create new DIDs.
'   DTCs    (19 / 14)  A10016 status 09, C12387 status 08, 123456 status 01; 14 sets the status of the DTCs
'                      of the group (FFFFFF = all) to 00. Status availability mask FF, format 01.
'   EEPROM  (BA / BC)  512 bytes, 000h-1FFh, byte n holding n And FFh at start.
'   Flash   (34/36/37, 31, 22 blank check)  programmed bytes by 32-bit address; erased or never written bytes read
'                      as FF and are left out of checksums, as the program leaves out cells no file loaded.
' Address ranges of the flash requests are taken as address .. address + size inclusive: the program sends
' size = end - start (+1 only with %BLDataSizeCountFrom1=TRUE) and transfers start .. end inclusive; with the +1
' the extra address lies past the segment and holds no programmed byte.
Option Strict On

Imports System.Collections.Generic
Imports System.Threading
Imports canlibCLSNET

Module Program

    Private Const WaitMs As Integer = 1000          ' N_Bs / N_Cr: wait for a flow control or a consecutive frame
    Private pendingMs As Integer = 300              ' how long the erase routine takes after its 7F 31 78
    Private MaxBlockLength As Integer = &H402        ' reported by 74: 36 + counter + 400h data bytes
    Private Const DtcAvailabilityMask As Byte = &HFF

    Private handle As Integer
    Private ReadOnly requestIds As New List(Of Integer)
    Private replyId As Integer = &H7E8
    Private accessSid As Integer = &HBB
    Private busyWrites As Integer
    Private strayWrites As Integer
    Private runningAnswers As Integer                ' --running: 31 03 answers 03 this many times after a start
    Private failBlock As Integer                     ' --fail-block: this 36 block since the start gets 7F 36 72
    Private blocks As Integer                        ' 36 blocks received since the start
    Private dropDid As Integer = -1                  ' --drop-did: left out of the store

    Private ReadOnly dids As New Dictionary(Of Integer, Byte())
    Private ReadOnly dtcCodes As New List(Of Integer)
    Private ReadOnly dtcStatus As New List(Of Byte)
    Private ReadOnly eeprom(&H1FF) As Byte
    Private ReadOnly flash As New Dictionary(Of Long, Byte)
    ' Routine id -> what 31 02 answers after the id: result (01 pass / 02 fail) and its detail bytes.
    Private ReadOnly routines As New Dictionary(Of Integer, Byte())
    ' Routine id -> how many more 31 03 requests get 03 (still running).
    Private ReadOnly running As New Dictionary(Of Integer, Integer)

    Private ReadOnly rnd As New Random()
    Private seedLevel As Integer = -1    ' sub-function of the last seed request, -1 when no seed is pending
    Private seed As Byte()

    Private downloading As Boolean
    Private dlAddr, dlSize, dlCount As Long
    Private dlSeq, dlSum As Integer

    Function Main(args As String()) As Integer
        Dim ids As New List(Of Integer)
        Try
            For Each a As String In args
                If a.StartsWith("--access=") Then
                    accessSid = Convert.ToInt32(a.Substring(9), 16)
                ElseIf a.StartsWith("--busy-writes=") Then
                    busyWrites = Integer.Parse(a.Substring(14))
                ElseIf a.StartsWith("--stray-writes=") Then
                    strayWrites = Integer.Parse(a.Substring(15))
                ElseIf a.StartsWith("--pending=") Then
                    pendingMs = Integer.Parse(a.Substring(10))
                ElseIf a.StartsWith("--running=") Then
                    runningAnswers = Integer.Parse(a.Substring(10))
                ElseIf a.StartsWith("--block-length=") Then
                    MaxBlockLength = Convert.ToInt32(a.Substring(15), 16)
                ElseIf a.StartsWith("--fail-block=") Then
                    failBlock = Integer.Parse(a.Substring(13))
                ElseIf a.StartsWith("--drop-did=") Then
                    dropDid = Convert.ToInt32(a.Substring(11), 16)
                Else
                    ids.Add(Convert.ToInt32(a, 16))
                End If
            Next
        Catch ex As FormatException
            Console.WriteLine("usage: ECU.exe [REQUEST_ID [REPLY_ID [MORE_REQUEST_IDS...]]] [--access=SID] [--busy-writes=N] [--pending=MS] [--running=N] [--block-length=HEX] [--fail-block=N] [--drop-did=HEX] [--stray-writes=N]  (IDs, SID hex)")
            Return 2
        End Try
        requestIds.Add(If(ids.Count > 0, ids(0), &H7E0))
        If ids.Count > 1 Then replyId = ids(1)
        If ids.Count > 2 Then requestIds.AddRange(ids.GetRange(2, ids.Count - 2)) Else requestIds.Add(&H7DF)
        FillStore()
        dids.Remove(dropDid)

        Canlib.canInitializeLibrary()
        handle = Canlib.canOpenChannel(0, 0)
        If handle < 0 Then
            Log("ECU: cannot open CAN channel 0 (" & handle & ")")
            Return 1
        End If
        Canlib.canSetBusParams(handle, Canlib.canBITRATE_500K, 0, 0, 0, 0, 0)
        Canlib.canBusOn(handle)
        Log("ECU: requests on " & String.Join(",", requestIds.ConvertAll(Function(i) i.ToString("X3"))) &
            ", replies on " & replyId.ToString("X3") & ", access-code SID " & accessSid.ToString("X2"))

        Do
            Dim rxId As Integer
            Dim request As Byte() = ReceiveRequest(rxId)
            If request Is Nothing Then Continue Do
            Log("RX " & rxId.ToString("X3") & ": " & Dump(request))
            Dim reply As Byte() = Answer(request)
            If reply Is Nothing Then
                Log("   (no reply)")
            Else
                Send(reply)
            End If
        Loop
    End Function

    Private Sub FillStore()
        PutText(&HF180, "BL01.00")              ' boot software identification
        PutText(&HF187, "WT-ECU-0001")          ' spare part number
        PutText(&HF189, "SW01.02.03")           ' software version
        PutText(&HF18C, "SN0001234567")         ' ECU serial number
        PutText(&HF190, "LWTUDS2018ECU0001")    ' VIN, 17 characters
        PutText(&HF191, "HW01.00")              ' hardware version
        PutText(&HF193, "HWV-A1")               ' supplier hardware version
        PutText(&HF195, "SSW1.02")              ' supplier software version
        dids(&HF40D) = New Byte() {&H32, &H5A}
        dids(&HF199) = New Byte() {&H20, &H18, &H1, &H1}     ' programming date, BCD
        ' Finger prints: date YYYYMMDD (BCD) and a 6-byte tester id.
        dids(&HF15A) = New Byte() {&H20, &H18, &H1, &H1, &H12, &H34, &H56, &H78, &H90, &HAB}
        dids(&HFCF0) = New Byte() {&H20, &H18, &H1, &H1, &H12, &H34, &H56, &H78, &H90, &HAB}
        dtcCodes.AddRange({&HA10016, &HC12387, &H123456})
        dtcStatus.AddRange({CByte(&H9), CByte(&H8), CByte(&H1)})
        For i As Integer = 0 To eeprom.Length - 1
            eeprom(i) = CByte(i And &HFF)
        Next
    End Sub

    Private Sub PutText(did As Integer, value As String)
        dids(did) = Text.Encoding.ASCII.GetBytes(value)
    End Sub

    '------------------------------------------------------------------------------------------------ services

    ''' <summary>The reply to one request, or Nothing when none is due (suppressed positive reply).</summary>
    Private Function Answer(req As Byte()) As Byte()
        Dim sid As Byte = req(0)
        If sid = accessSid Then Return Echo(req, req.Length)
        Select Case sid
            Case &H10, &H11, &H85
                If req.Length <> 2 Then Return Nak(sid, &H13)
                If sid = &H85 AndAlso (req(1) And &H7F) <> 1 AndAlso (req(1) And &H7F) <> 2 Then Return Nak(sid, &H12)
                If sid = &H11 Then
                    downloading = False
                    seedLevel = -1
                End If
                Return Suppressible(req)
            Case &H20
                ' Stop diagnostic session: back in the default session, no seed pending and no download running.
                If req.Length <> 1 Then Return Nak(sid, &H13)
                downloading = False
                seedLevel = -1
                Return Echo(req, 1)
            Case &H28
                If req.Length < 3 Then Return Nak(sid, &H13)
                Return Suppressible(req)
            Case &H3E
                If req.Length <> 2 Then Return Nak(sid, &H13)
                If (req(1) And &H7F) <> 0 Then Return Nak(sid, &H12)
                Return Suppressible(req)
            Case &H14
                Return ClearDtc(req)
            Case &H19
                Return ReadDtc(req)
            Case &H22
                Return ReadDid(req)
            Case &H2E
                If req.Length < 4 Then Return Nak(sid, &H13)
                dids(Word(req, 1)) = Slice(req, 3, req.Length - 3)
                Return Echo(req, 3)
            Case &H27
                Return Security(req)
            Case &H31
                Return Routine(req)
            Case &H34, &H36, &H37
                Return Download(req)
            Case &HBA, &HBC
                Return EepromAccess(req)
            Case Else
                Return Nak(sid, &H11)
        End Select
    End Function

    Private Function ClearDtc(req As Byte()) As Byte()
        If req.Length <> 4 Then Return Nak(&H14, &H13)
        Dim group As Integer = (CInt(req(1)) << 16) Or Word(req, 2)
        Dim found As Boolean = False
        For i As Integer = 0 To dtcCodes.Count - 1
            If group = &HFFFFFF OrElse group = dtcCodes(i) Then
                dtcStatus(i) = 0
                found = True
            End If
        Next
        If Not found Then Return Nak(&H14, &H31)
        Return Echo(req, 1)
    End Function

    Private Function ReadDtc(req As Byte()) As Byte()
        If req.Length < 2 Then Return Nak(&H19, &H13)
        Dim subFn As Integer = req(1)
        If subFn <> 1 AndAlso subFn <> 2 AndAlso subFn <> &HA Then Return Nak(&H19, &H12)
        If req.Length <> If(subFn = &HA, 2, 3) Then Return Nak(&H19, &H13)
        Dim reply As New List(Of Byte) From {&H59, req(1), DtcAvailabilityMask}
        Dim count As Integer = 0
        For i As Integer = 0 To dtcCodes.Count - 1
            If subFn = &HA OrElse (dtcStatus(i) And req(2)) <> 0 Then
                count += 1
                If subFn <> 1 Then reply.AddRange({CByte(dtcCodes(i) >> 16), CByte((dtcCodes(i) >> 8) And &HFF),
                                                   CByte(dtcCodes(i) And &HFF), dtcStatus(i)})
            End If
        Next
        If subFn = 1 Then reply.AddRange({CByte(1), CByte(count >> 8), CByte(count And &HFF)})
        Return reply.ToArray()
    End Function

    ''' <summary>
    ''' 22 DID reads the store. 22 DID followed by an address and a size is the blank check the program sends from
    ''' %CmdStrMemoryBlankCheck: 62 DID 01 when every byte of the range reads FF, else 62 DID 02.
    ''' </summary>
    Private Function ReadDid(req As Byte()) As Byte()
        If req.Length < 3 Then Return Nak(&H22, &H13)
        If req.Length = 3 Then
            Dim data As Byte() = Nothing
            If Not dids.TryGetValue(Word(req, 1), data) Then Return Nak(&H22, &H31)
            Return Echo(req, 3, data)
        End If
        Dim addr, size As Long
        Dim sum As Byte() = Nothing
        If Not SplitRange(req, 3, addr, size, sum) Then Return Nak(&H22, &H13)
        Dim blank As Boolean = Programmed(addr, size, False).TrueForAll(Function(b) b = &HFF)
        Return Echo(req, 3, {CByte(If(blank, 1, 2))})
    End Function

    ''' <summary>
    ''' 27 odd: a new 4-byte seed. 27 odd+1 with the key of KeyRule for that seed and level: unlocked (67), another
    ''' key 7F 27 35, no seed before it 7F 27 24. Either way the seed is used up.
    ''' </summary>
    Private Function Security(req As Byte()) As Byte()
        If req.Length < 2 Then Return Nak(&H27, &H13)
        Dim level As Integer = req(1) And &H7F
        If level = 0 Then Return Nak(&H27, &H12)
        If (level And 1) = 1 Then
            ' Never 00000000 (that would mean "already unlocked") and never the previous seed.
            Dim last As Integer = If(seed Is Nothing, 0, BitConverter.ToInt32(seed, 0))
            Dim fresh(3) As Byte
            Do
                rnd.NextBytes(fresh)
            Loop While BitConverter.ToInt32(fresh, 0) = 0 OrElse BitConverter.ToInt32(fresh, 0) = last
            seed = fresh
            seedLevel = level
            Return Echo(req, 2, seed)
        End If
        If seedLevel <> level - 1 Then
            seedLevel = -1
            Return Nak(&H27, &H24)
        End If
        Dim key As Byte() = UDS.KeyRule.ComputeKey(CByte(seedLevel), seed)
        seedLevel = -1
        If req.Length <> 2 + key.Length Then Return Nak(&H27, &H35)
        For i As Integer = 0 To key.Length - 1
            If req(2 + i) <> key(i) Then Return Nak(&H27, &H35)
        Next
        Log("   security level " & (level - 1).ToString("X2") & " unlocked")
        Return Suppressible(req)
    End Function

    ''' <summary>
    ''' 31 01 id data starts a routine, chosen by the data that follows the id (the program fills the templates
    ''' %CmdStr... with StartAddr, Size, Chksums and TotalChksums):
    '''   nothing           pre-condition or any plain routine: passes;
    '''   1, 2 or 4 bytes   integrity: the CRC-8/16/32 of every programmed byte, by address, equals them;
    '''   address + size    erase: the range becomes blank; 7F 31 78 first, the reply pendingMs later;
    '''   address + size + 1, 2 or 4 bytes   CRC check: the CRC-8/16/32 of the programmed bytes of the range
    '''                     equals them.
    ''' An address and a size are 4 bytes each, or as an addressAndLengthFormatIdentifier (hi nibble: size bytes, lo
    ''' nibble: address bytes) before them says, or 3, 2 or 1 bytes each when that is what fits.
    ''' Replies: 71 01 id result; 71 03 id 02 (completed; 03, still running, the first --running times); 71 02 id
    ''' result detail, where detail is the computed CRC for the CRC check and the result again otherwise. Result 01
    ''' pass, 02 fail.
    ''' </summary>
    Private Function Routine(req As Byte()) As Byte()
        If req.Length < 4 Then Return Nak(&H31, &H13)
        Dim id As Integer = Word(req, 2)
        Dim outcome As Byte() = Nothing
        Select Case req(1) And &H7F
            Case 1
                Dim n As Integer = req.Length - 4
                Dim addr, size As Long
                Dim sum As Byte() = Nothing
                Dim erasing As Boolean = False
                If n = 0 Then
                    outcome = {CByte(1), CByte(1)}
                ElseIf n = 1 OrElse n = 2 OrElse n = 4 Then
                    Dim all As List(Of Byte) = Programmed(0, Long.MaxValue - 1, False)
                    Dim ok As Boolean = all.Count > 0 AndAlso Crc(all, n) = BigEndian(req, 4, n)
                    outcome = {Result(ok), Result(ok)}
                ElseIf SplitRange(req, 4, addr, size, sum) Then
                    If sum.Length = 0 Then
                        Programmed(addr, size, True)
                        erasing = True
                        outcome = {CByte(1), CByte(1)}
                    Else
                        Dim value As Long = Crc(Programmed(addr, size, False), sum.Length)
                        Dim reply As New List(Of Byte) From {Result(value = BigEndian(sum, 0, sum.Length))}
                        For i As Integer = sum.Length - 1 To 0 Step -1
                            reply.Add(CByte((value >> (8 * i)) And &HFF))
                        Next
                        outcome = reply.ToArray()
                    End If
                Else
                    Return Nak(&H31, &H13)
                End If
                routines(id) = outcome
                running(id) = runningAnswers
                If erasing Then
                    Send(Nak(&H31, &H78))
                    Thread.Sleep(pendingMs)
                End If
                Return Echo(req, 4, {outcome(0)})
            Case 2, 3
                If Not routines.TryGetValue(id, outcome) Then Return Nak(&H31, &H24)
                If (req(1) And &H7F) = 3 AndAlso running(id) > 0 Then
                    running(id) -= 1
                    Return Echo(req, 4, {CByte(3)})
                End If
                If (req(1) And &H7F) = 3 Then Return Echo(req, 4, {CByte(2)})
                Return Echo(req, 4, outcome)
            Case Else
                Return Nak(&H31, &H12)
        End Select
    End Function

    ''' <summary>
    ''' 34 dfi alfid address size: 74 n0 + MaxBlockLength in n bytes. 36 counter data: stores the data at the running address,
    ''' counter from 1 and wrapping FF -> 00. 37: 77 + 8-bit sum of the data transferred.
    ''' </summary>
    Private Function Download(req As Byte()) As Byte()
        Dim sid As Byte = req(0)
        If sid = &H34 Then
            If req.Length < 3 Then Return Nak(sid, &H13)
            Dim a As Integer = req(2) And &HF
            Dim s As Integer = req(2) >> 4
            If a < 1 OrElse a > 4 OrElse s < 1 OrElse s > 4 Then Return Nak(sid, &H31)
            If req.Length <> 3 + a + s Then Return Nak(sid, &H13)
            dlAddr = BigEndian(req, 3, a)
            dlSize = BigEndian(req, 3 + a, s)
            If dlSize = 0 Then Return Nak(sid, &H31)
            downloading = True
            dlCount = 0
            dlSeq = 1
            dlSum = 0
            Dim n As Integer = If(MaxBlockLength > &HFFFFFF, 4, If(MaxBlockLength > &HFFFF, 3, 2))
            Dim reply As New List(Of Byte) From {&H74, CByte(n << 4)}
            For i As Integer = n - 1 To 0 Step -1
                reply.Add(CByte((MaxBlockLength >> (8 * i)) And &HFF))
            Next
            Return reply.ToArray()
        End If
        If Not downloading Then Return Nak(sid, &H24)
        If sid = &H37 Then
            downloading = False
            Log("   download done: " & dlCount & " bytes at " & dlAddr.ToString("X8") & "h")
            Return {&H77, CByte(dlSum)}
        End If
        If req.Length < 2 OrElse req.Length > MaxBlockLength Then Return Nak(sid, &H13)
        blocks += 1
        If blocks = failBlock Then Return Nak(sid, &H72)
        If req(1) <> dlSeq Then
            Log("   block counter " & req(1).ToString("X2") & ", expected " & dlSeq.ToString("X2"))
            Return Nak(sid, &H24)
        End If
        If dlCount + req.Length - 2 > dlSize + 1 Then Return Nak(sid, &H71)
        For i As Integer = 2 To req.Length - 1
            flash(dlAddr + dlCount) = req(i)
            dlCount += 1
            dlSum = (dlSum + req(i)) And &HFF
        Next
        dlSeq = (dlSeq + 1) And &HFF
        Return Echo(req, 2)
    End Function

    ''' <summary>
    ''' BA sub hi lo count -> FA sub hi lo count data; BC sub hi lo n data -> FC sub hi lo n (7F BC 21 while
    ''' busyWrites lasts, then 7E 00 while strayWrites lasts). Data bytes in the order sent, at addr, addr + 1, ...; out of 000h-1FFh 7F sid 31.
    ''' </summary>
    Private Function EepromAccess(req As Byte()) As Byte()
        Dim sid As Byte = req(0)
        If req.Length < 5 OrElse req.Length <> If(sid = &HBA, 5, 5 + req(4)) Then Return Nak(sid, &H13)
        Dim addr As Integer = Word(req, 2)
        Dim n As Integer = req(4)
        If n = 0 OrElse addr + n > eeprom.Length Then Return Nak(sid, &H31)
        If sid = &HBC Then
            If busyWrites > 0 Then
                busyWrites -= 1
                Return Nak(sid, &H21)
            End If
            If strayWrites > 0 Then
                strayWrites -= 1
                Return New Byte() {&H7E, 0}
            End If
            Array.Copy(req, 5, eeprom, addr, n)
            Return Echo(req, 5)
        End If
        Return Echo(req, 5, Slice(eeprom, addr, n))
    End Function

    '------------------------------------------------------------------------------------------------ helpers

    ''' <summary>SID + 40h, then req(1) .. req(count - 1), then extra.</summary>
    Private Function Echo(req As Byte(), count As Integer, Optional extra As Byte() = Nothing) As Byte()
        Dim reply As New List(Of Byte)(Slice(req, 0, count))
        reply(0) = CByte(req(0) + &H40)
        If extra IsNot Nothing Then reply.AddRange(extra)
        Return reply.ToArray()
    End Function

    ''' <summary>SID + 40h and the sub-function, or Nothing when bit 7 of the sub-function suppresses it.</summary>
    Private Function Suppressible(req As Byte()) As Byte()
        If (req(1) And &H80) <> 0 Then Return Nothing
        Return Echo(req, 2)
    End Function

    Private Function Nak(sid As Byte, nrc As Byte) As Byte()
        Return {&H7F, sid, nrc}
    End Function

    Private Function Result(ok As Boolean) As Byte
        Return CByte(If(ok, 1, 2))
    End Function

    Private Function Word(b As Byte(), at As Integer) As Integer
        Return (CInt(b(at)) << 8) Or b(at + 1)
    End Function

    Private Function BigEndian(b As Byte(), at As Integer, count As Integer) As Long
        Dim v As Long = 0
        For i As Integer = at To at + count - 1
            v = (v << 8) Or b(i)
        Next
        Return v
    End Function

    Private Function Slice(b As Byte(), at As Integer, count As Integer) As Byte()
        Dim part(count - 1) As Byte
        Array.Copy(b, at, part, 0, count)
        Return part
    End Function

    ''' <summary>
    ''' Reads address and size from p(first..): see Routine. Whatever follows them (0, 1, 2 or 4 bytes) is sum.
    ''' </summary>
    Private Function SplitRange(p As Byte(), first As Integer, ByRef addr As Long, ByRef size As Long,
                                ByRef sum As Byte()) As Boolean
        Dim n As Integer = p.Length - first
        Dim a As Integer = p(first) And &HF
        Dim s As Integer = p(first) >> 4
        Dim at As Integer = first + 1
        If a < 1 OrElse a > 4 OrElse s < 1 OrElse s > 4 OrElse Not IsSumLength(n - 1 - a - s) Then
            a = 0
            For k As Integer = 4 To 1 Step -1
                If IsSumLength(n - 2 * k) Then
                    a = k
                    Exit For
                End If
            Next
            If a = 0 Then Return False
            s = a
            at = first
        End If
        addr = BigEndian(p, at, a)
        size = BigEndian(p, at + a, s)
        sum = Slice(p, at + a + s, p.Length - at - a - s)
        Return True
    End Function

    Private Function IsSumLength(n As Integer) As Boolean
        Return n = 0 OrElse n = 1 OrElse n = 2 OrElse n = 4
    End Function

    ''' <summary>The programmed bytes of addr .. addr + size by address; with remove they are also erased.</summary>
    Private Function Programmed(addr As Long, size As Long, remove As Boolean) As List(Of Byte)
        Dim found As New List(Of Long)
        For Each a As Long In flash.Keys
            If a >= addr AndAlso a <= addr + size Then found.Add(a)
        Next
        found.Sort()
        Dim data As New List(Of Byte)(found.Count)
        For Each a As Long In found
            data.Add(flash(a))
            If remove Then flash.Remove(a)
        Next
        Return data
    End Function

    ''' <summary>
    ''' The CRC the program computes by default (Form1_vInitCRCPolyInfo) for 4, 2 or 1 checksum bytes: CRC-32
    ''' (04C11DB7, init and final XOR FFFFFFFF, reflected), CRC-16 (1021, init FFFF), CRC-8 (07, init 00).
    ''' </summary>
    Private Function Crc(data As List(Of Byte), bytes As Integer) As Long
        Dim width As Integer = 8 * bytes
        Dim poly As Long = If(width = 32, &H4C11DB7L, If(width = 16, &H1021L, &H7L))
        Dim value As Long = If(width = 32, &HFFFFFFFFL, If(width = 16, &HFFFFL, 0L))
        Dim mask As Long = (1L << width) - 1
        For Each b As Byte In data
            value = value Xor (If(width = 32, Reflect(b, 8), b) << (width - 8))
            For i As Integer = 1 To 8
                value = If((value >> (width - 1)) = 1, (value << 1) Xor poly, value << 1) And mask
            Next
        Next
        If width = 32 Then value = Reflect(value, 32) Xor &HFFFFFFFFL
        Return value
    End Function

    Private Function Reflect(v As Long, bits As Integer) As Long
        Dim r As Long = 0
        For i As Integer = 0 To bits - 1
            If ((v >> i) And 1) = 1 Then r = r Or (1L << (bits - 1 - i))
        Next
        Return r
    End Function

    '------------------------------------------------------------------------------------------------ ISO-TP

    ''' <summary>The next complete request on one of the request IDs, or Nothing when its reception failed.</summary>
    Private Function ReceiveRequest(ByRef rxId As Integer) As Byte()
        Dim f(7) As Byte
        ReadFrame(Timeout.Infinite, rxId, f)
        Select Case f(0) >> 4
            Case 0
                Dim n As Integer = f(0) And &HF
                If n = 0 OrElse n > 7 Then Return Nothing
                Return Slice(f, 1, n)
            Case 1
                Dim total As Integer = ((f(0) And &HF) << 8) Or f(1)
                If total < 8 Then Return Nothing
                Dim msg(total - 1) As Byte
                Array.Copy(f, 2, msg, 0, 6)
                WriteFrame({&H30, 0, 0, 0, 0, 0, 0, 0})
                Dim count As Integer = 6
                Dim sn As Integer = 1
                Dim id As Integer
                Do While count < total
                    If Not ReadFrame(WaitMs, id, f) Then
                        Log("   ISO-TP: consecutive frame missing after " & count & " of " & total & " bytes")
                        Return Nothing
                    End If
                    If f(0) >> 4 <> 2 Then Continue Do
                    If (f(0) And &HF) <> sn Then
                        Log("   ISO-TP: consecutive frame " & (f(0) And &HF) & ", expected " & sn)
                        Return Nothing
                    End If
                    Array.Copy(f, 1, msg, count, Math.Min(7, total - count))
                    count += 7
                    sn = (sn + 1) And &HF
                Loop
                Return msg
            Case Else
                Return Nothing    ' a consecutive frame or flow control out of turn
        End Select
    End Function

    Private Sub Send(msg As Byte())
        Log("TX " & replyId.ToString("X3") & ": " & Dump(msg))
        Dim f(7) As Byte
        If msg.Length <= 7 Then
            f(0) = CByte(msg.Length)
            Array.Copy(msg, 0, f, 1, msg.Length)
            WriteFrame(f)
            Return
        End If
        f(0) = CByte(&H10 Or (msg.Length >> 8))
        f(1) = CByte(msg.Length And &HFF)
        Array.Copy(msg, 0, f, 2, 6)
        WriteFrame(f)
        Dim offset As Integer = 6
        Dim sn As Integer = 1
        Dim blockLeft As Integer = 0
        Dim blockSize, stMin As Integer
        Do While offset < msg.Length
            If blockLeft = 0 Then
                If Not WaitFlowControl(blockSize, stMin) Then
                    Log("   ISO-TP: no flow control, reply abandoned")
                    Return
                End If
                blockLeft = If(blockSize = 0, Integer.MaxValue, blockSize)
            ElseIf stMin > 0 Then
                Thread.Sleep(stMin)
            End If
            f = New Byte(7) {}
            f(0) = CByte(&H20 Or sn)
            Array.Copy(msg, offset, f, 1, Math.Min(7, msg.Length - offset))
            WriteFrame(f)
            offset += 7
            sn = (sn + 1) And &HF
            blockLeft -= 1
        Loop
    End Sub

    ''' <summary>Waits for 30 BS STmin (31 waits again, 32 or silence gives up); STmin in milliseconds.</summary>
    Private Function WaitFlowControl(ByRef blockSize As Integer, ByRef stMin As Integer) As Boolean
        Dim f(7) As Byte
        Dim id As Integer
        Do
            If Not ReadFrame(WaitMs, id, f) Then Return False
            Select Case f(0)
                Case &H30
                    blockSize = f(1)
                    ' 00-7F ms; F1-F9 are 100-900 us, so 1 ms; reserved values count as 7F.
                    stMin = If(f(2) <= &H7F, CInt(f(2)), If(f(2) >= &HF1 AndAlso f(2) <= &HF9, 1, &H7F))
                    Return True
                Case &H32
                    Return False
            End Select
        Loop
    End Function

    ''' <summary>The next data frame on a request ID, bytes past its DLC as 00; False after waitMs.</summary>
    Private Function ReadFrame(waitMs As Integer, ByRef id As Integer, f As Byte()) As Boolean
        Dim deadline As Integer = Environment.TickCount + waitMs
        Do
            Dim dlc, flag As Integer
            Dim time As Long
            If Canlib.canRead(handle, id, f, dlc, flag, time) = Canlib.canStatus.canOK Then
                If requestIds.Contains(id) AndAlso dlc > 0 AndAlso (flag And Canlib.canMSG_RTR) = 0 Then
                    Array.Clear(f, dlc, 8 - dlc)
                    Return True
                End If
            ElseIf waitMs <> Timeout.Infinite AndAlso Environment.TickCount - deadline >= 0 Then
                Return False
            Else
                Thread.Sleep(1)
            End If
        Loop
    End Function

    Private Sub WriteFrame(f As Byte())
        Canlib.canWrite(handle, replyId, f, 8, If(replyId > &H7FF, Canlib.canMSG_EXT, Canlib.canMSG_STD))
    End Sub

    Private Function Dump(b As Byte()) As String
        Dim shown As Integer = Math.Min(b.Length, 24)
        Dim s As String = BitConverter.ToString(b, 0, shown).Replace("-", " ")
        If shown < b.Length Then s &= " ... (" & b.Length & " bytes)"
        Return s
    End Function

    Private Sub Log(line As String)
        Console.WriteLine(line)
        Console.Out.Flush()
    End Sub

End Module
