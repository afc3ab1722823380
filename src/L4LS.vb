' Runs a zombie-outbreak mode as a game script: a key toggles it on, and the Tick handler then
' does all the work. Each tick it walks every ped. It counts live persistent peds that are not in
' a group and not one of two black-ops models, and deletes persistent peds that are distant and
' idle, nearby and invisible, or dead and out of view. If that count is at or below the configured
' cap, it spawns up to four peds around a point offset from the player, and zombietraits turns
' each accepted ped hostile. About once in several hundred ticks CreateAPlane drops a damaged
' aircraft carrying four such peds. Turning the mode off deletes all non-player peds, all vehicles
' and four kinds of wreck prop.
Imports GTA
Imports System.Math
Imports System.Windows.Forms
Imports GTA.Math
Imports GTA.Native
Imports System
''' <summary>
''' As a GTA.Script subclass, the runtime raises Tick roughly every Interval milliseconds and
''' KeyDown for key presses; both handlers share the fields below.
''' </summary>
Public Class L4LS
    Inherits GTA.Script

    ''' <summary>
    ''' On/off flag flipped by the toggle key; Tick does nothing while it is False.
    ''' </summary>
    Dim son As Boolean = False
    ''' <summary>
    ''' Cap compared with the live count in Tick; spawning runs while the count is at or below it.
    ''' </summary>
    Dim zedpop As Integer
    ''' <summary>
    ''' Milliseconds between ticks; copied into Interval by the constructor.
    ''' </summary>
    Dim Zedspawnspeed As Integer
    ''' <summary>
    ''' Offset in world units, applied along X, Y or both, from the player to the spawn point.
    ''' </summary>
    Dim SpawnDistance As Integer
    ''' <summary>
    ''' Applied as both Health and MaxHealth to every ped passed to zombietraits.
    ''' </summary>
    Dim ZombieHealth As Integer
    Dim ZombieCount As Integer
    ''' <summary>
    ''' Key that flips son in ScriptOn_KeyDown.
    ''' </summary>
    Dim scripton As Keys



#Region "Initialize / Rnd Functn"
    ''' <summary>
    ''' Reads each option from the "Settings" section, falling back to the default shown when a key
    ''' is absent, e.g. 20 zombies and a 48-unit spawn distance.
    ''' </summary>
    Sub New()
        ScriptSettings.Load("LSIv1.4.ini")
        zedpop = Settings.GetValue(Of Integer)("Settings", "Max Zombies", 20)
        Zedspawnspeed = Settings.GetValue(Of Integer)("Settings", "Zombie Spawn Rate", 200)
        SpawnDistance = Settings.GetValue(Of Integer)("Settings", "Zombie Spawn Distance", 48)
        ZombieHealth = Settings.GetValue(Of Integer)("Settings", "Zombie Health", 250)
        scripton = Settings.GetValue(Of Keys)("Settings", "Toggle Script", Keys.O)
        ' Sets the tick period, e.g. 200 gives about five ticks a second before counting the waits
        ' inside Tick.
        Me.Interval = Zedspawnspeed
    End Sub

    ''' <summary>
    ''' Random.Next treats max as exclusive, so Ra(0, 8) returns 0 through 7 and Ra(1, 700) returns
    ''' 1 through 699.
    ''' </summary>
    Private Function Ra(min As Integer, max As Integer) As Integer
        ' Static keeps one Random for every call, so rapid successive calls do not restart from
        ' the same time-based seed.
        Static rolls As New Random
        Return rolls.Next(min, max)
    End Function

#End Region

