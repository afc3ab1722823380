''' <summary>
''' Covers the support scripts RandomPedSpawns, RandomSOPS, MarinesAndSpecOpsVehicles,
''' CreateBrokenTraffic, FriendlyFire and BlackoutCity once their menu entries switch them on. Each
''' test arms a host and toggles an entry: 12 survivors, 11 soldiers, 8 marine and 9 spec ops
''' transports, 10 helicopter, 6 broken traffic, 5 friendly fire, 7 blackout. It then ticks that
''' script and checks spawned peds, vehicles, relationships and caps. Group ids come from
''' World.AddRelationshipGroup by name, so calling it again in an assertion yields the id the script
''' used. Most tests end with a second host whose models never load, to prove nothing is spawned
''' then.
''' </summary>
Public Class SupportTests
    ''' <summary>
    ''' This group id must be hated by the hostile survivors' group, alongside the player's group
    ''' and Infected.
    ''' </summary>
    Private Const Sops As Integer = -472287501

    ''' <summary>
    ''' World.Relations keys are ordered pairs, so each direction is checked; a missing pair gives
    ''' Nothing and fails the assertion.
    ''' </summary>
    Private Shared Sub AssertBothWays(relationship As Relationship, group1 As Integer, group2 As Integer)
        Assert.Equal(relationship, Relation(group1, group2))
        Assert.Equal(relationship, Relation(group2, group1))
    End Sub

    <Fact>
    Public Sub RandomPedestriansBringArmedFollowersAndHostileSurvivors()
        Dim host = Armed()
        Toggle(host, 12)
        ' TickUntil ticks up to 5000 times and throws if no matching ped ever appears.
        Dim follower = TickUntil(Of RandomPedSpawns)(host, Function(p) p.IsInGroup AndAlso p <> Player())
        Assert.Equal(Player().RelationshipGroup, follower.RelationshipGroup)
        Assert.Equal(Game.Player.Group, follower.Group)
        Assert.Equal(2000, follower.Weapons.Ammo(follower.Weapons.Current))
        Assert.Equal({125, 125, 90}, {follower.MaxHealth, follower.Health, follower.Accuracy})
        ' Depending on when it is caught, a follower is either already fighting or still walking
        ' in.
        Assert.Contains(follower.TaskName, {"FightAgainstHatedTargets", "GoTo"})
        Dim hostile = TickUntil(Of RandomPedSpawns)(host, Function(p) p.IsEnemy)
        Assert.Equal(2000, hostile.Weapons.Ammo(hostile.Weapons.Current))
        Assert.Equal({175, 175, 90}, {hostile.MaxHealth, hostile.Health, hostile.Accuracy})
        Assert.Equal("FightAgainstHatedTargets", hostile.TaskName)
        ' The hostile's fight task carries 30 as its argument and is kept by AlwaysKeepTask.
        Assert.Equal(30.0F, hostile.TaskTarget)
        Assert.True(hostile.AlwaysKeepTask)
        Assert.Equal(World.AddRelationshipGroup("HateUPlayer"), hostile.RelationshipGroup)
        ' The HateUPlayer group must hate the player's group, Infected and Sops in both
        ' directions.
        For Each group In {Player().RelationshipGroup, Infected, Sops}
            AssertBothWays(Relationship.Hate, World.AddRelationshipGroup("HateUPlayer"), group)
        Next
    End Sub

    <Fact>
    Public Sub RandomPedestriansKeepTheFollowerCapAndStayOffWaterAndRoofs()
        Dim host = Armed()
        Toggle(host, 12)
        ' With four followers already present, 640 ticks add no more followers but still produce
        ' enemies, so the cap applies to followers alone.
        For i = 1 To 4
            Spawn("random", 0, 5).Group = Game.Player.Group
        Next
        Tick(Of RandomPedSpawns)(host, 640)
        Assert.Equal(4, World.Peds.Where(Function(p) p.IsInGroup AndAlso p <> Player()).Count())
        Assert.NotEmpty(World.Peds.Where(Function(p) p.IsEnemy))
        For Each roof In {False, True}
            host = Armed()
            Toggle(host, 12)
            ' The first pass puts the player in water at ground level; the second takes him out of
            ' water but 4 units up. Neither may spawn anyone.
            Player().IsInWater = Not roof
            Player().Position = New Vector3(0, 0, If(roof, 4, 0))
            Tick(Of RandomPedSpawns)(host, 640)
            Assert.Empty(SpawnedPeds())
        Next
        host = Armed()
        Toggle(host, 12)
        World.ModelLoads = Function(model) False
        Tick(Of RandomPedSpawns)(host, 640)
        Assert.Empty(SpawnedPeds())
    End Sub

    <Fact>
    Public Sub RandomSoldiersJoinAsCompanionsUnderTheirCap()
        Dim host = Armed()
        Toggle(host, 11)
        Dim soldier = TickUntil(Of RandomSOPS)(host, Function(p) p <> Player())
        Assert.Contains(soldier.Model.Name, {"S_M_Y_BLACKOPS_01", "S_M_Y_BLACKOPS_02"})
        ' The distance is rounded to a whole number, so soldiers arrive at one of two fixed
        ' ranges, 42 or 59.
        Assert.Contains(CInt(soldier.Position.DistanceTo(Player().Position)), {42, 59})
        Assert.Equal(2000, soldier.Weapons.Ammo(soldier.Weapons.Current))
        Assert.Equal({175, 175}, {soldier.MaxHealth, soldier.Health})
        Assert.Equal(World.AddRelationshipGroup("sops"), soldier.RelationshipGroup)
        AssertBothWays(Relationship.Companion, soldier.RelationshipGroup, Player().RelationshipGroup)
        Assert.Equal("GoTo", soldier.TaskName)
        ' A new soldier walks toward a point about 35 units from the player.
        Assert.InRange(DirectCast(soldier.TaskTarget, Vector3).DistanceTo(Player().Position), 34.9F, 35.1F)
        ' Nine more soldiers make ten, and 300 further ticks add none, which shows the cap.
        For i = 1 To 9
            Spawn("S_M_Y_BLACKOPS_02", 0, 59)
        Next
        Tick(Of RandomSOPS)(host, 300)
        Assert.Equal(10, SpawnedPeds().Length)

        host = Armed()
        Toggle(host, 11)
        World.ModelLoads = Function(model) False
        Tick(Of RandomSOPS)(host, 300)
        Assert.Empty(SpawnedPeds())
    End Sub

    <Fact>
    Public Sub TransportsBringFourManSquadsWithinTheirCaps()
        Dim host = Armed()
        Toggle(host, 9)
        ' Entries 9 and 8 switch on both transport kinds, so one tick sends a Mesa3 and a Barracks
        ' or Crusader.
        SelectEntry(host, 8)
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        Dim mesa = World.Vehicles.Single(Function(v) v.Model = "Mesa3")
        Dim truck = World.Vehicles.Single(Function(v) v.Model = "Barracks" OrElse v.Model = "Crusader")
        ' The Mesa3 arrives about 94 units from the player, with all four seats filled with
        ' 175-health soldiers of one model per vehicle.
        Assert.InRange(mesa.Position.DistanceTo(Player().Position), 93.9F, 94.1F)
        Dim seats = {VehicleSeat.Driver, VehicleSeat.RightFront, VehicleSeat.LeftRear, VehicleSeat.RightRear}
        For Each man In seats.Select(Function(s) mesa.GetPedOnSeat(s))
            Assert.Equal({"S_M_Y_BLACKOPS_01", "175"}, {man.Model.Name, man.Health.ToString()})
        Next
        For Each man In seats.Select(Function(s) truck.GetPedOnSeat(s))
            Assert.Equal({"S_M_Y_BLACKOPS_02", "175"}, {man.Model.Name, man.Health.ToString()})
        Next
        Assert.Equal({"DriveTo", "DriveTo"}, {mesa.GetPedOnSeat(VehicleSeat.Driver).TaskName, truck.GetPedOnSeat(VehicleSeat.Driver).TaskName})
        AssertBothWays(Relationship.Companion, World.AddRelationshipGroup("sops"), Player().RelationshipGroup)
        ' Three more ticks bring the total to four vehicles, two of them Mesa3, so the transports
        ' stop at their cap.
        Tick(Of MarinesAndSpecOpsVehicles)(host, 3)
        Assert.Equal(2, World.Vehicles.Where(Function(v) v.Model = "Mesa3").Count())
        Assert.Equal(4, World.Vehicles.Count)

        host = Armed()
        Toggle(host, 9)
        SelectEntry(host, 8)
        ' Seven vehicles already present block any new transport.
        For i = 1 To 7
            World.CreateVehicle("Valkyrie", New Vector3(0, 30, 0))
        Next
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        Assert.Equal(7, World.Vehicles.Count)

        host = Armed()
        Toggle(host, 9)
        SelectEntry(host, 8)
        World.ModelLoads = Function(model) False
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        Assert.Empty(World.Vehicles)
    End Sub

    <Fact>
    Public Sub SquadsDismountNearThePlayerAndFarOnesAreClearedButNotFromWater()
        Dim host = Armed()
        ' A seated rider 8 units away dismounts only once the player is out of water; while he is
        ' in water nothing is cleared either.
        Dim rider = World.CreateVehicle("Mesa3", New Vector3(0, 8, 0)).CreatePedOnSeat(VehicleSeat.LeftRear, "S_M_Y_BLACKOPS_01")
        Dim farMan = Spawn("S_M_Y_BLACKOPS_02", 0, 150)
        Dim farCar = World.CreateVehicle("blista", New Vector3(0, 130, 0))
        Dim farPlane = World.CreateVehicle("Shamal", New Vector3(0, 130, 30))
        Player().IsInWater = True
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        Assert.True(rider.IsIdle AndAlso farMan.Exists() AndAlso farCar.Exists())
        Player().IsInWater = False
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        Assert.Equal("LeaveVehicle", rider.TaskName)
        ' A soldier 150 away and a car 130 away are removed, but the plane 30 units up is kept.
        Assert.False(farMan.Exists() OrElse farCar.Exists())
        Assert.True(farPlane.Exists())
    End Sub

    <Fact>
    Public Sub HelicopterAssistSendsOneCrewedValkyrie()
        Dim host = Armed()
        Toggle(host, 10)
        ' Two ticks bring exactly one Valkyrie, placed at (10, 0, 55), and issue one heli mission
        ' call.
        Tick(Of MarinesAndSpecOpsVehicles)(host, 2)
        Dim heli = World.Vehicles.Single()
        Assert.Equal("Valkyrie", heli.Model.Name)
        Assert.Equal(New Vector3(10, 0, 55), heli.Position)
        Assert.Equal("S_M_Y_BLACKOPS_02", heli.GetPedOnSeat(VehicleSeat.Driver).Model.Name)
        Assert.Equal(1, World.NativeCalls(Hash.TASK_HELI_MISSION))
        ' The three other seats hold gunners with machine guns set to fight hated targets.
        For Each seat In {VehicleSeat.Passenger, VehicleSeat.LeftRear, VehicleSeat.RightRear}
            Dim gunner = heli.GetPedOnSeat(seat)
            Assert.Equal(WeaponHash.MG, gunner.Weapons.Current)
            Assert.Equal("FightAgainstHatedTargets", gunner.TaskName)
        Next
        Dim sops = World.AddRelationshipGroup("sops")
        AssertBothWays(Relationship.Companion, sops, Player().RelationshipGroup)
        ' The sops group is companion to the player's group and hates Infected in both directions.
        AssertBothWays(Relationship.Hate, sops, Infected)

        host = Armed()
        Toggle(host, 10)
        World.ModelLoads = Function(model) False
        Tick(Of MarinesAndSpecOpsVehicles)(host, 2)
        Assert.Empty(World.Vehicles)
    End Sub

    <Fact>
    Public Sub BrokenTrafficLeavesHiddenWrecksAndClearsFarDebris()
        Dim host = Armed()
        ' Before entry 6 is on, the script spawns no vehicle.
        Tick(Of CreateBrokenTraffic)(host)
        Assert.Empty(World.Vehicles)
        Toggle(host, 6)
        Tick(Of CreateBrokenTraffic)(host)
        ' The first wreck is hidden about 95 units away, with one prop placed about 5 units from
        ' it.
        Dim car = World.Vehicles.Single()
        Assert.False(car.IsVisible)
        Assert.InRange(car.Position.DistanceTo(Player().Position), 94.9F, 95.1F)
        Assert.InRange(World.Props.Single().Position.DistanceTo(car.Position), 4.9F, 5.1F)
        Tick(Of CreateBrokenTraffic)(host, 20)
        ' After twenty more ticks there are sixteen wrecks, all now visible, so hiding lasts only
        ' until later ticks reveal them.
        Assert.Equal(16, World.Vehicles.Count)
        For Each wreck In World.Vehicles
            Assert.True(wreck.IsVisible)
            ' Each wreck is either undriveable or left with engine 475 and tank 650, and only the
            ' four emergency models have sirens on.
            Assert.True(wreck.IsUndriveable OrElse (wreck.EngineHealth = 475 AndAlso wreck.PetrolTankHealth = 650))
            Assert.Equal({"police", "police3", "ambulance", "firetruk"}.Contains(wreck.Model.Name), wreck.SirenActive)
        Next
        Dim close = World.CreateVehicle("blista", New Vector3(0, 20, 0))
        Dim behind = World.CreateVehicle("blista", New Vector3(0, -30, 0))
        close.IsVisible = False
        behind.IsVisible = False
        Dim farWreck = World.CreateProp("Prop_Rub_CarWreck_9", New Vector3(0, 110, 0), False, True)
        Dim nearWreck = World.CreateProp("Prop_Rub_CarWreck_9", New Vector3(0, 50, 0), False, True)
        Dim farBench = World.CreateProp("prop_bench_01a", New Vector3(0, 110, 0), False, True)
        Tick(Of CreateBrokenTraffic)(host)
        Tick(Of MarinesAndSpecOpsVehicles)(host)
        ' Between the two ticks, a hidden car 20 away is deleted, a hidden car 30 behind is
        ' revealed and a wreck prop 110 away is removed.
        Assert.False(close.Exists() OrElse behind.IsVisible OrElse farWreck.Exists())
        ' The wreck at 50 and the bench at 110 stay, so only distant wreck models are cleared.
        Assert.True(nearWreck.Exists() AndAlso farBench.Exists())

        host = Armed()
        Toggle(host, 6)
        ' Props failing while vehicles load still yields a car without its prop, and once nothing
        ' loads no further wreck is added.
        World.ModelLoads = Function(model) Not model.Name.StartsWith("Prop_")
        Tick(Of CreateBrokenTraffic)(host)
        World.ModelLoads = Function(model) False
        Tick(Of CreateBrokenTraffic)(host)
        Assert.Empty(World.Props)
        Assert.Single(World.Vehicles)
    End Sub

    <Fact>
    Public Sub FriendlyFireTurnsDamagedSidesHostileUntilThePlayerDies()
        Dim host = Armed()
        Dim soldier = Spawn("S_M_Y_BLACKOPS_01", 0, 20)
        Dim marine = Spawn("S_M_Y_BLACKOPS_02", 0, 25)
        Dim follower = Spawn("random", 0, 5)
        follower.Group = Game.Player.Group
        soldier.DamagedBy.Add(Player())
        follower.DamagedBy.Add(Player())
        Tick(Of FriendlyFire)(host)
        ' Before entry 5, damage by the player leaves the soldier in group 0.
        Assert.Equal(0, soldier.RelationshipGroup)
        Toggle(host, 5)
        Tick(Of FriendlyFire)(host)
        Dim hate = World.AddRelationshipGroup("HateUplayer")
        ' The undamaged marine also switches to the hostile group, so the change reaches the whole
        ' side and not only the damaged ped.
        Assert.Equal({hate, hate, hate}, {soldier.RelationshipGroup, marine.RelationshipGroup, follower.RelationshipGroup})
        AssertBothWays(Relationship.Hate, hate, Player().RelationshipGroup)
        ' The follower leaves the player's group and turns to fight the player.
        Assert.False(follower.IsInGroup)
        Assert.Equal("FightAgainst", follower.TaskName)
        Assert.Same(Player(), follower.TaskTarget)
        ' Once the player is dead, the damaged soldier is removed, the marine stays and the groups
        ' return to companions.
        Player().Health = 0
        Tick(Of FriendlyFire)(host)
        Assert.False(soldier.Exists())
        Assert.True(marine.Exists())
        AssertBothWays(Relationship.Companion, hate, Player().RelationshipGroup)
    End Sub

    <Fact>
    Public Sub BlackoutCityHoldsDownCrowdsAndPoliceAndDarkensOnRequest()
        Dim host = Armed()
        Game.Player.WantedLevel = 3
        ' Ten armed frames clear the wanted level, cap it at zero and zero all three densities
        ' without darkening the city.
        host.Run(10)
        Assert.Equal({0, 0}, {Game.Player.WantedLevel, World.MaxWantedLevel})
        Assert.Equal({0.0F, 0.0F, 0.0F}, {World.PedDensity, World.VehicleDensity, World.ParkedVehicleDensity})
        Assert.False(World.Blackout)
        Toggle(host, 7)
        ' The blackout starts only after entry 7 is selected.
        host.Run(10)
        Assert.True(World.Blackout)
        ' Disarming brings the densities back to 1 and the wanted cap back to 5.
        host.Press(Keys.O)
        Assert.Equal({1.0F, 1.0F, 1.0F}, {World.PedDensity, World.VehicleDensity, World.ParkedVehicleDensity})
        Assert.Equal(5, World.MaxWantedLevel)
    End Sub
End Class
