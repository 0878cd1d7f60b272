' Wraps the game's controller natives. Four integer pointers receive the analogue stick positions,
' and the BUTTON fields hold the button numbers the natives take. PacketNumber links the two
' methods: every button read through isButtonDown advances it, and UpdateAnalogueSticksData
' refreshes the pointers only while it is above zero.
Imports GTA

Public Class XControls
    ' https://msdn.microsoft.com/en-us/library/windows/desktop/ee417001(v=vs.85).aspx
    Public leftSitck_x As Native.Pointer = New Native.Pointer(GetType(Integer))
    Public leftSitck_y As Native.Pointer = New Native.Pointer(GetType(Integer))
    Public rightStick_x As Native.Pointer = New Native.Pointer(GetType(Integer))
    Public rightStick_y As Native.Pointer = New Native.Pointer(GetType(Integer))

    Public BUTTON_BACK As Short = 13
    Public BUTTON_START As Short = 12
    Public BUTTON_X As Short = 14
    Public BUTTON_Y As Short = 15
    Public BUTTON_A As Short = 16
    Public BUTTON_B As Short = 17
    Public BUTTON_DPAD_UP As Short = 8
    Public BUTTON_DPAD_DOWN As Short = 9
    Public BUTTON_DPAD_LEFT As Short = 10
    Public BUTTON_DPAD_RIGHT As Short = 11

    Public BUTTON_TRIGGER_LEFT As Short = 5
    Public BUTTON_TRIGGER_RIGHT As Short = 7

    Public BUTTON_BUMPER_LEFT As Short = 4
    Public BUTTON_BUMPER_RIGHT As Short = 6
    Public BUTTON_STICK_LEFT As Short = 18
    Public BUTTON_STICK_RIGHT As Short = 19

    ''' <summary>
    ''' Starts at 1 from the constructor; isButtonDown raises it and wraps past 9999 to 0.
    ''' </summary>
    Public PacketNumber As Integer = 0

    Public Sub New()
        leftSitck_x.SetValue(0)
        leftSitck_y.SetValue(0)
        rightStick_x.SetValue(0)
        rightStick_y.SetValue(0)
        PacketNumber = 1

    End Sub

    Public Function usingController() As Boolean
        Return Native.Function.Call(Of Boolean)("IS_USING_CONTROLLER")

    End Function

    Public Sub UpdateAnalogueSticksData(Optional control_number As Short = 0)
        If (usingController()) AndAlso (Me.PacketNumber > 0) Then
            Native.Function.Call("GET_POSITION_OF_ANALOGUE_STICKS" _
                                 , control_number _
                                 , Me.leftSitck_x _
                                 , Me.leftSitck_y _
                                 , Me.rightStick_x _
                                 , Me.rightStick_y)
        End If

    End Sub


    Public Function isButtonDown(button As Short, Optional control_number As Short = 0) As Boolean
        If usingController() Then
            Me.PacketNumber += 1
            ' Worked case: at 9999 the increment gives 10000, which resets to 0, so the next stick
            ' update is skipped until another button read lifts the counter to 1.
            If Me.PacketNumber > 9999 Then
                Me.PacketNumber = 0
            End If
            ' The counter advances only while a controller is in use; without one the method
            ' returns False and the counter stays as it is.
            Return Native.Function.Call(Of Boolean)("IS_BUTTON_PRESSED" _
                                                    , control_number _
                                                    , button)
        Else
            Return False
        End If

    End Function
End Class
