' Occasionally spawns a random armed civilian near the player, either as a follower who joins the
' player's group or as a hostile who fights the player. Every 2121 ms, while toggled on and with
' the Random Pedestrians setting on, the tick counts grouped peds. It then picks a weapon and a
' spawn point offset 40 units from the player, and rolls separately for a follower and for a
' hostile. Both kinds are created invisible and deleted if they stand 4 or more units above the
' ground.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms

Public Class RandomPedSpawns
    Inherits Script

    Dim son As Boolean = False
    Dim scripton As Keys
    Public Shared randompeds As Boolean = False

    Sub New()
        Interval = 2121
        ScriptSettings.Load("LSIv1.4.ini")
        scripton = Settings.GetValue(Of Keys)("Settings", "Toggle Script", Keys.O)
        randompeds = Settings.GetValue(Of Boolean)("Settings", "Random Pedestrians", False)
    End Sub

    ''' <summary>
    ''' Static keeps one Random across calls, so quick successive calls do not restart from a new
    ''' seed. Next excludes its upper bound, so Ra(1, 65) returns 1 through 64.
    ''' </summary>
    Private Function Ra(ByVal min As Integer, ByVal max As Integer) As Integer
        Static r As System.Random = New Random()
        Return (r.Next(min, max))
    End Function

    Public Sub CivilianSpawn_Tick(sender As Object, e As EventArgs) Handles Me.Tick

        If son = True Then

            If randompeds = True Then

                Dim groupedpeds As Single
                Dim countwant As Single
                Dim WorldPeds() As Ped = World.GetAllPeds()

                For Each ped As Ped In WorldPeds

                    ' Peds that no longer exist fall into the empty branches and are skipped.
                    If Not (ped.Exists) Then
                    ElseIf ped Is Nothing Then
                    Else
                        If ped.Exists AndAlso Not ped Is Nothing AndAlso ped.IsInGroup AndAlso Not ped.Equals(Game.Player.Character) Then

                            ' Counts peds in any group other than the player; this total limits
                            ' follower spawns further down.
                            groupedpeds = groupedpeds + 1

                        End If
                    End If

                Next

                For Each ped2 As Ped In WorldPeds

                    If Not (ped2.Exists) Then
                    ElseIf ped2 Is Nothing Then
                    Else
                        If ped2.Exists AndAlso Not ped2 Is Nothing AndAlso Not ped2.IsInGroup AndAlso Not ped2.Equals(Game.Player.Character) AndAlso Not ped2.RelationshipGroup = 0 AndAlso Not ped2.RelationshipGroup = -1533126372 Then

                            countwant = countwant + 1

                        End If
                    End If

                Next

                Script.Wait(10)

                ' One weapon is chosen per tick and handed to whichever of the two spawns happens.
                Dim maxnumber As Integer = Ra(0, 4)
                Dim weps As WeaponHash = 0

                If maxnumber = 0 Then

                    weps = WeaponHash.SawnOffShotgun

                End If

                If maxnumber = 1 Then

                    weps = WeaponHash.VintagePistol

                End If

                If maxnumber = 2 Then

                    weps = WeaponHash.PumpShotgun

                End If

                If maxnumber = 3 Then

                    weps = WeaponHash.Pistol50

                End If

                If maxnumber = 4 Then

                    weps = WeaponHash.SNSPistol

                End If

                ' The Single coordinates are converted to Integer, so they are rounded to whole
                ' units. With the player at (100, 200), poscoord 1 gives (140, 240) and poscoord 6
                ' gives (60, 200). Z stays at the player's height.
                Dim playerposX As Integer = Game.Player.Character.Position.X
                Dim playerposY As Integer = Game.Player.Character.Position.Y
                Dim playerposZ As Integer = Game.Player.Character.Position.Z
                Dim poscoord As Integer = Ra(0, 8)

                If poscoord = 0 Then

                    playerposY = playerposY - 40

                End If

                If poscoord = 1 Then

                    playerposX = playerposX + 40

                    playerposY = playerposY + 40

                End If

                If poscoord = 2 Then

                    playerposX = playerposX - 40

                    playerposY = playerposY - 40

                End If

                If poscoord = 3 Then

                    playerposX = playerposX - 40

                    playerposY = playerposY + 40

                End If

                If poscoord = 4 Then

                    playerposX = playerposX + 40

                    playerposY = playerposY - 40

                End If

                If poscoord = 5 Then

                    playerposX = playerposX + 40

                End If

                If poscoord = 6 Then

                    playerposX = playerposX - 40

                End If

                If poscoord = 7 Then

                    playerposY = playerposY + 40

                End If

                If poscoord = 8 Then

                    playerposY = playerposY - 40

                End If

                Dim randomTask As Integer = Ra(0, 2)

                ' A follower needs at most three grouped peds and a roll of exactly 42, a 1 in 64
                ' chance. At 2121 ms per tick that averages about one attempt every 136 seconds.
                ' The player must also not be in water, a boat or a flying vehicle.
                If groupedpeds <= 3 Then

                    Dim Cspawn As Integer = Ra(1, 65)

                    If Cspawn = 42 AndAlso Not Game.Player.Character.IsInWater AndAlso Not Game.Player.Character.IsInBoat AndAlso Not Game.Player.Character.IsInFlyingVehicle Then

                        Dim follower As Ped = World.CreateRandomPed(New Vector3(playerposX, playerposY, playerposZ))

                        If Not follower Is Nothing AndAlso follower.Exists Then

                            ' Keeping the ped hidden until it passes the height check means one
                            ' that gets deleted is never seen.
                            follower.IsVisible = False

                            World.GetGroundHeight(follower.Position)

                            ' Spawning at the player's height can leave the ped above lower
                            ' ground, for example when the player stands on a slope. At 4 or more
                            ' units up it is removed instead of kept.
                            If follower.Exists AndAlso Not follower Is Nothing AndAlso follower.HeightAboveGround >= 4 Then

                                follower.MarkAsNoLongerNeeded()

                                follower.Delete()

                            Else

                                ' The ped joins the player's group with the player set as leader,
                                ' so it follows the player. The group's separation range is set to
                                ' 60.
                                Dim rGroup As Integer = Native.Function.Call(Of Integer)(Hash.GET_PLAYER_GROUP, Game.Player.Handle)

                                Native.Function.Call(Hash.SET_PED_AS_GROUP_MEMBER, follower.Handle, rGroup)

                                follower.RelationshipGroup = Game.Player.Character.RelationshipGroup

                                Native.Function.Call(Hash.SET_PED_AS_GROUP_LEADER, Game.Player.Character, rGroup)

                                Native.Function.Call(Hash.SET_GROUP_SEPARATION_RANGE, rGroup, 60.0F)

                                follower.Weapons.Give(weps, 2000, True, True)

                                Native.Function.Call(CType(12223926206249021672UL, Hash), follower, True)

                                follower.Accuracy = 90

                                follower.IsVisible = True

                                follower.MaxHealth = 125

                                follower.Health = 125

                                ' The task picked earlier decides the follower's behaviour: fight
                                ' hated targets within 20 units, walk to a point within 10 units
                                ' of the player, or guard its spot.
                                If randomTask = 0 Then

                                    follower.Task.FightAgainstHatedTargets(20)

                                End If

                                If randomTask = 1 Then

                                    follower.Task.GoTo(Game.Player.Character.Position.Around(10))

                                End If

                                If randomTask = 2 Then

                                    follower.Task.GuardCurrentPosition()

                                End If

                                Script.Wait(10)

                                ' Ra(0, 8) gives 0 to 7, so about one follower in eight gets the
                                ' two extra native calls below. Each call runs only while the ped
                                ' is alive.
                                Dim randomCom As Integer = Ra(0, 8)

                                If randomCom = 7 Then

                                    Dim randomPedgrp As Integer = Native.Function.Call(Of Integer)(CType(751455270629331523UL, Hash), follower)

                                    If follower.IsAlive Then

                                        Native.Function.Call(CType(15665442664280656825UL, Hash), follower, randomPedgrp, 2076495324)

                                    End If

                                    If follower.IsAlive Then

                                        Native.Function.Call(CType(15665442664280656825UL, Hash), follower, randomPedgrp, 899381934)

                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

                Script.Wait(10)

                ' The hostile roll is separate from the follower roll on the same tick. aicop must
                ' be 19, and Ra(1, 33) gives 1 to 32, so the chance is 1 in 32. It has the same
                ' water, boat and flying checks, and no count limits how many hostiles exist.
                Dim aicop As Integer = Ra(1, 33)

                If aicop = 19 AndAlso Not Game.Player.Character.IsInWater AndAlso Not Game.Player.Character.IsInBoat AndAlso Not Game.Player.Character.IsInFlyingVehicle Then

                    Dim hostile As Ped = World.CreateRandomPed(New Vector3(playerposX, playerposY, playerposZ))

                    If Not hostile Is Nothing AndAlso hostile.Exists Then

                        hostile.IsVisible = False

                        World.GetGroundHeight(hostile.Position)

                        If hostile.Exists AndAlso Not hostile Is Nothing AndAlso hostile.HeightAboveGround >= 4 Then

                            hostile.MarkAsNoLongerNeeded()

                            hostile.Delete()

                        Else

                            hostile.IsEnemy = True

                            hostile.Weapons.Give(weps, 2000, True, True)

                            hostile.Accuracy = 90

                            hostile.IsVisible = True

                            hostile.MaxHealth = 175

                            hostile.Health = 175

                            ' The hostile's group is set to hate the player's group and two fixed
                            ' group hashes in both directions. It is then told to fight hated
                            ' targets within 30 units, and AlwaysKeepTask keeps it on that task.
                            Dim playercausedenemy As Integer = World.AddRelationshipGroup("HateUPlayer")

                            hostile.RelationshipGroup = playercausedenemy

                            World.SetRelationshipBetweenGroups(Relationship.Hate, playercausedenemy, -1533126372)

                            World.SetRelationshipBetweenGroups(Relationship.Hate, -1533126372, playercausedenemy)

                            World.SetRelationshipBetweenGroups(Relationship.Hate, playercausedenemy, Game.Player.Character.RelationshipGroup)

                            World.SetRelationshipBetweenGroups(Relationship.Hate, Game.Player.Character.RelationshipGroup, playercausedenemy)

                            World.SetRelationshipBetweenGroups(Relationship.Hate, playercausedenemy, -472287501)

                            World.SetRelationshipBetweenGroups(Relationship.Hate, -472287501, playercausedenemy)

                            hostile.Task.FightAgainstHatedTargets(30)

                            hostile.AlwaysKeepTask = True

                        End If

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Flipping son only stops or starts the tick's work; peds already spawned remain.
    ''' </summary>
    Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = scripton Then
            son = Not son
        End If
    End Sub

End Class
