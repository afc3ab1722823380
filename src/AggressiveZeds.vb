' Sends persistent, living, ungrouped peds to attack nearby peds and to close in on the player,
' and tidies up peds that are hidden. A key press flips a shared on/off flag. On each tick, and
' only while that flag is set, the handler walks every ped in the world and pairs each qualifying
' ped with its neighbours inside a configurable radius. It issues fight tasks in both directions,
' and the two black-ops models join in by distance alone. It then applies a fixed sequence of
' visibility, deletion and movement rules to each persistent ped.
Imports GTA
Imports GTA.Math

Public Class AggressiveZeds
    Inherits Script

    ''' <summary>
    ''' Shared on/off flag, flipped by the key handler and read at the start of every tick; it
    ''' starts off, so nothing happens until the key is pressed once.
    ''' </summary>
    Dim son As Boolean = False
    ''' <summary>
    ''' Toggle key read from the script's settings, falling back to O when the entry is absent.
    ''' </summary>
    Dim scripton As Keys = Settings.GetValue(Of Keys)("Settings", "Toggle Script", Keys.O)
    ''' <summary>
    ''' Radius passed to GetNearbyPeds around each qualifying ped, default 10; a larger value means
    ''' more neighbours get fight tasks and more work per tick.
    ''' </summary>
    Dim zombieawareness As Integer = Settings.GetValue(Of Integer)("Settings", "Zombie Awareness", 10)

    Sub New()
        ' Milliseconds between ticks; the Wait calls inside the tick add to this, so the real gap
        ' grows with the number of qualifying peds.
        Interval = 398
    End Sub

    Private Sub ZombiesAttack_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick

        If son Then
            Dim allpeds = World.GetAllPeds() 'Used to grab all peds
            Dim nearbypeds() As Ped 'Used to grab only the pedestrians around the ped
            Dim closeped As Ped 'Used in the "if" loops, grabs a single ped from the nearby peds

            For Each ped In allpeds
                If ped.Exists = True Then 'Checks if... the ped exists...
                    If ped Is Nothing Then
                        Continue For
                    End If

                    ' Only peds passing all these checks start the pairing below; every existing
                    ' ped, qualifying or not, still falls through to the cleanup rules afterwards.
                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent AndAlso ped.IsAlive AndAlso
                        Not ped = Game.Player.Character AndAlso Not ped.IsInGroup AndAlso
                        Not ped.Model = "S_M_Y_BLACKOPS_01" AndAlso
                        Not ped.Model = "S_M_Y_BLACKOPS_02" Then

                        ' Pauses the script 15 ms per qualifying ped: with 20 qualifying peds, one
                        ' pass spends at least 300 ms here.
                        Wait(15)

                        nearbypeds = World.GetNearbyPeds(ped.Position, zombieawareness) 'Grabs all peds surrounding the ped
                        For Each closeped In nearbypeds
                            If closeped.Exists = True Then
                                If closeped Is Nothing Then
                                    Continue For
                                End If

                                Dim idlefight As Integer = If(closeped.Exists AndAlso closeped IsNot Nothing AndAlso closeped.IsAlive AndAlso
                                                              Not ped.RelationshipGroup = -1533126372 AndAlso
                                                              Not ped = Game.Player.Character AndAlso
                                                              closeped.IsInGroup, 1, 0)

                                'Set up for zombies who're close to the specops, and looking to fight! *THIS IS ONLY THE DISTANCE CHECK*
                                Dim sok1 As Integer = If(closeped.Model = "S_M_Y_BLACKOPS_01" AndAlso
                                                         ped.Position.DistanceTo(closeped.Position) <= 12, 1, 0)
                                ' Either black-ops model within 12 units triggers the attack
                                ' whatever idlefight says; for example, one standing 10 units away
                                ' sets sok1 or sok2 to 1.
                                Dim sok2 As Integer = If(closeped.Model = "S_M_Y_BLACKOPS_02" AndAlso
                                                         ped.Position.DistanceTo(closeped.Position) <= 12, 1, 0)
                                ' The flags are Integers, so Or is bitwise and any nonzero result
                                ' counts as True: idlefight 0, sok1 1, sok2 0 gives 1, and ped
                                ' attacks closeped.
                                If (idlefight Or sok1 Or sok2) Then
                                    ped.Task.FightAgainst(closeped)
                                End If

                                Dim idlefight2 As Integer = If(closeped.Exists AndAlso closeped IsNot Nothing AndAlso
                                                               Not closeped.RelationshipGroup = -1533126372 AndAlso
                                                               closeped.IsAlive AndAlso
                                                               Not closeped = Game.Player.Character AndAlso
                                                              Not ped = Game.Player.Character AndAlso
                                                               closeped.IsInGroup, 1, 0)

                                'Set up for specops who're close to zombies, and looking to fight! *THIS IS ONLY THE DISTANCE CHECK*
                                Dim sok3 As Integer = If(closeped.Model = "S_M_Y_BLACKOPS_01" AndAlso
                                                         ped.Position.DistanceTo(closeped.Position) <= 20, 1, 0)
                                ' The reverse direction uses a wider 20-unit reach, and the second
                                ' black-ops model only reacts when it is not in a helicopter.
                                Dim sok4 As Integer = If(Not closeped.IsInHeli AndAlso closeped.Model = "S_M_Y_BLACKOPS_02" AndAlso
                                                         ped.Position.DistanceTo(closeped.Position) <= 20, 1, 0)
                                ' Here closeped gets the task, so by the distance checks alone a
                                ' first-model neighbour 15 units away attacks ped even though ped
                                ' would not attack it at that range.
                                If (idlefight2 Or sok3 Or sok4) Then
                                    closeped.Task.FightAgainst(ped)
                                End If
                            End If
                        Next

                    End If

                    ' Each cleanup block re-checks Exists and persistence before touching the ped,
                    ' because an earlier block may already have deleted it.
                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent Then
                        ' The walking condition keeps this rule apart from the deletion rule
                        ' below, even at exactly 20 units where both distance tests hold.
                        If ped.Position.DistanceTo(Game.Player.Character.Position) >= 20 AndAlso
                        ped.IsVisible = False AndAlso
                        Not ped.IsOnScreen AndAlso
                        ped.HeightAboveGround < 0.5 AndAlso
                        ped.IsWalking Then
                            ped.IsVisible = True
                        End If
                    End If

                    ' Must run before the catch-all unhide rule further down, which would
                    ' otherwise make such a ped visible so that it no longer matched here.
                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent Then
                        If ped.Position.DistanceTo(Game.Player.Character.Position) <= 20 AndAlso
                        ped.IsVisible = False AndAlso
                        Not ped.IsOnScreen AndAlso
                        ped.HeightAboveGround < 0.5 AndAlso
                        Not ped.IsWalking Then
                            ped.MarkAsNoLongerNeeded()
                            ped.Delete()
                        End If
                    End If

                    ' Also deletes hidden, stationary peds within 20 units that are more than 4
                    ' units above ground, whether on screen or not.
                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent Then
                        If ped.Position.DistanceTo(Game.Player.Character.Position) <= 20 AndAlso
                           ped.IsVisible = False AndAlso
                         ped.HeightAboveGround > 4 AndAlso Not ped = Game.Player.Character AndAlso
                            Not ped.IsWalking Then
                            ped.MarkAsNoLongerNeeded()
                            ped.Delete()
                        End If
                    End If

                    ' Any persistent ped still hidden and off screen at this point is made
                    ' visible, regardless of distance.
                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent Then
                        If ped.IsVisible = False AndAlso
                        ped.IsOnScreen = False Then
                            ped.IsVisible = True
                        End If
                    End If

                    ' Hidden on-screen peds are only unhidden when at least 40 units away and
                    ' grounded, so closer hidden on-screen peds stay hidden.
                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent Then
                        If ped.Position.DistanceTo(Game.Player.Character.Position) >= 40 AndAlso
                        ped.IsVisible = False AndAlso
                        ped.IsOnScreen AndAlso
                        Not ped.IsInAir AndAlso
                        ped.HeightAboveGround < 0.5 Then
                            ped.IsVisible = True
                        End If
                    End If

                    If ped.Exists AndAlso ped IsNot Nothing AndAlso ped.IsPersistent Then
                        If ped.Position.DistanceTo(Game.Player.Character.Position) >= 13 AndAlso
                        Not ped = Game.Player.Character AndAlso
                        Not ped.IsInGroup AndAlso
                        Not ped.Model = "S_M_Y_BLACKOPS_02" AndAlso
                        Not ped.Model = "S_M_Y_BLACKOPS_01" AndAlso
                        Not ped.Model = "s_m_y_swat_01" AndAlso
                        Not ped.IsOnScreen Then
                            ' Distant off-screen peds head for a point around the player at radius
                            ' 22 rather than all converging on one spot; peds within 13 units are
                            ' not re-tasked.
                            ped.Task.GoTo(Game.Player.Character.Position.Around(22))
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Any other key is ignored, so only the configured key alternates the flag.
        If e.KeyCode <> scripton Then
            Exit Sub
        End If

        son = Not son 'Toggle Script On!
    End Sub
End Class
