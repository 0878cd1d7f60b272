<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests share the stand-in's world: each starts with the player on foot at the origin with no
''' weapon, no pad, no settings file, and a new Car_key_CalnoVia, as the hook creates it.
''' </summary>
Public MustInherit Class WorldTest
    Protected Shared ReadOnly SettingsPath As String = Path.Combine("scripts", "Car_key_CalnoVia.ini")
    Protected ReadOnly Player As Ped
    Protected Script As Car_key_CalnoVia
    Private ReadOnly Output As New StringWriter

    Protected Sub New()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        File.Delete(SettingsPath)
        Host.Player = New Player
        Host.UsingController = False
        Host.Pressed.Clear()
        Host.JustPressed.Clear()
        Player = Host.Player.Character
        Console.SetOut(Output)
        Script = New Car_key_CalnoVia
    End Sub

    ''' <summary>What the stand-in printed since the last call.</summary>
    Protected Function Printed() As String
        Printed = Output.ToString()
        Output.GetStringBuilder().Clear()
    End Function

    ''' <summary>One game frame: a tick, then the drawing.</summary>
    Protected Sub Frame()
        Script.RaiseTick()
        Script.RaisePerFrameDrawing()
    End Sub

    Protected Sub Press(key As Keys)
        Script.RaiseKeyDown(key)
        Frame()
    End Sub

    ''' <summary>The pad button is just pressed for one frame.</summary>
    Protected Sub Pad(button As Integer)
        Host.UsingController = True
        Host.JustPressed.Add(button)
        Frame()
        Host.UsingController = False
        Host.JustPressed.Clear()
    End Sub

    ''' <summary>Takes the pool cue, claims a car with F6 and steps out beside it.</summary>
    Protected Function OwnCar() As Vehicle
        Script.RaiseConsoleCommand("carkey")
        OwnCar = New Vehicle(New Vector3(2, 0, 0))
        Player.CurrentVehicle = OwnCar
        Press(Keys.F6)
        Player.CurrentVehicle = Nothing
    End Function
End Class
