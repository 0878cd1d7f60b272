' Stand-in for the game's script hook: world objects that keep the state given them and print each change.
Namespace GTA

    Public Enum Weapon
        Unarmed
        Melee_PoolCue
    End Enum

    Public Enum DoorLock
        None
        ImpossibleToOpen
    End Enum

    <Flags>
    Public Enum AnimationFlags
        AllowRotation = 1
        ExitAfterInterrupted = 2
    End Enum

    Public Enum BlipIcon
        Car
    End Enum

    Public Structure Vector3
        Public X, Y, Z As Single

        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared Operator +(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Function DistanceTo(other As Vector3) As Single
            Return CSng(Math.Sqrt((X - other.X) ^ 2 + (Y - other.Y) ^ 2 + (Z - other.Z) ^ 2))
        End Function

        Public Overrides Function ToString() As String
            Return $"({X}, {Y}, {Z})"
        End Function
    End Structure

    Public Class Player
        Public ReadOnly Character As New Ped
    End Class

    Public Class Ped
        Public Position As Vector3
        Public CurrentVehicle As Vehicle
        Public isGettingIntoAVehicle As Boolean
        Public ReadOnly Weapons As New WeaponCollection
        Public ReadOnly Task As New PedTasks
        Public ReadOnly Animation As New PedAnimation

        Public Function isInVehicle() As Boolean
            Return CurrentVehicle IsNot Nothing
        End Function

        Public Overrides Function ToString() As String
            Return "player"
        End Function
    End Class

    Public Class WeaponCollection
        Public Current As Weapon
    End Class

    Public Class PedTasks
        Public Sub TurnTo(target As Vector3)
            Console.WriteLine($"player turns to {target}")
        End Sub
    End Class

    Public Class PedAnimation
        Public Sub Play(animationSet As AnimationSet, name As String, speed As Single, flags As AnimationFlags)
            Console.WriteLine($"player plays {animationSet}/{name} ({flags})")
        End Sub
    End Class

    Public Class AnimationSet
        Private ReadOnly name As String

        Public Sub New(name As String)
            Me.name = name
        End Sub

        Public Overrides Function ToString() As String
            Return name
        End Function
    End Class

    Public Class Texture
        Public ReadOnly Data As Byte()

        Public Sub New(data As Byte())
            Me.Data = data
        End Sub

        Public Overrides Function ToString() As String
            Return $"texture ({Data.Length} bytes)"
        End Function
    End Class

    Public Class [Object]
    End Class

    Public Class Vehicle
        Private Shared count As Integer
        Private ReadOnly number As Integer
        Private lock As GTA.DoorLock
        Private hazards, engine As Boolean
        Public Position As Vector3
        Public Direction As New Vector3(0, 1, 0)
        ''' <summary>Deleted or exploded: Script.Exists answers False.</summary>
        Public Gone As Boolean

        Public Sub New(position As Vector3)
            count += 1
            number = count
            Me.Position = position
        End Sub

        Public Property DoorLock As GTA.DoorLock
            Get
                Return lock
            End Get
            Set(value As GTA.DoorLock)
                lock = value
                Console.WriteLine($"{Me}: DoorLock = {value}")
            End Set
        End Property

        Public Property HazardLightsOn As Boolean
            Get
                Return hazards
            End Get
            Set(value As Boolean)
                hazards = value
                Console.WriteLine($"{Me}: hazard lights {If(value, "on", "off")}")
            End Set
        End Property

        Public Property EngineRunning As Boolean
            Get
                Return engine
            End Get
            Set(value As Boolean)
                engine = value
                Console.WriteLine($"{Me}: engine {If(value, "running", "off")}")
            End Set
        End Property

        ''' <summary>
        ''' This only prints and keeps no door state, unlike the game, where the car's doors
        ''' actually shut.
        ''' </summary>
        Public Sub CloseAllDoors()
            Console.WriteLine($"{Me}: all doors closed")
        End Sub

        Public Function AttachBlip() As Blip
            Console.WriteLine($"{Me}: blip attached")
            Return New Blip
        End Function

        Public Sub Explode()
            Gone = True
            Console.WriteLine($"{Me}: exploded")
        End Sub

        Public Sub Delete()
            Gone = True
            Console.WriteLine($"{Me}: deleted")
        End Sub

        Public Shared Operator =(a As Vehicle, b As Vehicle) As Boolean
            Return a Is b
        End Operator

        Public Shared Operator <>(a As Vehicle, b As Vehicle) As Boolean
            Return a IsNot b
        End Operator

        Public Overrides Function ToString() As String
            Return $"car {number}"
        End Function
    End Class

    Public Class Blip
        Private iconValue As BlipIcon
        Private nameValue As String

        Public Property Icon As BlipIcon
            Get
                Return iconValue
            End Get
            Set(value As BlipIcon)
                iconValue = value
                Console.WriteLine($"blip: icon {value}")
            End Set
        End Property

        Public Property Name As String
            Get
                Return nameValue
            End Get
            Set(value As String)
                nameValue = value
                Console.WriteLine($"blip: name {value}")
            End Set
        End Property

        ''' <summary>
        ''' This only prints: the blip keeps its icon and name and nothing marks it removed, whereas
        ''' the game takes it off the map.
        ''' </summary>
        Public Sub Delete()
            Console.WriteLine("blip removed")
        End Sub
    End Class
End Namespace
