''' <summary>
''' Does the game's part for Car_key_CalnoVia on the stand-in hook, one typed line at a time:
''' key NAME, pad N, console TEXT, enter, exit, goto X Y Z. After each line one Tick and one
''' PerFrameDrawing run, so what the screen would show is printed.
''' </summary>
Module Program
    Sub Main()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Dim player = Host.Player.Character
        Dim script As New Car_key_CalnoVia
        Dim line = Console.ReadLine()
        Do While line IsNot Nothing
            Console.WriteLine("> " & line)
            Dim words = line.Trim().Split({" "c}, 2)
            Dim key As Keys
            Select Case words(0)
                Case "key"
                    If [Enum].TryParse(words.Last(), True, key) Then script.RaiseKeyDown(key)
                Case "pad"
                    Host.UsingController = True
                    Host.JustPressed.Add(CInt(words.Last()))
                Case "console"
                    script.RaiseConsoleCommand(words.Last())
                Case "enter"
                    player.CurrentVehicle = New Vehicle(player.Position + New Vector3(2, 0, 0))
                    player.Position = player.CurrentVehicle.Position
                    player.isGettingIntoAVehicle = True
                Case "exit"
                    If player.CurrentVehicle IsNot Nothing Then player.Position = player.CurrentVehicle.Position + New Vector3(-2, 0, 0)
                    player.CurrentVehicle = Nothing
                Case "goto"
                    Dim xyz = words.Last().Split(" "c).Select(Function(w) CSng(w)).ToArray()
                    player.Position = New Vector3(xyz(0), xyz(1), xyz(2))
            End Select
            script.RaiseTick()
            script.RaisePerFrameDrawing()
            Host.UsingController = False
            Host.JustPressed.Clear()
            player.isGettingIntoAVehicle = False
            line = Console.ReadLine()
        Loop
    End Sub
End Module
