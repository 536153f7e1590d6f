' Loads an external assembly from a given path, accepts it only at the expected version, creates
' an instance of a type from it and subscribes KeyReturned to that instance's key event. A key
' request passes a type byte and eight seed bytes to the instance's GetKey method, then polls
' CalcKey_sResultKey until KeyReturned fills it or the tick deadline passes. CalcKey_boLoadDLL
' must succeed first; otherwise gm stays Nothing and every request returns an empty string after
' the wait.
Imports System.Reflection

Public Class Class_CalcKey
    Inherits System.Windows.Forms.Form

    Private goAssembly As [Assembly] = Nothing
    Private goObject As Object = Nothing
    Private gm As MethodInfo = Nothing
    ''' <summary>
    ''' KeyReturned writes this field and CalcKey_sInitiateKeyRequest clears and polls it, so an
    ''' empty string means no key has arrived yet.
    ''' </summary>
    Public CalcKey_sResultKey As String = ""

    Public Sub CalcKey_vCloseDLL()
        Close()
    End Sub

    Public Function CalcKey_boLoadDLL(ByVal sFileName As String) As Boolean

        Dim sVersion As String = "5.0.0.0"

        Dim oType As Type = Nothing : Dim oEv As EventInfo : Dim boResult As Boolean = False
        Try
            goAssembly = [Assembly].LoadFrom(sFileName)
            Dim sVers As String = goAssembly.GetName().Version.ToString
            If sVers = sVersion Then
                oType = goAssembly.GetType("UDS.UDS_wCalcKey")
                If oType IsNot Nothing Then
                    oEv = oType.GetEvent("keyObtained")
                    If oEv IsNot Nothing Then
                        Dim oHandlerType As Type = oEv.EventHandlerType
                        Dim oMi As MethodInfo = Me.GetType.GetMethod("KeyReturned")
                        goObject = Activator.CreateInstance(oType)
                        If goObject IsNot Nothing Then
                            ' KeyReturned is wrapped as a System.EventHandler, so this only binds
                            ' if the event's handler type accepts that delegate; a mismatch throws
                            ' and the Catch resets the fields.
                            goObject.GetType.GetEvent("keyObtained").AddEventHandler(goObject, DirectCast(AddressOf KeyReturned, System.EventHandler))
                            gm = oType.GetMethod("GetKey")
                            boResult = True
                        Else
                            Throw New Exception("Failed to call DLL function")
                        End If
                    Else
                        Throw New Exception("Failed to call DLL function")
                    End If
                Else
                    Throw New Exception("Failed to call DLL function")
                End If
            Else
                Dim stText As String = "Incorrect DLL version file selected !" & vbCrLf & vbCrLf
                stText += "Expected version is V" & sVersion & vbCrLf & vbCrLf
                stText += " Operation aborted!"
                MsgBox(stText, MsgBoxStyle.Exclamation, "Warning")
                Throw New Exception("Incorrect DLL version selected")
            End If
        Catch ex As Exception
            ' Every failure, including a wrong version, clears all three fields, so later key
            ' requests invoke nothing and this returns False.
            goAssembly = Nothing
            gm = Nothing
            goObject = Nothing
        End Try
        Return boResult
    End Function

    Public Sub KeyReturned _
        (ByVal sender As Object, ByVal e As EventArgs)

        'Requires parameters passed back from DLL are declared as byte
        Dim B0 As Byte
        Dim B1 As Byte
        Dim B2 As Byte
        Dim B3 As Byte
        Dim B4 As Byte
        Dim B5 As Byte
        Dim B6 As Byte
        Dim B7 As Byte
        Dim ByteLen As Byte

        Dim oProp As PropertyInfo
        ' The event argument's type comes from the loaded assembly, so its length and eight byte
        ' values are read by property name.
        oProp = e.GetType.GetProperty("ByteLen")
        Dim oPropB0 As PropertyInfo = e.GetType.GetProperty("b0")
        Dim oPropB1 As PropertyInfo = e.GetType.GetProperty("b1")
        Dim oPropB2 As PropertyInfo = e.GetType.GetProperty("b2")
        Dim oPropB3 As PropertyInfo = e.GetType.GetProperty("b3")
        Dim oPropB4 As PropertyInfo = e.GetType.GetProperty("b4")
        Dim oPropB5 As PropertyInfo = e.GetType.GetProperty("b5")
        Dim oPropB6 As PropertyInfo = e.GetType.GetProperty("b6")
        Dim oPropB7 As PropertyInfo = e.GetType.GetProperty("b7")


        ByteLen = CType(oProp.GetValue(e, Nothing), Byte)
        B0 = CType(oPropB0.GetValue(e, Nothing), Byte)
        B1 = CType(oPropB1.GetValue(e, Nothing), Byte)
        B2 = CType(oPropB2.GetValue(e, Nothing), Byte)
        B3 = CType(oPropB3.GetValue(e, Nothing), Byte)
        B4 = CType(oPropB4.GetValue(e, Nothing), Byte)
        B5 = CType(oPropB5.GetValue(e, Nothing), Byte)
        B6 = CType(oPropB6.GetValue(e, Nothing), Byte)
        B7 = CType(oPropB7.GetValue(e, Nothing), Byte)

        ' A length of 0 leaves the field empty, which the polling loop treats as no key received.
        Select Case ByteLen
            Case 0
                CalcKey_sResultKey = ""
            Case Else
                Dim KeyString As String = _
                B0.ToString("X2") & B1.ToString("X2") & B2.ToString("X2") & B3.ToString("X2") & B4.ToString("X2") & B5.ToString("X2") & B6.ToString("X2") & B7.ToString("X2")
                ' Each byte becomes two hex digits, and the first ByteLen*2 characters are kept;
                ' ByteLen 3 with B0..B2 = 10, 255, 1 gives "0AFF01". Any length above 8 keeps all
                ' 16 characters.
                CalcKey_sResultKey = Strings.Left(KeyString, ByteLen * 2)
        End Select
    End Sub


    Public Sub CalcKey_vGetKeyWithEvent _
   (ByVal bType As Byte, ByVal b0 As Byte, ByVal b1 As Byte, ByVal B2 As Byte, ByVal B3 As Byte, ByVal B4 As Byte, ByVal B5 As Byte, ByVal B6 As Byte, ByVal B7 As Byte)
        Try
            If gm IsNot Nothing Then
                ' The arguments are boxed in the order type, then seeds 0 to 7, so GetKey must
                ' take nine matching parameters; any Invoke error is shown in a message box.
                gm.Invoke(goObject, New Object() {bType, b0, b1, B2, B3, B4, B5, B6, B7})
            End If
        Catch e As Exception
            MsgBox(e.Message)
        End Try
    End Sub

    Public Function CalcKey_sInitiateKeyRequest _
    (ByVal bType As Byte, ByVal bSeed0 As Byte, ByVal bSeed1 As Byte, ByVal bSeed2 As Byte, ByVal bSeed3 As Byte, ByVal bSeed4 As Byte, ByVal bSeed5 As Byte, ByVal bSeed6 As Byte, ByVal bSeed7 As Byte) As String

        Dim ms As Long

        ' Clearing first stops a key from an earlier request being returned at once.
        CalcKey_sResultKey = ""

        ' The deadline lies 100 ticks ahead; the loop below busy-waits on it.
        ms = GetTickCount() + 100

        Call CalcKey_vGetKeyWithEvent _
       (bType, bSeed0, bSeed1, bSeed2, bSeed3, bSeed4, bSeed5, bSeed6, bSeed7)

        Dim boWaiting As Boolean = True
        Do While boWaiting
            If CalcKey_sResultKey <> "" Then
                boWaiting = False
            End If

            If GetTickCount() > ms Then
                boWaiting = False
            End If
        Loop

        ' On timeout this is still the empty string set above.
        Return CalcKey_sResultKey

    End Function


End Class
