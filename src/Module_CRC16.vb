''' <summary>
''' Computes a configurable CRC-16 over an array of byte values, taking the polynomial, initial
''' value, final XOR and both reflection options from Form1's controls. CRC16_u32CalcChksums
''' rebuilds the lookup table through CRC16_vInit on each call, so edits to the polynomial take
''' effect, and then runs a table-driven, most-significant-bit-first update over the selected range.
''' CRC16_vDisplayCRC16Table prints whatever table was last built, so it needs CRC16_vInit or a
''' checksum run first.
''' </summary>
Module Module_CRC16

#Region "CRC16 Global Variables"

	Private CRCSeedNor As Uint32
	Private CRCSeedActive As Uint32
	''' <summary>
	''' Bounds 0 To 256 give 257 slots; only 0 to 255 are filled and printed.
	''' </summary>
	Private abCRC16Tab(0 To 256) As Uint32

#End Region

#Region "CRC16 Functions"

	''' <summary>
	''' load CRC16 table and setting the seed to a correct value
	''' </summary>
	Private Sub CRC16_vLoadTableSeed()
		Dim lbTableIdx As Integer
		Dim bitcount As Integer
		Dim bitrslt As UInt32
		Dim strData As String = ""

		' An empty polynomial box defaults to 1021. Each box is then rewritten in normalised form,
		' so the form shows the values actually used.
		If Form1.txtboxCRCxxPoly.Text = "" Then
			Form1.txtboxCRCxxPoly.Text = "1021"
		End If

		' Each hex box is padded to four digits and cut to its last four: "21" becomes "0021" and
		' "12345" becomes "2345".
		strData = "0000" + UCase(Trim(Form1.txtboxFinalCRCxxXor.Text))
		strData = Right(strData, 4)
		Form1.txtboxFinalCRCxxXor.Text = strData

		strData = "0000" + UCase(Trim(Form1.txtboxCRCxxPoly.Text))
		strData = Right(strData, 4)
		Form1.txtboxCRCxxPoly.Text = strData
		CRCSeedNor = Convert.ToUInt32(strData, 16)

		Form1.txtboxCRCxxPoly.Text = UCase(Trim(Form1.txtboxCRCxxPoly.Text))
		CRCSeedActive = CRCSeedNor

		'Generate the CRC table
		For lbTableIdx = 0 To 255
			' For polynomial 1021, index 1 starts as &H0100 and reaches &H8000 after seven shifts;
			' the eighth drops the top bit and XORs in the polynomial, giving &H1021.
			bitrslt = lbTableIdx << 8
			For bitcount = 0 To 7 Step 1
				If ((bitrslt And &H8000UL) <> 0) Then
					bitrslt = ((bitrslt << 1) And &HFFFFUL)
					bitrslt = (bitrslt Xor CRCSeedActive)
				Else
					bitrslt = bitrslt << 1
				End If
			Next
			abCRC16Tab(lbTableIdx) = bitrslt
		Next

	End Sub

	Sub CRC16_vDisplayCRC16Table()
		Dim row, strIndex As String
		Dim iCtr, i, j As Integer
		strIndex = " /* ***** CRC16 table for Polynomial " + CRCSeedActive.ToString("X4") + "h  */" + vbCrLf
		For i = 0 To 255 Step 8
			row = Space(1) + "/*" + i.ToString("X2") + "h:*/ "
			For j = 0 To 7 Step 1
				iCtr = i + j
				row = row + "0x" + Trim(abCRC16Tab(iCtr).ToString("X4")) + ", "
			Next
			strIndex = strIndex + row + vbCrLf
		Next
		Form1.RichTextBox_Result.Text = strIndex
	End Sub

	Sub CRC16_vInit()
		CRC16_vLoadTableSeed()
	End Sub

	Function CRC16_u32CalcChksums(ByRef buf() As Integer, ByVal ptrStart As Integer, ByVal ptrEnd As Integer) As Uint32
		Dim strCRCInitValue As String
		Dim iInitValue As Integer
		Dim iData, iXorIndex, iTableValue, iShiftedNByte As Integer
		Dim i As Integer

		strCRCInitValue = Form1.txtboxInitValue.Text
		strCRCInitValue = UCase(Trim(strCRCInitValue))
		strCRCInitValue = "0000" + strCRCInitValue
		strCRCInitValue = Right(strCRCInitValue, 4)
		Form1.txtboxInitValue.Text = strCRCInitValue
		iInitValue = Convert.ToUInt32(strCRCInitValue, 16)

		'initialization
		Call CRC16_vInit()

		' Both bounds are masked with Flash_nPageRangeMasked, and the loop includes ptrEnd.
		ptrStart = (ptrStart And Flash_nPageRangeMasked)
		ptrEnd = ptrEnd And Flash_nPageRangeMasked
		For i = ptrStart To ptrEnd Step 1
			iData = buf(i)

			' Elements equal to &HFFFF are skipped and leave the CRC unchanged; all others must
			' lie in 0 to 255, because they select a table entry.
			If iData <> &HFFFF Then

				If Form1.chkboxReverseDataIn.Checked = True Then
					iData = CRC16_iReverseDatabit8(buf(i))
				Else
					iData = buf(i)
				End If
				' The CRC's high byte XOR the data byte picks the entry, which is XORed with the
				' CRC shifted left one byte and masked to 16 bits.
				iXorIndex = (iInitValue >> 8) Xor iData
				iShiftedNByte = (iInitValue << 8) And &HFFFF
				iTableValue = abCRC16Tab(iXorIndex)
				iInitValue = iShiftedNByte Xor iTableValue
				iInitValue = iInitValue And &HFFFF

			End If

		Next

		If Form1.chkboxRevCRCResultB4Xor.Checked Then
			iInitValue = CRC16_u32ReverseDatabit16(iInitValue)
		End If

		' Read after CRC16_vInit has already normalised this box to four hex digits earlier in the
		' same call.
		strCRCInitValue = Form1.txtboxFinalCRCxxXor.Text
		iInitValue = iInitValue Xor Convert.ToUInt32(strCRCInitValue, 16)


		CRC16_u32CalcChksums = iInitValue
	End Function


	''''' HELPER FUNCTIONS ''''''''''''''''''''''''

	'// bit reverse 16 bit
	Private Function CRC16_u32ReverseDatabit16(ByVal u32Data As Uint32) As Uint32
		Dim lbBitToReverse As Uint32
		Dim lbBitMask As Uint32
		Dim lbRslt As Uint32
		Dim i As Integer

		lbRslt = 0
		lbBitToReverse = Convert.ToUInt32("80000000", 16)
		lbBitMask = 1

		' Mirrors all 32 bits and keeps the upper half, which equals the low 16 bits reversed:
		' &H0001 returns &H8000.
		For i = 1 To 32
			If ((u32Data And lbBitToReverse) <> 0) Then
				lbRslt = lbRslt Or lbBitMask
			End If
			lbBitToReverse = lbBitToReverse >> 1
			lbBitMask = lbBitMask << 1
		Next

		'Upper Word Data only available return here
		CRC16_u32ReverseDatabit16 = lbRslt >> &H10
	End Function

	Private Function CRC16_iReverseDatabit8(ByVal iData As Integer) As Integer
		Dim iBitToReverse, iBitMask, iRslt As Integer
		Dim i As Integer
		iRslt = &H0
		iBitToReverse = &H80
		iBitMask = 1

		' Only the low 8 bits are read: &H01 becomes &H80, and &HA0 becomes &H05.
		For i = 1 To 8
			If ((iData And iBitToReverse) <> 0) Then
				iRslt = iRslt Or iBitMask
			End If
			iBitToReverse = iBitToReverse >> 1
			iBitMask = iBitMask << 1
		Next

		CRC16_iReverseDatabit8 = iRslt
	End Function

#End Region

End Module