#Region "Zed Creation"

    ''' <summary>
    ''' Runs once per Interval; the sequence is cleanup and counting over all peds, then one spawn
    ''' pass if under the cap.
    ''' </summary>
    Sub Zombies_Tick(sender As Object, e As EventArgs) Handles Me.Tick
        If son = True Then

            ' Ra(1, 700) gives 699 equally likely values and only 548 triggers a plane, roughly
            ' one tick in 699.
            Dim randomZed As Integer = Ra(1, 700)
            If randomZed = 548 Then
                CreateAPlane()
            End If
            ' Snapshot of the peds at this moment; peds can vanish during the waits below, so each
            ' one is re-checked with Exists.
            Dim peds = World.GetAllPeds()
            ' Counts peds toward the zedpop cap; only the rule on the next lines adds to it.
            Dim ZedOutLoop As Single
            Dim RdZed As String

            For Each ped As Ped In peds
                If ped.Exists = True Then
                    If ped Is Nothing Then Continue For
                    ' A ped counts if it is alive, persistent and not in a group, and is neither
                    ' black-ops model.
                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsAlive AndAlso ped.IsPersistent AndAlso Not ped.IsInGroup AndAlso Not ped.Model = "S_M_Y_BLACKOPS_02" AndAlso Not ped.Model = "S_M_Y_BLACKOPS_01" Then ZedOutLoop += 1
                    ' Only persistent peds are considered for deletion here, so ambient peds the
                    ' game manages itself are left alone.
                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent AndAlso Not ped = Game.Player.Character Then
                        If Not ped.IsOnScreen Then
                            If ped.Position.DistanceTo(Game.Player.Character.Position) >= 65 Then
                                ' Deletes an off-screen ped at least 65 units away if it is idle,
                                ' unless it is the BLACKOPS_01 model or in a flying vehicle, so
                                ' aircraft crews survive.
                                If ped.IsIdle AndAlso Not ped.Model = "S_M_Y_BLACKOPS_01" AndAlso Not ped.IsInFlyingVehicle Then ped.MarkAsNoLongerNeeded() : ped.Delete()
                            End If
                        End If
                    End If

                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent Then
                        If ped.Position.DistanceTo(Game.Player.Character.Position) <= 20 Then
                            ' Spawned peds are made invisible when created, so any persistent ped
                            ' still invisible within 20 units of the player is removed.
                            If Not ped.IsVisible Then
                                ped.MarkAsNoLongerNeeded()
                                ped.Delete()
                            End If
                        End If
                    End If

                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent AndAlso Not ped.IsAlive AndAlso Not ped = Game.Player.Character Then
                        If Not ped.IsOnScreen Then
                            ' Dead persistent peds are removed once off-screen and at least 28
                            ' units from the player.
                            If ped.Position.DistanceTo(Game.Player.Character.Position) >= 28 Then ped.MarkAsNoLongerNeeded() : ped.Delete()
                        End If
                    End If

                    ' Pauses 10 ms per ped, so a world holding 100 peds stretches this loop past
                    ' one second.
                    Script.Wait(10)
                End If
            Next

            ' Example: cap 20 and a count of 20 still passes, and this pass can add up to four,
            ' giving 24.
            If ZedOutLoop <= zedpop Then

                ' Ra(0, 34) returns 0 to 33; models listed twice, such as the methhead at 0 and
                ' 10, are picked twice as often.
                Dim rndzomb As Integer = Ra(0, 34)
                If rndzomb = 0 Then RdZed = "A_M_Y_methhead_01"
                If rndzomb = 1 Then RdZed = "A_F_O_Salton_01"
                If rndzomb = 2 Then RdZed = "S_M_Y_Dealer_01"
                If rndzomb = 3 Then RdZed = "A_F_Y_Juggalo_01"
                If rndzomb = 4 Then RdZed = "S_M_Y_AIRWORKER"
                If rndzomb = 5 Then RdZed = "S_M_Y_Marine_02"
                If rndzomb = 6 Then RdZed = "S_F_Y_Cop_01"
                If rndzomb = 7 Then RdZed = "A_F_Y_Juggalo_01"
                If rndzomb = 8 Then RdZed = "u_m_y_zombie_01"
                If rndzomb = 9 Then RdZed = "S_M_M_CIASec_01"
                If rndzomb = 10 Then RdZed = "A_M_Y_methhead_01"
                If rndzomb = 11 Then RdZed = "G_M_Y_famfor_01"
                If rndzomb = 12 Then RdZed = "A_F_M_KTown_01"
                If rndzomb = 13 Then RdZed = "A_F_Y_eastsa_03"
                If rndzomb = 14 Then RdZed = "A_M_M_GenFat_02"
                If rndzomb = 15 Then RdZed = "A_M_O_ACult_02"
                If rndzomb = 16 Then RdZed = "A_M_Y_ACult_01"
                If rndzomb = 17 Then RdZed = "S_M_M_Doctor_01"
                If rndzomb = 18 Then RdZed = "A_M_M_Soucent_04"
                If rndzomb = 19 Then RdZed = "S_M_M_Trucker_01"
                If rndzomb = 20 Then RdZed = "S_M_Y_AIRWORKER"
                If rndzomb = 21 Then RdZed = "S_M_Y_Cop_01"
                If rndzomb = 22 Then RdZed = "S_M_Y_Fireman_01"
                If rndzomb = 23 Then RdZed = "A_M_Y_Hiker_01"
                If rndzomb = 24 Then RdZed = "A_F_Y_Hiker_01"
                If rndzomb = 25 Then RdZed = "S_F_Y_Scrubs_01"
                If rndzomb = 26 Then RdZed = "S_M_M_Paramedic_01"
                If rndzomb = 27 Then RdZed = "a_m_m_malibu_01"
                If rndzomb = 28 Then RdZed = "S_M_M_Postal_01"
                If rndzomb = 29 Then RdZed = "S_M_Y_HWayCop_01"
                If rndzomb = 30 Then RdZed = "S_M_Y_Prisoner_01"
                If rndzomb = 31 Then RdZed = "S_M_M_Scientist_01"
                If rndzomb = 32 Then RdZed = "S_M_Y_Construct_02"
                If rndzomb = 33 Then RdZed = "S_M_Y_Factory_01"
                If rndzomb = 34 Then RdZed = "S_M_M_UPS_01"
                If rndzomb = 35 Then RdZed = "S_M_M_Trucker_01"

                ' Coordinates are stored as Integer, so the spawn point is rounded to whole units;
                ' Z stays at the player's height.
                Dim MyPosx As Integer = Game.Player.Character.Position.X
                Dim MyPosy As Integer = Game.Player.Character.Position.Y
                Dim MyPosz As Integer = Game.Player.Character.Position.Z
                Script.Wait(5)
                ' Ra(0, 8) picks 0 to 7, choosing an axis or diagonal offset; e.g. spot 1 with
                ' distance 48 puts the point at (x+48, y+48), about 67.9 units away.
                Dim ActualSpot As Integer = Ra(0, 8)
                If ActualSpot = 0 Then MyPosy = MyPosy - SpawnDistance
                If ActualSpot = 1 Then MyPosx = MyPosx + SpawnDistance : MyPosy = MyPosy + SpawnDistance
                If ActualSpot = 2 Then MyPosx = MyPosx - SpawnDistance : MyPosy = MyPosy - SpawnDistance
                If ActualSpot = 3 Then MyPosx = MyPosx - SpawnDistance : MyPosy = MyPosy + SpawnDistance
                If ActualSpot = 4 Then MyPosx = MyPosx + SpawnDistance : MyPosy = MyPosy - SpawnDistance
                If ActualSpot = 5 Then MyPosx = MyPosx + SpawnDistance
                If ActualSpot = 6 Then MyPosx = MyPosx - SpawnDistance
                If ActualSpot = 7 Then MyPosy = MyPosy + SpawnDistance
                If ActualSpot = 8 Then MyPosy = MyPosy - SpawnDistance

                Dim CanPed As Ped
                Dim ChopCheck As Integer
                ' CurrentVehicle may be Nothing on foot; the AndAlso below reads it only after
                ' IsInHeli is true.
                Dim VehDude As Vehicle = Game.Player.Character.CurrentVehicle
                ' ChopCheck is 1 only in a helicopter more than 5 units above ground.
                If Game.Player.Character.IsInHeli AndAlso VehDude.HeightAboveGround > 5 Then ChopCheck = 1 Else ChopCheck = 0
                Dim SwimCheck As Integer
                ' SwimCheck is 0 when the player is in water, a boat or a plane.
                If Game.Player.Character.IsInWater OrElse Game.Player.Character.IsInBoat OrElse Game.Player.Character.IsInPlane Then SwimCheck = 0 Else SwimCheck = 1
                ' Spawning is skipped in water, boats or planes, unless the player is in a
                ' helicopter more than 5 units up.
                If ChopCheck = 1 Or SwimCheck = 1 Then
                    ' First of up to four spawns; the other three use small fixed offsets from
                    ' this point.
                    CanPed = World.CreatePed(RdZed, New Vector3(MyPosx, MyPosy, MyPosz))
                    If Not CanPed Is Nothing AndAlso CanPed.Exists Then


                        ' Hidden on creation, which makes it subject to the invisible-ped removal
                        ' in the cleanup loop once within 20 units.
                        CanPed.IsVisible = False
                        World.GetGroundHeight(CanPed.Position)
                        ' AndAlso binds tighter than Or, so the ped is rejected if it stands 4.5
                        ' or more above ground or within 35 units of the player; a SpawnDistance
                        ' of 30 on an axis spot would reject the first ped every time.
                        If CanPed.Exists AndAlso CanPed IsNot Nothing AndAlso CanPed.HeightAboveGround >= 4.5 Or CanPed.Position.DistanceTo(Game.Player.Character.Position) <= 35 Then
                            CanPed.MarkAsNoLongerNeeded()
                            CanPed.Delete()
                        Else
                            ' Only a ped that passes the height and distance test becomes hostile.
                            zombietraits(CanPed)


                        End If
                    End If
                    Script.Wait(5)

                    ' Ra(0, 16) gives 0 to 15, limiting this ped to the start of the first model
                    ' list.
                    Dim DudeOne As Integer = Ra(0, 16)
                    If DudeOne = 0 Then RdZed = "A_M_Y_methhead_01"
                    If DudeOne = 1 Then RdZed = "A_F_O_Salton_01"
                    If DudeOne = 2 Then RdZed = "S_M_Y_Dealer_01"
                    If DudeOne = 3 Then RdZed = "A_F_Y_Juggalo_01"
                    If DudeOne = 4 Then RdZed = "S_M_Y_AIRWORKER"
                    If DudeOne = 5 Then RdZed = "S_M_Y_Marine_02"
                    If DudeOne = 6 Then RdZed = "S_F_Y_Cop_01"
                    If DudeOne = 7 Then RdZed = "A_F_Y_Juggalo_01"
                    If DudeOne = 8 Then RdZed = "u_m_y_zombie_01"
                    If DudeOne = 9 Then RdZed = "S_M_M_CIASec_01"
                    If DudeOne = 10 Then RdZed = "A_M_Y_methhead_01"
                    If DudeOne = 11 Then RdZed = "G_M_Y_famfor_01"
                    If DudeOne = 12 Then RdZed = "A_F_M_KTown_01"
                    If DudeOne = 13 Then RdZed = "A_F_Y_eastsa_03"
                    If DudeOne = 14 Then RdZed = "A_M_M_GenFat_02"
                    If DudeOne = 15 Then RdZed = "A_M_O_ACult_02"
                    If DudeOne = 16 Then RdZed = "A_M_Y_ACult_01"



                    ' Second ped goes 4 units west and 7 south of the chosen point and is checked
                    ' by the same rule.
                    CanPed = World.CreatePed(RdZed, New Vector3(MyPosx - 4, MyPosy - 7, MyPosz))
                    If Not CanPed Is Nothing AndAlso CanPed.Exists Then


                        CanPed.IsVisible = False
                        World.GetGroundHeight(CanPed.Position)
                        If CanPed.Exists AndAlso CanPed IsNot Nothing AndAlso CanPed.HeightAboveGround >= 4.5 Or CanPed.Position.DistanceTo(Game.Player.Character.Position) <= 35 Then
                            CanPed.MarkAsNoLongerNeeded()
                            CanPed.Delete()
                        Else
                            zombietraits(CanPed)


                        End If
                    End If
                    Script.Wait(5)

                    ' Ra(17, 34) gives 17 to 33, so this ped draws from the later models.
                    Dim DudeTwo As Integer = Ra(17, 34)
                    If DudeTwo = 17 Then RdZed = "S_M_M_Doctor_01"
                    If DudeTwo = 18 Then RdZed = "A_M_M_Soucent_04"
                    If DudeTwo = 19 Then RdZed = "S_M_Y_Marine_02"
                    If DudeTwo = 20 Then RdZed = "S_M_Y_AIRWORKER"
                    If DudeTwo = 21 Then RdZed = "S_M_Y_Cop_01"
                    If DudeTwo = 22 Then RdZed = "S_M_Y_Fireman_01"
                    If DudeTwo = 23 Then RdZed = "A_M_Y_Hiker_01"
                    If DudeTwo = 24 Then RdZed = "A_F_Y_Hiker_01"
                    If DudeTwo = 25 Then RdZed = "S_F_Y_Scrubs_01"
                    If DudeTwo = 26 Then RdZed = "S_M_M_Paramedic_01"
                    If DudeTwo = 27 Then RdZed = "a_m_m_malibu_01"
                    If DudeTwo = 28 Then RdZed = "S_M_M_Postal_01"
                    If DudeTwo = 29 Then RdZed = "S_M_Y_HWayCop_01"
                    If DudeTwo = 30 Then RdZed = "S_M_Y_Prisoner_01"
                    If DudeTwo = 31 Then RdZed = "S_M_M_Scientist_01"
                    If DudeTwo = 32 Then RdZed = "S_M_Y_Construct_02"
                    If DudeTwo = 33 Then RdZed = "S_M_Y_Factory_01"
                    If DudeTwo = 34 Then RdZed = "S_M_M_UPS_01"
                    If DudeTwo = 35 Then RdZed = "S_M_M_Trucker_01"



                    ' Third ped goes 7 units east and 5 north of the chosen point.
                    CanPed = World.CreatePed(RdZed, New Vector3(MyPosx + 7, MyPosy + 5, MyPosz))
                    If Not CanPed Is Nothing AndAlso CanPed.Exists Then


                        CanPed.IsVisible = False
                        World.GetGroundHeight(CanPed.Position)
                        If CanPed.Exists AndAlso CanPed IsNot Nothing AndAlso CanPed.HeightAboveGround >= 4.5 Or CanPed.Position.DistanceTo(Game.Player.Character.Position) <= 35 Then
                            CanPed.MarkAsNoLongerNeeded()
                            CanPed.Delete()
                        Else
                            zombietraits(CanPed)


                        End If
                    End If
                    Script.Wait(5)


                    ' Ra(12, 27) gives 12 to 26, a middle slice of the models.
                    Dim DudeThree As Integer = Ra(12, 27)
                    If DudeThree = 12 Then RdZed = "A_F_M_KTown_01"
                    If DudeThree = 13 Then RdZed = "A_F_Y_eastsa_03"
                    If DudeThree = 14 Then RdZed = "A_M_M_GenFat_02"
                    If DudeThree = 15 Then RdZed = "A_M_O_ACult_02"
                    If DudeThree = 16 Then RdZed = "A_M_Y_ACult_01"
                    If DudeThree = 17 Then RdZed = "S_M_M_Doctor_01"
                    If DudeThree = 18 Then RdZed = "A_M_M_Soucent_04"
                    If DudeThree = 19 Then RdZed = "S_M_Y_Marine_02"
                    If DudeThree = 20 Then RdZed = "S_M_Y_AIRWORKER"
                    If DudeThree = 21 Then RdZed = "S_M_Y_Cop_01"
                    If DudeThree = 22 Then RdZed = "S_M_Y_Fireman_01"
                    If DudeThree = 23 Then RdZed = "A_M_Y_Hiker_01"
                    If DudeThree = 24 Then RdZed = "A_F_Y_Hiker_01"
                    If DudeThree = 25 Then RdZed = "S_F_Y_Scrubs_01"
                    If DudeThree = 26 Then RdZed = "S_M_M_Paramedic_01"
                    If DudeThree = 27 Then RdZed = "a_m_m_malibu_01"


                    ' Fourth ped goes 4 units west and 5 north of the chosen point, with the same
                    ' acceptance test.
                    CanPed = World.CreatePed(RdZed, New Vector3(MyPosx - 4, MyPosy + 5, MyPosz))
                    If Not CanPed Is Nothing AndAlso CanPed.Exists Then


                        CanPed.IsVisible = False
                        World.GetGroundHeight(CanPed.Position)
                        If CanPed.Exists AndAlso CanPed IsNot Nothing AndAlso CanPed.HeightAboveGround >= 4.5 Or CanPed.Position.DistanceTo(Game.Player.Character.Position) <= 35 Then
                            CanPed.MarkAsNoLongerNeeded()
                            CanPed.Delete()
                        Else
                            zombietraits(CanPed)


                        End If

                    End If
                End If
            End If
        End If

    End Sub
