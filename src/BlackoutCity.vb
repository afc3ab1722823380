' Applies a city blackout and empties the streets while a toggle key has switched the script on.
' The two tick handlers share the son flag. One suppresses the wanted level and zeroes pedestrian,
' vehicle and parked-vehicle density. The other applies the Blackout setting to the world's
' lights. The key handler flips son, and when switching off it restores the density multipliers to
' 1 and the maximum wanted level to 5.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms

Public Class BlackoutCity
    Inherits Script

    Dim son As Boolean = False
    Dim scripton As Keys
    Public Shared Blackout As Boolean = False

    Sub New()
        ScriptSettings.Load("LSIv1.4.ini")
        scripton = Settings.GetValue(Of Keys)("Settings", "Toggle Script", Keys.O)
        Blackout = Settings.GetValue(Of Boolean)("Settings", "Blackout City", False)
    End Sub

    Public Sub Traffic_Tick(sender As Object, e As EventArgs) Handles Me.Tick
        If son = True Then
            Native.Function.Call(CType(11795143047108103093UL, Hash), True)
            Game.Player.WantedLevel = 0
            Native.Function.Call(Hash.SET_MAX_WANTED_LEVEL, 0)
            ' The density natives act only on the frame they are called in, so they are repeated
            ' on every tick while the script is on.
            Native.Function.Call(Hash.SET_PED_DENSITY_MULTIPLIER_THIS_FRAME, 0)
            Native.Function.Call(Hash.SET_VEHICLE_DENSITY_MULTIPLIER_THIS_FRAME, 0)
            Native.Function.Call(Hash.SET_PARKED_VEHICLE_DENSITY_MULTIPLIER_THIS_FRAME, 0)
        End If
    End Sub

    Public Sub ShutHerDown_Tick(sender As Object, e As EventArgs) Handles Me.Tick
        If son = True Then
            ' Blackout is Public Shared and re-read on each tick, so another script changing it
            ' takes effect on the next tick while son is true.
            If Blackout = True Then

                World.SetBlackout(True)

            End If

            If Blackout = False Then

                World.SetBlackout(False)

            End If
        End If
    End Sub

    Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = scripton Then
            son = Not son
            If son = True Then

            Else
                Native.Function.Call(Hash.SET_PED_DENSITY_MULTIPLIER_THIS_FRAME, 1)
                Native.Function.Call(Hash.SET_VEHICLE_DENSITY_MULTIPLIER_THIS_FRAME, 1)
                Native.Function.Call(Hash.SET_PARKED_VEHICLE_DENSITY_MULTIPLIER_THIS_FRAME, 1)
                Native.Function.Call(Hash.SET_MAX_WANTED_LEVEL, 5)
            End If
        End If
    End Sub

End Class
