' Stand-in for the game's script API: native calls. Every call is counted by hash; those whose result
' a script reads back, or whose effect a job shows, change the in-memory world. A native that a
' script passes as a bare number stays that number.
Namespace GTA.Native
    ''' <summary>
    ''' Members are numbered 0, 1, 2 and so on in declaration order, not by the game's native
    ''' hashes. A script that casts a real hash number therefore reaches no Case in Run and only has
    ''' its call counted.
    ''' </summary>
    Public Enum Hash As ULong
        APPLY_FORCE_TO_ENTITY
        DISABLE_PED_PAIN_AUDIO
        DISPLAY_RADAR
        GET_CLOCK_HOURS
        GET_CLOCK_MINUTES
        GET_CLOCK_SECONDS
        GET_PLAYER_GROUP
        GET_SELECTED_PED_WEAPON
        GIVE_WEAPON_COMPONENT_TO_PED
        HAS_ANIM_SET_LOADED
        REMOVE_PED_FROM_GROUP
        REQUEST_ANIM_SET
        SET_BLOCKING_OF_NON_TEMPORARY_EVENTS
        SET_CAN_ATTACK_FRIENDLY
        SET_CLOCK_TIME
        SET_GROUP_SEPARATION_RANGE
        SET_MAX_WANTED_LEVEL
        SET_PARKED_VEHICLE_DENSITY_MULTIPLIER_THIS_FRAME
        SET_PED_AMMO
        SET_PED_AS_GROUP_LEADER
        SET_PED_AS_GROUP_MEMBER
        SET_PED_CAN_EVASIVE_DIVE
        SET_PED_DENSITY_MULTIPLIER_THIS_FRAME
        SET_PED_HEARING_RANGE
        SET_PED_MOVEMENT_CLIPSET
        SET_PED_RELATIONSHIP_GROUP_HASH
        SET_PED_SEEING_RANGE
        SET_PED_SHOOT_RATE
        SET_PLAYER_WEAPON_DAMAGE_MODIFIER
        SET_VEHICLE_DENSITY_MULTIPLIER_THIS_FRAME
        SET_VEHICLE_UNDRIVEABLE
        TASK_HELI_MISSION
    End Enum

    Public Class InputArgument
        Public ReadOnly Value As Object

        Public Sub New(value As Object)
            Me.Value = value
        End Sub

        Public Shared Widening Operator CType(value As Boolean) As InputArgument
            Return New InputArgument(value)
        End Operator

        Public Shared Widening Operator CType(value As Integer) As InputArgument
            Return New InputArgument(value)
        End Operator

        Public Shared Widening Operator CType(value As UInteger) As InputArgument
            Return New InputArgument(value)
        End Operator

        Public Shared Widening Operator CType(value As Single) As InputArgument
            Return New InputArgument(value)
        End Operator

        Public Shared Widening Operator CType(value As Double) As InputArgument
            Return New InputArgument(value)
        End Operator

        Public Shared Widening Operator CType(value As String) As InputArgument
            Return New InputArgument(value)
        End Operator

        Public Shared Widening Operator CType(value As Entity) As InputArgument
            Return New InputArgument(value)
        End Operator
    End Class

    Public NotInheritable Class [Function]
        Public Shared Sub [Call](nativeHash As Hash, ParamArray arguments As InputArgument())
            Run(nativeHash, arguments)
        End Sub

        ''' <summary>A native that the stand-in does not carry out gives the type's default value.</summary>
        Public Shared Function [Call](Of T)(nativeHash As Hash, ParamArray arguments As InputArgument()) As T
            Dim result = Run(nativeHash, arguments)
            If result Is Nothing Then Return Nothing
            Return CType(Convert.ChangeType(result, GetType(T)), T)
        End Function

        Private Shared Function Run(nativeHash As Hash, args As InputArgument()) As Object
            Dim count As Integer
            World.NativeCalls.TryGetValue(nativeHash, count)
            World.NativeCalls(nativeHash) = count + 1
            Select Case nativeHash
                Case Hash.GET_CLOCK_HOURS
                    Return World.Clock.Hours
                Case Hash.GET_CLOCK_MINUTES
                    Return World.Clock.Minutes
                Case Hash.GET_CLOCK_SECONDS
                    Return World.Clock.Seconds
                Case Hash.SET_CLOCK_TIME
                    World.Clock = New TimeSpan(ArgInt(args(0)), ArgInt(args(1)), ArgInt(args(2)))
                Case Hash.DISPLAY_RADAR
                    World.RadarShown = Convert.ToBoolean(args(0).Value)
                Case Hash.SET_MAX_WANTED_LEVEL
                    World.MaxWantedLevel = ArgInt(args(0))
                Case Hash.GET_PLAYER_GROUP
                    Return Game.Player.Group
                Case Hash.SET_PED_AS_GROUP_MEMBER, Hash.SET_PED_AS_GROUP_LEADER
                    ArgPed(args(0)).Group = ArgInt(args(1))
                Case Hash.REMOVE_PED_FROM_GROUP
                    ArgPed(args(0)).Group = 0
                Case Hash.SET_PED_RELATIONSHIP_GROUP_HASH
                    ArgPed(args(0)).RelationshipGroup = ArgInt(args(1))
                Case Hash.GET_SELECTED_PED_WEAPON
                    Return BitConverter.ToInt32(BitConverter.GetBytes(CUInt(ArgPed(args(0)).Weapons.Current)), 0)
                Case Hash.SET_PED_AMMO
                    Dim weapons = ArgPed(args(0)).Weapons
                    Dim weapon = ArgWeapon(args(1))
                    If weapons.Ammo.ContainsKey(weapon) Then weapons.Ammo(weapon) = ArgInt(args(2))
                Case Hash.GIVE_WEAPON_COMPONENT_TO_PED
                    Dim components As List(Of WeaponComponentHash) = Nothing
                    If ArgPed(args(0)).Weapons.Components.TryGetValue(ArgWeapon(args(1)), components) Then
                        components.Add(CType(ArgWeapon(args(2)), WeaponComponentHash))
                    End If
                Case Hash.SET_VEHICLE_UNDRIVEABLE
                    DirectCast(args(0).Value, Vehicle).IsUndriveable = Convert.ToBoolean(args(1).Value)
                Case Hash.SET_PED_DENSITY_MULTIPLIER_THIS_FRAME
                    World.PedDensity = Convert.ToSingle(args(0).Value)
                Case Hash.SET_VEHICLE_DENSITY_MULTIPLIER_THIS_FRAME
                    World.VehicleDensity = Convert.ToSingle(args(0).Value)
                Case Hash.SET_PARKED_VEHICLE_DENSITY_MULTIPLIER_THIS_FRAME
                    World.ParkedVehicleDensity = Convert.ToSingle(args(0).Value)
                Case Hash.REQUEST_ANIM_SET
                    World.LoadedAnimSets.Add(CStr(args(0).Value))
                Case Hash.HAS_ANIM_SET_LOADED
                    Return World.LoadedAnimSets.Contains(CStr(args(0).Value))
                Case Hash.SET_PED_MOVEMENT_CLIPSET
                    ArgPed(args(0)).MovementClipset = CStr(args(1).Value)
            End Select
            ' Natives without a Case above, such as APPLY_FORCE_TO_ENTITY, SET_PED_SEEING_RANGE or
            ' TASK_HELI_MISSION, end here. They are counted but leave the world unchanged, where
            ' the game would carry them out.
            Return Nothing
        End Function

        Private Shared Function ArgInt(arg As InputArgument) As Integer
            Return Convert.ToInt32(arg.Value)
        End Function

        ''' <summary>A weapon or component hash, read back from the Int32 that GET_SELECTED_PED_WEAPON gives.</summary>
        Private Shared Function ArgWeapon(arg As InputArgument) As WeaponHash
            Return CType(Convert.ToInt64(arg.Value) And &HFFFFFFFFL, WeaponHash)
        End Function

        ''' <summary>A ped, given itself or by its handle.</summary>
        Private Shared Function ArgPed(arg As InputArgument) As Ped
            If TypeOf arg.Value Is Ped Then Return DirectCast(arg.Value, Ped)
            Return World.Peds.First(Function(p) p.Handle = ArgInt(arg))
        End Function
    End Class
End Namespace
