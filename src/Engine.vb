Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms
Imports GTA
Imports GTA.Native
Imports GTA.Math

''' <summary>
''' All state is Shared, so one set of engine, battery and temperature values serves whichever
''' vehicle Main.CurVeh is.
''' </summary>
Public Class Engine
    Inherits Script
    Public Shared Timer As Integer = 0
    Public Shared EngTemp As Single = 0
    Public Shared BrokenTurbo As Boolean = False
    Public Shared CoolerToggle As Boolean = False
    Public Shared AntiFreeze As Double = 1.0
    Public Shared EngPower As Double = 1.0
    Public Shared EngTorque As Double = 1.0
    Public Shared Intercooler As Integer = 0
    Public Shared Camshaft As Integer = 0
    Public Shared IntakeMainfold As Integer = 0
    Public Shared ExhaustHeader As Integer = 0
    Public Shared FuelRail As Integer = 0
    Public Shared Flywheel As Integer = 0
    Public Shared Check As Boolean = False
    Public Shared Alternator As Boolean = True
    Public Shared NeutralGearMod As Boolean
    Public Shared BatteryA As Single = 50.0
    Public Shared BatteryV As Single
    Public Shared EngineRunning As Boolean
    Public Shared OnboardV As Single
    Public Shared StockTemp As Single
    Public Shared BatteryMax As Single = 50.0
    Public Shared Battery As Integer = 0

    Public Shared Sub EngineControls()
        If Game.IsControlPressed(11, GTA.Control.VehicleBrake) And Game.IsControlJustPressed(11, GTA.Control.VehicleSelectNextWeapon) And Game.Player.Character.IsInVehicle Then
            If NeutralGearMod Then
                NeutralGearMod = Nothing
                UI.Notify("Neutral gear mod disabled")
            Else
                NeutralGearMod = Nothing
                NeutralGearMod = True
                UI.Notify("Neutral gear mod enabled")
            End If
        End If
        If NeutralGearMod Then
            If Main.CurVeh.Acceleration < 0.01 Then
                ' In neutral mode, RPM is held at idle 0.2 while there is no acceleration.
                Game.Player.Character.LastVehicle.CurrentRPM = 0.2
            End If
        ElseIf Main.CurVeh.Speed < 4 And Main.CurVeh.Speed > 1 And Not Game.IsControlPressed(1, GTA.Control.VehicleAccelerate) Then
            TiresBehavior.AccForceMod(2)
        End If
        ' Comparing a Boolean to Nothing tests for False. Lower gears brake harder when coasting.
        If NeutralGearMod = Nothing And Main.CurVeh.Acceleration < 0.05 And Main.CurVeh.Speed > 4 Then
            Select Case Main.CurVeh.CurrentGear
                Case 1
                    TiresBehavior.DecForceMod(3)
                Case 2
                    TiresBehavior.DecForceMod(2)
                Case 3
                    TiresBehavior.DecForceMod(1)
                Case 4
                    TiresBehavior.DecForceMod(1)
                Case 5
                    TiresBehavior.DecForceMod(1)
                Case 6
                    TiresBehavior.DecForceMod(1)
                Case 7
                    TiresBehavior.DecForceMod(1)
            End Select
        End If
        'Idle engine control
        If Main.CurVeh.Acceleration < 0.2 And Main.CurVeh.Acceleration > 0.01 Then
            ' With throttle above 0.4 this asks for RPM above 1.0. For example, 0.5 gives 1.2.
            Main.CurVeh.CurrentRPM = 0.2 + Game.GetControlNormal(1, GTA.Control.VehicleAccelerate) * 2
        End If
        If Main.CurVeh.EngineHealth < 900.0 Then
            ' Below 900, power and torque scale with health. For example, 899 gives about 0.998,
            ' so there is no jump at the threshold, and 450 gives about 0.50.
            EngPower = 0.0 + Main.CurVeh.EngineHealth / 1000 * 1.11
            EngTorque = 0.0 + Main.CurVeh.EngineHealth / 1000 * 1.11
        Else
            EngPower = 1.0
            EngTorque = 1.0
        End If
        'Othermods
        If Main.CurVeh.CurrentGear = Main.CurVeh.HighGear And Main.CurVeh.CurrentRPM = 1 Then
            Main.CurVeh.MaxSpeed = Main.CurVeh.Speed
        ElseIf Main.CurVeh.CurrentGear = Main.CurVeh.HighGear + 1 And Main.CurVeh.CurrentRPM = 1 Then
            Main.CurVeh.MaxSpeed = Main.CurVeh.Speed
        End If
        ' With the engine off, health between 900 and 999 recovers by 0.05 per call.
        If Main.CurVeh.EngineHealth < 999.0 And Main.CurVeh.EngineHealth > 900.0 And Main.CurVeh.EngineRunning = Nothing Then
            Main.CurVeh.EngineHealth += 0.05
        End If
        ' Brake plus handbrake at standstill shuts the engine off. The next accelerate press
        ' restarts it.
        If Game.IsControlJustPressed(3, GTA.Control.VehicleBrake) And Game.IsControlPressed(4, GTA.Control.VehicleHandbrake) And Main.CurVeh.Speed < 1 Then
            Main.CurVeh.EngineRunning = Nothing
            Main.CurVeh.IsDriveable = Nothing
            EngineRunning = Nothing
        End If
        If Game.IsControlJustPressed(1, GTA.Control.VehicleAccelerate) And EngineRunning = Nothing Then
            Main.CurVeh.IsDriveable = True
            EngineRunning = True
        End If
        If EngineRunning And Game.Player.Character.LastVehicle.Exists = True Then
            Game.Player.Character.LastVehicle.EngineRunning = True
        End If
        If Main.CurVeh.CurrentRPM > 0.9 Then
            Main.CurVeh.EngineHealth -= 0.06
        End If
        ' This gives a 0.1% chance per call of stalling while health is below 400 and the throttle
        ' is off.
        If Main.CurVeh.EngineHealth < 400.0 And Not Game.IsControlPressed(2, GTA.Control.VehicleAccelerate) And Rnd() > 0.999 Then
            Main.CurVeh.EngineRunning = Nothing
        End If
        ' EngH runs 0..100 for health 0..1000. The colour channels stay within 0..255 only inside
        ' that range. Example: 50 gives red and green of about 127 each.
        Dim EngH As Integer = Main.CurVeh.EngineHealth / 10
        If Game.Player.Character.IsInVehicle Then
            If EngH > 0 Then
                UI.DrawTexture("./Scripts/TiresHealth/Engine.png", 8, 1, 200, New Point(270, 680), New Size(30, 30), 0.0, Drawing.Color.FromArgb(255, 255 - (2.55 * EngH), 0 + (2.55 * EngH), 0))
            Else
                UI.DrawTexture("./Scripts/TiresHealth/Engine.png", 8, 1, 200, New Point(270, 680), New Size(30, 30), 0.0, Drawing.Color.FromArgb(255, 0, 0, 0))
                ' At zero EngH the icon turns black and the vehicle is made fire- and
                ' explosion-proof. Nothing here clears those flags.
                Main.CurVeh.IsFireProof = True
                Main.CurVeh.IsExplosionProof = True
            End If

        End If
        ' At 30 or less the turbo breaks and is switched off. It is switched back on below only
        ' once the engine is fully repaired, and an EngH above 30 then clears BrokenTurbo.
        If Main.CurVeh.IsToggleModOn(VehicleToggleMod.Turbo) And Game.Player.Character.IsInVehicle Then
            If EngH > 30 Then
                UI.DrawTexture("./Scripts/TiresHealth/Turbo.png", 8, 1, 200, New Point(360, 683), New Size(27, 27), 0.0, Drawing.Color.FromArgb(255, 0, 255, 0))
                BrokenTurbo = Nothing
            Else
                BrokenTurbo = True
                Main.CurVeh.ToggleMod(VehicleToggleMod.Turbo, Nothing)
            End If
        End If
        If BrokenTurbo And Game.Player.Character.IsInVehicle Then
            UI.DrawTexture("./Scripts/TiresHealth/Turbo.png", 8, 1, 200, New Point(360, 683), New Size(30, 27), 0.0, Drawing.Color.FromArgb(255, 255, 0, 0))
            If Main.CurVeh.EngineHealth > 999.5 Then
                Main.CurVeh.ToggleMod(VehicleToggleMod.Turbo, True)
            End If
        End If
        If Main.CurVeh.EngineRunning Then
            ' Running wear is Sqrt(RPM)/1800: about 0.00056 per call at full RPM and 0.00025 at
            ' idle 0.2.
            Main.CurVeh.EngineHealth -= Sqrt(Game.Player.Character.LastVehicle.CurrentRPM) / 1800
        End If
        ' Battery tiers 0..3 set the capacity and voltage curve. Any other value leaves BatteryMax
        ' unchanged and batdamper at 1.0.
        Dim batdamper As Single = 1.0
        Select Case Battery
            Case 0
                BatteryMax = 55
                batdamper = 0.741
            Case 1
                BatteryMax = 70
                batdamper = 0.701
            Case 2
                BatteryMax = 90
                batdamper = 0.661
            Case 3
                BatteryMax = 110
                batdamper = 0.632
        End Select
        If Main.CurVeh.EngineRunning And Alternator Then
            OnboardV = BatteryV + (Main.CurVeh.CurrentRPM * 2.55)
            If BatteryA < BatteryMax And OnboardV > BatteryV Then
                ' Example: 12.59 V at RPM 0.2 makes OnboardV about 13.1, adding roughly 0.013 per
                ' call until BatteryMax.
                BatteryA += OnboardV / 1000
            End If
        Else
            OnboardV = Log10(BatteryA) * 10 * batdamper
        End If
        ' A failed alternator drains the battery only while more than the drain is left.
        If Alternator = Nothing And Main.CurVeh.EngineRunning And BatteryA > Main.CurVeh.CurrentRPM / 100 Then
            BatteryA -= Main.CurVeh.CurrentRPM / 100
        End If
        ' Example: tier 0 with BatteryA 50 gives Log10(50)*10*0.741 ≈ 12.59 V. BatteryA must stay
        ' above zero, because Log10 of 0 is negative infinity and of a negative value is NaN.
        BatteryV = Log10(BatteryA) * 10 * batdamper
        If Main.CurVeh.EngineRunning = Nothing And Game.IsEnabledControlPressed(1, GTA.Control.VehicleAccelerate) And Main.CurVeh.Speed < 2 And BatteryA > 5 Then
            ' Each held-accelerate call while off costs 5. The BatteryA > 5 guard keeps this path
            ' from taking the charge to zero or below.
            BatteryA -= 5
        End If

        If OnboardV < 10.0 And Main.CurVeh.Speed > 1 Then
            Main.CurVeh.IsDriveable = Nothing
            Main.CurVeh.EngineRunning = Nothing
        ElseIf OnboardV < 12.2 And Main.CurVeh.Speed < 1 Then
            Main.CurVeh.IsDriveable = Nothing
            Main.CurVeh.EngineRunning = Nothing
        End If
        If Main.CurVeh.LightsOn And BatteryA > 0.0 And Main.CurVeh.EngineRunning Then
            Select Case Main.CurVeh.IsToggleModOn(VehicleToggleMod.XenonHeadlights)
                Case Nothing
                    BatteryA -= 0.0002
                    BatteryV -= 0.1
                    If Main.CurVeh.HighBeamsOn Then
                        BatteryA -= 0.0005
                        BatteryV -= 0.18
                    End If
                ' Case Nothing matches False, so the two cases split on xenon headlights.
                Case True
                    BatteryA -= 0.0004
                    BatteryV -= 0.14
                    If Main.CurVeh.HighBeamsOn Then
                        BatteryA -= 0.0008
                        BatteryV -= 0.22
                    End If
            End Select
        End If
        Dim BatteryAText As New UIText(System.Math.Round(BatteryA, 1), New Point(280, 520), 0.3, Drawing.Color.Chocolate)
        BatteryAText.Font = GTA.Font.ChaletLondon
        BatteryAText.Enabled = Nothing
        BatteryAText.Draw()
        Dim OnboardVText As New UIText("Onboard voltage = " & System.Math.Round(OnboardV, 2).ToString, New Point(280, 540), 0.3, Drawing.Color.Chocolate)
        OnboardVText.Font = GTA.Font.ChaletLondon
        OnboardVText.Enabled = True
        OnboardVText.Draw()
    End Sub
    Public Shared Sub EngineTemperature()
        If Main.CurVeh.EngineRunning = Nothing And EngTemp > StockTemp Then
            EngTemp -= 0.015
        End If
        Dim EngTrig As Boolean = Nothing
        If EngTemp < 50.0 Then
            EngTrig = True
        End If
        If EngTrig And Main.CurVeh.EngineRunning Then
            ' Sqrt(x^0.25) is RPM^0.125. At RPM 0.2 this gives about +0.0082 per call with
            ' AntiFreeze 1. Heating divides by AntiFreeze, so it grows without bound as AntiFreeze
            ' nears zero.
            EngTemp += Sqrt((Main.CurVeh.CurrentRPM) ^ 0.25) * 0.01 / AntiFreeze
        End If
        If EngTrig = Nothing And Main.CurVeh.EngineRunning And EngTemp < 180.0 Then
            EngTemp += Sqrt((Main.CurVeh.CurrentRPM) ^ 0.25) * 0.01 / AntiFreeze

            If Game.Player.Character.LastVehicle.Speed > 5 Then
                ' Cooling grows with EngTemp itself. Example: speed 20 at 90 degrees removes about
                ' 0.067 per call.
                EngTemp -= Sqrt(Main.CurVeh.Speed ^ 0.1) * 0.008 * (EngTemp * 0.08) * AntiFreeze
            End If
        End If

        If EngTemp > 179.0 And Main.CurVeh.EngineRunning Then
            Main.CurVeh.EngineHealth = 0
            EngTemp = 180
        End If
        ' This gives the fan hysteresis: on above 100, off below 90. It can only switch on while
        ' the body is above 600.
        If EngTemp > 100.0 And Main.CurVeh.BodyHealth > 600.0 Then
            CoolerToggle = True
        ElseIf EngTemp < 90.0 Then
            CoolerToggle = Nothing
        End If
        If Main.CurVeh.BodyHealth < 600.0 Then
            UI.DrawTexture("./Scripts/TiresHealth/Airvent.png", 1, 1, 200, New Point(330, 683), New Size(25, 25), 0.0, Drawing.Color.FromArgb(255, 255, 0, 0))
            CoolerToggle = Nothing
        End If
        If CoolerToggle Then
            ' Example: at 110 degrees with AntiFreeze 1, the cooler removes about 0.066 per call.
            EngTemp -= ((EngTemp / 1666) * AntiFreeze)
            UI.DrawTexture("./Scripts/TiresHealth/Airvent.png", 1, 1, 200, New Point(330, 683), New Size(25, 25), 0.0, Drawing.Color.FromArgb(255, 0, 255, 0))
        End If
        ' A damaged body or missing front bumper drains AntiFreeze by RPM/1000 per call, only while
        ' more than that is left, so it never reaches zero.
        If (Main.CurVeh.BodyHealth < 600.0 Or Main.CurVeh.IsFrontBumperBrokenOff) And AntiFreeze > Main.CurVeh.CurrentRPM / 1000 Then
            AntiFreeze -= Main.CurVeh.CurrentRPM / 1000
        End If
        If Main.CurVeh.EngineRunning Then
            Select Case World.Weather
                Case Weather.ExtraSunny
                    ' At exactly the boundary hours neither branch matches, and temperature and
                    ' StockTemp stay unchanged this call.
                    If World.CurrentDayTime > TimeSpan.FromHours(8) And World.CurrentDayTime < TimeSpan.FromHours(20) Then
                        EngTemp += 0.015
                        ' StockTemp is re-rolled on every running call. CInt rounds, so this
                        ' yields 28..41.
                        StockTemp = CInt(Floor(13) * Rnd() + 28)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(8) Or World.CurrentDayTime > TimeSpan.FromHours(20) Then
                        EngTemp += 0.014
                        StockTemp = CInt(Floor(9) * Rnd() + 18)
                    End If
                Case Weather.Clear
                    If World.CurrentDayTime > TimeSpan.FromHours(9) And World.CurrentDayTime < TimeSpan.FromHours(21) Then
                        EngTemp += 0.014
                        StockTemp = CInt(Floor(7) * Rnd() + 19)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(9) Or World.CurrentDayTime > TimeSpan.FromHours(21) Then
                        EngTemp += 0.013
                        StockTemp = CInt(Floor(5) * Rnd() + 16)
                    End If
                Case Weather.Neutral
                    If World.CurrentDayTime > TimeSpan.FromHours(10) And World.CurrentDayTime < TimeSpan.FromHours(22) Then
                        EngTemp += 0.013
                        StockTemp = CInt(Floor(9) * Rnd() + 14)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(10) Or World.CurrentDayTime > TimeSpan.FromHours(22) Then
                        EngTemp += 0.012
                        StockTemp = CInt(Floor(7) * Rnd() + 12)
                    End If
                Case Weather.Clouds
                    If World.CurrentDayTime > TimeSpan.FromHours(10) And World.CurrentDayTime < TimeSpan.FromHours(22) Then
                        EngTemp += 0.012
                        StockTemp = CInt(Floor(13) * Rnd() + 10)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(10) Or World.CurrentDayTime > TimeSpan.FromHours(22) Then
                        EngTemp += 0.011
                        StockTemp = CInt(Floor(9) * Rnd() + 10)
                    End If
                Case Weather.Smog
                    If World.CurrentDayTime > TimeSpan.FromHours(7) And World.CurrentDayTime < TimeSpan.FromHours(19) Then
                        EngTemp += 0.016
                        StockTemp = CInt(Floor(6) * Rnd() + 35)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(7) Or World.CurrentDayTime > TimeSpan.FromHours(19) Then
                        EngTemp += 0.016
                        StockTemp = CInt(Floor(6) * Rnd() + 28)
                    End If
                Case Weather.Foggy
                    If World.CurrentDayTime > TimeSpan.FromHours(10) And World.CurrentDayTime < TimeSpan.FromHours(22) Then
                        EngTemp += 0.011
                        StockTemp = CInt(Floor(13) * Rnd() + 12)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(10) Or World.CurrentDayTime > TimeSpan.FromHours(22) Then
                        EngTemp += 0.01
                        StockTemp = CInt(Floor(7) * Rnd() + 10)
                    End If
                Case Weather.Clearing
                    If World.CurrentDayTime > TimeSpan.FromHours(10) And World.CurrentDayTime < TimeSpan.FromHours(22) Then
                        EngTemp += 0.009
                        StockTemp = CInt(Floor(5) * Rnd() + 16)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(10) Or World.CurrentDayTime > TimeSpan.FromHours(22) Then
                        EngTemp += 0.008
                        StockTemp = CInt(Floor(5) * Rnd() + 14)
                    End If
                Case Weather.Raining
                    If World.CurrentDayTime > TimeSpan.FromHours(11) And World.CurrentDayTime < TimeSpan.FromHours(23) Then
                        EngTemp += 0.01
                        StockTemp = CInt(Floor(9) * Rnd() + 14)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(11) Or World.CurrentDayTime > TimeSpan.FromHours(23) Then
                        EngTemp += 0.01
                        StockTemp = CInt(Floor(7) * Rnd() + 12)
                    End If
                Case Weather.ThunderStorm
                    If World.CurrentDayTime > TimeSpan.FromHours(11) And World.CurrentDayTime < TimeSpan.FromHours(23) Then
                        EngTemp += 0.009
                        StockTemp = CInt(Floor(8) * Rnd() + 16)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(11) Or World.CurrentDayTime > TimeSpan.FromHours(23) Then
                        EngTemp += 0.009
                        StockTemp = CInt(Floor(7) * Rnd() + 11)
                    End If
                Case Weather.Christmas
                    If World.CurrentDayTime > TimeSpan.FromHours(11) And World.CurrentDayTime < TimeSpan.FromHours(23) Then
                        EngTemp += 0.002
                        StockTemp = -CInt(Floor(5) * Rnd() + 16)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(11) Or World.CurrentDayTime > TimeSpan.FromHours(23) Then
                        EngTemp += 0.001
                        StockTemp = -CInt(Floor(20) * Rnd() + 11)
                    End If
                Case Weather.Blizzard
                    If World.CurrentDayTime > TimeSpan.FromHours(11) And World.CurrentDayTime < TimeSpan.FromHours(23) Then
                        EngTemp += 0.01
                        StockTemp = -CInt(Floor(5) * Rnd() + 16)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(11) Or World.CurrentDayTime > TimeSpan.FromHours(23) Then
                        EngTemp += 0.01
                        StockTemp = -CInt(Floor(20) * Rnd() + 11)
                    End If
                Case Weather.Snowing
                    If World.CurrentDayTime > TimeSpan.FromHours(11) Then
                        EngTemp += 0.001
                        StockTemp = -CInt(Floor(5) * Rnd() + 16)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(11) Then
                        EngTemp += 0.001
                        StockTemp = -CInt(Floor(20) * Rnd() + 11)
                    End If
                Case Weather.Snowlight
                    If World.CurrentDayTime > TimeSpan.FromHours(11) Then
                        EngTemp += 0.001
                        StockTemp = -CInt(Floor(5) * Rnd() + 16)
                    ElseIf World.CurrentDayTime < TimeSpan.FromHours(11) Then
                        EngTemp += 0.001
                        StockTemp = -CInt(Floor(20) * Rnd() + 11)
                    End If
            End Select
        End If
        ' At near-full health this runs on every call, pinning EngTemp to a freshly rolled
        ' StockTemp. Warming only begins once running wear drops health below 999.9. A vehicle
        ' change also resets temperature and AntiFreeze, but battery and part levels carry over
        ' because all state is Shared.
        If Main.CurVeh.EngineHealth > 999.9 Or Main.CurVeh <> Game.Player.Character.LastVehicle Then
            EngTemp = StockTemp
            AntiFreeze = 1
        End If
        If Main.CurVeh.EngineHealth < 900.0 And Main.CurVeh.EngineRunning Then
            ' Example: MaxHealth 1000 and health 500 add Sqrt(500)/900 ≈ 0.025 per call.
            EngTemp += Sqrt(Main.CurVeh.MaxHealth - Main.CurVeh.EngineHealth) / 900.0
        End If
        If EngTemp > 101.0 And Main.CurVeh.EngineRunning Then
            ' Example: at 110 degrees this wears 0.11 health per call.
            Main.CurVeh.EngineHealth -= (EngTemp / 1000)
        End If
        ' Above 120, one percent is shed each call, pulling the value back toward 120.
        If EngTemp > 120 Then
            EngTemp -= EngTemp / 100
        End If
        ' Being a local, Overheated starts False on every call. So it is True only while EngTemp
        ' is above 120, and the below-90 branch never has anything to clear.
        Dim Overheated As Boolean = Nothing
        If EngTemp > 120.0 Then
            Overheated = True
        ElseIf EngTemp < 90.0 Then
            Overheated = Nothing
        End If
        If Overheated Then
            If Main.CurVeh.Speed < 1 And Game.IsControlPressed(1, GTA.Control.VehicleAccelerate) = Nothing Then
                Main.CurVeh.EngineRunning = Nothing
                Main.CurVeh.IsDriveable = Nothing
            End If
        End If
        ' A cold engine revved above 0.8 wears 0.08 per call.
        If EngTemp < 48.0 And Main.CurVeh.CurrentRPM > 0.8 Then
            Main.CurVeh.EngineHealth -= 0.08
        End If

        Dim TEMP As New UIText(System.Math.Round(EngTemp, 1), New Point(250, 664), 0.5)
        ' Values of exactly 49.9, 90.0 or 100.0 match no branch and keep the default colour.
        If EngTemp < 49.9 Then
            TEMP.Color = Color.Blue
        ElseIf EngTemp > 49.9 And EngTemp < 90.0 Then
            TEMP.Color = Color.Green
        ElseIf EngTemp > 90.0 And EngTemp < 100.0 Then
            TEMP.Color = Color.Yellow
        ElseIf EngTemp > 100.0 Then
            TEMP.Color = Color.Red
        End If
        TEMP.Font = GTA.Font.HouseScript
        TEMP.Enabled = True
        TEMP.Draw()
    End Sub
    Public Shared Sub EngineMods()
        ' An intercooler counts only with a turbo fitted. Removing the turbo drops it to level 0.
        If Main.CurVeh.IsToggleModOn(VehicleToggleMod.Turbo) = Nothing Then
            Intercooler = 0
        End If
        Select Case Intercooler
            Case 1
                EngPower += 0.02
                EngTorque += 0.01
            Case 2
                EngPower += 0.03
                EngTorque += 0.02
            Case 3
                EngPower += 0.04
                EngTorque += 0.03
        End Select
        ' Below 700 health there is a 0.008% chance per call that a fitted intercooler fails.
        If Main.CurVeh.EngineHealth < 700.0 And Rnd() > 0.99992 And Intercooler > 0 Then
            Intercooler = 0
            Check = True
            UI.Notify("Intercooler is broken!")
        End If
        If Main.CurVeh.EngineHealth < 600.0 And Rnd() > 0.99993 Then
            Alternator = Nothing
            Check = True
        End If
        If Main.CurVeh.EngineHealth > 999.9 Then
            Check = Nothing
        End If
        Select Case Camshaft
            Case 1
                EngPower += 0.03
                EngTorque += 0.01
            Case 2
                EngPower += 0.01
                EngTorque += 0.03
            Case 3
                EngPower += 0.02
                EngTorque += 0.02
        End Select
        Select Case IntakeMainfold
            Case 1
                EngPower += 0.008
                EngTorque += 0.004
            Case 2
                EngPower += 0.01
                EngTorque += 0.006
            Case 3
                EngPower += 0.014
                EngTorque += 0.01
        End Select
        Select Case ExhaustHeader
            Case 1
                EngPower += 0.005
                EngTorque += 0.008
            Case 2
                EngPower += 0.009
                EngTorque += 0.01
            Case 3
                EngPower += 0.01
                EngTorque += 0.018
        End Select
        Select Case FuelRail
            Case 1
                EngPower += 0.01
                EngTorque += 0.01
            Case 2
                EngPower += 0.02
                EngTorque += 0.01
            Case 3
                EngPower += 0.03
                EngTorque += 0.01
        End Select
        Select Case Flywheel
            Case 1
                EngPower += 0.002
                EngTorque += 0.01
            Case 2
                EngPower += 0.003
                EngTorque += 0.015
            Case 3
                EngPower += 0.004
                EngTorque += 0.02
        End Select
        ' The parts only add to the base set in EngineControls. Without that reset between calls,
        ' the increments would pile up every call. With all parts at level 3 the result is power
        ' 1.118 and torque 1.108.
        Main.CurVeh.EngineTorqueMultiplier = EngTorque
        Main.CurVeh.EnginePowerMultiplier = EngPower
    End Sub
    Public Shared Sub AutoStart()
        If Main.CurVeh.IsStopped And NeutralGearMod Then
            ' While stopped in neutral mode, Timer cycles 0..60 and cuts the engine at 59, once
            ' every 61 calls. Timer is not reset on moving, so the first cut can come sooner.
            If Timer < 60 Then
                Timer += 1
            Else
                Timer = 0
            End If
            If Timer = 59 Then
                Main.CurVeh.EngineRunning = Nothing
                Main.CurVeh.IsDriveable = Nothing
            End If
        End If
    End Sub
End Class
