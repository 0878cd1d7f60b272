' Turns a held pool cue into a car remote for one remembered vehicle: claiming it, locking it with
' sound and hazard flashes, finding it through a map blip, and an option menu driven by keys or a
' game pad. The keyboard handler and the tick handler both lead into the same private actions,
' Lockcar, findmycar, explodecar and engineon. The per-frame drawing handler only reads the shared
' fields. The phoneout flag gates most of these actions: Up or D-pad up raises it while the cue is
' in hand, and Down, D-pad down or a find drops it. mycar and mycarpos are shared by every
' handler, and mycarpos is refreshed only by a lock or a find.
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA
Imports GTA.Native
Imports NAudio
Imports NAudio.Wave
Imports My
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text


Public Class Car_key_CalnoVia
    Inherits Script
    Private iniFile As String
    ''' <summary>
    ''' The remembered car, set by F6 while seated or by getting into a vehicle with the cue in
    ''' hand, and forgotten by explodecar.
    ''' </summary>
    Private mycar As Vehicle
    ''' <summary>
    ''' Set to 1 after this script locks mycar and to 0 after it unlocks or deletes it; Lockcar
    ''' picks its direction from this value, and the drawing handler shows the lock icon while it is
    ''' 1.
    ''' </summary>
    Private lockIO As Integer
    Private keycarry As Integer
    ''' <summary>
    ''' A point one Direction vector ahead of the car, taken at the last lock or find; the lock
    ''' distance (10), the arrival distance (2) and the icon distance (10) all use this snapshot
    ''' rather than the live position.
    ''' </summary>
    Private mycarpos As Vector3
    Private lockindicator As Texture
    Private activated As String
    Private closecover As String
    ''' <summary>
    ''' Auto-close option, seeded from AUTO_CLOSE_ROOF and flipped at runtime by C or pad button 6
    ''' while the menu is open; the new value is not written back to the settings.
    ''' </summary>
    Private closedcover As Boolean
    ''' <summary>
    ''' Becomes 1 only when a lock ran the close sequence, so that the next unlock runs its
    ''' reopening sequence and sets it back to 0.
    ''' </summary>
    Private roofstate As Integer
    Private pos2 As Vector3
    Private lockaniset As AnimationSet
    Private lockani As String
    Private active As Boolean
    ''' <summary>
    ''' Is 1 while the option menu is open; the menu text depends on it, and findmycar, explodecar,
    ''' engineon, the C toggle and the delete keys all require it.
    ''' </summary>
    Private phoneout As Integer
    ''' <summary>
    ''' Counts finds since the last arrival: 0 for none, 1 after the first find, and 2 after any
    ''' later find, because a third find's 3 is clamped back to 2.
    ''' </summary>
    Private findcar As Integer
    Private carsmg As String
    Private gpstarget As GTA.Object
    Private mycarblip As Blip
    Private findedcar As String
    Private LFdoor As Integer
    Private RFdoor As Integer
    Private LRdoor As Integer
    Private RRdoor As Integer
    Private Hood As Integer
    Private Trunk As Integer
    ''' <summary>
    ''' Seeds the settings file with its defaults, loads the lock icon and animation, numbers the
    ''' doors as the game does and joins the handlers to the hook's events.
    ''' </summary>
    Public Sub New()
        activated = ReadIniString("ACTIVE", "SETTINGS", "True")
        closecover = ReadIniString("AUTO_CLOSE_ROOF", "SETTINGS", "False")
        ' CBool accepts the stored text "True" or "False"; text that is neither a boolean nor a
        ' number throws here, during construction.
        active = CBool(activated)
        closedcover = CBool(closecover)
        lockindicator = New Texture(File.ReadAllBytes(".\scripts\CarKeyAlarm\lock_indicator.png"))
        lockaniset = New AnimationSet("car_key")
        lockani = "press_key"
        LFdoor = 0
        RFdoor = 1
        LRdoor = 2
        RRdoor = 3
        Hood = 4
        Trunk = 5
        AddHandler MyBase.KeyDown, AddressOf keyDown
        AddHandler Tick, AddressOf general_tick
        AddHandler ConsoleCommand, AddressOf console_CMD
        AddHandler PerFrameDrawing, AddressOf GraphicsEventHandler
    End Sub

    Private Declare Auto Function GetPrivateProfileString _
    Lib "Kernel32" Alias "GetPrivateProfileString" _
    (ByVal lpAppName As String, _
    ByVal lpKeyName As String, _
    ByVal lpDefault As String, _
    ByVal lpReturnedString As StringBuilder, _
    ByVal nSize As Int32, _
    ByVal lpFileName As String) As Int32

    Private Declare Auto Function WritePrivateProfileString _
    Lib "Kernel32" Alias "WritePrivateProfileString" _
    (ByVal lpAppName As String, _
    ByVal lpKeyName As String, _
    ByVal lpString As String, _
    ByVal lpFileName As String) As Int32

    Private Function ReadIniString(ByVal opt As String, ByVal cat As String, ByVal def As String) As String
        ' An absent or empty setting is first written with the default, so the settings gain every
        ' option on first run; the read then returns the stored value.
        If Settings.GetValueString(opt, cat, "") = "" Then Settings.SetValue(opt, cat, def)
        Return Settings.GetValueString(opt, cat, def)
    End Function

    Private Function ReadIniKey(ByVal opt As String, ByVal cat As String, ByVal def As Keys) As Keys
        If Settings.GetValueString(opt, cat, "") = "" Then Settings.SetValue(opt, cat, def)
        Return Settings.GetValueKey(opt, cat, def)
    End Function

    Private Sub msgEX(ByVal smsg As String, ByVal duracao As Integer)
        ' Every on-screen message in this class goes through here; callers pass durations of 1500
        ' or 2000.
        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", smsg, duracao, 1)
    End Sub

    ''' <summary>
    ''' Toggles the lock of mycar, but only when the car exists, the player is on foot, holds the
    ''' pool cue and stands within 10 units of mycarpos. The player turns to the car and plays the
    ''' key animation first, and the whole effect runs inside this call, so the call returns only
    ''' after roughly two seconds of waits.
    ''' </summary>
    Private Sub Lockcar()
        Dim alarmFile = New WaveFileReader(".\scripts\CarKeyAlarm\sound\lock_alarm.wav")
        Dim doorsFile = New WaveFileReader(".\scripts\CarKeyAlarm\sound\lock_doors.wav")
        Dim alarmStream = New WaveChannel32(alarmFile)
        Dim doorsStream = New WaveChannel32(doorsFile)
        Dim soloutput = New DirectSoundOut()
        Dim soloutput2 = New DirectSoundOut()

        ' mycarpos is refreshed here and on each find, as the car position moved one Direction
        ' vector forward. The lock icon and the GPS arrival check read this stored point.
        If Exists(mycar) Then mycarpos = mycar.Position + mycar.Direction

        If Exists(mycar) Then
            If Not Player.Character.isInVehicle Then
                If Player.Character.Weapons.Current = Weapon.Melee_PoolCue Then
                    If Player.Character.Position.DistanceTo(mycarpos) < 10.0F Then
                        Player.Character.Task.TurnTo(mycarpos)
                        Wait(300)
                        Player.Character.Animation.Play(lockaniset, lockani, 8, AnimationFlags.AllowRotation Or AnimationFlags.ExitAfterInterrupted)
                        Wait(300)
                        ' Only lockIO decides between locking and unlocking; the car's current
                        ' DoorLock is never read.
                        If lockIO = 0 Then
                            lockIO = 1
                            mycar.DoorLock = DoorLock.ImpossibleToOpen
                            ' Timeline from the alarm start: hazards on from 0 to 300 ms, alarm
                            ' stopped at 453, hazards on again from 600 to 900, then the doors
                            ' sound from about 910 to 1363.
                            alarmStream.Volume = 0.6F
                            soloutput.Init(alarmStream)
                            Wait(10)
                            soloutput.Play()
                            mycar.HazardLightsOn = True
                            Wait(300)
                            mycar.HazardLightsOn = False
                            Wait(153)
                            soloutput.Stop()
                            soloutput.Dispose()
                            Wait(147)
                            mycar.HazardLightsOn = True
                            Wait(300)
                            mycar.HazardLightsOn = False
                            doorsStream.Volume = 0.6F
                            soloutput2.Init(doorsStream)
                            Wait(10)
                            soloutput2.Play()
                            Wait(453)
                            soloutput2.Stop()
                            soloutput2.Dispose()
                            ' With auto close on, door index Hood is opened and every door is
                            ' closed 200 ms later; roofstate records this so that the unlock can
                            ' reverse it.
                            If closedcover = True Then
                                Native.Function.Call("OPEN_CAR_DOOR", mycar, Hood)


                                Wait(200)
                                mycar.CloseAllDoors()
                                roofstate = 1
                            Else
                                mycar.CloseAllDoors()
                            End If
                            msgEX("Doors <Locked>", 2000)
                        Else
                            mycar.DoorLock = DoorLock.None
                            alarmStream.Volume = 0.6F
                            soloutput.Init(alarmStream)
                            Wait(10)
                            soloutput.Play()
                            mycar.HazardLightsOn = True
                            Wait(300)
                            mycar.HazardLightsOn = False
                            Wait(153)
                            soloutput.Stop()
                            soloutput.Dispose()
                            Wait(147)
                            mycar.HazardLightsOn = True
                            Wait(300)
                            mycar.HazardLightsOn = False
                            doorsStream.Volume = 0.6F
                            soloutput2.Init(doorsStream)
                            Wait(10)
                            soloutput2.Play()
                            Wait(453)
                            soloutput2.Stop()
                            soloutput2.Dispose()
                            lockIO = 0
                            ' Runs only after a lock that did the close sequence: it opens door
                            ' index Hood, closes every door 400 ms later, then opens both rear
                            ' doors.
                            If roofstate = 1 Then
                                Native.Function.Call("OPEN_CAR_DOOR", mycar, Hood)
                                Wait(300)


                                Wait(100)

                                mycar.CloseAllDoors()
                                Native.Function.Call("OPEN_CAR_DOOR", mycar, RRdoor)
                                Native.Function.Call("OPEN_CAR_DOOR", mycar, LRdoor)
                                roofstate = 0
                            End If
                            msgEX("Doors >UnLocked<", 2000)
                        End If
                    End If
                End If
            End If
        End If
        ' Each press opens both wave files: release them, and the outputs on an early exit.
        soloutput.Dispose()
        soloutput2.Dispose()
        alarmStream.Dispose()
        doorsStream.Dispose()
    End Sub

    ''' <summary>
    ''' Needs the menu open and an existing car. Each call refreshes mycarpos and replaces the blip,
    ''' then closes the menu by clearing phoneout. The first find (findcar 0 to 1) plays three
    ''' messages over 1.3 s of waits and sets the blip's icon and name. Later finds (1 to 2, or 2 to
    ''' 3 and clamped back to 2) show one message and leave the new blip's icon and name unset.
    ''' </summary>
    Public Sub findmycar()

        If phoneout = 1 Then
            If Exists(mycar) Then
                mycarpos = mycar.Position + mycar.Direction
                ' findcar is 1..2 while the last find's blip is up: remove it before the new one.
                If findcar > 0 Then mycarblip.Delete()
                mycarblip = mycar.AttachBlip()
                findedcar = "Finded Car"
                findcar += 1
                phoneout = 0

                If findcar < 2 Then
                    msgEX(">Finding<........in GPS, Wait please.....<>", 1500)
                    Wait(600)
                    msgEX("Car <Finded>, Setting....location in GPS", 1500)
                    Wait(700)
                    msgEX("<Location> Set in Map", 1500)
                    mycarblip.Icon = BlipIcon.Car
                    mycarblip.Name = findedcar
                Else
                    msgEX("Your car was found, check the <Map>", 2000)
                    If findcar > 2 Then
                        findcar = 2
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub carmisc()

    End Sub


    ''' <summary>
    ''' Needs the menu open; after the explosion it forgets the car and resets mycarpos to its
    ''' default value.
    ''' </summary>
    Private Sub explodecar()
        If phoneout = 1 Then
            If Exists(mycar) Then
                mycar.Explode()
                mycar = Nothing
                mycarpos = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs the menu open; it starts the engine without checking where the player is.
    ''' </summary>
    Private Sub engineon()

        If phoneout = 1 Then
            If Exists(mycar) Then
                mycar.EngineRunning = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Keyboard entry point, ignored entirely when the ACTIVE setting was false at load. E locks or
    ''' unlocks. X, A and Y call methods that check phoneout themselves, so they do nothing unless
    ''' Up opened the menu first.
    ''' </summary>
    Private Sub keyDown(sender As Object, e As GTA.KeyEventArgs)

        If active Then

            If e.Key = Keys.F6 Then
                If Player.Character.isInVehicle() Then
                    mycar = Player.Character.CurrentVehicle
                    msgEX("got it", 2000)
                End If
            End If

            If e.Key = Keys.E Then Lockcar()
            If e.Key = Keys.X Then findmycar()

            ' Up opens the menu only with the cue in hand and a remembered car; D-pad up (button
            ' 8) on the pad skips the car check.
            If e.Key = Keys.Up Then
                If Player.Character.Weapons.Current = Weapon.Melee_PoolCue Then
                    If Exists(mycar) Then
                        phoneout = 1
                    End If
                End If
            End If


            If e.Key = Keys.Down Then
                phoneout = 0
            End If

            If e.Key = Keys.A Then explodecar()

            If e.Key = Keys.Y Then engineon()


            ' C flips closedcover only while the menu is open; unlike the pad version it shows no
            ' message, and the menu line at height 130 reflects the new state.
            If e.Key = Keys.C Then

                If phoneout = 1 Then
                    If closedcover = False Then
                        closedcover = True

                    ElseIf closedcover = True Then
                        closedcover = False
                    End If
                End If
            End If


            ' Delete removes the car and clears lockIO, so the lock icon stops drawing.
            If e.Key = Keys.Delete Then

                If phoneout = 1 Then
                    If Exists(mycar) Then
                        mycar.Delete()
                        mycarpos = Nothing
                        lockIO = 0
                    End If
                End If

            End If

        End If
    End Sub

    Private Sub keyUp(sender As Object, e As GTA.KeyEventArgs)


    End Sub

    ''' <summary>
    ''' Runs every tick while active: it claims a car, ends a find on arrival and polls the pad. The
    ''' pad button numbers are the ones XControls names: 4 left bumper, 14 X, 15 Y, 8 and 9 D-pad up
    ''' and down, 16 A, 6 right bumper and 18 left stick press.
    ''' </summary>
    Private Sub general_tick(sender As Object, e As EventArgs)
        If active Then

            ' Getting into any vehicle with the cue in hand claims it; the comparison with mycar
            ' keeps the message from repeating for a car already claimed.
            If Player.Character.Weapons.Current = Weapon.Melee_PoolCue Then
                If Player.Character.isGettingIntoAVehicle Then
                    If Player.Character.CurrentVehicle <> mycar Then
                        mycar = Player.Character.CurrentVehicle
                        msgEX("This is my car now", 2000)
                    End If
                End If
            End If

            ' findcar is 1 or 2 only between a find and arriving at the car.
            If findcar < 3 AndAlso findcar > 0 Then
                ' Arrival is measured to the stored mycarpos, not to the car, so a car that moved
                ' after the find is reached at its old spot.
                If Player.Character.Position.DistanceTo(mycarpos) < 2.0F Then
                    mycarblip.Delete()
                    msgEX("Car finded", 2000)
                    findcar = 0
                End If
            End If
            If Native.Function.Call(Of Boolean)("IS_USING_CONTROLLER") Then

                If Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 4) Then
                    Lockcar()
                End If

                If Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 14) Then
                    findmycar()
                End If

                If Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 15) Then
                    engineon()
                End If


                If Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 8) Then
                    If Player.Character.Weapons.Current = Weapon.Melee_PoolCue Then
                        phoneout = 1
                    End If
                End If


                If Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 9) Then
                    phoneout = 0
                End If


                If Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 16) Then
                    explodecar()
                End If

                If Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 6) Then

                    If phoneout = 1 Then
                        If closedcover = False Then
                            closedcover = True
                            msgEX("Auto close roof active", 2000)
                        ElseIf closedcover = True Then
                            closedcover = False
                            msgEX("Auto close roof Deactived", 2000)
                        End If
                    End If
                End If

                If Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 18) Then

                    If phoneout = 1 Then
                        If Exists(mycar) Then
                            mycarpos = Nothing
                            mycar.Delete()
                        End If
                    End If

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' The console command carkey gives the player the pool cue that locking and opening the menu
    ''' require.
    ''' </summary>
    Private Sub console_CMD(sender As Object, e As ConsoleEventArgs)

        If e.Command = "carkey" Then
            Native.Function.Call("GIVE_WEAPON_TO_CHAR", Player.Character, Weapon.Melee_PoolCue, 1, 1)
        End If

    End Sub

    ''' <summary>
    ''' Draws every frame, whatever the ACTIVE setting. The lock icon appears semi-transparent
    ''' (alpha 150 of 255) when the player is near the stored position and the car is locked. While
    ''' phoneout is 1, the menu text appears in rows 30 pixels apart, from y 10 to 160.
    ''' </summary>
    Private Sub GraphicsEventHandler(ByVal sender As Object, ByVal e As GTA.GraphicsEventArgs)

        If Player.Character.Position.DistanceTo(mycarpos) < 10.0F Then
            If lockIO = 1 Then
                e.Graphics.DrawSprite(lockindicator, 60, 50, 50, 50, 0, System.Drawing.Color.FromArgb(150, 255, 255, 255))
            End If
        End If

        If phoneout = 1 Then
            e.Graphics.DrawText("|||||<------------Cars Option------------>|||||", 20, 10, System.Drawing.Color.FromArgb(255, 0, 255, 255))
            e.Graphics.DrawText("Press [ X ] Key or Xpad button to Find your car", 20, 40, System.Drawing.Color.FromArgb(255, 0, 255, 255))
            e.Graphics.DrawText("Press [ A ] Key or Xpad button to Explode your car", 20, 70, System.Drawing.Color.FromArgb(255, 0, 255, 255))
            e.Graphics.DrawText("Press [ Y ] Key or Xpad button to start the engine of your car", 20, 100, System.Drawing.Color.FromArgb(255, 0, 255, 255))
            If closedcover = False Then
                e.Graphics.DrawText("Press [ C ] Key or [R bumper] Xpad button to Active automatic roof close when lock", 20, 130, System.Drawing.Color.FromArgb(255, 0, 255, 255))
            Else
                e.Graphics.DrawText("Press [ C ] Key or [R bumper] Xpad button to Deactivate automatic roof close when lock", 20, 130, System.Drawing.Color.FromArgb(255, 0, 255, 255))
            End If
            e.Graphics.DrawText("Press [ Supr ] Key or [Left Stick] Xpad button to Delete your car", 20, 160, System.Drawing.Color.FromArgb(255, 0, 255, 255))
        End If

    End Sub

    ''' <summary>
    ''' Reads through the Win32 profile API into a 500-character buffer, so longer values come back
    ''' cut short. The parameters arrive key first but are passed section first, as the API expects,
    ''' and a missing key yields default_value.
    ''' </summary>
    Private Function ReadINI(ByVal key_name As String, ByVal section_name As String, ByVal default_value As String) As String
        Dim temp As New StringBuilder(500)
        GetPrivateProfileString(section_name, key_name, default_value, temp, 500, iniFile)
        Return temp.ToString
    End Function

    Private Sub WriteINI(ByVal key_name As String, ByVal section_name As String, ByVal value As String)
        WritePrivateProfileString(section_name, key_name, value, iniFile)
    End Sub

    ''' <summary>
    ''' Creates an empty file and releases its handle at once, then waits 100 ms.
    ''' </summary>
    Private Sub checkIniExists()
        If Not File.Exists(iniFile) Then
            File.CreateText(iniFile).Dispose()
            Wait(100)
        End If
    End Sub

    Private Sub Car_key_Alarm_CalnoVia_ScriptCommand(sender As Object, e As ScriptCommandEventArgs)

    End Sub
End Class
