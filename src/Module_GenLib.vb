Module Module_GenLib

    ''' <summary>
    ''' Reads H as unsigned hex: "FFFF" gives 65535 (where Val of "&amp;HFFFF" gives -1). Eight digits
    ''' with the top bit set give a negative Integer; a non-hex digit throws.
    ''' </summary>
    Public Function HexToDec(ByVal H As String) As Integer
        Return Convert.ToInt32(H, 16)
    End Function

End Module