#End Region

#Region "Plane & Ped Config"
    ''' <summary>
    ''' Plane Spawner Routine
    ''' </summary>
    Sub CreateAPlane()
        ' Spawn point is 45 units west of the player, up to 60 units either way in Y, and 175
        ' units above.
        Dim MyPosx As Integer = Game.Player.Character.Position.X - 45
        Dim MyPosy As Integer = Game.Player.Character.Position.Y + Ra(-60, 60)
        Dim MyPosz As Integer = Game.Player.Character.Position.Z + 175
        Dim SpawnPlane As New Vector3(MyPosx, MyPosy, MyPosz)
        Script.Wait(10)
        ' Ra(1, 6) returns 1 to 5; each value is mapped to a model name below.
        Dim PlaneID As Integer = Ra(1, 6)
        Dim PlaneModel As String
        If PlaneID = 1 Then PlaneModel = "Shamal"
        If PlaneID = 2 Then PlaneModel = "velum"
        If PlaneID = 3 Then PlaneModel = "maverick"
        If PlaneID = 4 Then PlaneModel = "velum"
        If PlaneID = 5 Then PlaneModel = "Shamal"
        If PlaneID = 6 Then PlaneModel = "Maverick"

        Dim ZedPlane As Vehicle = World.CreateVehicle(PlaneModel, SpawnPlane)
        ' Stops if the vehicle could not be created, so no crew is seated on Nothing.
        If ZedPlane Is Nothing Then Return

        Native.Function.Call(CType(&H3882114BDE571AD4UL, Hash), ZedPlane, True)
        ' Persistent so the game does not despawn it while it is falling.
        ZedPlane.IsPersistent = True
        ZedPlane.EngineRunning = True
        ZedPlane.LightsOn = True 'shining a light
        ZedPlane.Speed = 0
        ' Starts stationary with a very low engine health.
        ZedPlane.EngineHealth = 10
        ' String comparison is case-sensitive, so this extra call is made only for the exact
        ' lowercase "maverick" (PlaneID 3).
        If PlaneModel = "maverick" Then Native.Function.Call(CType(&HA178472EBB8AE60DUL, Hash), ZedPlane)


        ' Pushes the newly created vehicle with a fixed force so it does not just drop straight
        ' down from rest.
        Native.Function.Call(Hash.APPLY_FORCE_TO_ENTITY, ZedPlane, True, 0.0F, 0.0F, 0.0F, -23.0F, 43.0F, -5.0F, True, False, True, True)
        ' Each seat is filled, fetched back, made durable by ZedsOnAPlane and then made hostile by
        ' zombietraits.
        ZedPlane.CreatePedOnSeat(VehicleSeat.Driver, "S_M_Y_AIRWORKER")
        Dim Jackson As Ped = ZedPlane.GetPedOnSeat(VehicleSeat.Driver)
        ZedsOnAPlane(Jackson)
        zombietraits(Jackson)

        ZedPlane.CreatePedOnSeat(VehicleSeat.LeftRear, "a_m_m_malibu_01")
        Jackson = ZedPlane.GetPedOnSeat(VehicleSeat.LeftRear)
        ZedsOnAPlane(Jackson)
        zombietraits(Jackson)


        ZedPlane.CreatePedOnSeat(VehicleSeat.Passenger, "A_F_Y_eastsa_03")
        Jackson = ZedPlane.GetPedOnSeat(VehicleSeat.Passenger)
        ZedsOnAPlane(Jackson)
        zombietraits(Jackson)

        ' The right rear seat gets a random ped model instead of a fixed one.
        ZedPlane.CreateRandomPedOnSeat(VehicleSeat.RightRear)
        Jackson = ZedPlane.GetPedOnSeat(VehicleSeat.RightRear)
        ZedsOnAPlane(Jackson)
        zombietraits(Jackson)

    End Sub
    ''' <summary>
    ''' Makes an aircraft occupant persistent and immune to explosions and fire, so it can survive
    ''' the crash.
    ''' </summary>
    Sub ZedsOnAPlane(zombie As Ped)
        If zombie.Exists AndAlso Not zombie Is Nothing Then
            zombie.IsPersistent = True
            zombie.IsExplosionProof = True
            zombie.IsFireProof = True
        End If
    End Sub
    ''' <summary>
    ''' Ped behavior routine
    ''' </summary>
    Sub zombietraits(zombie As Ped)
        If zombie.Exists AndAlso Not zombie Is Nothing Then
            ' Assigns the ped to a fixed relationship-group hash.
            Native.Function.Call(Hash.SET_PED_RELATIONSHIP_GROUP_HASH, zombie, -1533126372)
            zombie.IsEnemy = True
            zombie.CanPlayGestures = False
            zombie.IsPriorityTargetForEnemies = True

            ' Silences the ped's pain sounds.
            Native.Function.Call(Hash.DISABLE_PED_PAIN_AUDIO, zombie, True)

            Native.Function.Call(CType(&H9D64D7405520E3D3UL, Hash), zombie, True)
            Native.Function.Call(CType(&HEEB64139BA29A7CFUL, Hash), zombie, True)
            Native.Function.Call(CType(&HF29CF591C4BF6CEEUL, Hash), zombie, 15)
            Native.Function.Call(CType(&H33A8F7F7D5F7F33CUL, Hash), zombie, 20)
            Native.Function.Call(CType(&H32D49C5E359C847UL, Hash), zombie, 0.1)
            Native.Function.Call(CType(&H34F060F4BF92E018UL, Hash), zombie)
            Native.Function.Call(CType(&HE361C5C71C431A4FUL, Hash), zombie, False)
            Native.Function.Call(CType(&H38FE1EC73743793CUL, Hash), zombie, True)
            Native.Function.Call(CType(&H8E06A6FE76C9EFF4UL, Hash), zombie, True)
            Native.Function.Call(CType(&H77A5B103C87F476EUL, Hash), zombie, False)
            Native.Function.Call(CType(&HDA1F1B7BE1A8766FUL, Hash), zombie, False)
            Native.Function.Call(Hash.SET_PED_CAN_EVASIVE_DIVE, zombie, False)
            Native.Function.Call(CType(&HD76632D99E4966C8UL, Hash), zombie, True)

            ' Setting both values makes the configured amount the ped's full health, e.g. 250 by
            ' default.
            zombie.Health = ZombieHealth
            zombie.MaxHealth = ZombieHealth
            ' Gives only fists, and CanSwitchWeapons = False keeps the ped from picking another
            ' weapon.
            zombie.Weapons.Give(WeaponHash.Unarmed, 1000, True, True)
            zombie.CanSwitchWeapons = False

            ' Blocking non-temporary events stops the ped from reacting to things like gunfire, so
            ' it does not break off its task to flee.
            Native.Function.Call(Hash.SET_BLOCKING_OF_NON_TEMPORARY_EVENTS, zombie, True)
            ' Each call adds the "HateUzeds" group by name, and hatred is set in both directions
            ' between it and the player's group.
            Dim HateZeds As String = World.AddRelationshipGroup("HateUzeds")
            World.SetRelationshipBetweenGroups(Relationship.Hate, HateZeds, Game.Player.Character.RelationshipGroup)
            World.SetRelationshipBetweenGroups(Relationship.Hate, Game.Player.Character.RelationshipGroup, HateZeds)
            ' Target is a point within 25 units of where the player stands at this moment, not a
            ' moving target.
            zombie.Task.GoTo(Game.Player.Character.Position.Around(25))
            ' Keeps the task from being dropped when other events occur.
            zombie.AlwaysKeepTask = True
            Native.Function.Call(Hash.REQUEST_ANIM_SET, "move_m@drunk@verydrunk", 5)
            ' The request does not wait, so the drunk walk is applied only if the clipset has
            ' already finished loading.
            If Native.Function.Call(Of Boolean)(Hash.HAS_ANIM_SET_LOADED, "move_m@drunk@verydrunk") Then Native.Function.Call(Hash.SET_PED_MOVEMENT_CLIPSET, zombie, "move_m@drunk@verydrunk", 5)
            Native.Function.Call(CType(&H46DF918788CB093FUL, Hash), zombie, "BigHitByVehicle", 0, 1.0F)


        End If
    End Sub

