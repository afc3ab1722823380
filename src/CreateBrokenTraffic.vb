' Spawns abandoned, damaged cars and wreck props around the player while the script is switched on
' and the settings file enables broken traffic. The constructor reads the toggle key and that
' switch, and the key handler flips the on flag. Each tick, when both flags are set, first walks
' every world vehicle, counting most of them and revealing or deleting hidden ones. Then, if
' fifteen or fewer were counted, it creates one hidden car of a random model, drops a wreck prop
' beside it and damages it at random. New cars start invisible, so the walk on later ticks
' decides, from distance and screen visibility, whether each one appears or is removed.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms

Public Class CreateBrokenTraffic
  Inherits Script

  ''' <summary>
  ''' Flipped by the toggle key; while False every tick returns at once, so the script starts idle.
  ''' </summary>
  Dim son As Boolean = False
  ''' <summary>
  ''' Key read from the settings file, defaulting to O when the entry is absent.
  ''' </summary>
  Dim scripton As Keys
  ''' <summary>
  ''' Second gate, read once in the constructor; the toggle key never changes it.
  ''' </summary>
  Public Shared okspawn As Boolean = False

  Sub New()
    ' Ticks are at least 174 ms apart, and each Script.Wait inside a tick adds to that.
    Interval = 174
    Settings.Load("LSIv1.4.ini")
    scripton = Settings.GetValue("Settings", "Toggle Script", Keys.O)
    okspawn = Settings.GetValue("Settings", "Toggle Broken Traffic", False)
  End Sub

  ''' <summary>
  ''' Returns min up to max minus one, because Random.Next excludes its upper bound; for example
  ''' Ra(1, 4) yields 1, 2 or 3. The Static generator is created once, so all calls draw from one
  ''' sequence.
  ''' </summary>
  Private Function Ra(min As Integer, max As Integer) As Integer
    Static rnds As New Random()
    Return rnds.Next(min, max)
  End Function

  Sub TrafficVehicles_Tick(sender As Object, e As EventArgs) Handles Me.Tick

    If son = True Then
      If okspawn = True Then

        Dim voitures As Single = 0

        For Each Vehicule In World.GetAllVehicles
          If Vehicule.Exists Then
            If Vehicule IsNot Nothing Then
              If Vehicule.Exists AndAlso Vehicule IsNot Nothing AndAlso Not Vehicule.Model = "Valkyrie" AndAlso Not Vehicule.Model = "Mesa3" AndAlso Not Vehicule.Model = "Barracks" AndAlso Not Vehicule.Model = "Crusader" Then
                voitures = voitures + 1
              End If

              If Vehicule.Exists AndAlso Vehicule IsNot Nothing Then
                ' Hidden vehicles are shown once far enough away: at least 86 units when on
                ' screen, or 45 when off screen. For example, a hidden car 60 units away stays
                ' hidden while on screen but is revealed as soon as it leaves the screen.
                If Vehicule.Position.DistanceTo(Game.Player.Character.Position) >= 86 AndAlso Vehicule.IsVisible = False AndAlso Vehicule.IsOnScreen = True Then
                  Vehicule.IsVisible = True
                End If
              End If

              If Vehicule.Exists AndAlso Vehicule IsNot Nothing Then
                If Vehicule.Position.DistanceTo(Game.Player.Character.Position) >= 45 AndAlso Vehicule.IsVisible = False AndAlso Vehicule.IsOnScreen = False Then
                  Vehicule.IsVisible = True
                End If
              End If

              If Vehicule.Exists AndAlso Vehicule IsNot Nothing Then
                ' A hidden vehicle within 25 units that is on screen is deleted instead, so a
                ' spawned car the player nears while looking at it never pops into view.
                If Vehicule.Position.DistanceTo(Game.Player.Character.Position) <= 25 AndAlso Vehicule.IsVisible = False AndAlso Vehicule.IsOnScreen = True Then
                  Vehicule.MarkAsNoLongerNeeded()
                  Vehicule.Delete()
                End If

              End If
              ' Yields to the game after each vehicle, so one pass can span many frames; a vehicle
              ' may vanish meanwhile, which is why Exists is checked again before each rule.
              Script.Wait(10)
            End If
          End If
        Next

        Dim nb As String = Nothing
        ' Ra(1, 20) gives 1 to 19; for example 7 picks landstalker. tornado3 appears at both 9 and
        ' 19, so it is twice as likely as the other models.
        Dim vehicule2 As Integer = Ra(1, 20)
        If vehicule2 = 1 Then
          nb = "surfer2"
        End If
        If vehicule2 = 2 Then
          nb = "rebel"
        End If
        If vehicule2 = 3 Then
          nb = "police3"
        End If
        If vehicule2 = 4 Then
          nb = "police"
        End If
        If vehicule2 = 5 Then
          nb = "oracle"
        End If
        If vehicule2 = 6 Then
          nb = "minivan"
        End If
        If vehicule2 = 7 Then
          nb = "landstalker"
        End If
        If vehicule2 = 8 Then
          nb = "firetruk"
        End If
        If vehicule2 = 9 Then
          nb = "tornado3"
        End If
        If vehicule2 = 10 Then
          nb = "emperor2"
        End If
        If vehicule2 = 11 Then
          nb = "dubsta"
        End If
        If vehicule2 = 12 Then
          nb = "dilettante"
        End If
        If vehicule2 = 13 Then
          nb = "washington"
        End If
        If vehicule2 = 14 Then
          nb = "ambulance"
        End If
        If vehicule2 = 15 Then
          nb = "buffalo"
        End If
        If vehicule2 = 16 Then
          nb = "voodoo2"
        End If
        If vehicule2 = 17 Then
          nb = "bobcatxl"
        End If
        If vehicule2 = 18 Then
          nb = "blista"
        End If
        If vehicule2 = 19 Then
          nb = "tornado3"
        End If
        If vehicule2 = 20 Then
          nb = "trash2"
        End If

        Script.Wait(10)

        Dim daborded As String = Nothing

        ' With 16 or more counted vehicles nothing spawns this tick, and the walk above is all
        ' that runs.
        If voitures <= 15 Then

          ' Ra(1, 4) gives 1, 2 or 3, choosing wreck 14, 12 or 9.
          Dim objectquidoitetraberse As Single = Ra(1, 4)

          If objectquidoitetraberse = 0 Then
            daborded = "Prop_Rub_CarWreck_14"
          End If
          If objectquidoitetraberse = 1 Then
            daborded = "Prop_Rub_CarWreck_14"
          End If
          If objectquidoitetraberse = 2 Then
            daborded = "Prop_Rub_CarWreck_12"
          End If
          If objectquidoitetraberse = 3 Then
            daborded = "Prop_Rub_CarWreck_9"
          End If
          If objectquidoitetraberse = 4 Then
            daborded = "Prop_Rub_CarWreck_3"
          End If
          If objectquidoitetraberse = 5 Then
            daborded = "Prop_Rub_CarWreck_3"
          End If

          Script.Wait(10)

          ' Created at a point around the player with a radius of 95; if creation fails the tick
          ' ends here.
          Dim voiture2 = World.CreateVehicle(nb, Game.Player.Character.Position.Around(95))
          If voiture2 Is Nothing Then Return
          ' Kept hidden until the distance rules in the vehicle walk on a later tick reveal or
          ' delete it.
          voiture2.IsVisible = False

          voiture2.EngineRunning = False
          voiture2.LightsOn = False

          If voiture2.Exists AndAlso voiture2 IsNot Nothing Then
            voiture2.DirtLevel = 2
            ' Heading scales with the model roll; for example a roll of 19 gives 247 degrees.
            voiture2.Heading = vehicule2 * 13
            ' Moved onto the nearest street first, then settled onto the ground there.
            voiture2.PlaceOnNextStreet()
            voiture2.PlaceOnGround()

            voiture2.LightsOn = False
            voiture2.EngineRunning = False

            ' The wreck prop goes within 5 units of the car and gets a random heading from 1 to
            ' 359.
            Dim objecttrverser As Prop = World.CreateProp(daborded, voiture2.Position.Around(5), False, True)

            If objecttrverser IsNot Nothing AndAlso objecttrverser.Exists Then
              objecttrverser.Heading = Ra(1, 360)
            End If

            ' AndAlso binds tighter than Or, so each model is paired with its own siren test; any
            ' of the four emergency models gets its siren switched on.
            If voiture2.Model = "police" AndAlso voiture2.SirenActive = False Or voiture2.Model = "police3" AndAlso voiture2.SirenActive = False Or voiture2.Model = "ambulance" AndAlso voiture2.SirenActive = False Or voiture2.Model = "firetruk" AndAlso voiture2.SirenActive = False Then
              voiture2.SirenActive = True
            End If

            Dim voldepnu As Single = 0

            ' Both outcomes make the same native force call on the car.
            voldepnu = Ra(1, 2)

            If voldepnu = 1 Then

              [Function].Call(Hash.APPLY_FORCE_TO_ENTITY, voiture2, True, 6.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, True, False, True, True)

            End If

            If voldepnu = 2 Then
              [Function].Call(Hash.APPLY_FORCE_TO_ENTITY, voiture2, True, 6.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, True, False, True, True)
            End If
            Script.Wait(10)

            Dim porte As Integer = 0
            ' Ra(0, 8) gives 0 to 7. Every value marks the car undriveable; 3 also sets engine
            ' health to 12–24 and opens the hood, 5 smashes both right windows and lights the
            ' interior, and 7 sets petrol tank health to 20–89.
            porte = Ra(0, 8)
            If porte = 0 Then
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If porte = 1 Then
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If porte = 2 Then
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If porte = 3 Then
              voiture2.EngineHealth = Ra(12, 25)
              voiture2.OpenDoor(VehicleDoor.Hood, False, True)
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If porte = 4 Then
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If porte = 5 Then
              voiture2.SmashWindow(VehicleWindow.FrontRightWindow)
              voiture2.SmashWindow(VehicleWindow.BackRightWindow)
              voiture2.InteriorLightOn = True
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If porte = 6 Then
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If porte = 7 Then
              voiture2.PetrolTankHealth = Ra(20, 90)
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If porte = 8 Then
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If

            Dim multiplecasses As Single = 0

            ' Ra(1, 11) gives 1 to 10. The values 1, 6 and 10 add no damage; the others open or
            ' break doors, and some lower engine health further.
            multiplecasses = Ra(1, 11)

            If multiplecasses = 2 Then
              voiture2.OpenDoor(VehicleDoor.Trunk, False, True)
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If

            If multiplecasses = 3 Then
              voiture2.OpenDoor(VehicleDoor.FrontLeftDoor, False, True)
              voiture2.EngineHealth = Ra(12, 25)
              voiture2.OpenDoor(VehicleDoor.Hood, False, True)
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If multiplecasses = 4 Then
              voiture2.OpenDoor(VehicleDoor.FrontRightDoor, False, True)
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If multiplecasses = 5 Then
              voiture2.InteriorLightOn = True
              voiture2.EngineHealth = Ra(22, 55)
              voiture2.OpenDoor(VehicleDoor.Hood, False, True)
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If multiplecasses = 7 Then
              voiture2.BreakDoor(VehicleDoor.FrontRightDoor)
              voiture2.OpenDoor(VehicleDoor.BackRightDoor, False, True)
              voiture2.InteriorLightOn = True
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If multiplecasses = 8 Then
              voiture2.BreakDoor(VehicleDoor.FrontLeftDoor)
              voiture2.OpenDoor(VehicleDoor.BackLeftDoor, False, True)
              voiture2.InteriorLightOn = True
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If
            If multiplecasses = 9 Then
              voiture2.OpenDoor(VehicleDoor.BackRightDoor, False, True)
              voiture2.InteriorLightOn = True
              voiture2.EngineHealth = Ra(12, 45)
              voiture2.OpenDoor(VehicleDoor.Hood, False, True)
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, True)
            End If

            Dim vieclem As Integer = 0

            ' A roll of 14, one chance in 16, makes the car driveable again and overwrites any
            ' lower engine and tank health set above. Door and window damage stays.
            vieclem = Ra(0, 16)

            If vieclem = 14 Then
              [Function].Call(Hash.SET_VEHICLE_UNDRIVEABLE, voiture2, False)
              voiture2.EngineHealth = 475
              voiture2.PetrolTankHealth = 650
            End If

          End If
        End If
      End If
    End If

  End Sub
  ''' <summary>
  ''' Pressing the configured key flips the on flag each time, so one key both starts and stops
  ''' spawning.
  ''' </summary>
  Private Sub ScriptOn_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    If e.KeyCode = scripton Then
      son = Not son
    End If
  End Sub

End Class
