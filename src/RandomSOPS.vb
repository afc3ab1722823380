' Spawns black-ops soldiers near the player as allies, keeping their number under a configured
' limit. Every 845 ms while toggled on, the tick counts both black-ops models within 60 units and
' chooses a model. If the Random Soldiers setting is on, it also picks a weapon and a spawn point
' 42 units from the player. A spawn then needs the count to be under MaxOPS and a 1 in 16 roll,
' and the soldier joins a group allied with the player's. FriendlyFire turns these same two models
' hostile once the player damages one.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms

Public Class RandomSOPS
    Inherits Script

    Dim son As Boolean = False
    Dim scripton As Keys
    Dim MaxOPS As Integer
    Dim SpecOPSHealth As Integer
    Public Shared SOPS As Boolean = False

    Sub New()
        Interval = 845
        ScriptSettings.Load("LSIv1.4.ini")
        ' The health value, default 175, is applied as both maximum and current health to each
        ' spawned soldier.
        MaxOPS = Settings.GetValue(Of Integer)("Settings", "Special OPS Soldier Max", 10)
        SpecOPSHealth = Settings.GetValue(Of Integer)("Settings", "Special OPS Health", 175)
        scripton = Settings.GetValue(Of Keys)("Settings", "Toggle Script", Keys.O)
        SOPS = Settings.GetValue(Of Boolean)("Settings", "Random Soldiers", False)
    End Sub

    Private Function Ra(ByVal min As Integer, ByVal max As Integer) As Integer
        Static r As System.Random = New Random()
        Return (r.Next(min, max))
    End Function

    Public Sub SOPSSpawn_Tick(sender As Object, e As EventArgs) Handles Me.Tick
        If son = True Then
            ' Only peds within 60 units count toward the limit, so soldiers who wander farther
            ' stop counting and more may spawn.
            Dim Peds() As Ped = World.GetNearbyPeds(Game.Player.Character.Position, 60.0F)
            Dim CountPeds As Single
            Dim soldiermodel As String

            ' Two passes, one per model, add into the same CountPeds, so it ends as the combined
            ' total.
            For Each ped As Ped In Peds

                If Not (ped.Exists) Then
                ElseIf ped Is Nothing Then
                Else
                    If ped.Exists AndAlso Not ped Is Nothing AndAlso ped.Model = "S_M_Y_BLACKOPS_01" Then

                        CountPeds = CountPeds + 1

                    End If
                End If

            Next

            For Each ped As Ped In Peds

                If Not (ped.Exists) Then
                ElseIf ped Is Nothing Then
                Else
                    If ped.Exists AndAlso Not ped Is Nothing AndAlso ped.Model = "S_M_Y_BLACKOPS_02" Then

                        CountPeds = CountPeds + 1

                    End If
                End If

            Next

            Script.Wait(5)

            ' Ra(0, 5) gives 0 to 4. Even values pick the first model and odd values the second,
            ' so the first model comes up three times in five.
            Dim maxnumber As Integer = Ra(0, 5)

            If maxnumber = 0 Then

                soldiermodel = "S_M_Y_BLACKOPS_01"

            End If

            If maxnumber = 1 Then

                soldiermodel = "S_M_Y_BLACKOPS_02"

            End If

            If maxnumber = 2 Then

                soldiermodel = "S_M_Y_BLACKOPS_01"

            End If

            If maxnumber = 3 Then

                soldiermodel = "S_M_Y_BLACKOPS_02"

            End If

            If maxnumber = 4 Then

                soldiermodel = "S_M_Y_BLACKOPS_01"

            End If

            If maxnumber = 5 Then

                soldiermodel = "S_M_Y_BLACKOPS_02"

            End If

            ' With the Random Soldiers setting off, the tick only counts and picks a model and
            ' spawns nothing.
            If SOPS = True Then

                Dim maxnumberOPS As Integer = Ra(0, 5)
                Dim weps As WeaponHash = 0

                If maxnumberOPS = 0 Then

                    weps = WeaponHash.SniperRifle

                End If

                If maxnumberOPS = 1 Then

                    weps = WeaponHash.AdvancedRifle

                End If

                If maxnumberOPS = 2 Then

                    weps = WeaponHash.AssaultSMG

                End If

                If maxnumberOPS = 3 Then

                    weps = WeaponHash.AssaultShotgun

                End If

                If maxnumberOPS = 4 Then

                    weps = WeaponHash.SpecialCarbine

                End If

                If maxnumberOPS = 5 Then

                    weps = WeaponHash.APPistol

                End If

                ' Same rounding and offset scheme as the civilian spawner, at 42 units. With the
                ' player at (100, 200), poscoord 3 gives (58, 242).
                Dim playerposX As Integer = Game.Player.Character.Position.X
                Dim playerposY As Integer = Game.Player.Character.Position.Y
                Dim playerposZ As Integer = Game.Player.Character.Position.Z
                Dim poscoord As Integer = Ra(0, 8)

                If poscoord = 0 Then

                    playerposY = playerposY - 42

                End If

                If poscoord = 1 Then

                    playerposX = playerposX + 42

                    playerposY = playerposY + 42

                End If

                If poscoord = 2 Then

                    playerposX = playerposX - 42

                    playerposY = playerposY - 42

                End If

                If poscoord = 3 Then

                    playerposX = playerposX - 42

                    playerposY = playerposY + 42

                End If

                If poscoord = 4 Then

                    playerposX = playerposX + 42

                    playerposY = playerposY - 42

                End If

                If poscoord = 5 Then

                    playerposX = playerposX + 42

                End If

                If poscoord = 6 Then

                    playerposX = playerposX - 42

                End If

                If poscoord = 7 Then

                    playerposY = playerposY + 42

                End If

                If poscoord = 8 Then

                    playerposY = playerposY - 42

                End If

                Script.Wait(10)

                ' Spawns while the nearby count is under MaxOPS, so with the default of 10 no
                ' eleventh soldier appears.
                If CountPeds >= 0 AndAlso CountPeds < MaxOPS Then

                    Script.Wait(10)

                    ' copspawn must be 9, and Ra(1, 17) gives 1 to 16. That is about one tick in
                    ' 16, roughly every 13.5 seconds at 845 ms, plus the waits.
                    Dim copspawn As Integer = Ra(1, 17)

                    If copspawn = 9 AndAlso Not Game.Player.Character.IsInWater AndAlso Not Game.Player.Character.IsInBoat AndAlso Not Game.Player.Character.IsInFlyingVehicle Then

                        ' The soldier is created at the player's height with no above-ground
                        ' check, unlike the civilian spawns.
                        Dim soldier As Ped = World.CreatePed(soldiermodel, New Vector3(playerposX, playerposY, playerposZ))

                        If Not soldier Is Nothing AndAlso soldier.Exists Then

                            ' This fixed group hash is set first, then replaced by the sops group
                            ' assigned below.
                            Native.Function.Call(Hash.SET_PED_RELATIONSHIP_GROUP_HASH, soldier, -472287501)

                            soldier.Weapons.Give(weps, 2000, True, True)

                            soldier.CanSwitchWeapons = True

                            ' The soldier walks toward a random point within 35 units of where the
                            ' player stood at spawn.
                            soldier.Task.GoTo(Game.Player.Character.Position.Around(35))

                            soldier.MaxHealth = SpecOPSHealth

                            soldier.Health = SpecOPSHealth

                            ' Companion both ways keeps the soldier and the player's group from
                            ' fighting. The group is requested by the same name for every soldier.
                            Dim sopsgroup As Integer = World.AddRelationshipGroup("sops")

                            soldier.RelationshipGroup = sopsgroup

                            World.SetRelationshipBetweenGroups(Relationship.Companion, sopsgroup, Game.Player.Character.RelationshipGroup)

                            World.SetRelationshipBetweenGroups(Relationship.Companion, Game.Player.Character.RelationshipGroup, sopsgroup)

                            ' One soldier in five, on a roll of 4, gets the two extra native
                            ' calls. Each runs only if the soldier is still alive.
                            Dim randomstuff As Integer = Ra(0, 5)

                            If randomstuff = 4 Then

                                Dim randomTestperson5 As Integer = Native.Function.Call(Of Integer)(CType(751455270629331523UL, Hash), soldier)

                                If soldier.IsAlive Then

                                    Native.Function.Call(CType(15665442664280656825UL, Hash), soldier, randomTestperson5, 2076495324)

                                End If

                                If soldier.IsAlive Then

                                    Native.Function.Call(CType(15665442664280656825UL, Hash), soldier, randomTestperson5, 899381934)

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Toggling only gates the tick; soldiers already spawned stay in the world.
    ''' </summary>
    Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = scripton Then
            son = Not son
        End If
    End Sub
End Class
