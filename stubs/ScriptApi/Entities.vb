' Stand-in for the game's script API: the peds, vehicles and props of the in-memory world, with the
' state that scripts set and read back. Tasks are recorded, not carried out.
Imports GTA.Math

Namespace GTA
    Public MustInherit Class Entity
        Private Shared lastHandle As Integer
        Private deleted As Boolean
        Private ownPosition As Vector3
        Public ReadOnly Handle As Integer
        Public ReadOnly Model As Model
        Public Heading As Single
        Public IsVisible As Boolean = True
        Public IsPersistent As Boolean
        Public Health As Integer
        Public MaxHealth As Integer
        ''' <summary>Who has damaged this entity: the host's part or a test fills it.</summary>
        Public ReadOnly DamagedBy As New List(Of Entity)

        Protected Sub New(model As Model, position As Vector3, health As Integer)
            lastHandle += 1
            Handle = lastHandle
            Me.Model = model
            ownPosition = position
            Me.Health = health
            MaxHealth = health
        End Sub

        Public Overridable Property Position As Vector3
            Get
                Return ownPosition
            End Get
            Set(value As Vector3)
                ownPosition = value
            End Set
        End Property

        Public Property IsExplosionProof As Boolean
        Public Property IsFireProof As Boolean

        Public ReadOnly Property IsAlive As Boolean
            Get
                Return Health > 0
            End Get
        End Property

        Public ReadOnly Property IsDead As Boolean
            Get
                Return Not IsAlive
            End Get
        End Property

        Public ReadOnly Property HeightAboveGround As Single
            Get
                Return Position.Z - World.GroundHeight
            End Get
        End Property

        Public ReadOnly Property IsInAir As Boolean
            Get
                ' Only height decides: anything more than 1 m above the flat ground counts as in
                ' the air, e.g. a ped set at Z 1.5 with GroundHeight 0. The game asks whether the
                ' entity is airborne.
                Return HeightAboveGround > 1
            End Get
        End Property

        ''' <summary>Within 150 m of the player and no more than 45 degrees off the player's heading.</summary>
        Public ReadOnly Property IsOnScreen As Boolean
            Get
                Dim player = Game.Player.Character
                Dim distance = Position.DistanceTo(player.Position)
                Dim angle = player.Heading * System.Math.PI / 180
                Dim ahead = -System.Math.Sin(angle) * (Position.X - player.Position.X) + System.Math.Cos(angle) * (Position.Y - player.Position.Y)
                Return distance <= 150 AndAlso ahead >= distance * System.Math.Cos(System.Math.PI / 4)
            End Get
        End Property

        Public Function Exists() As Boolean
            Return Not deleted
        End Function

        Public Function HasBeenDamagedBy(entity As Entity) As Boolean
            Return DamagedBy.Contains(entity)
        End Function

        Public Sub MarkAsNoLongerNeeded()
            ' Only the flag changes. The entity stays in the world's lists for good, where the
            ' game may later clean it up.
            IsPersistent = False
        End Sub

        Public Sub Delete()
            deleted = True
            World.Remove(Me)
        End Sub

        Public Shared Operator =(left As Entity, right As Entity) As Boolean
            Return ReferenceEquals(left, right)
        End Operator

        Public Shared Operator <>(left As Entity, right As Entity) As Boolean
            Return Not ReferenceEquals(left, right)
        End Operator
    End Class

    Public Class Prop
        Inherits Entity

        Public Sub New(model As Model, position As Vector3)
            MyBase.New(model, position, 1000)
        End Sub
    End Class

    Public Class Ped
        Inherits Entity
        Public RelationshipGroup As Integer
        ''' <summary>The group that the ped belongs to or leads; 0 for none.</summary>
        Public Group As Integer
        Public IsEnemy As Boolean
        Public CanPlayGestures As Boolean = True
        Public IsPriorityTargetForEnemies As Boolean
        Public CanSwitchWeapons As Boolean = True
        Public AlwaysKeepTask As Boolean
        Public Accuracy As Integer
        Public MovementClipset As String
        ''' <summary>State that the host's part or a test sets.</summary>
        Public IsInWater As Boolean
        ''' <summary>The last task given, and its point, entity or radius.</summary>
        Public TaskName As String
        Public TaskTarget As Object
        Public ReadOnly Weapons As New WeaponCollection()
        Public ReadOnly Task As Tasks
        Private seatedIn As Vehicle

        Public Sub New(model As Model, position As Vector3)
            MyBase.New(model, position, 200)
            Task = New Tasks(Me)
        End Sub

        ''' <summary>A seated ped is where its vehicle is.</summary>
        Public Overrides Property Position As Vector3
            Get
                Return If(IsInVehicle(), seatedIn.Position, MyBase.Position)
            End Get
            Set(value As Vector3)
                MyBase.Position = value
            End Set
        End Property

        Public ReadOnly Property CurrentVehicle As Vehicle
            Get
                Return If(IsInVehicle(), seatedIn, Nothing)
            End Get
        End Property

        Public ReadOnly Property IsInGroup As Boolean
            Get
                Return Group <> 0
            End Get
        End Property

        Public ReadOnly Property IsIdle As Boolean
            Get
                Return TaskName Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsWalking As Boolean
            Get
                Return TaskName = "GoTo"
            End Get
        End Property

        Public ReadOnly Property IsInBoat As Boolean
            Get
                Return IsInVehicle() AndAlso seatedIn.IsBoat
            End Get
        End Property

        Public ReadOnly Property IsInHeli As Boolean
            Get
                Return IsInVehicle() AndAlso seatedIn.IsHelicopter
            End Get
        End Property

        Public ReadOnly Property IsInPlane As Boolean
            Get
                Return IsInVehicle() AndAlso seatedIn.IsPlane
            End Get
        End Property

        Public ReadOnly Property IsInFlyingVehicle As Boolean
            Get
                Return IsInHeli OrElse IsInPlane
            End Get
        End Property

        Public Function IsInVehicle() As Boolean
            Return seatedIn IsNot Nothing AndAlso seatedIn.Exists()
        End Function

        Public Sub SetIntoVehicle(vehicle As Vehicle, seat As VehicleSeat)
            ' The ped is not taken out of the Seats of any earlier vehicle, so GetPedOnSeat there
            ' still returns it. A ped already on this seat is overwritten but keeps pointing at
            ' this vehicle. In the game a ped sits in one vehicle at a time.
            seatedIn = vehicle
            vehicle.Seats(seat) = Me
        End Sub
    End Class

    Public Class Tasks
        Private ReadOnly ped As Ped

        Friend Sub New(ped As Ped)
            Me.ped = ped
        End Sub

        Private Sub Give(name As String, target As Object)
            ped.TaskName = name
            ped.TaskTarget = target
        End Sub

        Public Sub [GoTo](position As Vector3)
            Give("GoTo", position)
        End Sub

        Public Sub [GoTo](target As Entity)
            Give("GoTo", target)
        End Sub

        Public Sub FightAgainst(target As Ped)
            Give("FightAgainst", target)
        End Sub

        Public Sub FightAgainstHatedTargets(radius As Single)
            Give("FightAgainstHatedTargets", radius)
        End Sub

        Public Sub GuardCurrentPosition()
            Give("GuardCurrentPosition", ped.Position)
        End Sub

        Public Sub LeaveVehicle()
            Give("LeaveVehicle", ped.CurrentVehicle)
        End Sub

        Public Sub DriveTo(vehicle As Vehicle, target As Vector3, radius As Single, speed As Single, drivingStyle As Integer)
            ' Only the target is recorded. The vehicle, radius, speed and driving style are
            ' dropped.
            Give("DriveTo", target)
        End Sub
    End Class

    ''' <summary>The weapons that a ped holds, their ammo and components, and the selected one.</summary>
    Public Class WeaponCollection
        Public ReadOnly Ammo As New Dictionary(Of WeaponHash, Integer)
        Public ReadOnly Components As New Dictionary(Of WeaponHash, List(Of WeaponComponentHash))
        Public Current As WeaponHash = WeaponHash.Unarmed

        ''' <summary>
        ''' isAmmoLoaded is ignored here.
        ''' </summary>
        Public Sub Give(weapon As WeaponHash, ammo As Integer, equipNow As Boolean, isAmmoLoaded As Boolean)
            Dim held As Integer
            Me.Ammo.TryGetValue(weapon, held)
            Me.Ammo(weapon) = held + ammo
            If Not Components.ContainsKey(weapon) Then Components(weapon) = New List(Of WeaponComponentHash)
            If equipNow Then Current = weapon
        End Sub
    End Class

    Public Class Vehicle
        Inherits Entity
        Public EngineRunning As Boolean
        Public LightsOn As Boolean
        Public SirenActive As Boolean
        Public InteriorLightOn As Boolean
        Public Speed As Single
        Public EngineHealth As Single = 1000
        Public PetrolTankHealth As Single = 1000
        Public DirtLevel As Single
        ''' <summary>Set by SET_VEHICLE_UNDRIVEABLE.</summary>
        Public IsUndriveable As Boolean
        ''' <summary>The kind of vehicle: state that the host's part or a test sets.</summary>
        Public IsBoat As Boolean
        Public IsHelicopter As Boolean
        Public IsPlane As Boolean
        Public ReadOnly OpenDoors As New HashSet(Of VehicleDoor)
        Public ReadOnly BrokenDoors As New HashSet(Of VehicleDoor)
        Public ReadOnly SmashedWindows As New HashSet(Of VehicleWindow)
        Public ReadOnly Seats As New Dictionary(Of VehicleSeat, Ped)

        Public Sub New(model As Model, position As Vector3)
            MyBase.New(model, position, 1000)
        End Sub

        ''' <summary>The ground is flat and every spot of it lies on a street, so the vehicle stays where it is.</summary>
        Public Sub PlaceOnNextStreet()
        End Sub

        Public Sub PlaceOnGround()
            Position = New Vector3(Position.X, Position.Y, World.GroundHeight)
        End Sub

        Public Sub OpenDoor(door As VehicleDoor, loose As Boolean, instantly As Boolean)
            ' The loose and instantly arguments are ignored, and only the door's membership in
            ' OpenDoors changes.
            OpenDoors.Add(door)
        End Sub

        Public Sub BreakDoor(door As VehicleDoor)
            BrokenDoors.Add(door)
        End Sub

        Public Sub SmashWindow(window As VehicleWindow)
            SmashedWindows.Add(window)
        End Sub

        Public Function CreatePedOnSeat(seat As VehicleSeat, model As Model) As Ped
            Dim ped = World.CreatePed(model, Position)
            If ped IsNot Nothing Then ped.SetIntoVehicle(Me, seat)
            Return ped
        End Function

        Public Function CreateRandomPedOnSeat(seat As VehicleSeat) As Ped
            Dim ped = World.CreateRandomPed(Position)
            If ped IsNot Nothing Then ped.SetIntoVehicle(Me, seat)
            Return ped
        End Function

        Public Function GetPedOnSeat(seat As VehicleSeat) As Ped
            Dim ped As Ped = Nothing
            Seats.TryGetValue(seat, ped)
            Return ped
        End Function

        Public Sub Explode()
            ' Only this vehicle's Health and EngineHealth drop to 0. No explosion reaches nearby
            ' entities, as it would in the game.
            Health = 0
            EngineHealth = 0
        End Sub
    End Class
End Namespace
