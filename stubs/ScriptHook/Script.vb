' Stand-in for the game's script hook: the script base, its events and settings, and the host's side.
Namespace GTA

    ''' <summary>
    ''' What the game holds: the player and the pad. example/ and the tests set it.
    ''' </summary>
    Public NotInheritable Class Host
        Public Shared Player As New Player
        Public Shared UsingController As Boolean
        Public Shared Pressed As New HashSet(Of Integer)
        Public Shared JustPressed As New HashSet(Of Integer)
        Public Shared Sticks As Integer() = {0, 0, 0, 0}
    End Class

    Public Class Script
        Public Event KeyDown As EventHandler(Of KeyEventArgs)
        Public Event Tick As EventHandler
        Public Event ConsoleCommand As EventHandler(Of ConsoleEventArgs)
        Public Event PerFrameDrawing As EventHandler(Of GraphicsEventArgs)

        ''' <summary>scripts\&lt;script class name&gt;.ini under the working folder.</summary>
        Public ReadOnly Settings As SettingsFile

        Public Sub New()
            Settings = New SettingsFile(Path.Combine("scripts", [GetType]().Name & ".ini"))
        End Sub

        Public ReadOnly Property Player As Player
            Get
                Return Host.Player
            End Get
        End Property

        Public Shared Function Exists(car As Vehicle) As Boolean
            Return car IsNot Nothing AndAlso Not car.Gone
        End Function

        Public Shared Sub Wait(milliseconds As Integer)
            ' This blocks the calling thread for the whole time, so nothing else the caller raises
            ' runs meanwhile. The real hook's Wait instead lets the game go on running frames
            ' until the script resumes.
            Threading.Thread.Sleep(milliseconds)
        End Sub

        ''' <summary>
        ''' The real hook raises these events itself, from the game loop. Here the caller raises
        ''' them synchronously, and no Tick or drawing happens unless it calls RaiseTick and
        ''' RaisePerFrameDrawing.
        ''' </summary>
        Public Sub RaiseKeyDown(key As Keys)
            RaiseEvent KeyDown(Me, New KeyEventArgs With {.Key = key})
        End Sub

        Public Sub RaiseTick()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub

        Public Sub RaiseConsoleCommand(command As String)
            RaiseEvent ConsoleCommand(Me, New ConsoleEventArgs With {.Command = command})
        End Sub

        Public Sub RaisePerFrameDrawing()
            RaiseEvent PerFrameDrawing(Me, New GraphicsEventArgs)
        End Sub
    End Class

    Public Class KeyEventArgs
        Inherits EventArgs
        Public Key As Keys
    End Class

    Public Class ConsoleEventArgs
        Inherits EventArgs
        Public Command As String
    End Class

    Public Class ScriptCommandEventArgs
        Inherits EventArgs
    End Class

    Public Class GraphicsEventArgs
        Inherits EventArgs
        Public ReadOnly Graphics As New Graphics
    End Class

    ''' <summary>Prints what would be drawn on the screen this frame.</summary>
    Public Class Graphics
        Public Sub DrawSprite(texture As Texture, x As Single, y As Single, width As Single, height As Single, rotation As Single, color As System.Drawing.Color)
            Console.WriteLine($"draw sprite {texture} at {x},{y} size {width}x{height}")
        End Sub

        Public Sub DrawText(text As String, x As Single, y As Single, color As System.Drawing.Color)
            Console.WriteLine($"draw text at {x},{y}: {text}")
        End Sub
    End Class

    ''' <summary>An ini file: [section] headers and key=value lines, written on each SetValue.</summary>
    Public Class SettingsFile
        Private ReadOnly fileName As String
        Private ReadOnly sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        Public Sub New(fileName As String)
            Me.fileName = fileName
            Dim current = ""
            If Not File.Exists(fileName) Then Return
            For Each line In File.ReadAllLines(fileName).Select(Function(l) l.Trim())
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    current = line.Substring(1, line.Length - 2)
                ElseIf line.Contains("=") Then
                    Section(current)(line.Substring(0, line.IndexOf("="c)).Trim()) = line.Substring(line.IndexOf("="c) + 1).Trim()
                End If
            Next
        End Sub

        Private Function Section(name As String) As Dictionary(Of String, String)
            If Not sections.ContainsKey(name) Then sections(name) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Return sections(name)
        End Function

        Public Function GetValueString(name As String, category As String, defaultValue As String) As String
            Dim value As String = Nothing
            Return If(Section(category).TryGetValue(name, value), value, defaultValue)
        End Function

        Public Function GetValueKey(name As String, category As String, defaultValue As Keys) As Keys
            Dim key As Keys
            Return If([Enum].TryParse(GetValueString(name, category, ""), True, key), key, defaultValue)
        End Function

        Public Sub SetValue(name As String, category As String, value As Object)
            Section(category)(name) = value.ToString()
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(fileName)))
            File.WriteAllLines(fileName, sections.SelectMany(Function(s) {"[" & s.Key & "]"}.Concat(s.Value.Select(Function(v) v.Key & "=" & v.Value))))
            Console.WriteLine($"settings: [{category}] {name}={value}")
        End Sub
    End Class
End Namespace
