Imports System.Drawing

''' <summary>
''' Drives the menu through key presses and checks what it draws and what each of its seventeen
''' entries changes in World, the player's weapons and the flags the scripts share. OpenMenu toggles
''' the menu with I. SelectEntry first moves the highlight to the top with NumPad8, then walks down
''' with NumPad2 and confirms with NumPad5; drawn items are read back from UI.Drawn after host.Run.
''' The menu answers only after the O key has armed the scripts, and disarming hides it and restores
''' the radar, wanted level and lights.
''' </summary>
Public Class MenuTests
    ''' <summary>
    ''' Only the highlighted entry is drawn in this colour, so the tests find the selection by
    ''' matching it.
    ''' </summary>
    Private Shared ReadOnly SelectedColor As Color = Color.FromArgb(200, Color.DarkRed)

    Private Shared Function DrawnTexts() As UIText()
        Return UI.Drawn.OfType(Of UIText)().ToArray()
    End Function

    <Fact>
    Public Sub MenuKeysWaitForTheToggleKeyThenShowMoveAndHideTheMenu()
        Dim host = NewHost()
        ' Before arming, the menu key draws nothing.
        OpenMenu(host)
        host.Run(20)
        Assert.Empty(UI.Drawn)
        host.Press(Keys.O)
        OpenMenu(host)
        host.Run(20)
        Dim texts = DrawnTexts()
        ' Eighteen texts are the title plus the seventeen entries.
        Assert.Equal(18, texts.Length)
        Assert.Equal("Los Santos Infection v1.4", texts(0).Caption)
        Assert.Equal("Cycle Weather", texts.Single(Function(t) t.Color = SelectedColor).Caption)
        ' The highlight rectangle is drawn last; over the first entry it sits at (10, 40).
        Assert.Equal(New Point(10, 40), DirectCast(UI.Drawn.Last(), UIRectangle).Position)
        ' One press up and then twenty down lands on entry 17 with the rectangle at (10, 520). The
        ' highlight therefore stops at the ends instead of wrapping, and rows are 30 pixels apart:
        ' 40 + 16 × 30 = 520.
        host.Press(Keys.NumPad8)
        For i = 1 To 20
            host.Press(Keys.NumPad2)
        Next
        host.Run(10)
        Assert.Equal("Toggle Minimap", DrawnTexts().Single(Function(t) t.Color = SelectedColor).Caption)
        Assert.Equal(New Point(10, 520), UI.Drawn.Last().Position)
        ' Entry 4 moves the clock from its starting hour to 13:00, and the highlight stays on the
        ' chosen entry.
        SelectEntry(host, 4)
        host.Run(10)
        Assert.Equal("Advance Time One Hour", DrawnTexts().Single(Function(t) t.Color = SelectedColor).Caption)
        Assert.Equal(New TimeSpan(13, 0, 0), World.Clock)

        ' A second press of the menu key hides the menu, after which the select key no longer
        ' changes the clock.
        OpenMenu(host)
        host.Run(10)
        Assert.Empty(UI.Drawn)
        host.Press(Keys.NumPad5)
        Assert.Equal(New TimeSpan(13, 0, 0), World.Clock)
        OpenMenu(host)
        ' The radar is hidden by hand so that disarming with the menu open must show it again.
        World.RadarShown = False
        host.Run(10)
        host.Press(Keys.O)
        host.Run(10)
        Assert.Empty(UI.Drawn)
        Assert.True(World.RadarShown)
        Assert.Equal(5, World.MaxWantedLevel)
        Assert.False(World.Blackout)
    End Sub

    <Fact>
    Public Sub CycleWeatherStepsThroughThirteenWeathersThenStartsAgain()
        Dim host = Armed()
        OpenMenu(host)
        ' The fourteenth value repeats ExtraSunny, so selection wraps after Christmas.
        Dim expected = {Weather.ExtraSunny, Weather.Clear, Weather.Clouds, Weather.Smog, Weather.Foggy, Weather.Overcast, Weather.Raining,
                        Weather.ThunderStorm, Weather.Neutral, Weather.Snowing, Weather.Blizzard, Weather.Snowlight, Weather.Christmas, Weather.ExtraSunny}
        For Each expectedWeather In expected
            SelectEntry(host, 1)
            Assert.Equal(expectedWeather, World.Weather)
        Next
        ' Each selection posts a notice naming the weather; the last but one is the Christmas
        ' step.
        Assert.Equal("Weather Christmas", UI.Notices(UI.Notices.Count - 2))
    End Sub

    <Fact>
    Public Sub QuickCleanupDeletesAllButThePlayerAndTheWreckProps()
        Dim host = Armed()
        OpenMenu(host)
        ' The litter is made after the menu opens, so only the selection can remove it.
        Dim bench = Litter()
        SelectEntry(host, 2)
        AssertOnlyPlayerAndBenchLeft(bench)
        Assert.Equal("Quick Cleanup", UI.Notices.Last())
    End Sub

    <Fact>
    Public Sub BodyGuardJoinsThePlayerArmedButNotWhileInWater()
        Dim host = Armed()
        OpenMenu(host)
        SelectEntry(host, 3)
        Dim guard = SpawnedPeds().Single()
        ' The guard appears about 8 units from the player, in the player's group and relationship
        ' group, with 2000 rounds.
        Assert.InRange(guard.Position.DistanceTo(Player().Position), 7.9F, 8.1F)
        Assert.Equal(Game.Player.Group, guard.Group)
        Assert.Equal(Player().RelationshipGroup, guard.RelationshipGroup)
        Assert.Equal(2000, guard.Weapons.Ammo(guard.Weapons.Current))
        Assert.Equal({125, 125, 90}, {guard.MaxHealth, guard.Health, guard.Accuracy})
        ' In water no second guard spawns, yet the notice is still posted both times.
        Player().IsInWater = True
        SelectEntry(host, 3)
        Assert.Single(SpawnedPeds())
        Assert.Equal({"Body Guard Spawned", "Body Guard Spawned"}, UI.Notices.Skip(1))
        Player().IsInWater = False
        ' With models failing, thirty more selections still add no guard.
        World.ModelLoads = Function(model) False
        For i = 1 To 30
            SelectEntry(host, 3)
        Next
        Assert.Single(SpawnedPeds())
    End Sub

    <Fact>
    Public Sub AdvanceTimeMovesTheClockOnAnHourAndPadsTheMinutes()
        Dim host = Armed()
        OpenMenu(host)
        ' 23:05:09 moves to 0:05:09: the hour wraps past midnight and the seconds are kept.
        World.Clock = New TimeSpan(23, 5, 9)
        SelectEntry(host, 4)
        Assert.Equal(New TimeSpan(0, 5, 9), World.Clock)
        ' The hour is not padded but the minutes are padded to two digits, as 0:05 and 14:30 show.
        Assert.Equal("Advanced Time To 0:05", UI.Notices.Last())
        World.Clock = New TimeSpan(13, 30, 0)
        SelectEntry(host, 4)
        Assert.Equal("Advanced Time To 14:30", UI.Notices.Last())
    End Sub

    <Fact>
    Public Sub TogglesFlipTheirSharedFlagsWithANotice()
        Dim host = Armed()
        OpenMenu(host)
        ' Index i pairs with menu entry 5 + i and notices(i); entry 6 drives two flags at once.
        Dim flags As Func(Of Boolean)() = {
            Function() FriendlyFire.ffkeypress, Function() CreateBrokenTraffic.okspawn AndAlso MarinesAndSpecOpsVehicles.okspawn,
            Function() BlackoutCity.Blackout, Function() MarinesAndSpecOpsVehicles.Marinesvehicles, Function() MarinesAndSpecOpsVehicles.SOPSvehicles,
            Function() MarinesAndSpecOpsVehicles.Heli, Function() RandomSOPS.SOPS, Function() RandomPedSpawns.randompeds}
        Dim notices = {"Friendly Fire On", "Broken Down Traffic On", "Blackout Started", "Marine Transports Activated",
                       "Spec Ops Transports Activated", "Helicopter Assist Activated", "Random Soldiers Activated", "Random Survivors Activated"}
        For i = 0 To 7
            Assert.False(flags(i)())
            SelectEntry(host, 5 + i)
            Assert.True(flags(i)())
            Assert.Equal(notices(i), UI.Notices.Last())
        Next
        ' Selecting entry 6 again clears both of its flags, so every toggle flips rather than
        ' sets.
        SelectEntry(host, 6)
        Assert.False(CreateBrokenTraffic.okspawn OrElse MarinesAndSpecOpsVehicles.okspawn)
        Assert.Equal("Broken Down Traffic Off", UI.Notices.Last())
    End Sub

    <Fact>
    Public Sub WeaponEntriesArmThePlayerAndTheMinimapFlips()
        Dim host = Armed()
        OpenMenu(host)
        Dim weapons = Player().Weapons
        ' Entries 13 to 15 each give 100 rounds and equip that weapon, so the last one stays
        ' current.
        For Each entry In {13, 14, 15}
            SelectEntry(host, entry)
            Assert.Equal(100, weapons.Ammo(weapons.Current))
        Next
        Assert.Equal("CombatPistol PumpShotgun AdvancedRifle", String.Join(" ", weapons.Ammo.Keys))
        Assert.Equal(WeaponHash.AdvancedRifle, weapons.Current)
        SelectEntry(host, 16)
        ' Entry 16 adds both flashlight components to the current rifle and posts two notices.
        Assert.Equal("AtArFlsh AtPiFlsh", String.Join(" ", weapons.Components(WeaponHash.AdvancedRifle)))
        Assert.Equal({"Flashlight Added To Weapon", "Flashlight Added To Weapon"}, UI.Notices.Skip(UI.Notices.Count - 2))
        ' Entry 17 flips the radar on each press, starting from shown.
        For Each shown In {True, False, True}
            SelectEntry(host, 17)
            Assert.Equal(shown, World.RadarShown)
        Next
    End Sub
End Class
