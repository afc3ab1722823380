' Spawns soldier squads in ground vehicles and an armed helicopter around the player. It also
' turns landed aircraft into explosions surrounded by hostile slow-walking peds, and deletes
' distant soldiers, vehicles and wreck props. Two Tick handlers do the work about every 931 ms,
' and both stay idle until the toggle key flips son. The main tick first counts soldiers and
' vehicles across the world, and those counts decide whether it calls SpecOpsVehicles,
' MarineVehicleSpawn or BitingBird. Those methods crew their vehicles through SpecOpsGroups,
' Marines and HeliGunner. zombietraits puts the hostile peds in a relationship group hash that the
' helicopter crew is set to hate.
Imports System.Windows.Forms
Imports GTA
Imports GTA.Math
Imports GTA.Native



''' <summary>
''' Inheriting Script supplies the Interval property, the Tick and KeyDown events and the Settings
''' object used below.
''' </summary>
Public Class MarinesAndSpecOpsVehicles
    Inherits Script

    ''' <summary>
    ''' The constructor fills these shared flags from settings once. okspawn gates
    ''' RemovePropCars_Tick, and the other three each gate one spawn branch of the main tick.
    ''' </summary>
    Public Shared okspawn As Boolean = False
    Public Shared Marinesvehicles As Boolean = False
    Public Shared SOPSvehicles As Boolean = False
    Public Shared Heli As Boolean = False

    ''' <summary>
    ''' Compared with the count of living S_M_Y_BLACKOPS_01 peds. A new Mesa3 squad adds four of
    ''' them, so one may spawn only while the count is at most MaxOPS - 4.
    ''' </summary>
    Dim MaxOPS As Integer
    Dim SpecOPSHealth As Integer

    ''' <summary>
    ''' Master switch flipped by the key handler. It starts False, so nothing spawns or gets deleted
    ''' until the key is pressed once.
    ''' </summary>
    Dim son As Boolean = False
    Dim scripton As Keys
    ''' <summary>
    ''' Compared with the count of living S_M_Y_BLACKOPS_02 peds, which includes helicopter crews
    ''' because BitingBird seats that same model.
    ''' </summary>
    Dim MaxMarines As Integer
    Dim MarinesHealth As Integer
    Dim Traffic As Boolean
    ''' <summary>
    ''' Returns a value from min up to max - 1, because Random.Next excludes the upper bound. The
    ''' Static Random keeps one generator across calls, so calls made close together don't get the
    ''' same seed.
    ''' </summary>
    Private Function Ra(min As Integer, max As Integer) As Integer
        Static aa As New Random()
        Return aa.Next(min, max)
    End Function

    Public Sub New()
        ' Both tick handlers run about every 931 ms.
        Interval = 931
        ScriptSettings.Load("LSIv1.4.ini")

        ' Each value comes from the "Settings" section, and the second argument is used when the
        ' key is absent. For example, a missing "Marine Max" gives 10.
        scripton = Settings.GetValue(Of Keys)("Settings",
                                               "Toggle Script", Keys.O)
        MaxMarines = Settings.GetValue(Of Integer)("Settings",
                                             "Marine Max", 10)
        MarinesHealth = Settings.GetValue(Of Integer)("Settings",
                                             "Marines Health", 175)
        MaxOPS = Settings.GetValue(Of Integer)("Settings",
                                             "Special OPS Soldier Max", 10)
        SpecOPSHealth = Settings.GetValue(Of Integer)("Settings",
                                             "Special OPS Health", 175)
        okspawn = Settings.GetValue(Of Boolean)("Settings", "Toggle Broken Traffic", False)
        Marinesvehicles = Settings.GetValue(Of Boolean)("Settings", "Marine Transports", False)
        SOPSvehicles = Settings.GetValue(Of Boolean)("Settings", "Special Ops Transports", False)
        Heli = Settings.GetValue(Of Boolean)("Settings", "Helicopter Assist", False)
    End Sub
    ''' <summary>
    ''' Runs in three steps: a pass over peds to count and clean soldiers, a pass over vehicles to
    ''' clean, count and wreck aircraft, and then spawning based on those counts.
    ''' </summary>
    Public Sub MarineAndSOPSVehicles_Tick(sender As Object, e As EventArgs) Handles Me.Tick
        If son Then

            Dim valkyries = 0
            Dim ops1 = 0
            Dim op2 As Integer
            Dim slots As Integer
            Dim rand3 As Integer
            Dim rand2 As Single
            Dim ops As String
            Dim mesas = 0
            Dim spawns As Vector3
            Dim marinetrucks = 0

            ' While the player is in water, in a boat or flying, the whole tick is skipped, so
            ' nothing is counted, deleted or spawned.
            If GTA.Game.Player.Character.IsInWater _
          OrElse GTA.Game.Player.Character.IsInBoat _
          OrElse GTA.Game.Player.Character.IsInFlyingVehicle Then
                Return
            End If

            ' One spawn point is chosen per tick and shared by both ground squads. Around(94)
            ' offsets the player position by 94 units; PlaceOnNextStreet later moves the vehicle
            ' onto a road.
            spawns = GTA.Game.Player.Character.Position.Around(94)

            For Each ped As Ped In World.GetAllPeds()
                If Not ped.Exists() Then
                    Continue For
                End If
                If (ped Is Nothing) Then
                    Continue For
                End If
                ' Counting happens before the deletion below, so a soldier deleted later in this
                ' pass still counts toward this tick's limits.
                If ped.Exists() AndAlso (Not ped Is Nothing) _
                AndAlso ped.Model = "S_M_Y_BLACKOPS_01" AndAlso ped.IsAlive() Then
                    ops1 += 1
                End If
                If ped.Exists() AndAlso (Not ped Is Nothing) _
                AndAlso ped.Model = "S_M_Y_BLACKOPS_02" AndAlso ped.IsAlive() Then
                    op2 += 1
                End If

                ' Soldiers of either model on foot and at least 100 units from the player are
                ' deleted. Those still in a vehicle are kept, so a crew driving in from afar
                ' survives.
                If ((ped.Exists() AndAlso
                       ped IsNot Nothing) _
                       AndAlso (ped.Model = "S_M_Y_BLACKOPS_01") _
                       AndAlso (ped.IsAlive()) _
                           AndAlso ped.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 100 _
                           AndAlso Not ped.IsInVehicle()) _
                   Or ((ped.Model = "S_M_Y_BLACKOPS_02") _
                       AndAlso (ped.IsAlive()) _
                           AndAlso ped.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 100 _
                           AndAlso Not ped.IsInVehicle()) _
                           Then

                    ped.MarkAsNoLongerNeeded()
                    ped.Delete()

                End If


                ' A soldier in a vehicle within 12 units of the player is told to get out, so
                ' crews dismount once they reach the player.
                If ((ped.Exists() AndAlso
                       ped IsNot Nothing) _
                       AndAlso (ped.IsInVehicle()) _
                           AndAlso ped.Position.DistanceTo(GTA.Game.Player.Character.Position) <= 12 _
                           AndAlso (ped.Model = "S_M_Y_BLACKOPS_01")) _
                   Or ((ped.IsInVehicle()) _
                       AndAlso ped.Position.DistanceTo(GTA.Game.Player.Character.Position) <= 12 _
                           AndAlso (ped.Model = "S_M_Y_BLACKOPS_02")) Then

                    ped.Task.LeaveVehicle()

                End If


            Next

            ' Yields briefly to the game between the ped pass and the vehicle pass.
            Script.Wait(15)
            For Each vehicle As Vehicle In World.GetAllVehicles()

                If Not vehicle.Exists() Then
                    Continue For
                End If
                If (vehicle Is Nothing) Then
                    Continue For
                End If

                ' Any vehicle at least 120 units away is deleted, including ordinary traffic and
                ' spawned transports. Shamal, maverick and velum are exempt, so they can reach the
                ' landing check below.
                If vehicle.Exists() _
                AndAlso (Not vehicle Is Nothing) _
                AndAlso vehicle.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 120 _
                AndAlso Not vehicle.Model = "Shamal" _
                AndAlso Not vehicle.Model = "maverick" _
                AndAlso Not vehicle.Model = "velum" Then

                    vehicle.MarkAsNoLongerNeeded()
                    vehicle.Delete()

                End If

                ' These counts run after the deletion, and each requires Exists. A Barracks 130
                ' units away is therefore deleted and not counted.
                If vehicle.Exists() _
                AndAlso (Not vehicle Is Nothing) _
                AndAlso vehicle.Model = "Mesa3" Then
                    mesas += 1
                End If

                If vehicle.Exists() _
                AndAlso (Not vehicle Is Nothing) _
                AndAlso vehicle.Model = "Barracks" Then                    'Marine Vehicle
                    marinetrucks += 1
                End If
                If vehicle.Exists() _
                AndAlso (Not vehicle Is Nothing) _
                AndAlso vehicle.Model = "Crusader" Then                    'Marine Vehicle
                    marinetrucks += 1
                End If


                If vehicle.Exists() _
                AndAlso (Not vehicle Is Nothing) _
                AndAlso vehicle.Model = "Valkyrie" Then
                    valkyries += 1
                End If


                ' Matches a living, persistent Shamal, maverick or velum no more than 4 units
                ' above ground, which means it has landed or is about to.
                If (vehicle.Exists() AndAlso
                           vehicle IsNot Nothing _
                           AndAlso vehicle.Model = "Shamal" AndAlso
                           vehicle.IsPersistent _
                           AndAlso vehicle.IsAlive _
                           AndAlso vehicle.HeightAboveGround >= 0 _
                           AndAlso vehicle.HeightAboveGround <= 4) _
                   Or (vehicle.Model = "maverick" AndAlso
                           vehicle.IsPersistent _
                           AndAlso vehicle.IsAlive _
                           AndAlso vehicle.HeightAboveGround >= 0 _
                           AndAlso vehicle.HeightAboveGround <= 4) _
                   Or (vehicle.Model = "velum" AndAlso
                           vehicle.IsPersistent _
                           AndAlso vehicle.IsAlive _
                           AndAlso vehicle.HeightAboveGround >= 0 _
                           AndAlso vehicle.HeightAboveGround <= 4) Then

                    ' Each landed aircraft gets four hostile peds created around it before it
                    ' explodes.
                    vehicle.EngineHealth -= 12

                    ' CreateRandomPed can return Nothing, so each ped is set up only if it was
                    ' created and exists.
                    Dim random_ped3 = World.CreateRandomPed(vehicle.Position.Around(3))
                    If (Not random_ped3 Is Nothing) AndAlso random_ped3.Exists() Then
                        Native.Function.Call(Hash.SET_BLOCKING_OF_NON_TEMPORARY_EVENTS, random_ped3, True)
                        zombietraits(random_ped3)
                        random_ped3.IsExplosionProof() = True
                        random_ped3.IsFireProof() = True
                    End If


                    Dim random_ped4 = World.CreateRandomPed(vehicle.Position.Around(3))
                    If (Not random_ped4 Is Nothing) AndAlso random_ped4.Exists() Then
                        Native.Function.Call(Hash.SET_BLOCKING_OF_NON_TEMPORARY_EVENTS, random_ped4, True)
                        zombietraits(random_ped4)
                        random_ped4.IsExplosionProof() = True
                        random_ped4.IsFireProof() = True
                    End If

                    Dim random_ped5 = World.CreateRandomPed(vehicle.Position.Around(3))
                    If (Not random_ped5 Is Nothing) AndAlso random_ped5.Exists() Then
                        Native.Function.Call(Hash.SET_BLOCKING_OF_NON_TEMPORARY_EVENTS, random_ped5, True)
                        zombietraits(random_ped5)
                        random_ped5.IsExplosionProof() = True
                        random_ped5.IsFireProof() = True
                    End If

                    Dim random_ped6 = World.CreateRandomPed(vehicle.Position.Around(3))
                    If (Not random_ped6 Is Nothing) AndAlso random_ped6.Exists() Then
                        Native.Function.Call(Hash.SET_BLOCKING_OF_NON_TEMPORARY_EVENTS, random_ped6, True)
                        zombietraits(random_ped6)
                        random_ped6.IsExplosionProof() = True
                        random_ped6.IsFireProof() = True
                    End If

                    ' Explode runs after a 5 ms wait. Once it has exploded the aircraft is no
                    ' longer alive, so the landing check above can't fire for it again on a later
                    ' tick.
                    Native.Function.Call(CType(4071836030646819540UL, Hash), vehicle, False)
                    Script.Wait(5)
                    vehicle.Explode()

                End If


            Next

            ' Total transports and helicopters in the world. Example: 3 Mesa3, 2 Barracks and 1
            ' Valkyrie give 6, which still allows a spawn, while 7 blocks both ground squads.
            slots = mesas + marinetrucks + valkyries

            If SOPSvehicles Then
                ' Ra(0, 1) can only return 0, so this squad is limited by the count and slot
                ' checks alone.
                rand3 = Ra(0, 1)
                ' With the default MaxOPS of 10, a squad spawns only while at most 6
                ' S_M_Y_BLACKOPS_01 are alive.
                If ops1 <= MaxOPS - 4 AndAlso rand3 = 0 AndAlso slots <= 6 Then
                    Dim Ops1_ = World.CreateVehicle("Mesa3", spawns)
                    ' The vehicle is tested at its raw spawn point, before SpecOpsVehicles moves
                    ' it to a street. If it lands within 85 units and on screen, it is removed so
                    ' it doesn't appear in view.
                    If Ops1_ IsNot Nothing AndAlso Ops1_.Exists() _
                    AndAlso Ops1_.Position.DistanceTo(GTA.Game.Player.Character.Position) <= 85 _
                    AndAlso Ops1_.IsOnScreen Then

                        Ops1_.MarkAsNoLongerNeeded()
                        Ops1_.Delete()
                    End If

                    ' Only a vehicle at least 85 units away gets a crew. One closer than 85 but
                    ' off screen fails both tests and stays as an empty, non-persistent vehicle.
                    If Ops1_ IsNot Nothing AndAlso Ops1_.Exists() _
                AndAlso Ops1_.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 85 Then

                        SpecOpsVehicles(Ops1_)
                    End If

                End If
            End If
            Script.Wait(10)
            ' op2 counts S_M_Y_BLACKOPS_02 peds, the model used for marine crews and helicopter
            ' crews alike.
            If Marinesvehicles AndAlso op2 <= MaxMarines - 4 AndAlso slots <= 6 Then
                Script.Wait(10)
                ' Ra(0, 4) yields 0 to 3. Values 0, 1 and 3 pick Barracks and 2 picks Crusader, a
                ' three-to-one split.
                rand2 = Ra(0, 4)

                If rand2 = 0 Then
                    ops = "Barracks"

                End If

                If rand2 = 1 Then
                    ops = "Barracks"

                End If
                If rand2 = 2 Then
                    ops = "Crusader"


                End If
                If rand2 = 3 Then
                    ops = "Barracks"


                End If
                If rand2 = 4 Then
                    ops = "Barracks"

                End If
                If rand2 = 5 Then
                    ops = "Crusader"


                End If


                Dim SOV = World.CreateVehicle(ops, spawns)

                ' This repeats the spawn-point rule of the special-ops branch: the vehicle is
                ' hidden and deleted when it would appear near the player on screen.
                If SOV IsNot Nothing AndAlso SOV.Exists() _
         AndAlso SOV.Position.DistanceTo(GTA.Game.Player.Character.Position) <= 85 _
         AndAlso SOV.IsOnScreen Then
                    SOV.IsVisible = False
                    SOV.MarkAsNoLongerNeeded()
                    SOV.Delete()
                End If

                If SOV IsNot Nothing AndAlso SOV.Exists() _
        AndAlso SOV.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 85 Then
                    MarineVehicleSpawn(SOV)
                End If
            End If

            ' A new helicopter is requested on every tick that finds no Valkyrie in the world, so
            ' at most one is usually alive at a time.
            If Heli AndAlso valkyries <= 0 Then
                BitingBird()
            End If


        End If
    End Sub

    ''' <summary>
    ''' The caller must pass an existing vehicle. The vehicle is made persistent, moved onto a road
    ''' and given a four-man S_M_Y_BLACKOPS_01 crew whose driver heads for the player.
    ''' </summary>
    Public Sub SpecOpsVehicles(vehicle As Vehicle)
        vehicle.IsPersistent = True
        ' Placement runs before any crew is seated, so the peds are created where the vehicle ends
        ' up.
        vehicle.PlaceOnNextStreet()
        vehicle.PlaceOnGround()
        vehicle.LightsOn = True
        vehicle.EngineRunning = True
        vehicle.CreatePedOnSeat(VehicleSeat.Driver, "S_M_Y_BLACKOPS_01")
        Dim ped = vehicle.GetPedOnSeat(VehicleSeat.Driver)

        If ped.Exists() Then
            ' The target is the player's position at spawn time and is not updated. The ped-loop
            ' rule in the main tick makes the crew get out once they are within 12 units.
            ped.Task.DriveTo(vehicle, GTA.Game.Player.Character.Position, 20, 20, 2883621)

            Native.Function.Call(Hash.SET_PED_RELATIONSHIP_GROUP_HASH, ped, -472287501)

            ped.Weapons.Give(WeaponHash.SpecialCarbine, 2000, True, True)
            ped.MaxHealth = SpecOPSHealth
            ped.Health = SpecOPSHealth

            ' The driver and the player's group are set as companions in both directions, so
            ' neither side attacks the other.
            Dim Relationshipgroup = World.AddRelationshipGroup("sops")
            ped.RelationshipGroup = Relationshipgroup
            World.SetRelationshipBetweenGroups(Relationship.Companion, Relationshipgroup, GTA.Game.Player.Character.RelationshipGroup)
            World.SetRelationshipBetweenGroups(Relationship.Companion, GTA.Game.Player.Character.RelationshipGroup, Relationshipgroup)

        End If
        ' The other three seats go through SpecOpsGroups, which checks that the ped exists before
        ' touching it. The driver is set up inline instead.
        vehicle.CreatePedOnSeat(VehicleSeat.RightFront, "S_M_Y_BLACKOPS_01")
        ped = vehicle.GetPedOnSeat(VehicleSeat.RightFront)

        SpecOpsGroups(ped)

        vehicle.CreatePedOnSeat(VehicleSeat.LeftRear, "S_M_Y_BLACKOPS_01")
        ped = vehicle.GetPedOnSeat(VehicleSeat.LeftRear)

        SpecOpsGroups(ped)

        vehicle.CreatePedOnSeat(VehicleSeat.RightRear, "S_M_Y_BLACKOPS_01")
        ped = vehicle.GetPedOnSeat(VehicleSeat.RightRear)

        SpecOpsGroups(ped)

    End Sub

    ''' <summary>
    ''' Works like SpecOpsVehicles but seats S_M_Y_BLACKOPS_02 peds, and every seat, the driver
    ''' included, is armed by Marines with MarinesHealth.
    ''' </summary>
    Public Sub MarineVehicleSpawn(vehicle As Vehicle)
        vehicle.IsPersistent = True
        vehicle.PlaceOnNextStreet()
        vehicle.PlaceOnGround()
        vehicle.LightsOn = True
        vehicle.EngineRunning = True
        vehicle.CreatePedOnSeat(VehicleSeat.Driver, "S_M_Y_BLACKOPS_02")
        Dim ped = vehicle.GetPedOnSeat(VehicleSeat.Driver)

        If ped.Exists() Then
            ped.Task.DriveTo(vehicle, GTA.Game.Player.Character.Position, 20, 20, 2883621)
            ' Marines runs before health is set here, so for the driver this MaxHealth and Health
            ' assignment is the last one made.
            Marines(ped)
            ped.MaxHealth = MarinesHealth
            ped.Health = MarinesHealth

            Dim Relationshipgroup = World.AddRelationshipGroup("sops")
            ped.RelationshipGroup = Relationshipgroup
            World.SetRelationshipBetweenGroups(Relationship.Companion, Relationshipgroup, GTA.Game.Player.Character.RelationshipGroup)
            World.SetRelationshipBetweenGroups(Relationship.Companion, GTA.Game.Player.Character.RelationshipGroup, Relationshipgroup)
        End If
        vehicle.CreatePedOnSeat(VehicleSeat.RightFront, "S_M_Y_BLACKOPS_02")
        ped = vehicle.GetPedOnSeat(VehicleSeat.RightFront)

        Marines(ped)

        vehicle.CreatePedOnSeat(VehicleSeat.LeftRear, "S_M_Y_BLACKOPS_02")
        ped = vehicle.GetPedOnSeat(VehicleSeat.LeftRear)
        Marines(ped)

        vehicle.CreatePedOnSeat(VehicleSeat.RightRear, "S_M_Y_BLACKOPS_02")
        ped = vehicle.GetPedOnSeat(VehicleSeat.RightRear)
        Marines(ped)

    End Sub

    ''' <summary>
    ''' Creates a Valkyrie above the player, crewed by four S_M_Y_BLACKOPS_02. The driver flies a
    ''' heli mission to the player while the three others fight as gunners.
    ''' </summary>
    Public Sub BitingBird()
        Dim playerpos = GTA.Game.Player.Character.Position
        Dim X = playerpos.X
        Dim Y = playerpos.Y
        Dim Z = playerpos.Z
        ' The spawn point is offset from the player. Example: a player at (100, 200, 30) gives
        ' (110, 200, 85).
        X += 10
        Z += 55
        Dim spot = New Vector3(X, Y, Z)
        ' The same player check as at the top of the tick, repeated here so a direct call also
        ' skips when the player is in water, a boat or the air.
        If GTA.Game.Player.Character.IsInWater _
                  OrElse GTA.Game.Player.Character.IsInBoat _
                  OrElse GTA.Game.Player.Character.IsInFlyingVehicle Then
            Return
        End If

        Dim hvalkyrie = World.CreateVehicle("Valkyrie", spot)

        If hvalkyrie IsNot Nothing AndAlso hvalkyrie.Exists() Then

            ' Persistence keeps the helicopter from being cleaned up by the game while it
            ' approaches.
            hvalkyrie.IsPersistent = True
            hvalkyrie.EngineRunning = True
            hvalkyrie.LightsOn = True
            Native.Function.Call(CType(11635127903352186381UL, Hash), hvalkyrie)

            ' All four seats are filled before any ped is read back, so each GetPedOnSeat below
            ' refers to a seated crew member.
            hvalkyrie.CreatePedOnSeat(VehicleSeat.Driver, "S_M_Y_BLACKOPS_02")
            hvalkyrie.CreatePedOnSeat(VehicleSeat.Passenger, "S_M_Y_BLACKOPS_02")
            hvalkyrie.CreatePedOnSeat(VehicleSeat.LeftRear, "S_M_Y_BLACKOPS_02")
            hvalkyrie.CreatePedOnSeat(VehicleSeat.RightRear, "S_M_Y_BLACKOPS_02")
            Dim ped As Ped = hvalkyrie.GetPedOnSeat(VehicleSeat.Driver)

            ped.Accuracy = 100
            ped.IsPersistent = True

            If ped.Exists() AndAlso ped IsNot Nothing Then

                Native.Function.Call(Hash.SET_PED_SHOOT_RATE, ped, 999)
                ' Gives the driver a heli mission toward the player's current coordinates. The
                ' literal-hash call after it passes the player as a target along with numeric
                ' flight parameters.
                Native.Function.Call(Hash.TASK_HELI_MISSION, ped, hvalkyrie, 0, 0, GTA.Game.Player.Character.Position.X, GTA.Game.Player.Character.Position.Y, GTA.Game.Player.Character.Position.Z, 4, 30.0F, 50.0F, -1.0F, 100, 0)
                'Heli Mission                                                                                                                                            
                Native.Function.Call(CType(2164475639359274268UL, Hash), ped, hvalkyrie, GTA.Game.Player.Character, 12.0, 0, 20.0F, 16, 1 << 12)
                ped.AlwaysKeepTask = True

                ' This group hates -1533126372 both ways. zombietraits assigns that same hash to
                ' the peds it spawns, so the pilot treats them as enemies.
                Dim Relationshipgroup As Integer = World.AddRelationshipGroup("sops")
                ped.RelationshipGroup = Relationshipgroup
                World.SetRelationshipBetweenGroups(Relationship.Hate, Relationshipgroup, -1533126372)
                World.SetRelationshipBetweenGroups(Relationship.Hate, -1533126372, Relationshipgroup)

                ' The rear and passenger gunners each get a high shoot rate, fight hated targets
                ' within 40 units, and are then set up by HeliGunner.
                ped = hvalkyrie.GetPedOnSeat(VehicleSeat.RightRear)

                Native.Function.Call(Hash.SET_PED_SHOOT_RATE, ped, 999)
                ped.Task.FightAgainstHatedTargets(40)

                HeliGunner(ped)

                ped = hvalkyrie.GetPedOnSeat(VehicleSeat.LeftRear)
                Native.Function.Call(Hash.SET_PED_SHOOT_RATE, ped, 999)
                ped.Task.FightAgainstHatedTargets(40)
                HeliGunner(ped)

                ped = hvalkyrie.GetPedOnSeat(VehicleSeat.Passenger)
                Native.Function.Call(Hash.SET_PED_SHOOT_RATE, ped, 999)
                ped.Task.FightAgainstHatedTargets(40)
                HeliGunner(ped)

            End If

        End If

    End Sub
    ''' <summary>
    ''' Gives a gunner an MG and MarinesHealth. It puts the gunner in the "sops" group, which is
    ''' friendly with the player and hostile both ways with the -1533126372 group.
    ''' </summary>
    Public Sub HeliGunner(ped As Ped)

        If ped.Exists() AndAlso ped IsNot Nothing Then

            ' The native call and the RelationshipGroup assignment below both set the ped's group;
            ' the last one made is the "sops" group.
            Native.Function.Call(Hash.SET_PED_RELATIONSHIP_GROUP_HASH, ped, -472287501)

            ped.Weapons.Give(WeaponHash.MG, 2000, True, True)

            ped.CanSwitchWeapons = True
            ped.Health = MarinesHealth
            ped.MaxHealth = MarinesHealth
            Dim Relationshipgroup As Integer = World.AddRelationshipGroup("sops")
            ped.RelationshipGroup = Relationshipgroup
            World.SetRelationshipBetweenGroups(Relationship.Companion, Relationshipgroup, GTA.Game.Player.Character.RelationshipGroup)
            World.SetRelationshipBetweenGroups(Relationship.Companion, GTA.Game.Player.Character.RelationshipGroup, Relationshipgroup)
            World.SetRelationshipBetweenGroups(Relationship.Hate, Relationshipgroup, -1533126372)
            World.SetRelationshipBetweenGroups(Relationship.Hate, -1533126372, Relationshipgroup)

        End If
    End Sub


    ''' <summary>
    ''' Arms one special-ops crew member with a random weapon, sets SpecOPSHealth and makes the
    ''' "sops" group companions with the player.
    ''' </summary>
    Public Sub SpecOpsGroups(ped As Ped)

        Dim rand1 As Integer

        ' Ra(0, 4) yields 0 to 3, so one of the first four weapon hashes is picked with equal
        ' chance.
        rand1 = Ra(0, 4)
        Dim pedweapons As Native.Hash = 0

        If rand1 = 0 Then
            pedweapons = 100416529L
        End If
        If rand1 = 1 Then
            pedweapons = 2937143193L
        End If
        If rand1 = 2 Then
            pedweapons = 4024951519L
        End If
        If rand1 = 3 Then
            pedweapons = 3800352039L
        End If
        If rand1 = 4 Then
            pedweapons = 3231910285L
        End If

        If ped.Exists() AndAlso ped IsNot Nothing Then

            Dim rand3 As Integer
            Native.Function.Call(Hash.SET_PED_RELATIONSHIP_GROUP_HASH, ped, -472287501)

            ' Give is called with equip set, so the weapon read back by GET_SELECTED_PED_WEAPON
            ' below is normally this one.
            ped.Weapons.Give(pedweapons, 2000, True, True)

            ped.CanSwitchWeapons = True
            ped.Health = SpecOPSHealth
            ped.MaxHealth = SpecOPSHealth
            Dim Relationshipgroup = World.AddRelationshipGroup("sops")
            ped.RelationshipGroup = Relationshipgroup
            World.SetRelationshipBetweenGroups(Relationship.Companion, Relationshipgroup, GTA.Game.Player.Character.RelationshipGroup)
            World.SetRelationshipBetweenGroups(Relationship.Companion, GTA.Game.Player.Character.RelationshipGroup, Relationshipgroup)

            ' Only a roll of 3 adds the two weapon components, about one ped in four.
            rand3 = Ra(0, 4)

            If rand3 = 3 Then
                Dim heldweapon = Native.Function.Call(Of Integer)(Hash.GET_SELECTED_PED_WEAPON, ped)
                ' Each component is attached only while the ped is alive.
                If ped.IsAlive Then

                    Native.Function.Call(Hash.GIVE_WEAPON_COMPONENT_TO_PED, ped, heldweapon, 2076495324)
                End If
                If ped.IsAlive Then

                    Native.Function.Call(Hash.GIVE_WEAPON_COMPONENT_TO_PED, ped, heldweapon, 899381934)
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Arms a marine crew member like SpecOpsGroups does, but also raises the shoot rate and uses
    ''' MarinesHealth. Its one-in-four component roll succeeds on 2 instead of 3.
    ''' </summary>
    Public Sub Marines(ped As Ped)

        Dim rand1 As Integer

        rand1 = Ra(0, 4)
        Dim pedweapons As Native.Hash = 0

        If rand1 = 0 Then
            pedweapons = 100416529L
        End If
        If rand1 = 1 Then
            pedweapons = 2937143193L
        End If
        If rand1 = 2 Then
            pedweapons = 4024951519L
        End If
        If rand1 = 3 Then
            pedweapons = 3800352039L
        End If
        If rand1 = 4 Then
            pedweapons = 3231910285L
        End If

        If ped.Exists() AndAlso ped IsNot Nothing Then

            Native.Function.Call(Hash.SET_PED_SHOOT_RATE, ped, 999)
            ' The ped is checked again after the native call, and setup ends early if it no longer
            ' exists.
            If Not (ped.Exists() AndAlso ped IsNot Nothing) Then
                Return
            End If
            Native.Function.Call(Hash.SET_PED_RELATIONSHIP_GROUP_HASH, ped, -472287501)

            ped.Weapons.Give(pedweapons, 2000, True, True)

            ped.CanSwitchWeapons = True
            ped.MaxHealth = MarinesHealth
            ped.Health = MarinesHealth
            Dim Relationshipgroup = World.AddRelationshipGroup("sops")
            ped.RelationshipGroup = Relationshipgroup
            World.SetRelationshipBetweenGroups(Relationship.Companion, Relationshipgroup, GTA.Game.Player.Character.RelationshipGroup)
            World.SetRelationshipBetweenGroups(Relationship.Companion, GTA.Game.Player.Character.RelationshipGroup, Relationshipgroup)

            ' A roll of 2 out of 0 to 3 attaches both components to the weapon the ped is holding.
            Dim rand3 = Ra(0, 4)

            If rand3 = 2 Then
                Dim heldweapon = Native.Function.Call(Of Integer)(Hash.GET_SELECTED_PED_WEAPON, ped)
                If ped.IsAlive Then

                    Native.Function.Call(Hash.GIVE_WEAPON_COMPONENT_TO_PED, ped, heldweapon, 2076495324)
                End If
                If ped.IsAlive Then

                    Native.Function.Call(Hash.GIVE_WEAPON_COMPONENT_TO_PED, ped, heldweapon, 899381934)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Turns a ped into a slow, hard-to-kill hostile that walks at the player. Setup runs only if
    ''' the ped exists.
    ''' </summary>
    Public Sub zombietraits(zombie As Ped)

        If zombie.Exists() AndAlso zombie IsNot Nothing Then

            ' This is the group hash that the helicopter crew and gunners are set to hate, which
            ' is how they pick these peds as targets.
            Native.Function.Call(Hash.SET_PED_RELATIONSHIP_GROUP_HASH, zombie, -1533126372)

            zombie.IsEnemy = True

            zombie.CanPlayGestures = False
            zombie.IsPriorityTargetForEnemies = True
            Native.Function.Call(Hash.DISABLE_PED_PAIN_AUDIO, zombie, True)
            Native.Function.Call(CType(11341426432931849171UL, Hash), zombie, True)

            Native.Function.Call(CType(17201007542980421583UL, Hash), zombie, True)
            ' Seeing and hearing ranges are kept short at 15 and 20, so these peds notice little
            ' beyond their path to the player.
            Native.Function.Call(Hash.SET_PED_SEEING_RANGE, zombie, 15)
            Native.Function.Call(Hash.SET_PED_HEARING_RANGE, zombie, 20)
            Native.Function.Call(CType(228920270337460295UL, Hash), zombie, 0.1)
            Native.Function.Call(CType(3814655488685170712UL, Hash), zombie)
            Native.Function.Call(CType(16384594378313898575UL, Hash), zombie, False)
            Native.Function.Call(CType(4106753751182965052UL, Hash), zombie, True)
            Native.Function.Call(CType(10234050815090880500UL, Hash), zombie, True)
            Native.Function.Call(CType(8621491691477485422UL, Hash), zombie, False)
            Native.Function.Call(CType(15717311443427161711UL, Hash), zombie, False)
            Native.Function.Call(CType(7744612924842995801UL, Hash), zombie, False)
            Native.Function.Call(CType(15521149076023895752UL, Hash), zombie, True)

            ' These 1300 points of health let each ped take many hits before dying.
            zombie.Health = 1300
            zombie.MaxHealth = 1300

            ' An unarmed ped that can't switch weapons attacks only with its hands.
            zombie.Weapons.Give(WeaponHash.Unarmed, 1000, True, True)
            zombie.CanSwitchWeapons = False
            Native.Function.Call(Hash.SET_BLOCKING_OF_NON_TEMPORARY_EVENTS, zombie, True)
            ' This group hates the player's group in both directions. The ped itself is not moved
            ' into it here.
            Dim relationshipGroupHandle As Integer = World.AddRelationshipGroup("HateUzeds")
            World.SetRelationshipBetweenGroups(Relationship.Hate, relationshipGroupHandle, GTA.Game.Player.Character.RelationshipGroup)
            World.SetRelationshipBetweenGroups(Relationship.Hate, GTA.Game.Player.Character.RelationshipGroup, relationshipGroupHandle)

            ' AlwaysKeepTask keeps the walk-to-player task from being dropped in favor of other
            ' reactions.
            zombie.Task.GoTo(GTA.Game.Player.Character)
            zombie.AlwaysKeepTask = True

            ' The anim set is checked right after the request with no wait. The drunk walk is
            ' applied only if the set is already in memory, so an early call may skip it.
            Native.Function.Call(Hash.REQUEST_ANIM_SET, "move_m@drunk@verydrunk", 5)

            If Native.Function.Call(Of Boolean)(Hash.HAS_ANIM_SET_LOADED, "move_m@drunk@verydrunk") Then
                Native.Function.Call(Hash.SET_PED_MOVEMENT_CLIPSET, zombie, "move_m@drunk@verydrunk", 5)
            End If

            Native.Function.Call(CType(5106960513763051839UL, Hash), zombie, "BigHitByVehicle", 0, 1.0F)

        End If

    End Sub

    ''' <summary>
    ''' Deletes four kinds of wreck props that are at least 105 units from the player. It runs only
    ''' while the script is on and "Toggle Broken Traffic" is set.
    ''' </summary>
    Public Sub RemovePropCars_Tick(sender As Object, e As EventArgs) Handles Me.Tick

        If son AndAlso okspawn Then
            For Each prop As Prop In World.GetAllProps()
                If Not prop.Exists() Then
                    Continue For
                End If
                If (prop Is Nothing) Then
                    Continue For
                End If
                ' Each prop is tested against all four models in turn. Exists is checked each
                ' time, so a prop deleted by an earlier test is skipped by the later ones.
                If prop.Exists() AndAlso (Not prop Is Nothing) AndAlso prop.Model = "Prop_Rub_CarWreck_14" AndAlso
                    prop.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 105 Then

                    prop.MarkAsNoLongerNeeded()
                    prop.Delete()

                End If

                ' Each prop waits at least 30 ms across these three waits. With 200 props, one
                ' pass takes at least 6 seconds.
                Script.Wait(10)
                If prop.Exists() AndAlso (Not prop Is Nothing) AndAlso prop.Model = "Prop_Rub_CarWreck_12" AndAlso
                    prop.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 105 Then

                    prop.MarkAsNoLongerNeeded()
                    prop.Delete()

                End If

                Script.Wait(10)
                If prop.Exists() AndAlso (Not prop Is Nothing) AndAlso prop.Model = "Prop_Rub_CarWreck_9" AndAlso
                    prop.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 105 Then

                    prop.MarkAsNoLongerNeeded()
                    prop.Delete()

                End If

                Script.Wait(10)
                If prop.Exists() AndAlso (Not prop Is Nothing) AndAlso prop.Model = "Prop_Rub_CarWreck_3" AndAlso
                    prop.Position.DistanceTo(GTA.Game.Player.Character.Position) >= 105 Then

                    prop.MarkAsNoLongerNeeded()
                    prop.Delete()

                End If
            Next
        End If
    End Sub
    ' Turns the script on or off. The default key is O.
    Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Any key other than the configured toggle is ignored. Each press of that key flips son,
        ' and both tick handlers read son.
        If e.KeyCode <> scripton Then
            Exit Sub
        End If

        son = Not son

    End Sub

End Class
