Module Module_SumChksums

    ' calculate checksum over the content of buf[]
    ' ptrStart, ptrEnd = start/End address to calculate checsum
    ' return checksum as int
    Public Function SUMChkSums_iCalc16bitSum(ByRef buf() As Integer, ByVal ptrStart As Integer, ByVal ptrEnd As Integer) As Integer

        Dim buf_l, buf_h, buf_w, ChkSum As Integer

        ChkSum = 0 ' Init Checksum

        ' Only the low 24 bits of each address are used.
        ptrStart = (ptrStart And Flash_nPageRangeMasked)
        ptrEnd = (ptrEnd And Flash_nPageRangeMasked)

        ' Pairs are little-endian, so bytes 34h,12h add 1234h. ptrEnd is inclusive and buf(i + 1)
        ' is read, so the range needs an even length. If ptrStart > ptrEnd, 0 is returned.
        For i As Integer = ptrStart To ptrEnd Step 2

            buf_l = (buf(i) And &HFF)

            buf_h = (buf(i + 1) And &HFF) * 256

            buf_w = buf_l + buf_h

            ChkSum += buf_w

            ' Carries are dropped: FFFFh + 0002h gives 0001h.
            ChkSum = (&HFFFF) And ChkSum

        Next

        Return ChkSum

    End Function

    ' calculat checksum over the content of buf[]
    ' ptrStart, ptrEnd = start/End address to calculate checsum
    ' return checksum as int
    Public Function SUMChkSums_iCalc8bitSum(ByRef buf() As Integer, ByVal ptrStart As Integer, ByVal ptrEnd As Integer) As Integer

        Dim buf_w, ChkSum As Integer

        ChkSum = 0 ' Init Checksum

        ptrStart = (ptrStart And Flash_nPageRangeMasked)
        ptrEnd = (ptrEnd And Flash_nPageRangeMasked)

        For i As Integer = ptrStart To ptrEnd

            buf_w = (buf(i))

            ChkSum += buf_w

            ChkSum = (&HFF) And ChkSum

        Next

        Return ChkSum

    End Function


End Module
