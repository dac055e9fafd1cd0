' Applies body effects to Main.CurVeh through shared state. The camera pitch follows acceleration,
' the neon follows the headlights and draws down Engine.BatteryV, and a badly damaged body
' randomly cuts steering and tire force. NeonAndFlhtRear reads Main.CurVeh without a check, so it
' assumes a vehicle is held there.
Option Explicit On

Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms
Imports GTA.Math.Vector3

Public Class Body
    Inherits Script
    ''' <summary>
    ''' Set to True the first time the back neon is seen on. Body itself only ever sets it to True,
    ''' so from then on the neon tracks the lights.
    ''' </summary>
    Public Shared NeonToggle As Boolean = False
    ''' <summary>
    ''' While accelerating over 0.4 above speed 3, pitch rises by 200 / sqrt(speed); otherwise, while
    ''' moving, it falls by the same amount. Example: speed 16 gives ±50.
    ''' </summary>
    Public Shared Sub NeonAndFlhtRear()
        If Main.CurVeh.Acceleration > 0.4 And TiresSpending.VehSpeed > 3 Then
            GameplayCamera.RelativePitch = GameplayCamera.RelativePitch + 200 / System.Math.Sqrt(TiresSpending.VehSpeed)
        ElseIf TiresSpending.VehSpeed > 0 Then
            GameplayCamera.RelativePitch = GameplayCamera.RelativePitch - 200 / System.Math.Sqrt(TiresSpending.VehSpeed)
        End If
        Main.CurVeh.GetMod(VehicleMod.Armor)
        If Main.CurVeh.IsNeonLightsOn(VehicleNeonLight.Back) Or NeonToggle Then
            NeonToggle = True
            ' Both checks can run in the same call. The net result is that all four neon are on
            ' when either light is on, and off only when both are off.
            If Not Main.CurVeh.LightsOn Or Not Main.CurVeh.HighBeamsOn Then
                Main.CurVeh.SetNeonLightsOn(VehicleNeonLight.Back, False)
                Main.CurVeh.SetNeonLightsOn(VehicleNeonLight.Front, False)
                Main.CurVeh.SetNeonLightsOn(VehicleNeonLight.Left, False)
                Main.CurVeh.SetNeonLightsOn(VehicleNeonLight.Right, False)
            End If
            If Main.CurVeh.LightsOn Or Main.CurVeh.HighBeamsOn Then
                Main.CurVeh.SetNeonLightsOn(VehicleNeonLight.Back, True)
                Main.CurVeh.SetNeonLightsOn(VehicleNeonLight.Front, True)
                Main.CurVeh.SetNeonLightsOn(VehicleNeonLight.Left, True)
                Main.CurVeh.SetNeonLightsOn(VehicleNeonLight.Right, True)
                ' Each call with either light on takes 0.3 from the battery voltage.
                Engine.BatteryV = Engine.BatteryV - 0.3
            End If
        End If
        If Main.CurVeh.BodyHealth < 500 And Main.CurVeh.Speed > 4 Then 'Lost control forces
            Randomize()
            ' The roll is 1..100, plus one for every 100 points of missing health, plus 5.
            ' Example: MaxHealth 1000 and BodyHealth 400 give 12..111, so heavier damage makes the
            ' upper cases likelier.
            Dim LossRoll As Single = CInt(System.Math.Floor(100 * Rnd())) + 1 + ((Main.CurVeh.MaxHealth - Main.CurVeh.BodyHealth) / 100) + 5
            Select Case True
                Case LossRoll > 50 And LossRoll <= 90
                    ' Floor(3*Rnd()) is 0..2 and the -1 follows it, so the steering scale drops by
                    ' 1 to 3 whenever this case is chosen.
                    Main.CurVeh.SteeringScale = Main.CurVeh.SteeringScale - CInt(System.Math.Floor(3 * Rnd())) + -1
                    TiresBehavior.DecForceMod(1)
                Case LossRoll > 90
                    Main.CurVeh.SteeringScale = Main.CurVeh.SteeringScale - CInt(System.Math.Floor(3 * Rnd())) + -1
                    TiresBehavior.DecForceMod(2)
                    Main.CurVeh.ApplyForce(RelativeTop)
                    Main.CurVeh.ApplyForce(RelativeTop)
                    Main.CurVeh.IsAxlesStrong = True
            End Select
        End If
    End Sub


End Class
