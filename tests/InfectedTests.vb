''' <summary>
''' Drives the L4LS, AggressiveZeds and MarinesAndSpecOpsVehicles scripts through a ScriptHost and
''' checks what they leave in World, UI and Game. The O key arms every script, and pressing it again
''' disarms them and clears the world; each outbreak tick spawns infected peds, culls or reveals
''' peds and releases aircraft crews. Most tests start from Armed(), tick one script directly with
''' Tick(Of T), then read World.Peds, World.Vehicles and the notices. Several end by arming a second
''' host with World.ModelLoads returning False, which checks that a model that never loads yields
''' nothing and throws nothing. Tests run one at a time because they all read the same shared World,
''' Game and UI state.
''' </summary>
Public Class InfectedTests
    <Fact>
    Public Sub ToggleKeyArmsL4lsWhichSpawnsInfectedOnItsNextTick()
        Dim host = NewHost()
        ' A thousand frames before the toggle key must spawn nothing, so spawning waits on the O
        ' key alone and not on elapsed time.
        host.Run(1000)
        Assert.Empty(SpawnedPeds())
        host.Press(Keys.O)
        ' Single() also proves that arming posts exactly one notice.
        Assert.Equal("Los Santos Infection v1.4 by Belbevik Enabled", UI.Notices.Single())
        host.Run(200)
        ' SpawnedPeds leaves out the player and seated crew, and the filter counts only persistent
        ' peds in the Infected group.
        Assert.InRange(SpawnedPeds().Count(Function(p) p.RelationshipGroup = Infected AndAlso p.IsPersistent), 1, 4)
    End Sub

    <Fact>
    Public Sub SwitchingL4lsOffClearsPedsVehiclesAndWrecksAndLightsTheCity()
        Dim host = Armed()
        Dim bench = Litter()
        ' Blackout is forced on first so the assertion below proves that disarming turns it back
        ' off, not that it was never on.
        World.SetBlackout(True)
        host.Press(Keys.O)
        Assert.Equal("Los Santos Infection v1.4 by Belbevik Disabled", UI.Notices.Last())
        ' Litter's ped, car and four wreck props must all go while the bench stays, so disarming
        ' removes those kinds and the wreck models but not every prop.
        AssertOnlyPlayerAndBenchLeft(bench)
        Assert.False(World.Blackout)
    End Sub

    <Fact>
    Public Sub OutbreakTickSpawnsAHiddenClusterOfInfectedWithTheirTraits()
        Dim host = Armed()
        ' One tick straight after arming is enough for exactly four peds to appear.
        Tick(Of L4LS)(host)
        Dim zeds = SpawnedPeds()
        Assert.Equal(4, zeds.Length)
        Dim first = zeds(0).Position
        ' The first ped lands on a grid point of -48, 0 or 48 on each axis, and the other three
        ' sit at fixed offsets from it: a first ped at (48, 0) puts them at (44, -7), (55, 5) and
        ' (44, 5).
        Assert.Contains(first.X, {-48.0F, 0.0F, 48.0F})
        Assert.Contains(first.Y, {-48.0F, 0.0F, 48.0F})
        Assert.Equal({New Vector3(first.X - 4, first.Y - 7, 0), New Vector3(first.X + 7, first.Y + 5, 0), New Vector3(first.X - 4, first.Y + 5, 0)}, zeds.Skip(1).Select(Function(p) p.Position))
        For Each zed In zeds
            ' Every member starts hidden, in the Infected group, with 250 health, unarmed and
            ' unable to switch weapons.
            Assert.False(zed.IsVisible)
            Assert.Equal(Infected, zed.RelationshipGroup)
            Assert.Equal(250, zed.Health)
            Assert.Equal(250, zed.MaxHealth)
            Assert.Equal(WeaponHash.Unarmed, zed.Weapons.Current)
            Assert.False(zed.CanSwitchWeapons)
            Assert.Equal("GoTo", zed.TaskName)
            ' They walk to a point about 25 units from the player rather than to the player.
            Assert.InRange(DirectCast(zed.TaskTarget, Vector3).DistanceTo(Player().Position), 24.9F, 25.1F)
            Assert.Equal("move_m@drunk@verydrunk", zed.MovementClipset)
        Next
    End Sub

    <Fact>
    Public Sub OutbreakStopsAtTheCapAndWhereThePlayerCannotBeReached()
        Dim host = Armed()
        ' Twenty-one peds on foot fill the cap, so the tick below must add none.
        Dim crowd = Enumerable.Range(1, 21).Select(Function(i) Spawn("a_m_y_hiker_01", 0, 50)).ToArray()
        Tick(Of L4LS)(host)
        Assert.Equal(21, SpawnedPeds().Length)
        For Each ped In crowd.Skip(1)
            ped.Group = 2
        Next
        ' After twenty peds move into group 2 and the first one dies, the next tick adds a cluster
        ' of four: 21 + 4 = 25. Grouped and dead peds therefore no longer count toward the cap,
        ' and the dead one at y 50 is not deleted.
        crowd(0).Health = 0
        Tick(Of L4LS)(host)
        Assert.Equal(25, SpawnedPeds().Length)

        host = Armed()
        ' A player in water gets no outbreak.
        Player().IsInWater = True
        Tick(Of L4LS)(host)
        Assert.Empty(SpawnedPeds())
        Player().IsInWater = False
        ' Water is cleared first so that height alone is what stops spawning when the player
        ' stands 5 units up.
        Player().Position = New Vector3(0, 0, 5)
        Tick(Of L4LS)(host)
        Assert.Empty(SpawnedPeds())

        host = Armed()
        ' A model that never loads leaves the world empty instead of spawning partial clusters.
        World.ModelLoads = Function(model) False
        Tick(Of L4LS)(host)
        Assert.Empty(SpawnedPeds())
    End Sub

    <Fact>
    Public Sub OutbreakTickDeletesHiddenNearIdleFarAndDeadFarPeds()
        Dim host = Armed()
        ' In these tests positive Y counts as in view of the player: the dead ped at y 30 survives
        ' the tick while the one at y -30 is deleted.
        Dim hiddenNear = Spawn("a_m_y_hiker_01", 0, 10)
        hiddenNear.IsVisible = False
        Dim idleFar = Spawn("a_m_y_hiker_01", 0, -70)
        Dim soldierFar = Spawn("S_M_Y_BLACKOPS_01", 0, -70)
        Dim heli = World.CreateVehicle("maverick", New Vector3(0, -70, 0))
        heli.IsHelicopter = True
        ' A seated helicopter crew and a soldier model are kept at the same distance where an idle
        ' plain ped is deleted.
        Dim crew = heli.CreatePedOnSeat(VehicleSeat.Driver, "s_m_y_pilot_01")
        Dim deadFar = Spawn("a_m_y_hiker_01", 0, -30)
        Dim deadInSight = Spawn("a_m_y_hiker_01", 0, 30)
        deadFar.Health = 0
        deadInSight.Health = 0
        Tick(Of L4LS)(host)
        Assert.False(hiddenNear.Exists())
        Assert.False(idleFar.Exists())
        Assert.False(deadFar.Exists())
        Assert.True(soldierFar.Exists())
        Assert.True(crew.Exists())
        Assert.True(deadInSight.Exists())
    End Sub

    <Fact>
    Public Sub CrashingAircraftCarriesFourProofedInfected()
        Dim host = Armed()
        ' CreateAPlane is called directly instead of waiting for the tick that would pick it.
        host.Scripts.OfType(Of L4LS)().Single().CreateAPlane()
        Dim plane = World.Vehicles.Single()
        Assert.Contains(plane.Model.Name, {"Shamal", "velum", "maverick"})
        ' The aircraft starts 175 above ground with engine health 10 and is persistent.
        Assert.Equal(175.0F, plane.HeightAboveGround)
        Assert.True(plane.IsPersistent)
        Assert.Equal(10.0F, plane.EngineHealth)
        For Each seat In {VehicleSeat.Driver, VehicleSeat.Passenger, VehicleSeat.LeftRear, VehicleSeat.RightRear}
            Dim zed = plane.GetPedOnSeat(seat)
            Assert.True(zed.IsPersistent AndAlso zed.IsExplosionProof AndAlso zed.IsFireProof)
            Assert.Equal(Infected, zed.RelationshipGroup)
        Next
        ' Five peds are the player plus the four seated crew, so no other ped is made on the way.
        Assert.Equal(5, World.Peds.Count)

        host = Armed()
        ' With no model loading, CreateAPlane creates no vehicle at all.
        World.ModelLoads = Function(model) False
        host.Scripts.OfType(Of L4LS)().Single().CreateAPlane()
        Assert.Empty(World.Vehicles)
    End Sub

    <Fact>
    Public Sub AggressiveZedsPickFightsAndSoldiersAndFollowersFightBack()
        Dim host = Armed()
        ' A plain hiker counts as a zed here: it and the follower 5 units away are set to fight
        ' each other.
        Dim zed = Spawn("a_m_y_hiker_01", 0, 30)
        Dim follower = Spawn("random", 0, 35)
        follower.Group = Game.Player.Group
        Dim infectedZed = Spawn("u_m_y_zombie_01", 20, 30)
        infectedZed.RelationshipGroup = Infected
        Dim follower2 = Spawn("random", 20, 33)
        follower2.Group = Game.Player.Group
        Dim soldier = Spawn("S_M_Y_BLACKOPS_01", 20, 36)
        ' The infected ped at (20, 30) targets the soldier at y 36, not the nearer follower at y
        ' 33, while both the follower and the soldier target it back.
        Tick(Of AggressiveZeds)(host)
        Assert.Equal({"FightAgainst", "FightAgainst"}, {zed.TaskName, follower.TaskName})
        Assert.Same(follower, zed.TaskTarget)
        Assert.Same(zed, follower.TaskTarget)
        Assert.Same(soldier, infectedZed.TaskTarget)
        Assert.Same(infectedZed, follower2.TaskTarget)
        Assert.Same(infectedZed, soldier.TaskTarget)
    End Sub

    <Fact>
    Public Sub AggressiveZedsRevealOrDeleteHiddenPedsAndSendStraysToThePlayer()
        Dim host = Armed()
        ' Hidden peds are sorted by state and place: one walking to the player is revealed, an
        ' idle one 10 behind is deleted, one 50 ahead is revealed and one 30 ahead stays hidden.
        Dim walkingBehind = Spawn("a_m_y_hiker_01", 0, -25)
        walkingBehind.Task.GoTo(Player())
        Dim idleBehindNear = Spawn("a_m_y_hiker_01", 0, -10)
        Dim farInSight = Spawn("a_m_y_hiker_01", 0, 50)
        Dim nearInSight = Spawn("a_m_y_hiker_01", 0, 30)
        For Each ped In {walkingBehind, idleBehindNear, farInSight, nearInSight}
            ped.IsVisible = False
        Next
        ' A visible idle plain ped is sent toward a point about 22 units from the player, while a
        ' SWAT model at the same place is left idle.
        Dim stray = Spawn("a_m_y_hiker_01", 0, -20)
        Dim swat = Spawn("s_m_y_swat_01", 0, -20)
        Tick(Of AggressiveZeds)(host)
        Assert.True(walkingBehind.IsVisible)
        Assert.False(idleBehindNear.Exists())
        Assert.True(farInSight.IsVisible)
        Assert.False(nearInSight.IsVisible)
        Assert.Equal("GoTo", stray.TaskName)
        Assert.InRange(DirectCast(stray.TaskTarget, Vector3).DistanceTo(Player().Position), 21.9F, 22.1F)
        Assert.True(swat.IsIdle)
    End Sub

    <Fact>
    Public Sub CrashLandedAircraftReleasesFourInfectedOnceAndExplodes()
        Dim host = Armed()
        ' Only the Shamal counts as crash-landed: the velum is marked no longer needed and the
        ' Maverick is 30 units up, so both stay alive.
        Dim landed = World.CreateVehicle("Shamal", New Vector3(0, 60, 2))
        Dim loose = World.CreateVehicle("velum", New Vector3(0, 60, 0))
        loose.MarkAsNoLongerNeeded()
        Dim flying = World.CreateVehicle("Maverick", New Vector3(0, 60, 30))
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        Dim zeds = SpawnedPeds()
        Assert.Equal(4, zeds.Length)
        For Each zed In zeds
            ' Four explosion- and fire-proof infected appear about 3 units from the wreck, which
            ' is then destroyed.
            Assert.InRange(zed.Position.DistanceTo(landed.Position), 2.9F, 3.1F)
            Assert.Equal(Infected, zed.RelationshipGroup)
            Assert.True(zed.IsExplosionProof AndAlso zed.IsFireProof)
        Next
        Assert.True(landed.IsDead)
        Assert.True(loose.IsAlive AndAlso flying.IsAlive)
        ' A second tick adds nobody, since the release happens once per landed aircraft.
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        Assert.Equal(4, SpawnedPeds().Length)

        host = Armed()
        landed = World.CreateVehicle("Shamal", New Vector3(0, 60, 2))
        ' When models fail to load, no crew is released but the aircraft is still destroyed.
        World.ModelLoads = Function(model) False
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        Assert.Empty(SpawnedPeds())
        Assert.True(landed.IsDead)
    End Sub
End Class