#End Region

#Region "_________Event Listener_________"

    ''' <summary>
    ''' Each press of the configured key flips son; enabling only notifies and sets a damage
    ''' modifier, while disabling clears the world.
    ''' </summary>
    Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = scripton Then
            Me.son = Not Me.son
            If Me.son Then
                UI.Notify("Los Santos Infection v1.4 by Belbevik Enabled")
                ' Sets the player's weapon damage modifier when the mode is switched on.
                Native.Function.Call(Hash.SET_PLAYER_WEAPON_DAMAGE_MODIFIER, Game.Player.Character, True, True)
            Else
                UI.Notify("Los Santos Infection v1.4 by Belbevik Disabled")


                ' On disable, every ped except the player is deleted, including ordinary ambient
                ' peds.
                Dim allPeds As Ped() = World.GetAllPeds()
                For Each p As Ped In allPeds
                    If p.Exists = True Then
                        If p Is Nothing Then Continue For
                        If (p.Exists AndAlso p IsNot Nothing AndAlso Not p = Game.Player.Character) Then
                            p.MarkAsNoLongerNeeded()
                            p.Delete()
                        End If
                    End If
                Next

                ' Every vehicle is deleted, including any the player is in.
                Dim allveh As Vehicle() = World.GetAllVehicles()
                For Each v As Vehicle In allveh
                    If v.Exists Then
                        If v.Exists AndAlso v IsNot Nothing Then v.MarkAsNoLongerNeeded() : v.Delete()
                    End If
                Next


                Dim allProps As Prop() = World.GetAllProps()
                For Each TheProps As Prop In allProps
                    If TheProps.Exists = True Then
                        If TheProps Is Nothing Then Continue For
                        ' Removes props whose model is one of the four car-wreck models.
                        If TheProps.Exists AndAlso TheProps IsNot Nothing AndAlso TheProps.Model = "Prop_Rub_CarWreck_14" OrElse TheProps.Model = "Prop_Rub_CarWreck_12" OrElse TheProps.Model = "Prop_Rub_CarWreck_9" OrElse TheProps.Model = "Prop_Rub_CarWreck_3" Then
                            TheProps.MarkAsNoLongerNeeded()
                            TheProps.Delete()
                        End If
                    End If
                Next
                ' Makes sure the world blackout is off when the mode ends.
                World.SetBlackout(False)

            End If
        End If
    End Sub


#End Region

End Class
