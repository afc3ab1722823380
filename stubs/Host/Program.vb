' Stand-in for the game's script host: it creates every script of the built mod, feeds them the keys
' and game time typed on standard input, and prints the stand-in world on request.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports GTA

''' <summary>Creates the scripts, as the game's host does, and raises their KeyDown and Tick.</summary>
Public Class ScriptHost
    Public Const FrameMs As Integer = 10
    Public ReadOnly Scripts As New List(Of Script)
    Private ReadOnly lastTick As New Dictionary(Of Script, Integer)
    ''' <summary>Game time in milliseconds.</summary>
    Public Time As Integer

    Public Sub New(modAssembly As Assembly)
        World.Reset()
        For Each type In modAssembly.GetTypes()
            If type.IsSubclassOf(GetType(Script)) AndAlso Not type.IsAbstract Then
                Dim script = DirectCast(Activator.CreateInstance(type), Script)
                Scripts.Add(script)
                lastTick(script) = 0
            End If
        Next
    End Sub

    ''' <summary>Holds the key down while every script's KeyDown runs, then lets it go.</summary>
    Public Sub Press(key As Keys)
        Game.HeldKeys.Add(key)
        For Each script In Scripts
            script.DoKeyDown(New KeyEventArgs(key))
        Next
        ' KeyDown handlers are the only place the key counts as held, because it is released
        ' before any Tick runs. In the game a key stays down across frames until it is let go, so
        ' Game.IsKeyPressed inside a Tick is never true here.
        Game.HeldKeys.Remove(key)
    End Sub

    ''' <summary>Runs frame after frame; a script ticks whenever its Interval has passed since its last tick.</summary>
    Public Sub Run(ms As Integer)
        Dim finish = Time + ms
        While Time < finish
            Time += FrameMs
            UI.Drawn.Clear()
            For Each script In Scripts
                ' Frames are a fixed 10 ms, so an Interval that falls between steps rounds up.
                ' With Interval 15 a script ticks at 20, 40 and 60 ms, every 20 ms.
                If Time - lastTick(script) >= script.Interval Then
                    lastTick(script) = Time
                    script.DoTick()
                End If
            Next
        End While
    End Sub
End Class

Module Program
    Sub Main(args As String())
        Dim dll = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../src/bin/Debug/net48/LSIv1.4.dll"))
        Dim host As New ScriptHost(Assembly.LoadFrom(Path.GetFullPath(dll)))
        Console.WriteLine("Loaded " & host.Scripts.Count & " scripts. Type a key name (O, I, NumPad8, NumPad2, NumPad5), wait MS or show.")
        Dim line = Console.ReadLine()
        While line IsNot Nothing
            Dim words = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim key As Keys
            Dim ms As Integer
            Try
                If words.Length = 0 Then
                ElseIf words.Length = 1 AndAlso words(0) = "show" Then
                    Show()
                ElseIf words.Length = 2 AndAlso words(0) = "wait" AndAlso Integer.TryParse(words(1), ms) Then
                    host.Run(ms)
                ElseIf words.Length = 1 AndAlso Char.IsLetter(words(0)(0)) AndAlso [Enum].TryParse(words(0), True, key) Then
                    host.Press(key)
                Else
                    Console.WriteLine("Unknown key or command: " & line.Trim())
                End If
            Catch ex As Exception
                ' A script whose handler threw stays loaded and runs again on later commands,
                ' while the game's host stops such a script.
                Console.WriteLine("Script error: " & ex.ToString())
            End Try
            line = Console.ReadLine()
        End While
    End Sub

    Private Sub Show()
        Dim player = Game.Player.Character
        Console.WriteLine("Player at " & player.Position.ToString() & ", health " & player.Health & "/" & player.MaxHealth & ", group " & player.Group & ", relationship group " & player.RelationshipGroup)
        For Each weapon In player.Weapons.Ammo
            Console.WriteLine("  weapon " & weapon.Key.ToString() & (If(weapon.Key = player.Weapons.Current, " (selected)", "")) & ", ammo " & weapon.Value & ", components: " & String.Join(", ", player.Weapons.Components(weapon.Key)))
        Next
        For Each ped In World.Peds.Where(Function(p) p <> player)
            Console.WriteLine("Ped " & Describe(ped) & ", group " & ped.Group & ", relationship group " & ped.RelationshipGroup & ", task " & If(ped.TaskName, "none") & " " & Convert.ToString(ped.TaskTarget))
        Next
        For Each vehicle In World.Vehicles
            Console.WriteLine("Vehicle " & Describe(vehicle))
        Next
        For Each prop In World.Props
            Console.WriteLine("Prop " & Describe(prop))
        Next
        Console.WriteLine("Weather " & World.Weather.ToString() & ", clock " & World.Clock.ToString() & ", blackout " & World.Blackout & ", radar " & World.RadarShown & ", wanted level " & Game.Player.WantedLevel & " of at most " & World.MaxWantedLevel)
        Console.WriteLine("Density multipliers: peds " & World.PedDensity & ", vehicles " & World.VehicleDensity & ", parked vehicles " & World.ParkedVehicleDensity)
        For Each relation In World.Relations
            Console.WriteLine("Relation " & relation.Key.Item1 & " -> " & relation.Key.Item2 & ": " & relation.Value.ToString())
        Next
        For Each counted In World.NativeCalls
            Console.WriteLine("Native " & counted.Key.ToString() & " called " & counted.Value & " times")
        Next
        For Each element In UI.Drawn
            Dim text = TryCast(element, UIText)
            Console.WriteLine("Drawn " & element.GetType().Name & If(text Is Nothing, "", " """ & text.Caption & """") & " at " & element.Position.ToString() & ", colour " & element.Color.ToString())
        Next
    End Sub

    Private Function Describe(entity As Entity) As String
        Return "#" & entity.Handle & " " & entity.Model.ToString() & " at " & entity.Position.ToString() & ", " & entity.Position.DistanceTo(Game.Player.Character.Position).ToString("0.0") & " m away, " & If(entity.IsPersistent, "persistent", "not persistent") & ", " & If(entity.IsVisible, "visible", "hidden") & ", " & If(entity.IsAlive, "alive", "dead")
    End Function
End Module
