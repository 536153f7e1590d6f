''' <summary>
''' The CRC-8 counterpart of Module_CRC32, with its own private table and polynomial. It shares the
''' same Form1 textboxes, so switching modes re-pads them: "04C11DB7" becomes "B7".
''' </summary>
Module Module_CRC8

    Private CRCSeedNor As UInt32                    ' NOT Reversed CRC8 Polynomial or Dec
    Private CRCSeedActive As UInt32                 ' CRCSeedActive may be Reversed based on Polynomial
    ''' <summary>
    ''' 257 entries because of inclusive bounds; only 0 to 255 are filled.
    ''' </summary>
    Private abCRC8Tab(256) As UInt32

    '==============================================================================================
    Private Sub CRC8_vLoadTableSeed()
        ' Pads the final-XOR and polynomial textboxes to 2 hex digits, then fills abCRC8Tab. The
        ' final-XOR text is parsed later by CRC8_u32CalcChksums.
        Dim iA As Int32                                 ' iCounter, based on Polynomial size
        Dim iB As Int32                                 ' iCounter_repeat, based on input Data
        Dim u32Remainder As UInt32
        Dim strData As String
        Dim PolyHex As String

        PolyHex = ""
        strData = ""

        '*******************************
        If Form1.txtboxCRCxxPoly.Text = "" Then
            Form1.txtboxCRCxxPoly.Text = "07"
        End If

        '*******************************
        strData = "00" & UCase(Trim(Form1.txtboxFinalCRCxxXor.Text))
        ' Keeps only the last two digits, e.g. "104" becomes "04", and empty becomes "00".
        strData = Microsoft.VisualBasic.Right(strData, 2)
        Form1.txtboxFinalCRCxxXor.Text = strData
        '*******************************
        strData = "00" & UCase(Trim(Form1.txtboxCRCxxPoly.Text))
        strData = Microsoft.VisualBasic.Right(strData, 2)
        Form1.txtboxCRCxxPoly.Text = strData
        CRCSeedNor = Convert.ToUInt32(strData, 16)
        Form1.txtboxCRCxxPoly.Text = UCase(Trim(Form1.txtboxCRCxxPoly.Text))
        CRCSeedActive = CRCSeedNor


        '****** Calculate CRC8 table
        For iA = 0 To 255
            ' The register is 8 bits wide, so the index is loaded as is. With polynomial 07, iA =
            ' 1 gives 07 and iA = &H80 gives 89.
            u32Remainder = iA

            For iB = 0 To 7
                '================= CRC8
                'MSB is 1, do XOR
                If ((u32Remainder And &H80UL) <> 0) Then
                    ' The mask drops the bit shifted into bit 8. In the other branch bit 7 is 0,
                    ' so a plain shift stays below &H100.
                    u32Remainder = ((u32Remainder << 1) And &HFF)
                    u32Remainder = u32Remainder Xor CRCSeedActive
                Else
                    'MSB is 0, simply shift
                    u32Remainder = u32Remainder << 1
                End If
            Next

            '****** Create the CRC8 table                  
            abCRC8Tab(iA) = u32Remainder
        Next

    End Sub


    ''' <summary>
    ''' Writes the table as C-style rows of 8 two-digit entries.
    ''' </summary>
    Public Sub CRC8_vDisplayCRC8Table()
        Dim iA, iB, iC As Int32 ' iCounter
        Dim strDisplayLine, strDisplayText As String

        '****** Display the table
        strDisplayText = " /* ***** CRC8 table for Polynomial " & CRCSeedActive.ToString("X2") & "h  */ " & vbCrLf

        For iA = 0 To 255 Step 8
            strDisplayLine = Space(1) & "/*" & iA.ToString("X2") & "h:*/ "

            For iC = 0 To 7
                iB = iA + iC
                strDisplayLine = strDisplayLine & "0x" + Trim(abCRC8Tab(iB).ToString("X2")) & ", "
            Next iC

            strDisplayText = strDisplayText & strDisplayLine & vbCrLf ' Carriage return (Create 2 line)
        Next iA

        Form1.RichTextBox_Result.Text = strDisplayText
    End Sub


    '***********************************************************************************************
    '  Function Name  : CRC8_vInit
    '  Description    : Initial/Load the CRC8 table
    '  Parameters     : - None -
    '  Output         : - None -
    '  Dependencies   : CRC8_vLoadTableSeed
    '  Documentation  : Autosar_SWS_CRCLibrary.pdf (Document Version 2.0.0)
    '                   AUTOSAR Standard Core
    '                   R19-11
    '                   Document Status: Final
    '                   Part of Release: 4.4
    '****************************************************************
    Public Sub CRC8_vInit()
        CRC8_vLoadTableSeed()
    End Sub


    '***********************************************************************************************
    '  Function Name  : CRC8_u32CalcChksums
    '  Description    : Calculates the CRC Checksum on the output (convert from Module_CRC8.bas).
    '  Parameters     : ByRef buf() As Int32, ByVal ptrStart As Int32, ByVal ptrEnd As Int32
    '  Output         : CRC8_u32CalcChksums
    '  Dependencies   : CRC8_vInit, CRC8_vLoadTableSeed
    '  Documentation  : Autosar_SWS_CRCLibrary.pdf (Document Version 2.0.0)
    '                   AUTOSAR Standard Core
    '                   R19-11
    '                   Document Status: Final
    '                   Part of Release: 4.4
    '****************************************************************
    Public Function CRC8_u32CalcChksums(ByRef buf() As Int32, ByVal ptrStart As Int32, ByVal ptrEnd As Int32) _
        As UInt32

        ' Same buffer rules as CRC32_u32CalcChksums: bytes from ptrStart to ptrEnd inclusive, &HFFFF
        ' skipped, other values must be 0 to 255. With polynomial 07 and init, reflection and XOR
        ' all off, "123456789" gives F4.
        Dim iCRC As Int32                                           ' Total sum of CRC8 on Data
        Dim i As Int32                                          ' iCounter based on buffer length
        Dim iDataIn As Int32
        Dim iTableIdx As Int32
        Dim iCalcCRC As Int32                                       ' Calculate CRC8
        Dim iTableRes As Int32
        Dim strData As String                   ' String Data output from the textbox  

        '*******************************
        strData = Form1.txtboxInitValue.Text
        strData = UCase(Trim(strData))
        strData = "00" & strData               ' Start with leading zeroes
        strData = Microsoft.VisualBasic.Right(strData, 2)
        Form1.txtboxInitValue.Text = strData

        ' The init text is at most "FF", so the UInt32 result fits in Int32.
        iCRC = Convert.ToUInt32(strData, 16)    ' Convert Hex to UInt32            
        '*******************************


        CRC8_vInit()                                            ' Initialize the CRC8 table

        ' Clears the top 8 bits, so negative pointers become values up to &HFFFFFF.
        ptrStart = ptrStart And Flash_nPageRangeMasked
        ptrEnd = ptrEnd And Flash_nPageRangeMasked

        For i = ptrStart To ptrEnd                                'ReadOnly ptrSize
            iDataIn = buf(i)
            If iDataIn <> &HFFFF Then ' ignore dummy Byte

                If Form1.chkboxReverseDataIn.Checked = True Then
                    iDataIn = CRC8_iReverseDatabit8(buf(i))
                Else
                    iDataIn = buf(i)
                End If

                '****** Calculate the CRC
                '   1. CRC = CRC ^ Byte
                '       - iTableIdx = CRC Xor iDataIn
                '   2. CRC = (CRC << 8) ^ CRCTable[Idx]

                iTableIdx = iCRC Xor iDataIn
                ' iCRC is always below &H100 here, so the XOR in the next lines never sets bits
                ' above 7 after the mask.
                iTableRes = iCRC And &HFF
                iDataIn = abCRC8Tab(iTableIdx)
                ' (iTableRes << 8) lies wholly above bit 7 and the next line masks it off, so the
                ' new register is just the table entry for CRC Xor byte.
                iCalcCRC = (iTableRes << 8) Xor iDataIn         ' Shift bits
                iCRC = (iCalcCRC And &HFF)
            End If
        Next i

        'Reverse All Output bits
        If Form1.chkboxRevCRCResultB4Xor.Checked = True Then
            ' Reverses the 8-bit register, e.g. &H01 becomes &H80.
            iCRC = CRC8_u32ReverseDatabit8(iCRC)
        End If

        '*******************************
        strData = Form1.txtboxFinalCRCxxXor.Text                                '*******************************Textfrom the textbox 
        '*******************************
        iCRC = iCRC Xor (Convert.ToUInt32(strData, 16))

        ' iCRC is at most &HFF, so the conversion to UInt32 keeps the value.
        Return iCRC

    End Function

    '***********************************************************************************************
    '  Function Name  : CRC8_u32ReverseDatabit8
    '  Description    : Reverse the bit sequences.   
    '  Parameters     : u32Data As UInt32
    '  Output         : CRC8_u32ReverseDatabit8
    '  Dependencies   : - None -
    '  Documentation  : Autosar_SWS_CRCLibrary.pdf (Document Version 2.0.0)
    '                   AUTOSAR Standard Core
    '                   R19-11
    '                   Document Status: Final
    '                   Part of Release: 4.4
    '****************************************************************
    Private Function CRC8_u32ReverseDatabit8(ByVal u32Data As UInt32) As UInt32


        ' Reverses all 32 bits, then shifts the reversed low byte down. Only the low 8 bits of the
        ' input affect the result, e.g. &H01 becomes &H80000000, then &H80.
        Dim iRes As Int32                                   ' iCounter based CRC8 Polynomial fixed at 8-bit
        Dim u32Var As UInt32
        Dim u32Mask1, u32Mask2 As UInt32

        u32Var = 0
        u32Mask1 = Convert.ToUInt32("80000000", 16)
        u32Mask2 = 1
        For iRes = 1 To 32                                  ' 32-bit
            If (u32Data And u32Mask1) Then
                u32Var = u32Var Or u32Mask2
            End If
            u32Mask1 = u32Mask1 >> 1
            u32Mask2 = u32Mask2 << 1
        Next

        CRC8_u32ReverseDatabit8 = u32Var >> (32 - 8)    ' Shift byte in 8 Bit
    End Function

    '*****************************************************************************************
    Private Function CRC8_iReverseDatabit8(ByVal iData As Int32) As Int32

        ' Reverses only the low 8 bits, e.g. &H0D becomes &HB0.
        Dim iRes As Int32 ' iCounter based CRC8 Polynomial fixed at 8-bit
        Dim iVar As Int32
        Dim iMask1, iMask2 As Int32

        iVar = 0
        iMask1 = &H80
        iMask2 = 1

        For iRes = 1 To 8                       ' 8-bit
            If ((iData And iMask1) <> 0) Then
                iVar = iVar Or iMask2
            End If
            iMask1 = iMask1 >> 1
            iMask2 = iMask2 << 1
        Next

        CRC8_iReverseDatabit8 = iVar
    End Function


End Module
