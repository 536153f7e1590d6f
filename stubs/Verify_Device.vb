' Stand-in for the device access-key verifier that Module_DeviceKey.Check_Device calls. The real
' key scheme is not part of this program and this is a licence check, so the stand-in accepts no key.
Public Class Verify_Device
    Public Function Verify_Data(ByVal EAN_Num As ULong, ByVal SN As Long, ByVal customer_key() As Byte) As Boolean
        Return False
    End Function
End Class
