' Adds an in-game option menu that works only while a master toggle is on. One key flips that
' toggle and another shows or hides the menu, while up, down and select keys move a highlight and
' run the chosen action; all of these keys are read from the script's settings, with defaults. The
' menu is a UIContainer built on first open and drawn every tick. Its item list holds the title at
' index 0, one text per option at indexes 1 to 17, and the highlight rectangle as the last item,
' so an option's index equals its menu_selected number. Actions either change the game directly or
' flip shared flags on other script classes and report the new state.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing


Public Class ScriptSelection
    Inherits Script

    ''' <summary>
    ''' Health and max health given to each spawned bodyguard; read from the BodyGuard Health
    ''' setting, and 125 when the key is absent.
    ''' </summary>
    Dim BGHealth As Integer
    ''' <summary>
    ''' Desired minimap state; menu option 17 flips it and then shows or hides the radar to match.
    ''' </summary>
    Dim minm As Boolean = False
    ''' <summary>
    ''' Key that flips son; ScriptOn_KeyDown compares it with e.KeyCode, so only that exact key
    ''' counts.
    ''' </summary>
    Dim scripton As Keys
    Public Sub New()
        ScriptSettings.Load("LSIv1.4.ini")

        ' Each GetValue returns its last argument when the key is missing from the Settings
        ' section.
        scripton = Settings.GetValue(Of Keys)("Settings", "Toggle Script", Keys.O)
        Togmenu = Settings.GetValue(Of Keys)("Settings", "Activate Menu", Keys.I)
        BGHealth = Settings.GetValue(Of Integer)("Settings", "BodyGuard Health", 125)
        Togup = Settings.GetValue(Of Keys)("Settings", "Menu Up Key", Keys.NumPad8)
        Togdown = Settings.GetValue(Of Keys)("Settings", "Menu Down Key", Keys.NumPad2)
        togenter = Settings.GetValue(Of Keys)("Settings", "Menu Select Key", Keys.NumPad5)
        minm = Settings.GetValue(Of Boolean)("Settings", "Toggle Minimap", False)


    End Sub
    ''' <summary>
    ''' Master on flag; while it is False, OnKeyDown returns at once, so the menu can be neither
    ''' opened nor used.
    ''' </summary>
    Dim son As Boolean = False
    ''' <summary>
    ''' Random.Next excludes max, so Ra(0, 10) returns 0 to 9 and Ra(0, 5) returns 0 to 4; the
    ''' Static instance is created on the first call and reused by later calls.
    ''' </summary>
    Private Function Ra(min As Integer, max As Integer) As Integer
        Static Rndm As New Random
        Return Rndm.Next(min, max)
    End Function

    ''' <summary>
    ''' Stays Nothing until the menu key is first pressed while son is True; after that the same
    ''' container is kept and only its Enabled flag changes.
    ''' </summary>
    Dim menux As UIContainer
    Dim Togmenu As Keys
    Dim Togup As Keys
    Dim Togdown As Keys
    Dim togenter As Keys
    ''' <summary>
    ''' Draws the menu every tick, offset by 20,20; before the menu exists menux is Nothing, and the
    ''' resulting exception is swallowed by the empty Catch.
    ''' </summary>
    Public Sub Menu_Tick(sender As Object, e As EventArgs) Handles Me.Tick
        Try
            menux.Draw(New Size(20, 20))
        Catch
        End Try
    End Sub

    Dim menux2 As UIContainer
    Public Sub Menu2_Tick(sender As Object, e As EventArgs) Handles Me.Tick
        Try
            menux2.Draw(New Size(20, 20))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Index of the highlighted option, equal to its index in menux.Items because item 0 is the
    ''' title; the up and down handlers keep it between 1 and 17.
    ''' </summary>
    Dim menu_selected As Integer = 1
    Dim menu_created As Boolean
    Dim menu_selected_color As Color = Color.FromArgb(200, Color.DarkRed)
    Dim menu_unselected_color As Color = Color.FromArgb(200, Color.WhiteSmoke)
    ''' <summary>
    ''' Tests keys with Game.IsKeyPressed, which reads the live key state rather than e.KeyCode, so
    ''' any KeyDown event while a configured key is held triggers that key's branch.
    ''' </summary>
    Public Sub OnKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If son = False Then Return
        If Game.IsKeyPressed(Togmenu) Then

            If menu_created = False Then

                menux = menu(New UIContainer())

                menux.Items.Add(menu_text("Los Santos Infection v1.4", New Point(10, 10), 0.65, Color.DarkRed, GTA.Font.ChaletComprimeCologne))


                menux.Items.Add(menu_text("Cycle Weather", New Point(10, 40), 0.35, menu_selected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Quick Cleanup", New Point(10, 70), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Spawn Body Guard", New Point(10, 100), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Advance Time One Hour", New Point(10, 130), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Toggle Friendly Fire", New Point(10, 160), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Toggle Broken Traffic", New Point(10, 190), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Blackout City", New Point(10, 220), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Toggle Marine Transports", New Point(10, 250), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Toggle Spec Ops Transports", New Point(10, 280), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Toggle Helicopter Assist", New Point(10, 310), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Random Soldiers On Foot", New Point(10, 340), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Random Pedestrians", New Point(10, 370), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Give Player Pistol + 100 Bullets", New Point(10, 400), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Give Player Shotgun + 100 Shells", New Point(10, 430), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Give Player Advanced Rifle + 100 Bullets", New Point(10, 460), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Add Flashlight To Player Weapon", New Point(10, 490), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))
                menux.Items.Add(menu_text("Toggle Minimap", New Point(10, 520), 0.35, menu_unselected_color, GTA.Font.ChaletLondon))

                ' With the title and 17 options Items.Count is 18, and multiplication binds first,
                ' so the height is 10 + 540 - 1 = 549; this replaces the 300 set by menu().
                menux.Size = New Size(320, 10 + 30 * menux.Items.Count - 1)
                ' The highlight is added last and must stay last, because the up and down handlers
                ' remove it by index and re-add it; at menu_selected 1 it sits at y 40, on the
                ' first option's row.
                menux.Items.Add(menu_selection(New Point(10, 10 + 30 * menu_selected)))

                menu_created = True
                ' Set False so that the toggle just below shows the menu on the first press; later
                ' presses alternate between hiding and showing it.
                menux.Enabled = False

            End If
            menux.Enabled = Not menux.Enabled
        End If

        ' Up and down still move the highlight while the menu is hidden; only the select actions
        ' below check Enabled.
        If menux Is Nothing Then Return

        If Game.IsKeyPressed(Togdown) Then

            menu_selected += 1
            ' Items.Count is 19 here (title, 17 options and highlight), so max is 17, the last
            ' option, and max + 1 is the highlight's index.
            Dim max = menux.Items.Count - 2
            If menu_selected > max Then
                menu_selected = max
            Else
                ' Example: moving from 2 to 3 greys item 2, replaces the highlight with one at y
                ' 100 and colours item 3 dark red.
                menux.Items(menu_selected - 1).Color = menu_unselected_color
                menux.Items.RemoveAt(max + 1)
                menux.Items.Add(menu_selection(New Point(10, 10 + 30 * menu_selected)))
                menux.Items(menu_selected).Color = menu_selected_color
            End If
        End If

        If Game.IsKeyPressed(Togup) Then

            menu_selected -= 1

            ' At the top the value is clamped back to 1 and nothing is redrawn.
            If menu_selected < 1 Then
                menu_selected = 1
            Else
                ' The previously highlighted option is the one below the new selection; the
                ' highlight is removed as the last item and re-added at y 10 + 30 * menu_selected.
                menux.Items(menu_selected + 1).Color = menu_unselected_color
                menux.Items.RemoveAt(menux.Items.Count - 1)
                menux.Items.Add(menu_selection(New Point(10, 10 + 30 * menu_selected)))
                menux.Items(menu_selected).Color = menu_selected_color
            End If
        End If

        If menux.Enabled = True Then


            ' Each branch re-tests the select key, and the numbers follow the order in which the
            ' options were added, so adding or moving an option means changing both places.
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 1 Then
                weather()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 2 Then
                QuickCleanup()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 3 Then
                BodyGuard()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 4 Then
                AdvanceTime()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 5 Then
                ToggleFF()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 6 Then
                ToggleTraffic()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 7 Then
                ToggleBlackout()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 8 Then
                ToggleMarineTransports()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 9 Then
                ToggleSpecOpsTransports()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 10 Then
                ToggleHeli()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 11 Then
                ToggleRandomSoldiers()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 12 Then
                ToggleRandomPeds()
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 13 Then
                Game.Player.Character.Weapons.Give(WeaponHash.CombatPistol, 0, True, True)
                UI.Notify("Combat Pistol Acquired")
                ' The new weapon is put in hand, so the ammo below is set on it.
                Dim playerwep As Int32 = [Function].Call(Of Int32)(Hash.GET_SELECTED_PED_WEAPON, Game.Player.Character)
                [Function].Call(Hash.SET_PED_AMMO, Game.Player.Character, playerwep, 100)
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 14 Then
                ' Same pattern as option 13: the weapon is given with no ammo and equipped, then
                ' the weapon now in hand is set to 100 rounds.
                Game.Player.Character.Weapons.Give(WeaponHash.PumpShotgun, 0, True, True)
                UI.Notify("Pump Shotgun Acquired")
                Dim playerwep As Int32 = [Function].Call(Of Int32)(Hash.GET_SELECTED_PED_WEAPON, Game.Player.Character)
                [Function].Call(Hash.SET_PED_AMMO, Game.Player.Character, playerwep, 100)
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 15 Then
                Game.Player.Character.Weapons.Give(WeaponHash.AdvancedRifle, 0, True, True)
                UI.Notify("Advanced Rifle Acquired")
                Dim playerwep As Int32 = [Function].Call(Of Int32)(Hash.GET_SELECTED_PED_WEAPON, Game.Player.Character)
                [Function].Call(Hash.SET_PED_AMMO, Game.Player.Character, playerwep, 100)
            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 16 Then

                ' Both flashlight components are tried on the weapon currently in hand, so while
                ' the player is alive the notification appears twice.
                Dim playerwep As Int32 = [Function].Call(Of Int32)(Hash.GET_SELECTED_PED_WEAPON, Game.Player.Character)
                If Game.Player.Character.IsAlive Then
                    [Function].Call(Hash.GIVE_WEAPON_COMPONENT_TO_PED, Game.Player.Character, playerwep, WeaponComponentHash.AtArFlsh)
                    UI.Notify("Flashlight Added To Weapon")
                End If
                If Game.Player.Character.IsAlive Then
                    [Function].Call(Hash.GIVE_WEAPON_COMPONENT_TO_PED, Game.Player.Character, playerwep, WeaponComponentHash.AtPiFlsh)
                    UI.Notify("Flashlight Added To Weapon")
                End If


            End If
            If Game.IsKeyPressed(togenter) AndAlso menu_selected = 17 Then
                minm = Not minm
                If minm = True Then
                    [Function].Call(Hash.DISPLAY_RADAR, True)
                Else
                    [Function].Call(Hash.DISPLAY_RADAR, False)
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Position in the 13-step weather cycle; at 0, the next call to weather selects ExtraSunny.
    ''' </summary>
    Dim wc As Single = 0
    ''' <summary>
    ''' Applies the shared background colour and position; the height of 300 is replaced in
    ''' OnKeyDown once the item count is known.
    ''' </summary>
    Public Function menu(menu_rect As UIContainer) As UIContainer

        menu_rect.Color = Color.FromArgb(130, 35, 40, 49)
        menu_rect.Position = New Point(10, 10)
        menu_rect.Size = New Size(320, 300)

        Return menu_rect
    End Function

    ''' <summary>
    ''' Semi-transparent white bar, 300 wide and 19 tall, placed on the option row whose y it is
    ''' given.
    ''' </summary>
    Public Function menu_selection(position As Point) As UIElement
        Return New UIRectangle(position, New Point(300, 19)) With {.Color = Color.FromArgb(200, 255, 255, 255)}
    End Function

    Public Function menu_text(caption As String, position As Point, text_size As Double, text_color As Color, fontx As GTA.Font) As UIText
        Return New UIText(caption, position, text_size, text_color) With {.Font = fontx}
    End Function

    ''' <summary>
    ''' Runs on every KeyDown, including keys meant for the menu, but acts only on the exact
    ''' scripton key.
    ''' </summary>
    Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode <> scripton Then Return

        son = Not son
        If son = True Then

        Else
            ' Turning the script off hides the menu, shows the radar, sets the maximum wanted
            ' level to 5 and ends the blackout; turning it on changes nothing by itself.
            If menux IsNot Nothing Then menux.Enabled = False
            [Function].Call(Hash.DISPLAY_RADAR, True)
            [Function].Call(Hash.SET_MAX_WANTED_LEVEL, 5)
            World.SetBlackout(False)
        End If
    End Sub

    ''' <summary>
    ''' Flips the shared FriendlyFire.ffkeypress flag and announces its new value; the other Toggle
    ''' methods below follow the same pattern with their own flags.
    ''' </summary>
    Private Sub ToggleFF()
        FriendlyFire.ffkeypress = Not FriendlyFire.ffkeypress
        If FriendlyFire.ffkeypress = True Then
            UI.Notify("Friendly Fire On")
        Else
            UI.Notify("Friendly Fire Off")
        End If

    End Sub
    Private Sub ToggleTraffic()
        ' The message reports MarinesAndSpecOpsVehicles.okspawn, while CreateBrokenTraffic.okspawn
        ' is flipped as well, so each call inverts both flags.
        MarinesAndSpecOpsVehicles.okspawn = Not MarinesAndSpecOpsVehicles.okspawn

        If MarinesAndSpecOpsVehicles.okspawn = True Then
            UI.Notify("Broken Down Traffic On")
        Else
            UI.Notify("Broken Down Traffic Off")
        End If
        CreateBrokenTraffic.okspawn = Not CreateBrokenTraffic.okspawn
    End Sub

    Private Sub ToggleBlackout()
        BlackoutCity.Blackout = Not BlackoutCity.Blackout
        If BlackoutCity.Blackout = True Then
            UI.Notify("Blackout Started")
        Else
            UI.Notify("Blackout Ended")
        End If
    End Sub

    Private Sub ToggleMarineTransports()
        MarinesAndSpecOpsVehicles.Marinesvehicles = Not MarinesAndSpecOpsVehicles.Marinesvehicles
        If MarinesAndSpecOpsVehicles.Marinesvehicles = True Then
            UI.Notify("Marine Transports Activated")
        Else
            UI.Notify("Marine Transports Deactivated")
        End If
    End Sub
    Private Sub ToggleSpecOpsTransports()
        MarinesAndSpecOpsVehicles.SOPSvehicles = Not MarinesAndSpecOpsVehicles.SOPSvehicles
        If MarinesAndSpecOpsVehicles.SOPSvehicles = True Then
            UI.Notify("Spec Ops Transports Activated")
        Else
            UI.Notify("Spec Ops Transports Deactivated")
        End If
    End Sub

    Private Sub ToggleHeli()
        MarinesAndSpecOpsVehicles.Heli = Not MarinesAndSpecOpsVehicles.Heli
        If MarinesAndSpecOpsVehicles.Heli = True Then
            UI.Notify("Helicopter Assist Activated")
        Else
            UI.Notify("Helicopter Assist Deactivated")
        End If
    End Sub
    Private Sub ToggleRandomSoldiers()
        RandomSOPS.SOPS = Not RandomSOPS.SOPS
        If RandomSOPS.SOPS = True Then
            UI.Notify("Random Soldiers Activated")
        Else
            UI.Notify("Random Soldiers Deactivated")
        End If
    End Sub
    Private Sub ToggleRandomPeds()
        RandomPedSpawns.randompeds = Not RandomPedSpawns.randompeds
        If RandomPedSpawns.randompeds = True Then
            UI.Notify("Random Survivors Activated")
        Else
            UI.Notify("Random Survivors Deactivated")
        End If
    End Sub


    Public Sub weather()
        ' Each call advances wc by one and applies the matching weather; at 13 (Christmas) wc
        ' resets to 0, so the fourteenth call starts again at ExtraSunny.
        wc = wc + 1
        If wc = 1 Then
            World.Weather = GTA.Weather.ExtraSunny
            UI.Notify("Weather ExtraSunny")
        End If
        If wc = 2 Then
            World.Weather = GTA.Weather.Clear
            UI.Notify("Weather Clear")
        End If
        If wc = 3 Then
            World.Weather = GTA.Weather.Clouds
            UI.Notify("Weather Clouds")
        End If
        If wc = 4 Then
            World.Weather = GTA.Weather.Smog
            UI.Notify("Weather Smog")
        End If
        If wc = 5 Then
            World.Weather = GTA.Weather.Foggy
            UI.Notify("Weather Foggy")
        End If
        If wc = 6 Then
            World.Weather = GTA.Weather.Overcast
            UI.Notify("Weather Overcast")
        End If
        If wc = 7 Then
            World.Weather = GTA.Weather.Raining
            UI.Notify("Weather Raining")
        End If
        If wc = 8 Then
            World.Weather = GTA.Weather.ThunderStorm
            UI.Notify("Weather Thunderstorm")
        End If
        If wc = 9 Then
            World.Weather = GTA.Weather.Neutral
            UI.Notify("Weather Neutral")
        End If
        If wc = 10 Then
            World.Weather = GTA.Weather.Snowing
            UI.Notify("Weather Snowing")
        End If
        If wc = 11 Then
            World.Weather = GTA.Weather.Blizzard
            UI.Notify("Weather Blizzard")
        End If
        If wc = 12 Then
            World.Weather = GTA.Weather.Snowlight
            UI.Notify("Weather Snowlight")
        End If
        If wc = 13 Then
            World.Weather = GTA.Weather.Christmas
            UI.Notify("Weather Christmas")
            wc = 0
        End If
    End Sub

    Public Sub QuickCleanup()

        ' Takes snapshots of every ped, vehicle and prop in the world, then deletes every ped
        ' except the player's character, every vehicle whoever is in it, and props with one of
        ' four car wreck models.
        Dim NearbyPeds() As Ped = World.GetAllPeds()
        Dim NearbyVehicle() As Vehicle = World.GetAllVehicles()
        Dim NearbyObjects() As [Prop] = World.GetAllProps

        For Each Ped As Ped In NearbyPeds
            If Ped.Exists() Then
                If Ped Is Nothing Then Continue For
                If Ped.Exists AndAlso Not Ped Is Nothing AndAlso Not Ped = Game.Player.Character Then
                    Ped.MarkAsNoLongerNeeded()
                    Ped.Delete()
                End If
            End If
        Next

        For Each Vehicle As Vehicle In NearbyVehicle

            If Vehicle.Exists AndAlso Not Vehicle Is Nothing Then
                Vehicle.MarkAsNoLongerNeeded()
                Vehicle.Delete()
            End If

        Next

        For Each [Prop] As [Prop] In NearbyObjects
            If [Prop].Exists() Then
                If [Prop] Is Nothing Then Continue For
                ' Or is evaluated after AndAlso, so this reads as (exists and first wreck model)
                ' Or any of the other three models; with the Exists check above, any prop with a
                ' listed model is deleted.
                If [Prop].Exists AndAlso Not [Prop] Is Nothing AndAlso [Prop].Model = "Prop_Rub_CarWreck_14" Or [Prop].Model = "Prop_Rub_CarWreck_12" Or [Prop].Model = "Prop_Rub_CarWreck_9" Or [Prop].Model = "Prop_Rub_CarWreck_3" Then
                    [Prop].MarkAsNoLongerNeeded()
                    [Prop].Delete()
                End If
            End If
        Next

        UI.Notify("Quick Cleanup")

    End Sub

    Public Sub BodyGuard()
        Dim FriendActor As String
        Dim rani = Ra(0, 10)
        If rani = 0 Then FriendActor = "S_M_Y_XMech_02"
        If rani = 1 Then FriendActor = "S_M_Y_Barman_01"
        If rani = 2 Then FriendActor = "CSB_BallasOG"
        If rani = 3 Then FriendActor = "G_F_Y_Families_01"
        If rani = 4 Then FriendActor = "A_M_Y_VinDouche_01"
        If rani = 5 Then FriendActor = "s_m_m_bouncer_01"
        If rani = 6 Then FriendActor = "s_m_m_autoshop_01"
        If rani = 7 Then FriendActor = "a_f_m_eastsa_01"
        If rani = 8 Then FriendActor = "a_f_m_ktown_01"
        If rani = 9 Then FriendActor = "a_m_m_skater_01"
        If rani = 10 Then FriendActor = "S_M_Y_XMech_02"

        ' Ra(0, 5) returns 0 to 4 and picks one of the weapon hashes below, which the guard
        ' receives with 2000 rounds and equips.
        Dim Weapon = Ra(0, 5)
        Dim PedsWeapons As Hash
        If Weapon = 0 Then PedsWeapons = &H1B06D571
        If Weapon = 1 Then PedsWeapons = &H83839C4
        If Weapon = 2 Then PedsWeapons = &H9D61E50FUL
        If Weapon = 3 Then PedsWeapons = &HA3D4D34
        If Weapon = 4 Then PedsWeapons = &HAF113F99UL
        If Weapon = 5 Then PedsWeapons = &HAF113F99UL
        ' No guard is spawned while the player is in water, in a boat or in a flying vehicle, but
        ' the notification at the end is shown either way.
        If Game.Player.Character.IsInWater = False AndAlso Game.Player.Character.IsInBoat = False AndAlso Game.Player.Character.IsInFlyingVehicle = False Then
            Dim guard As Ped = World.CreateRandomPed(Game.Player.Character.Position.Around(8.0F))
            If Not guard Is Nothing Then
                If guard.Exists AndAlso Not guard Is Nothing Then
                    ' Makes the player's character leader of the player group and the guard a
                    ' member of it, with the player's relationship group; the separation range
                    ' lets the guard be up to 60 units from the group.
                    [Function].Call(Hash.SET_PED_AS_GROUP_MEMBER, Game.Player.Character, True, True)
                    Dim intPlayerGroupIndex As Integer = [Function].Call(Of Integer)(Hash.GET_PLAYER_GROUP, Game.Player.Handle)
                    [Function].Call(Hash.SET_PED_AS_GROUP_MEMBER, guard.Handle, intPlayerGroupIndex)

                    guard.RelationshipGroup = Game.Player.Character.RelationshipGroup
                    [Function].Call(Hash.SET_PED_AS_GROUP_LEADER, Game.Player.Character, intPlayerGroupIndex)

                    [Function].Call(Hash.SET_GROUP_SEPARATION_RANGE, intPlayerGroupIndex, 60.0F)


                    guard.Weapons.Give(PedsWeapons, 2000, True, True)

                    guard.MaxHealth = BGHealth
                    guard.Health = BGHealth
                    guard.Accuracy = 90
                End If
            End If

            Dim accesory As Integer
            ' On one draw in five (value 4), both flashlight components are added to the weapon
            ' the guard holds.
            accesory = Ra(0, 5)
            If accesory = 4 AndAlso Not guard Is Nothing Then
                Dim guardwep As Int32 = [Function].Call(Of Int32)(Hash.GET_SELECTED_PED_WEAPON, guard)
                If guard.IsAlive Then
                    [Function].Call(Hash.GIVE_WEAPON_COMPONENT_TO_PED, guard, guardwep, WeaponComponentHash.AtArFlsh)

                End If
                If guard.IsAlive Then
                    [Function].Call(Hash.GIVE_WEAPON_COMPONENT_TO_PED, guard, guardwep, WeaponComponentHash.AtPiFlsh)

                End If
            End If
        End If
        UI.Notify("Body Guard Spawned")
    End Sub

    Public Sub AdvanceTime()
        Dim Hour As Integer
        Dim Minute As Integer
        Dim Second As Integer
        ' Example: at 23:05 the hour wraps to 0, the clock is set to 0:05 with the seconds kept,
        ' and the message reads "Advanced Time To 0:05"; minutes below 10 get a leading zero,
        ' hours do not.
        Hour = [Function].Call(Of Integer)(Hash.GET_CLOCK_HOURS)
        Minute = [Function].Call(Of Integer)(Hash.GET_CLOCK_MINUTES)
        Second = [Function].Call(Of Integer)(Hash.GET_CLOCK_SECONDS)
        Hour = Hour + 1
        If Hour = 24 Then
            Hour = 0
        End If
        ' Wait pauses this script for 5 ms before the new time is written.
        Wait(5)
        [Function].Call(Hash.SET_CLOCK_TIME, Hour, Minute, Second)
        Dim message = "Advanced Time To "
        If Minute <= 9 Then
            UI.Notify(message & Hour & ":0" & Minute)
        End If
        If Minute >= 10 Then
            UI.Notify(message & Hour & ":" & Minute)
        End If
    End Sub

End Class
