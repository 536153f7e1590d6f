''' <summary>
''' Builds a 256-entry MSB-first CRC-32 lookup table from the polynomial in Form1 and runs a
''' table-driven checksum over a buffer. Polynomial, init value, final XOR and the reflect options
''' all come from Form1 controls.
''' </summary>
Module Module_CRC32

    Private CRC32Poly As String = "04C11DB7"        ' Hex or Dec
    Private CRCSeedNor As UInt32                    ' NOT Reversed based on Polynomial or Dec
    Private CRCSeedActive As UInt32                 ' CRCSeedActive may be Reversed based on Polynomial
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 257 entries; only indexes 0 to 255 are filled.
    ''' </summary>
    Private abCRC32Tab(256) As UInt32

    '==============================================================================================
    Private Sub CRC32_vLoadTableSeed()
        ' Pads the final-XOR and polynomial textboxes to 8 hex digits, then fills abCRC32Tab.
        ' CRC32_u32CalcChksums parses the final-XOR text later and depends on this padding.
        Dim iA As Int32                 ' iCounter, based on Polynomial size
        Dim iB As Int32                 ' iCounter_repeat, based on input Data
        Dim u32Remainder As UInt32
        Dim strData As String
        Dim PolyHex As String

        PolyHex = ""
        strData = ""

        '*******************************
        If Form1.txtboxCRCxxPoly.Text = "" Then
            Form1.txtboxCRCxxPoly.Text = "04C11DB7"
        End If

        '*******************************
        strData = "00000000" & UCase(Trim(Form1.txtboxFinalCRCxxXor.Text))
        ' Right(…, 8) pads and truncates: "1D" becomes "0000001D", "123456789" becomes "23456789",
        ' and empty becomes "00000000".
        strData = Microsoft.VisualBasic.Right(strData, 8)
        Form1.txtboxFinalCRCxxXor.Text = strData
        '*******************************
        strData = "00000000" & UCase(Trim(Form1.txtboxCRCxxPoly.Text))
        strData = Microsoft.VisualBasic.Right(strData, 8)
        Form1.txtboxCRCxxPoly.Text = strData
        ' Convert.ToUInt32 with base 16 throws FormatException on any non-hex character, so a bad
        ' polynomial text stops the table load here.
        CRCSeedNor = Convert.ToUInt32(strData, 16)
        Form1.txtboxCRCxxPoly.Text = UCase(Trim(Form1.txtboxCRCxxPoly.Text))
        ' The table is always built from the unreflected polynomial; reflection is done on data
        ' and result bytes instead.
        CRCSeedActive = CRCSeedNor


        '****** Calculate CRC32 table
        For iA = 0 To 255
            ' The index goes into the top byte of the register. For example, iA = 1 gives
            ' "01000000", and after 8 steps the entry equals the polynomial (04C11DB7).
            strData = (iA << 24).ToString("X8")
            u32Remainder = Convert.ToUInt32(strData, 16)

            ' One step per bit of the index byte.
            For iB = 0 To 7
                '================= CRC32
                'MSB is 1, do XOR
                If ((u32Remainder And &H80000000UL) <> 0) Then
                    ' The UInt32 shift discards bit 31, which stands for the x^32 term that the
                    ' XOR with the polynomial cancels.
                    u32Remainder = u32Remainder << 1
                    u32Remainder = u32Remainder Xor CRCSeedActive
                Else
                    'MSB is 0, simply shift
                    u32Remainder = u32Remainder << 1
                End If
            Next

            '****** Create the CRC32 table                  
            abCRC32Tab(iA) = u32Remainder
        Next

    End Sub


    ''' <summary>
    ''' Writes the table as C-style rows of 8 entries (32 rows). If no table has been loaded yet,
    ''' every entry shows as 0.
    ''' </summary>
    Public Sub CRC32_vDisplayCRC32Table()
        Dim iA, iB, iC As Int32 ' iCounter
        Dim strDisplayLine, strDisplayText As String

        '****** Display the table
        strDisplayText = " /* ***** CRC32 table for Polynomial " & CRCSeedActive.ToString("X8") & "h  */" & vbCrLf

        For iA = 0 To 255 Step 8
            strDisplayLine = Space(1) & "/*" & iA.ToString("X2") & "h:*/ "

            For iC = 0 To 7
                iB = iA + iC
                strDisplayLine = strDisplayLine & "0x" + Trim(abCRC32Tab(iB).ToString("X8")) & ", "
            Next iC

            strDisplayText = strDisplayText & strDisplayLine & vbCrLf ' Carriage return (Create 2 line)
        Next iA

        Form1.RichTextBox_Result.Text = strDisplayText
    End Sub


    '***********************************************************************************************
    '  Function Name  : CRC32_vInit
    '  Description    : Initial/Load the CRC32 table
    '  Parameters     : - None -
    '  Output         : - None -
    '  Dependencies   : CRC32_vLoadTableSeed
    '  Documentation  : Autosar_SWS_CRCLibrary.pdf (Document Version 2.0.0)
    '                   AUTOSAR Standard Core
    '                   R19-11
    '                   Document Status: Final
    '                   Part of Release: 4.4
    '****************************************************************
    Public Sub CRC32_vInit()
        CRC32_vLoadTableSeed()
    End Sub


    '***********************************************************************************************
    '  Function Name  : CRC32_u32CalcChksums
    '  Description    : Calculates the CRC Checksum on the output (convert from Module_CRC32.bas).
    '  Parameters     : ByRef buf() As Int32, ByVal ptrStart As Int32, ByVal ptrEnd As Int32
    '  Output         : CRC32_u32CalcChksums
    '  Dependencies   : CRC32_vInit, CRC32_vLoadTableSeed
    '  Documentation  : Autosar_SWS_CRCLibrary.pdf (Document Version 2.0.0)
    '                   AUTOSAR Standard Core
    '                   R19-11
    '                   Document Status: Final
    '                   Part of Release: 4.4
    '****************************************************************
    Public Function CRC32_u32CalcChksums(ByRef buf() As Int32, ByVal ptrStart As Int32, ByVal ptrEnd As Int32) _
        As UInt32

        ' buf holds byte values 0 to 255 from ptrStart to ptrEnd inclusive, and entries equal to
        ' &HFFFF are skipped. Any other value above 255 indexes past the table. The table is
        ' rebuilt on every call, so textbox edits take effect immediately.
        Dim u32CRC As UInt32                    ' Total sum of CRC32 on Data
        Dim i As Int32                          ' iCounter, based on buffer length
        Dim iDataIn As Int32
        Dim iTableIdx As Int32
        Dim u32CalcCRC As UInt32                ' Calculate CRC32
        Dim u32ShiftedCRC As UInt32
        Dim strData As String                   ' String Data output from the textbox  

        '*******************************
        strData = Form1.txtboxInitValue.Text
        strData = UCase(Trim(strData))
        strData = "00000000" & strData         ' Start with leading zeroes
        strData = Microsoft.VisualBasic.Right(strData, 8)
        Form1.txtboxInitValue.Text = strData
        ' The init value is padded to 8 digits the same way, e.g. "FFFF" becomes "0000FFFF".
        u32CRC = Convert.ToUInt32(strData, 16)      ' Convert Hex to UInt32            
        '*******************************


        CRC32_vInit()                                   ' Initialize the CRC32 Byte Table

        ' Masking clears the top 8 bits, so a negative pointer becomes a value up to &HFFFFFF; buf
        ' must still reach ptrEnd.
        ptrStart = ptrStart And Flash_nPageRangeMasked
        ptrEnd = ptrEnd And Flash_nPageRangeMasked

        ' If ptrStart > ptrEnd no data is processed, and the result is the init value (optionally
        ' reflected) XOR the final value.
        For i = ptrStart To ptrEnd                      ' ReadOnly ptrSize
            iDataIn = buf(i)
            If iDataIn <> &HFFFF Then                   ' ignore dummy Byte

                If Form1.chkboxReverseDataIn.Checked = True Then
                    ' Reflecting each input byte (&H01 becomes &H80) lets this MSB-first table
                    ' serve LSB-first variants.
                    iDataIn = CRC32_iReverseDatabit8(buf(i))
                Else
                    iDataIn = buf(i)
                End If

                ' Calculate vCRC
                '   1. CRC = CRC ^ byte;                    => iTableIdx = CRC Shift to Right by 3 bytes Xor iDataIn 
                '   2. CRC = ( CRC << 8 ) ^ crc_table[Idx]; => u32ShiftedCRC = CRC Shift to Left by 1 byte
                '                                              u32CalcCRC = crc_table[iTableIdx]                
                iTableIdx = (u32CRC >> 24) Xor iDataIn
                ' The top byte was consumed by the index, so shifting it out keeps the register at
                ' 32 bits.
                u32ShiftedCRC = u32CRC << 8
                u32CalcCRC = abCRC32Tab(iTableIdx)
                u32CRC = u32ShiftedCRC Xor u32CalcCRC
            End If
        Next i

        'Reverse All Output bits
        If Form1.chkboxRevCRCResultB4Xor.Checked = True Then
            ' With init FFFFFFFF, reflected input, reflected result and final XOR FFFFFFFF, the
            ' input "123456789" gives CBF43926.
            u32CRC = CRC32_u32ReverseDatabit32(u32CRC)
        End If

        '*******************************
        'XOR Final CRC
        strData = Form1.txtboxFinalCRCxxXor.Text '*******************************Text from the textbox 
        '*******************************

        u32CRC = u32CRC Xor (Convert.ToUInt32(strData, 16))

        ' The final-XOR text was already padded to 8 digits by CRC32_vInit above, so the parse
        ' before this return can rely on it.
        Return u32CRC
    End Function

    '***********************************************************************************************
    '  Function Name  : CRC32_u32ReverseDatabit32
    '  Description    : Reverse the bit sequences.   
    '  Parameters     : u32Data As UInt32
    '  Output         : CRC32_u32ReverseDatabit32
    '  Dependencies   : - None -
    '  Documentation  : Autosar_SWS_CRCLibrary.pdf (Document Version 2.0.0)
    '                   AUTOSAR Standard Core
    '                   R19-11
    '                   Document Status: Final
    '                   Part of Release: 4.4
    '****************************************************************
    Private Function CRC32_u32ReverseDatabit32(ByVal u32Data As UInt32) As UInt32
        ' Full 32-bit bit reversal: bit 31 swaps with bit 0, e.g. &H00000001 becomes &H80000000.
        Dim iRes As Int32                       ' iCounter, based on Polynomial size
        Dim u32Var As UInt32
        Dim u32Mask1, u32Mask2 As UInt32

        u32Var = 0
        u32Mask1 = Convert.ToUInt32("80000000", 16)
        u32Mask2 = 1
        For iRes = 1 To 32                     ' 32-bit
            ' A nonzero masked UInt32 converts to True.
            If (u32Data And u32Mask1) Then
                u32Var = u32Var Or u32Mask2
            End If
            u32Mask1 = u32Mask1 >> 1
            u32Mask2 = u32Mask2 << 1
        Next

        CRC32_u32ReverseDatabit32 = u32Var
    End Function

    '*****************************************************************************************
    Private Function CRC32_iReverseDatabit8(ByVal iData As Int32) As Int32

        ' Reverses only the low 8 bits and ignores higher bits, e.g. &H0D becomes &HB0.
        Dim iRes, iVar As Int32
        Dim iMask1, iMask2 As Int32

        iVar = 0
        iMask1 = &H80
        iMask2 = 1

        For iRes = 1 To 8
            If ((iData And iMask1) <> 0) Then
                iVar = iVar Or iMask2
            End If
            iMask1 = iMask1 >> 1
            iMask2 = iMask2 << 1
        Next

        CRC32_iReverseDatabit8 = iVar
    End Function

End Module
