' Runs the tyre mod's per-tick loop as a ScriptHookVDotNet script and holds shared state that
' other modules read, such as the current vehicle, tyre health and toggles. The first tick runs
' Start once to load a setting and set all four tyre healths to 255. Each later tick refreshes the
' vehicle fields, handles getting in and out of a vehicle, flips the ESP toggle and calls the
' engine, suspension, UI and body routines. tires_selling_spots checks the distance to fixed store
' locations and opens the store menu when the player is close.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports GTA.UI

Public Class Main
    Inherits Script
    ''' <summary>
    ''' Set in the constructor and cleared by Start, so Start runs on the first tick only.
    ''' </summary>
    Private Starting As Boolean
    Public Sub New()
        Starting = True
    End Sub

    Public Shared DebugToggle As Boolean = False
    Public Shared EnteringVeh As Boolean = True

    Public Shared Tire1Health As Double
    Public Shared Tire2Health As Double
    Public Shared Tire3Health As Double
    Public Shared Tire4Health As Double

    Public Shared CurVeh As Vehicle
    Public Shared LastVeh As Vehicle
    Public Shared VehSteer As Double
    Public Shared VehTract As Double

    Public Shared RehealthToggle As Boolean
    Public Shared ESPToggle As Boolean
    Public Shared RehealthSpot As Boolean
    Public Shared StoreToggle As Boolean
    Public Shared GotOffVeh As Boolean

    Public Shared SavedNumplate As String
    Public Shared SavedModel As String
    Public Shared SavedTires As String

    Sub Start()
        Notify("Tires script started", True)

        ' FromINI returns text or Nothing, which is converted to Boolean on assignment.
        RehealthToggle = INIUsing.FromINI("General", "RehealthToggle")

        Tire1Health = 255
        Tire2Health = 255
        Tire3Health = 255
        Tire4Health = 255

        Starting = False
    End Sub

    ''' <summary>
    ''' Runs once per vehicle entry, because EnteringVeh stays False until the player leaves.
    ''' IsRallyVeh is read after Rally.Vehicles has run.
    ''' </summary>
    Public Sub EntVehScript()

        Blips.BlipsDraw(1)
        Rally.Vehicles()
        Menus.MenuStart()
        CurVeh = Game.Player.Character.CurrentVehicle

        If Rally.IsRallyVeh Then
            Blips.BlipsDraw(2)
        End If
        EnteringVeh = False

    End Sub

    Public Sub BasicTick(sender As Object, e As EventArgs) Handles Me.Tick
        ' Interval is in milliseconds and is set again on every tick.
        Interval = 2 'smooth, 2Tick

        If Starting Then
            Start()
        End If 'Start script

        ' Refreshed each tick from LastVehicle, so CurVeh still points at the vehicle after the
        ' player gets out. Raw speed goes into TiresSpending's shared VehSpeed, which its tyre
        ' properties overwrite with a scaled value.
        CurVeh = Game.Player.Character.LastVehicle
        TiresSpending.VehSpeed = Game.Player.Character.LastVehicle.Speed
        VehSteer = Game.Player.Character.LastVehicle.SteeringScale
        VehTract = Game.Player.Character.LastVehicle.MaxTraction

        ' LastVeh is updated only while the player is actually in a vehicle.
        If Game.Player.Character.LastVehicle.Exists And Game.Player.Character.IsInVehicle Then
            LastVeh = CurVeh
        End If
        If Not Game.Player.Character.IsInVehicle And CurVeh.Exists Then
            CurVeh.IsDriveable = True
        End If
        If Game.Player.Character.IsInVehicle And EnteringVeh Then
            EntVehScript()
        End If
        ' Leaving re-arms the entry latch and removes both blip sets, so the next entry runs
        ' EntVehScript again.
        If Not Game.Player.Character.IsInVehicle Then
            EnteringVeh = True
            GotOffVeh = True
            Blips.BlipsRemove(1)
            Blips.BlipsRemove(2)
        End If
        'Starts when getting in a vehicle

        If Game.IsControlPressed(12, Control.VehicleHandbrake) And Game.IsControlJustPressed(13, Control.VehicleAim) And ESPToggle = False Then
            ESPToggle = True
        ElseIf Game.IsControlPressed(12, Control.VehicleHandbrake) And Game.IsControlJustPressed(13, Control.VehicleAim) And ESPToggle = True Then
            ESPToggle = False
        End If   'toggles on and of 
        If ESPToggle Then
            Suspension.ESP()
        End If


        ' These calls run every tick, whether or not the player is in a vehicle.
        Engine.EngineControls()
        Engine.EngineTemperature()
        Engine.EngineMods()

        Suspension.Brakes()
        MainUI.Icons()

        ' Body and shock routines run only for car models.
        If CurVeh.Model.IsCar Then
            Body.NeonAndFlhtRear()
            Suspension.ShocksNsprings()
        End If


        If DebugToggle Then 'Debug
            DebugMode.DebugUI()
            DebugMode.TiresBehTemp()
        End If

    End Sub

    ''' <summary>
    ''' Each spot is a centre plus its own radius, from 4 to 12, or 50 for the last two, and counts
    ''' only while the player is in a vehicle. Every match calls Menus.MainStore.
    ''' </summary>
    Public Shared Sub tires_selling_spots()
        ' All three flags are cleared first, so they stay True only while a spot matches in this
        ' call. The twelve If blocks are independent, so overlapping spots would call MainStore
        ' more than once.
        RehealthSpot = False
        RehealthToggle = False
        StoreToggle = False
        If Game.Player.Character.Position.DistanceTo(New Vector3(-362.61, -122.29, 38.34)) < 10 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If

        If Game.Player.Character.Position.DistanceTo(New Vector3(918.01, 3566.19, 33.2)) < 5 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If

        If Game.Player.Character.Position.DistanceTo(New Vector3(258.82, 2588.81, 44.39)) < 4 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If

        If Game.Player.Character.Position.DistanceTo(New Vector3(1182.77, 2652.44, 37.25)) < 10 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If

        If Game.Player.Character.Position.DistanceTo(New Vector3(1216.27, -3001.27, 5.52)) < 12 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If
        If Game.Player.Character.Position.DistanceTo(New Vector3(2563, 366.9, 107.64)) < 8 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If
        If Game.Player.Character.Position.DistanceTo(New Vector3(131.85, 6628.52, 30.87)) < 8 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If
        If Game.Player.Character.Position.DistanceTo(New Vector3(-2078.48, -331.72, 12.32)) < 10 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If
        If Game.Player.Character.Position.DistanceTo(New Vector3(-1423.93, 437.67, 35.12)) < 6 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If

        If Game.Player.Character.Position.DistanceTo(New Vector3(-728.97, -909.37, 18.19)) < 8 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If

        If Game.Player.Character.Position.DistanceTo(New Vector3(1774, 3336, 40.55)) < 9 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If

        If Game.Player.Character.Position.DistanceTo(New Vector3(2530, 2617, 37.23)) < 9 And Game.Player.Character.IsInVehicle() Then
            RehealthSpot = True
            RehealthToggle = True
            StoreToggle = True
            Menus.MainStore()
        End If

        ' Select Case True stops at the first true case, so at most one of these two radius-50
        ' spots opens the store per call.
        Select Case True
            Case Game.Player.Character.Position.DistanceTo(New Vector3(2465.4, 4103.19, 37.71)) < 50
                RehealthSpot = True
                RehealthToggle = True
                StoreToggle = True
                Menus.MainStore()
            Case Game.Player.Character.Position.DistanceTo(New Vector3(1145, -776, 56.88)) < 50   'donut store
                RehealthSpot = True
                RehealthToggle = True
                StoreToggle = True
                Menus.MainStore()
        End Select
    End Sub

    Private Sub key(sender As Object, x As Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case x.KeyCode
        End Select
    End Sub

End Class
