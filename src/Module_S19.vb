Module Module_S19

    ''' <summary>
    ''' Loads the data bytes of the S1, S2 and S3 records of FN into buf, indexed by the low 24 bits
    ''' of each address, and returns the lowest and highest data address. S0, S5 and S6 records are
    ''' skipped and S7, S8 or S9 ends the file. A record with a format or checksum error is reported
    ''' as the Intel HEX side does and stops the load with False, as does a file that can't be read
    ''' or holds no data.
    ''' </summary>
    Public Function S19_boLoadS19File(ByVal FN As String, ByRef buf() As Integer, ByRef AddrStart As Integer, ByRef AddrEnd As Integer) As Boolean
        Dim S As String
        Dim iAddrLen, iCnt, iSum, i As Integer
        Dim lAddr As Long
        ' Compared as unsigned 32-bit values; the start begins above any address, the end below.
        Dim lStart As Long = &H100000000L
        Dim lEnd As Long = -1
        Try
            For Each S In System.IO.File.ReadAllLines(FN)
                S = Trim(S)
                Select Case UCase(Left(S, 2))
                    Case "S1" : iAddrLen = 2
                    Case "S2" : iAddrLen = 3
                    Case "S3" : iAddrLen = 4
                    Case "S7", "S8", "S9" : Exit For
                    Case "", "S0", "S5", "S6" : Continue For
                    Case Else
                        Form1.DisplayStr("Warning: Format error found in " & S)
                        Return False
                End Select
                ' The count covers the address, data and checksum bytes.
                iCnt = Convert.ToInt32(Mid(S, 3, 2), 16)
                If (Len(S) <> iCnt * 2 + 4) Or (iCnt < iAddrLen + 1) Then
                    Form1.DisplayStr("Warning: Format error found in " & S)
                    Return False
                End If
                ' Count, address, data and checksum bytes add up to FFh modulo 256.
                iSum = 0
                For i = 3 To Len(S) - 1 Step 2
                    iSum = iSum + Convert.ToInt32(Mid(S, i, 2), 16)
                Next
                If ((iSum And &HFF) <> &HFF) Then
                    Form1.DisplayStr("Warning: Checksums error found in " & S)
                    Return False
                End If
                lAddr = Convert.ToInt64(Mid(S, 5, iAddrLen * 2), 16)
                For i = 0 To iCnt - iAddrLen - 2
                    buf((lAddr + i) And Flash_nPageRangeMasked) = Convert.ToInt32(Mid(S, 5 + (iAddrLen + i) * 2, 2), 16)
                Next
                If (iCnt > iAddrLen + 1) Then
                    lStart = Math.Min(lStart, lAddr)
                    lEnd = Math.Max(lEnd, (lAddr + iCnt - iAddrLen - 2) And &HFFFFFFFFL)
                End If
            Next
        Catch ex As Exception
            Form1.DisplayStr("Warning: Cannot load " & FN & ": " & ex.Message)
            Return False
        End Try
        If (lEnd < 0) Then
            Form1.DisplayStr("Warning: No data found in " & FN)
            Return False
        End If
        ' The hex round trip maps addresses at or above 80000000h to negative Integers without
        ' overflow.
        AddrStart = Convert.ToInt32(lStart.ToString("X8"), 16)
        AddrEnd = Convert.ToInt32(lEnd.ToString("X8"), 16)
        Return True
    End Function

End Module
