<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The mod as the host's part creates it on a fresh stand-in world.</summary>
Public Module Helpers
    Public Const Infected As Integer = -1533126372

    Public Function NewHost() As ScriptHost
        Return New ScriptHost(GetType(L4LS).Assembly)
    End Function

    ''' <summary>A fresh world with every script switched on by the toggle key.</summary>
    Public Function Armed() As ScriptHost
        Dim host = NewHost()
        host.Press(Keys.O)
        Return host
    End Function

    Public Function Player() As Ped
        Return Game.Player.Character
    End Function

    ''' <summary>Raises the Tick of the one script of that class.</summary>
    Public Sub Tick(Of T As Script)(host As ScriptHost, Optional times As Integer = 1)
        For i = 1 To times
            host.Scripts.OfType(Of T)().Single().DoTick()
        Next
    End Sub

    ''' <summary>Ticks the script until the ped appears; fails after the given number of ticks.</summary>
    Public Function TickUntil(Of T As Script)(host As ScriptHost, found As Func(Of Ped, Boolean), Optional ticks As Integer = 5000) As Ped
        For i = 1 To ticks
            Tick(Of T)(host)
            Dim ped = World.Peds.FirstOrDefault(found)
            If ped IsNot Nothing Then Return ped
        Next
        Throw New Xunit.Sdk.XunitException("no such ped appeared")
    End Function

    ''' <summary>Opens the menu with the menu key; entries are then picked with SelectEntry.</summary>
    Public Sub OpenMenu(host As ScriptHost)
        host.Press(Keys.I)
    End Sub

    ''' <summary>Moves the highlight to the entry (1 to 17) from wherever it is and presses select.</summary>
    Public Sub SelectEntry(host As ScriptHost, entry As Integer)
        For i = 1 To 16
            host.Press(Keys.NumPad8)
        Next
        For i = 2 To entry
            host.Press(Keys.NumPad2)
        Next
        host.Press(Keys.NumPad5)
    End Sub

    ''' <summary>Opens the menu and selects the entry, as a user switches a feature.</summary>
    Public Sub Toggle(host As ScriptHost, entry As Integer)
        OpenMenu(host)
        SelectEntry(host, entry)
    End Sub

    Public Function Spawn(model As String, x As Single, y As Single, Optional z As Single = 0) As Ped
        Return World.CreatePed(model, New Vector3(x, y, z))
    End Function

    ''' <summary>Peds on foot other than the player; a crashing aircraft's crew is seated.</summary>
    ''' <summary>A ped, a vehicle, the four wreck props and a bench, which a cleanup keeps.</summary>
    Public Function Litter() As Prop
        Spawn("a_m_y_hiker_01", 5, 5)
        World.CreateVehicle("blista", New Vector3(10, 10, 0))
        For Each wreck In {"Prop_Rub_CarWreck_14", "Prop_Rub_CarWreck_12", "Prop_Rub_CarWreck_9", "Prop_Rub_CarWreck_3"}
            World.CreateProp(wreck, New Vector3(4, 4, 0), False, True)
        Next
        Return World.CreateProp("prop_bench_01a", New Vector3(3, 3, 0), False, True)
    End Function

    Public Sub AssertOnlyPlayerAndBenchLeft(bench As Prop)
        Assert.Equal({Player()}, World.Peds)
        Assert.Empty(World.Vehicles)
        Assert.Equal({bench}, World.Props)
    End Sub

    Public Function SpawnedPeds() As Ped()
        Return World.Peds.Where(Function(p) p <> Player() AndAlso Not p.IsInVehicle()).ToArray()
    End Function

    Public Function Relation(group1 As Integer, group2 As Integer) As Relationship?
        Dim found As Relationship
        If World.Relations.TryGetValue(Tuple.Create(group1, group2), found) Then Return found
        Return Nothing
    End Function
End Module
