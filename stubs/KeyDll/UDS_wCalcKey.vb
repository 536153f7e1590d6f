' Stand-in for the customer's seed-to-key library, as Class_CalcKey.vb (CalcKey_boLoadDLL, KeyReturned,
' CalcKey_vGetKeyWithEvent) and Form1.KeyDllAndHexFiles.vb (LoadDLLKeyFile) use it: assembly version 5.0.0.0, public type
' UDS.UDS_wCalcKey with a parameterless constructor, event keyObtained (System.EventHandler) and
' GetKey(type, seed0..seed7) with nine Byte parameters. GetKey raises keyObtained at once with KeyEventArgs, whose
' properties ByteLen and b0..b7 the caller reads late bound. The key comes from KeyRule.vb (4 bytes, from the
' first 4 seed bytes; the caller pads the seed with 00 to 8 bytes).
Option Strict On

Namespace UDS

    ''' <summary>The key that keyObtained reports: ByteLen key bytes in b0.., the rest 0.</summary>
    Public Class KeyEventArgs
        Inherits EventArgs

        Private ReadOnly bytes(7) As Byte

        Public Sub New(key As Byte())
            Array.Copy(key, bytes, Math.Min(8, key.Length))
            ByteLen = CByte(Math.Min(8, key.Length))
        End Sub

        Public ReadOnly Property ByteLen As Byte
        Public ReadOnly Property b0 As Byte
            Get
                Return bytes(0)
            End Get
        End Property
        Public ReadOnly Property b1 As Byte
            Get
                Return bytes(1)
            End Get
        End Property
        Public ReadOnly Property b2 As Byte
            Get
                Return bytes(2)
            End Get
        End Property
        Public ReadOnly Property b3 As Byte
            Get
                Return bytes(3)
            End Get
        End Property
        Public ReadOnly Property b4 As Byte
            Get
                Return bytes(4)
            End Get
        End Property
        Public ReadOnly Property b5 As Byte
            Get
                Return bytes(5)
            End Get
        End Property
        Public ReadOnly Property b6 As Byte
            Get
                Return bytes(6)
            End Get
        End Property
        Public ReadOnly Property b7 As Byte
            Get
                Return bytes(7)
            End Get
        End Property
    End Class

    Public Class UDS_wCalcKey

        Public Event keyObtained As EventHandler

        ''' <summary>Computes the key for the seed and raises keyObtained with it before returning.</summary>
        Public Sub GetKey(type As Byte, seed0 As Byte, seed1 As Byte, seed2 As Byte, seed3 As Byte,
                          seed4 As Byte, seed5 As Byte, seed6 As Byte, seed7 As Byte)
            Dim key As Byte() = KeyRule.ComputeKey(type, {seed0, seed1, seed2, seed3})
            RaiseEvent keyObtained(Me, New KeyEventArgs(key))
        End Sub

    End Class

End Namespace
