' Stand-in for the game's script API: an in-memory world on flat ground. It keeps the entities that
' scripts create and the state that their calls change; there is no physics, AI or rendering.
Imports GTA.Math

Namespace GTA
    Public Enum Weather
        ExtraSunny
        Clear
        Clouds
        Smog
        Foggy
        Overcast
        Raining
        ThunderStorm
        Neutral
        Snowing
        Blizzard
        Snowlight
        Christmas
    End Enum

    Public Enum Relationship
        Companion
        Hate
    End Enum

    ''' <summary>
    ''' Members are numbered 0 upward, while the library's WeaponHash members carry the game's hash
    ''' values. A weapon number taken from the game or an ini file names another weapon here, or
    ''' none.
    ''' </summary>
    Public Enum WeaponHash As UInteger
        Unarmed
        CombatPistol
        APPistol
        Pistol50
        SNSPistol
        VintagePistol
        AssaultSMG
        PumpShotgun
        SawnOffShotgun
        AssaultShotgun
        AdvancedRifle
        SpecialCarbine
        SniperRifle
        MG
    End Enum

    Public Enum WeaponComponentHash As UInteger
        AtArFlsh = 1
        AtPiFlsh
    End Enum

    Public Enum VehicleSeat
        Driver = -1
        Passenger = 0
        RightFront = 0
        LeftRear = 1
        RightRear = 2
    End Enum

    Public Enum VehicleDoor
        FrontLeftDoor
        FrontRightDoor
        BackLeftDoor
        BackRightDoor
        Hood
        Trunk
    End Enum

    Public Enum VehicleWindow
        FrontRightWindow
        BackRightWindow
    End Enum

    ''' <summary>A model by name. Names compare without regard to case, as the game's model hashes do.</summary>
    Public Structure Model
        Public ReadOnly Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Shared Widening Operator CType(name As String) As Model
            Return New Model(name)
        End Operator

        Public Shared Operator =(left As Model, right As Model) As Boolean
            Return String.Equals(left.Name, right.Name, StringComparison.OrdinalIgnoreCase)
        End Operator

        Public Shared Operator <>(left As Model, right As Model) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Structure

    Public NotInheritable Class World
        Public Shared ReadOnly Peds As New List(Of Ped)
        Public Shared ReadOnly Vehicles As New List(Of Vehicle)
        Public Shared ReadOnly Props As New List(Of Prop)
        ''' <summary>The relation of each ordered pair of relationship groups.</summary>
        Public Shared ReadOnly Relations As New Dictionary(Of Tuple(Of Integer, Integer), Relationship)
        ''' <summary>How often each native was called.</summary>
        Public Shared ReadOnly NativeCalls As New Dictionary(Of Native.Hash, Integer)
        Public Shared ReadOnly LoadedAnimSets As New HashSet(Of String)
        Public Shared GroundHeight As Single
        Public Shared Blackout As Boolean
        Public Shared RadarShown As Boolean
        Public Shared MaxWantedLevel As Integer
        Public Shared Clock As TimeSpan
        Public Shared PedDensity As Single
        Public Shared VehicleDensity As Single
        Public Shared ParkedVehicleDensity As Single
        Public Shared Property Weather As Weather
        ''' <summary>Whether a model loads in time; a create call with one that does not gives Nothing.</summary>
        Public Shared ModelLoads As Func(Of Model, Boolean)

        ''' <summary>A fresh world: the player alone, standing on the ground at the origin, at noon.</summary>
        Public Shared Sub Reset()
            Peds.Clear()
            Vehicles.Clear()
            Props.Clear()
            Relations.Clear()
            NativeCalls.Clear()
            LoadedAnimSets.Clear()
            UI.Notices.Clear()
            UI.Drawn.Clear()
            Game.HeldKeys.Clear()
            GroundHeight = 0
            Blackout = False
            RadarShown = True
            MaxWantedLevel = 5
            Clock = New TimeSpan(12, 0, 0)
            PedDensity = 1
            VehicleDensity = 1
            ParkedVehicleDensity = 1
            Weather = GTA.Weather.ExtraSunny
            ModelLoads = Function(model) True
            Game.Player = New Player()
            Dim character As New Ped("player", New Vector3(0, 0, 0))
            character.RelationshipGroup = AddRelationshipGroup("PLAYER")
            character.Group = Game.Player.Group
            Peds.Add(character)
            Game.Player.Character = character
        End Sub

        Public Shared Function GetAllPeds() As Ped()
            Return Peds.ToArray()
        End Function

        Public Shared Function GetAllVehicles() As Vehicle()
            Return Vehicles.ToArray()
        End Function

        Public Shared Function GetAllProps() As Prop()
            Return Props.ToArray()
        End Function

        Public Shared Function GetNearbyPeds(position As Vector3, radius As Single) As Ped()
            Return Peds.Where(Function(p) p.Position.DistanceTo(position) <= radius).ToArray()
        End Function

        ''' <summary>What a script creates stays persistent until it is marked as no longer needed.</summary>
        Public Shared Function CreatePed(model As Model, position As Vector3) As Ped
            If Not ModelLoads(model) Then Return Nothing
            Dim ped As New Ped(model, position) With {.IsPersistent = True}
            Peds.Add(ped)
            Return ped
        End Function

        Public Shared Function CreateRandomPed(position As Vector3) As Ped
            ' Every random ped gets the model name "random" here, where the game picks one of its
            ' own ped models.
            Return CreatePed("random", position)
        End Function

        Public Shared Function CreateVehicle(model As Model, position As Vector3) As Vehicle
            If Not ModelLoads(model) Then Return Nothing
            Dim vehicle As New Vehicle(model, position) With {.IsPersistent = True}
            Vehicles.Add(vehicle)
            Return vehicle
        End Function

        Public Shared Function CreateProp(model As Model, position As Vector3, dynamic As Boolean, placeOnGround As Boolean) As Prop
            If Not ModelLoads(model) Then Return Nothing
            ' The dynamic argument is ignored, and placing on the ground only sets Z to the one
            ' flat GroundHeight.
            If placeOnGround Then position.Z = GroundHeight
            Dim prop As New Prop(model, position) With {.IsPersistent = True}
            Props.Add(prop)
            Return prop
        End Function

        ''' <summary>A stable hash of the name, the same whatever the case of its letters.</summary>
        Public Shared Function AddRelationshipGroup(name As String) As Integer
            Dim hash As Long = 0
            For Each c In name.ToUpperInvariant()
                hash = (hash * 31 + AscW(c)) Mod Integer.MaxValue
            Next
            Return CInt(hash)
        End Function

        Public Shared Sub SetRelationshipBetweenGroups(relationship As Relationship, group1 As Integer, group2 As Integer)
            ' Only the ordered pair group1 to group2 is stored, while the library's call sets the
            ' relation both ways. The reverse pair stays unset until a second call swaps the
            ' groups.
            Relations(Tuple.Create(group1, group2)) = relationship
        End Sub

        Public Shared Sub ClearRelationshipBetweenGroups(relationship As Relationship, group1 As Integer, group2 As Integer)
            Dim current As Relationship
            If Relations.TryGetValue(Tuple.Create(group1, group2), current) AndAlso current = relationship Then
                Relations.Remove(Tuple.Create(group1, group2))
            End If
        End Sub

        Public Shared Sub SetBlackout(enable As Boolean)
            Blackout = enable
        End Sub

        Public Shared Function GetGroundHeight(position As Vector3) As Single
            ' The position is ignored: one height serves everywhere, where the game reads the
            ' terrain under the point.
            Return GroundHeight
        End Function

        Friend Shared Sub Remove(entity As Entity)
            Peds.Remove(TryCast(entity, Ped))
            Vehicles.Remove(TryCast(entity, Vehicle))
            Props.Remove(TryCast(entity, Prop))
        End Sub
    End Class
End Namespace
