''' <summary>The rules and error paths that the jobs rest on.</summary>
Public Class RuleTests
    Inherits WorldTest

    <Fact>
    Public Sub IgnoresKeysThatDoNotApply()
        ' Each input below comes before what it needs: pad 8 before the cue, Up with the cue but
        ' no car, E 20 units away, E unarmed, and menu keys with no menu open.
        Pad(8)
        Script.RaiseConsoleCommand("carkey")
        Press(Keys.Up)
        Dim car = OwnCar()
        Player.Position = New Vector3(20, 0, 0)
        Press(Keys.E)
        Player.Position = New Vector3(0, 0, 0)
        Player.Weapons.Current = Weapon.Unarmed
        Script.RaiseConsoleCommand("other")
        Assert.Equal(Weapon.Unarmed, Player.Weapons.Current)
        Press(Keys.E)
        For Each key In {Keys.X, Keys.A, Keys.Y, Keys.C, Keys.Delete}
            Press(key)
        Next
        ' [^g] lets only "message: got it" from OwnCar through; every other message, car change or
        ' drawing fails the test.
        Assert.DoesNotMatch("message: [^g]|car \d+:|draw", Printed())
        Script.RaiseConsoleCommand("carkey")
        Press(Keys.Up)
        ' The menu still offers to activate, so the ignored C press left the roof setting off.
        Assert.Contains("to Active automatic roof close", Printed())
    End Sub

    <Fact>
    Public Sub DoesNothingWhileInactive()
        File.WriteAllLines(SettingsPath, {"[SETTINGS]", "ACTIVE=False"})
        Script = New Car_key_CalnoVia
        Dim car = OwnCar()
        Player.CurrentVehicle = car
        Player.isGettingIntoAVehicle = True
        Frame()
        Player.CurrentVehicle = Nothing
        Press(Keys.E)
        Pad(8)
        ' The pattern forbids every message, including "got it" from OwnCar's F6, so with
        ' ACTIVE=False even claiming prints nothing.
        Assert.DoesNotMatch("message:|car \d+:|draw", Printed())
    End Sub

    <Fact>
    Public Sub AutoRoofCloseOpensTheHoodOnLockAndTheRearDoorsOnTheUnlockAfterIt()
        Dim car = OwnCar()
        Press(Keys.Up)
        Press(Keys.C)
        Press(Keys.Down)
        Printed()
        Press(Keys.E)
        ' The pattern has no "native " prefix, so it matches within the printed native line. The
        ' door index is checked as the native receives it, before the doors close.
        Assert.Matches($"OPEN_CAR_DOOR\({car}, 4\)\s+{car}: all doors closed\s+message: Doors <Locked>", Printed())
        Press(Keys.E)
        ' The unlock that follows an auto-close lock repeats door 4 and the close, then opens
        ' doors 3 and 2, in that order.
        Assert.Matches($"OPEN_CAR_DOOR\({car}, 4\)\s+{car}: all doors closed\s+native OPEN_CAR_DOOR\({car}, 3\)\s+native OPEN_CAR_DOOR\({car}, 2\)\s+message: Doors >UnLocked<", Printed())
    End Sub

    <Fact>
    Public Sub LaterFindsShowTheShortMessageUntilThePlayerReachesTheCar()
        OwnCar()
        Press(Keys.E)
        Player.Position = New Vector3(30, 0, 0)
        Press(Keys.Up)
        Press(Keys.X)
        Press(Keys.Up)
        Printed()
        Pad(14)
        Dim shown = Printed()
        ' After one find, a later find through pad 14 gives only the short message until the
        ' player reaches the car.
        Assert.Contains("message: Your car was found, check the <Map>", shown)
        Assert.DoesNotContain("Finding", shown)
        Player.Position = New Vector3(3, 1, 0)
        Frame()
        Assert.Matches("blip removed\s+message: Car finded", Printed())
        Press(Keys.Up)
        Press(Keys.X)
        ' Reaching the car at √2 units ended the find, so the next X shows the full "Finding"
        ' sequence again.
        Assert.Contains("Finding", Printed())
    End Sub
End Class
