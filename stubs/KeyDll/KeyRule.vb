' Stand-in for the customer's secret seed-to-key algorithm: a simple rule shared, as this one source file, by the
' key library stand-in (stubs/KeyDll) and the ECU stand-in (stubs/ECU, linked in), so the two cannot drift apart.
'
' Rule, for a 4-byte seed s0..s3 and the seed type t (the odd sub-function of the 27 seed request):
'   r  = 1 + (t Mod 7)                                  (rotation 1..7)
'   ki = RotateLeft8(si Xor Mask(i) Xor t, r) Xor s(3 - i)    with Mask = 5A C3 96 3C
' The key is 4 bytes, k0 first.
Option Strict On

Namespace UDS

    Friend Module KeyRule

        Private ReadOnly Mask As Byte() = {&H5A, &HC3, &H96, &H3C}

        ''' <summary>The 4 key bytes for seed bytes seed(0..3) and seed type seedType.</summary>
        Public Function ComputeKey(seedType As Byte, seed As Byte()) As Byte()
            Dim key(3) As Byte
            Dim r As Integer = 1 + (seedType Mod 7)
            For i As Integer = 0 To 3
                Dim v As Integer = seed(i) Xor Mask(i) Xor seedType
                v = ((v << r) Or (v >> (8 - r))) And &HFF
                key(i) = CByte(v Xor seed(3 - i))
            Next
            Return key
        End Function

    End Module

End Namespace
