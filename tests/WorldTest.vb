<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests share the stand-in's world: each starts with the player on foot at the origin with no
''' weapon, no pad, no settings file, and reads back what the stand-in prints.
''' </summary>
Public MustInherit Class WorldTest
    Protected ReadOnly Output As New StringWriter

    Protected Sub New()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        File.Delete(Path.Combine("scripts", "Car_key_CalnoVia.ini"))
        Host.Player = New Player
        Host.UsingController = False
        Host.Pressed.Clear()
        Host.JustPressed.Clear()
        Console.SetOut(Output)
    End Sub
End Class
