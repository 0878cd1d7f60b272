''' <summary>One test a job of Car_key_CalnoVia, through the events that the hook raises.</summary>
Public Class CarKeyTests
    Inherits WorldTest

    <Fact>
    Public Sub StartSeedsTheSettingsAndReadsTheRoofSetting()
        ' WorldTest deleted the ini before building Script, so these lines can only come from the
        ' script's own SetValue calls. Assert.Equal compares the whole array, so an extra, missing
        ' or reordered line fails.
        Assert.Equal({"[SETTINGS]", "ACTIVE=True", "AUTO_CLOSE_ROOF=False"}, File.ReadAllLines(SettingsPath))
        File.WriteAllLines(SettingsPath, {"[SETTINGS]", "ACTIVE=True", "AUTO_CLOSE_ROOF=True"})
        ' A new script is needed because SettingsFile reads the ini only in its constructor. The
        ' old Script would keep the seeded AUTO_CLOSE_ROOF=False.
        Script = New Car_key_CalnoVia
        OwnCar()
        Press(Keys.Up)
        Assert.Contains("to Deactivate automatic roof close", Printed())
    End Sub

    <Fact>
    Public Sub CarkeyGivesThePoolCue()
        Script.RaiseConsoleCommand("carkey")
        ' The stub's GIVE_WEAPON_TO_CHAR writes the weapon into Weapons.Current, so this checks
        ' the value the script passed.
        Assert.Equal(Weapon.Melee_PoolCue, Player.Weapons.Current)
    End Sub

    <Fact>
    Public Sub ClaimsTheCarWithF6OrByGettingInWithThePoolCue()
        Dim first = OwnCar()
        Assert.Contains("message: got it", Printed())
        Dim second As New Vehicle(New Vector3(5, 0, 0))
        Player.CurrentVehicle = second
        ' Getting in while holding the pool cue, with no key pressed, is the second way to claim a
        ' car; Frame gives the script one Tick to notice it.
        Player.isGettingIntoAVehicle = True
        Frame()
        Assert.Contains("message: This is my car now", Printed())
        Press(Keys.Up)
        Press(Keys.Y)
        Assert.True(second.EngineRunning)
        ' Only the second car's engine starts, so the new claim replaced the first rather than
        ' adding to it.
        Assert.False(first.EngineRunning)
    End Sub

    <Fact>
    Public Sub LocksAndUnlocksWithTheHazardLights()
        Dim car = OwnCar()
        Press(Keys.E)
        Assert.Equal(DoorLock.ImpossibleToOpen, car.DoorLock)
        ' \s+ spans the line breaks between printed lines. Using the car's own ToString keeps the
        ' pattern right whatever number the shared counter gave it. Exactly two on/off blinks must
        ' come first.
        Dim hazards = $"{car}: hazard lights on\s+{car}: hazard lights off\s+{car}: hazard lights on\s+{car}: hazard lights off\s+"
        Assert.Matches(hazards & $"{car}: all doors closed\s+message: Doors <Locked>", Printed())
        Pad(4)
        Assert.Equal(DoorLock.None, car.DoorLock)
        Assert.Matches(hazards & "message: Doors >UnLocked<", Printed())
        Player.Position = New Vector3(20, 0, 0)
        Press(Keys.E)
        For Each sound In {"lock_alarm.wav", "lock_doors.wav"}
            ' Opening a file with FileShare.None throws while any other handle to it is open. So
            ' this checks that the script has let go of both sound files. The far E press before
            ' it has no assertion of its own.
            File.Open(Path.Combine("scripts", "CarKeyAlarm", "sound", sound), FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        Next
    End Sub

    <Fact>
    Public Sub DrawsTheLockIconWhileLockedAndNear()
        OwnCar()
        ' This discards the claim's output, so the next check sees only what the lock and its
        ' frame printed.
        Printed()
        Press(Keys.E)
        Assert.Contains("draw sprite texture", Printed())
        ' The car is at (2,0,0), so the player is now 18 units away, and the lock icon must stop
        ' being drawn.
        Player.Position = New Vector3(20, 0, 0)
        Frame()
        Assert.DoesNotContain("draw sprite", Printed())
    End Sub

    <Fact>
    Public Sub UpOpensTheMenuAndThePadClosesIt()
        OwnCar()
        Press(Keys.Up)
        Dim shown = Printed()
        Assert.Equal(6, Regex.Matches(shown, "draw text").Count)
        Assert.Contains("to Active automatic roof close", shown)
        Pad(9)
        ' Pad button 9 closes the menu, so the next frame draws no menu text at all.
        Assert.DoesNotContain("draw text", Printed())
    End Sub

    <Fact>
    Public Sub PadOpensTheMenuWithThePoolCueEvenWithoutACar()
        Script.RaiseConsoleCommand("carkey")
        Pad(8)
        Assert.Contains("Cars Option", Printed())
    End Sub

    <Fact>
    Public Sub FindsTheCarOnTheMapAndClosesTheMenu()
        Dim car = OwnCar()
        Player.Position = New Vector3(30, 0, 0)
        Press(Keys.Up)
        Printed()
        Press(Keys.X)
        Dim shown = Printed()
        ' The player is 28 units from the car at (2,0,0). One X press must attach the blip, print
        ' the find messages in this order and close the menu.
        Assert.Matches($"{car}: blip attached\s+message: >Finding<.*\s+message: Car <Finded>.*\s+message: <Location> Set in Map\s+blip: icon Car\s+blip: name Finded Car", shown)
        Assert.DoesNotContain("draw text", shown)
        ' (3,1,0) is √2 ≈ 1.41 from the car. One frame there must remove the blip and report the
        ' car as found.
        Player.Position = New Vector3(3, 1, 0)
        Frame()
        Assert.Matches("blip removed\s+message: Car finded", Printed())
    End Sub

    <Fact>
    Public Sub ExplodesTheCar()
        Dim car = OwnCar()
        Press(Keys.Up)
        Press(Keys.A)
        Assert.Contains($"{car}: exploded", Printed())
        Assert.True(car.Gone)
    End Sub

    <Fact>
    Public Sub PadStartsTheEngine()
        Dim car = OwnCar()
        Press(Keys.Up)
        Pad(15)
        Assert.True(car.EngineRunning)
    End Sub

    <Fact>
    Public Sub CTogglesAutoRoofCloseSilently()
        OwnCar()
        Press(Keys.Up)
        Printed()
        Press(Keys.C)
        Dim shown = Printed()
        Assert.Contains("to Deactivate automatic roof close", shown)
        ' The C key toggles the setting with no message, unlike pad button 6 in the next test;
        ' only the menu text shows the change.
        Assert.DoesNotContain("message:", shown)
        Press(Keys.C)
        Assert.Contains("to Active automatic roof close", Printed())
    End Sub

    <Fact>
    Public Sub PadRightBumperTogglesAutoRoofCloseWithAMessage()
        OwnCar()
        Press(Keys.Up)
        Pad(6)
        Assert.Contains("message: Auto close roof active", Printed())
        Pad(6)
        Assert.Contains("message: Auto close roof Deactived", Printed())
    End Sub

    <Fact>
    Public Sub DeleteKeyDeletesTheCarAndHidesTheLockIcon()
        Dim car = OwnCar()
        Press(Keys.E)
        Press(Keys.Up)
        Printed()
        Press(Keys.Delete)
        Dim shown = Printed()
        Assert.Contains($"{car}: deleted", shown)
        ' The Delete key also stops the lock icon. Compare pad button 18 below, which deletes the
        ' car but keeps drawing it.
        Assert.DoesNotContain("draw sprite", shown)
    End Sub

    <Fact>
    Public Sub PadLeftStickDeletesTheCarAndLeavesTheLockIcon()
        Dim car = OwnCar()
        Press(Keys.E)
        Press(Keys.Up)
        Printed()
        Pad(18)
        Dim shown = Printed()
        Assert.Contains($"{car}: deleted", shown)
        ' This pins the difference from the Delete key: after pad button 18, the lock icon of the
        ' deleted car is still drawn.
        Assert.Contains("draw sprite", shown)
    End Sub
End Class
