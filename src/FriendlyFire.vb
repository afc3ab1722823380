' Turns the black-ops soldiers against the player once the player damages one of them, and turns
' grouped followers the player hurts into attackers. While the toggle and the Friendly Fire
' setting are both on, the tick scans every ped. A hit on either black-ops model raises the
' Soldierkiller counter. While that counter is at least 1, each black-ops ped is moved into a
' relationship group that hates the player's group. When the player is dead those relations go
' back to companion and the counter resets.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms

Public Class FriendlyFire
    Inherits Script

    Dim son As Boolean = False
    Dim scripton As Keys
    Dim Soldierkiller As Integer = 0
    Dim frfire As Boolean
    Public Shared ffkeypress As Boolean = False

    Sub New()
        scripton = Settings.GetValue(Of Keys)("Settings", "Toggle Script", Keys.O)
        ffkeypress = Settings.GetValue(Of Boolean)("Settings", "Friendly Fire", False)
        ' Interval is in milliseconds, so a full ped scan starts roughly twice a second.
        Interval = 478
    End Sub

    Private Sub FriendlyAttacks_Tick(sender As Object, e As EventArgs) Handles Me.Tick

        If son = True Then
            If ffkeypress = True Then

                ' Clearing the counter after death stops later scans from marking soldiers hostile
                ' until the player damages one again.
                If Game.Player.Character.IsDead = True AndAlso Soldierkiller >= 1 Then

                    Soldierkiller = 0

                End If

                Dim pedss() As Ped = World.GetAllPeds()

                For Each ped As Ped In pedss

                    If Not (ped.Exists) Then
                    ElseIf ped Is Nothing Then
                    Else

                        Dim relgrp As Integer
                        Dim relgrp2 As Integer
                        Dim hitops1 As Integer
                        Dim hitops2 As Integer
                        Dim hostileops1 As Integer
                        Dim hostileops2 As Integer

                        If ped.Exists AndAlso Not ped Is Nothing AndAlso ped.Model = "S_M_Y_BLACKOPS_01" AndAlso ped.HasBeenDamagedBy(Game.Player.Character) Then

                            hitops1 = 1

                        Else

                            hitops1 = 0

                        End If

                        If ped.Model = "S_M_Y_BLACKOPS_02" AndAlso ped.HasBeenDamagedBy(Game.Player.Character) Then

                            hitops2 = 1

                        Else

                            hitops2 = 0

                        End If

                        If hitops1 = 1 OrElse hitops2 = 1 Then

                            ' The counter grows by one for each damaged soldier found in each
                            ' scan. The checks below only test whether it has reached 1.
                            Soldierkiller = Soldierkiller + 1

                        End If

                        ' The two 10 ms waits per ped yield to the game inside the loop, so a scan
                        ' takes at least 20 ms per ped. With 50 peds that is about one second,
                        ' longer than the tick interval.
                        Script.Wait(10)

                        If ped.Exists AndAlso Not ped Is Nothing AndAlso ped.Model = "S_M_Y_BLACKOPS_01" AndAlso Soldierkiller >= 1 Then

                            hostileops1 = 1

                        Else

                            hostileops1 = 0

                        End If

                        If ped.Model = "S_M_Y_BLACKOPS_02" AndAlso Soldierkiller >= 1 Then

                            hostileops2 = 1

                        Else

                            hostileops2 = 0

                        End If

                        If hostileops1 = 1 OrElse hostileops2 = 1 Then

                            ' The group is requested by name for each qualifying ped, and
                            ' relations are then set both ways so the soldier and the player's
                            ' group treat each other as enemies.
                            relgrp = World.AddRelationshipGroup("HateUplayer")

                            ped.RelationshipGroup = relgrp

                            If ped.RelationshipGroup = relgrp Then

                                World.ClearRelationshipBetweenGroups(Relationship.Companion, relgrp, Game.Player.Character.RelationshipGroup)

                                World.SetRelationshipBetweenGroups(Relationship.Hate, relgrp, Game.Player.Character.RelationshipGroup)

                                World.SetRelationshipBetweenGroups(Relationship.Hate, Game.Player.Character.RelationshipGroup, relgrp)

                            End If

                            ' A dead player undoes the hostility: companion both ways, counter
                            ' back to 0, and soldiers the player had damaged are released and
                            ' deleted so they are gone after respawn.
                            If Soldierkiller >= 0 AndAlso Game.Player.Character.IsDead Then

                                World.SetRelationshipBetweenGroups(Relationship.Companion, relgrp, Game.Player.Character.RelationshipGroup)

                                World.SetRelationshipBetweenGroups(Relationship.Companion, Game.Player.Character.RelationshipGroup, relgrp)

                                Soldierkiller = 0

                                If ped.Exists AndAlso Not ped Is Nothing AndAlso ped.HasBeenDamagedBy(Game.Player.Character) Then

                                    ped.MarkAsNoLongerNeeded()

                                    ped.Delete()

                                End If

                            End If

                        End If

                        Script.Wait(10)

                        ' Covers every other ped that is in a group, is not the player and has
                        ' been damaged by the player. It is pulled out of its group, put in the
                        ' hate group and told to fight the player.
                        If ped.Exists AndAlso Not ped Is Nothing AndAlso Not ped.Model = "S_M_Y_BLACKOPS_01" AndAlso Not ped.Model = "S_M_Y_BLACKOPS_02" AndAlso ped.HasBeenDamagedBy(Game.Player.Character) AndAlso ped.IsInGroup AndAlso Not ped.Equals(Game.Player.Character) Then

                            Native.Function.Call(Hash.REMOVE_PED_FROM_GROUP, ped)

                            relgrp2 = World.AddRelationshipGroup("HateUplayer")

                            ped.RelationshipGroup = relgrp2

                            If ped.RelationshipGroup = relgrp2 Then

                                World.ClearRelationshipBetweenGroups(Relationship.Companion, relgrp2, Game.Player.Character.RelationshipGroup)

                                World.SetRelationshipBetweenGroups(Relationship.Hate, relgrp2, Game.Player.Character.RelationshipGroup)

                                World.SetRelationshipBetweenGroups(Relationship.Hate, Game.Player.Character.RelationshipGroup, relgrp2)

                                ped.Task.FightAgainst(Game.Player.Character)

                            End If

                        End If

                    End If

                Next
            End If
        End If

    End Sub

    Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = scripton Then
            son = Not son
            If son = True Then

                ' Lets the player hurt friendly peds, which the damage checks in the tick rely on.
                Native.Function.Call(Hash.SET_CAN_ATTACK_FRIENDLY, Game.Player.Character, True, True)

            Else

                ' Switching off only resets the counter; relationships already set to hate are
                ' left as they are.
                Soldierkiller = 0

            End If
        End If
    End Sub

End Class
