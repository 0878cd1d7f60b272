' Stand-in for the game's script hook: native calls. The pad natives answer from Host; the rest print.
Namespace GTA.Native

    Public Class Parameter
        Public ReadOnly Value As Object

        Private Sub New(value As Object)
            Me.Value = value
        End Sub

        Public Shared Widening Operator CType(value As String) As Parameter
            Return New Parameter(value)
        End Operator

        Public Shared Widening Operator CType(value As Integer) As Parameter
            Return New Parameter(value)
        End Operator

        Public Shared Widening Operator CType(value As Short) As Parameter
            Return New Parameter(value)
        End Operator

        Public Shared Widening Operator CType(value As Ped) As Parameter
            Return New Parameter(value)
        End Operator

        Public Shared Widening Operator CType(value As Vehicle) As Parameter
            Return New Parameter(value)
        End Operator

        Public Shared Widening Operator CType(value As Pointer) As Parameter
            Return New Parameter(value)
        End Operator
    End Class

    ''' <summary>A value that a native fills in.</summary>
    Public Class Pointer
        Public Value As Object

        Public Sub New(type As Type)
            Value = Activator.CreateInstance(type)
        End Sub

        Public Sub SetValue(value As Object)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return $"pointer({Value})"
        End Function
    End Class

    Public NotInheritable Class [Function]
        Public Shared Sub [Call](name As String, ParamArray args As Parameter())
            [Call](Of Object)(name, args)
        End Sub

        Public Shared Function [Call](Of T)(name As String, ParamArray args As Parameter()) As T
            Dim result As Object = Nothing
            ' Unlike the real hook, where Call runs the named game native, only these names act
            ' here. Any other name, OPEN_CAR_DOOR among them, is only printed with its arguments
            ' and gives Nothing, the default of T.
            Select Case name
                Case "PRINT_STRING_WITH_LITERAL_STRING_NOW"
                    Console.WriteLine($"message: {args(1).Value}")
                    Return Nothing
                Case "GIVE_WEAPON_TO_CHAR"
                    DirectCast(args(0).Value, Ped).Weapons.Current = CType(args(1).Value, Weapon)
                Case "IS_USING_CONTROLLER"
                    result = Host.UsingController
                Case "IS_BUTTON_PRESSED"
                    result = Host.Pressed.Contains(CInt(args(1).Value))
                Case "IS_BUTTON_JUST_PRESSED"
                    result = Host.JustPressed.Contains(CInt(args(1).Value))
                Case "GET_POSITION_OF_ANALOGUE_STICKS"
                    For i = 0 To 3
                        DirectCast(args(i + 1).Value, Pointer).SetValue(Host.Sticks(i))
                    Next
            End Select
            Console.WriteLine($"native {name}({String.Join(", ", args.Select(Function(a) a.Value))}){If(result Is Nothing, "", " = " & result.ToString())}")
            Return If(result Is Nothing, Nothing, DirectCast(result, T))
        End Function
    End Class
End Namespace
