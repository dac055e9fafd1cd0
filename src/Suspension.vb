' Models stability control, brake heat and wear, and suspension forces for Main.CurVeh, all
' through shared fields. ESP reads the slip angle and steers against it. Brakes heats and cools
' BrakeTemp from pedal input and speed, wears BrakeHealth, feeds extra push into TiresBehavior and
' draws a brakes icon coloured by both values. ShocksNsprings pushes the body up or down according
' to the suspension mod. Small per-call steps build up over repeated calls, and BrakeTemp and
' BrakeHealth carry over between them.
Option Strict On
Option Explicit On

Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing
Imports GTA.Math.Vector3


Public Class Suspension
    Inherits Script
    ''' <summary>
    ''' Facing heading minus travel heading, in degrees, wrapped to -180..180. It is recomputed on
    ''' every ESP call.
    ''' </summary>
    Public Shared AngleY As Single
    ''' <summary>
    ''' Starts at 5, the value every reset returns it to. Heating steps only run while it is below
    ''' 99.
    ''' </summary>
    Public Shared BrakeTemp As Single = 5
    ''' <summary>
    ''' Wear runs down from 1000. At 100 or below, the icon goes black and braking is blocked.
    ''' </summary>
    Public Shared BrakeHealth As Single = 1000
    ''' <summary>
    ''' Counter-steers in proportion to slip, changing the scale by the square root of |AngleY| over
    ''' speed squared. Example: AngleY 16 at speed 10 takes sqrt(16/100) = 0.4 off the steering
    ''' scale, and a negative angle adds it instead. Within ±8 degrees, or at speed 6 or less,
    ''' nothing changes.
    ''' </summary>
    Public Shared Sub ESP()
        AngleY = (Main.CurVeh.ForwardVector.ToHeading - Main.CurVeh.Velocity.ToHeading + 540) Mod 360 - 180
        If AngleY > 8 And Main.CurVeh.Speed > 6 Then
            Main.CurVeh.SteeringScale = CSng(Main.CurVeh.SteeringScale - System.Math.Sqrt(AngleY / System.Math.Pow(Main.CurVeh.Speed, 2)))
        ElseIf AngleY < -8 And Main.CurVeh.Speed > 6 Then
            Main.CurVeh.SteeringScale = CSng(Main.CurVeh.SteeringScale + System.Math.Sqrt(-AngleY / System.Math.Pow(Main.CurVeh.Speed, 2)))
        End If
        Dim SteeringScaleValue As Double = System.Math.Round(System.Math.Sqrt(AngleY / 500), 3)
        Dim TextSSV As New UIText("Steering scale = " & SteeringScaleValue.ToString, New Point(280, 550), 0.3F, Color.Chocolate) With {.Font = GTA.Font.ChaletLondon, .Enabled = False}
        TextSSV.Draw()
    End Sub
    Public Shared Sub Brakes()
        ' Heating needs a brake control value above 127, the player in Main.CurVeh and speed over
        ' 1.
        If Main.CurVeh.Speed > 1 And Game.GetControlValue(5, GTA.Control.VehicleBrake) > 127 And Game.Player.Character.CurrentVehicle = Main.CurVeh And BrakeTemp < 99 Then
            ' The base heat per call is pedal/127/100 plus speed/1000. Example: full pedal 254 at
            ' speed 20 gives 0.02 + 0.02 = 0.04.
            BrakeTemp = CSng(BrakeTemp + Game.GetControlValue(5, GTA.Control.VehicleBrake) / 127 / 100 + Main.CurVeh.Speed / 1000)
            ' Extra heat grows with the cube of BrakeTemp, so hotter brakes heat faster, and each
            ' upgrade level uses smaller factors. The pedal factor sqrt(100/(value-127))*0.3 is 3
            ' at value 128 and about 0.27 at 254. Example: stock brakes at 50 degrees, speed 20
            ' and pedal 254 give 0.2*0.5*1.25*0.96*0.27 ≈ 0.032. Mod levels outside -1..2 get only
            ' the base heat.
            Select Case Main.CurVeh.GetMod(VehicleMod.Brakes)
                Case -1
                    BrakeTemp = CSng(BrakeTemp + Main.CurVeh.Speed / 100 * 0.5 * ((System.Math.Pow(BrakeTemp, 3)) / 100000) * 0.96 * (System.Math.Sqrt(100 / (Game.GetControlValue(5, GTA.Control.VehicleBrake) - 127)) * 0.3))
                Case 0
                    BrakeTemp = CSng(BrakeTemp + Main.CurVeh.Speed / 100 * 0.38 * ((System.Math.Pow(BrakeTemp, 3)) / 100000) * 0.88 * (System.Math.Sqrt(100 / (Game.GetControlValue(5, GTA.Control.VehicleBrake) - 127)) * 0.3))
                Case 1
                    BrakeTemp = CSng(BrakeTemp + Main.CurVeh.Speed / 100 * 0.3 * ((System.Math.Pow(BrakeTemp, 3)) / 100000) * 0.8 * (System.Math.Sqrt(100 / (Game.GetControlValue(5, GTA.Control.VehicleBrake) - 127)) * 0.3))
                Case 2
                    BrakeTemp = CSng(BrakeTemp + Main.CurVeh.Speed / 100 * 0.26 * ((System.Math.Pow(BrakeTemp, 3)) / 100000) * 0.76 * (System.Math.Sqrt(100 / (Game.GetControlValue(5, GTA.Control.VehicleBrake) - 127)) * 0.3))
            End Select
        End If
        ' Leaving the vehicle resets the temperature straight to 5.
        If Game.Player.Character.CurrentVehicle <> Main.CurVeh Then
            BrakeTemp = 5
        End If
        ' While the pedal is off, heat falls by a speed term plus a cube term, both larger for
        ' upgraded brakes. Example: stock brakes at 60 degrees and speed 30 lose 0.004 + 0.013 ≈
        ' 0.017 per call.
        If Game.GetControlValue(5, GTA.Control.VehicleBrake) < 128 And BrakeTemp > 5 Then
            Select Case Main.CurVeh.GetMod(VehicleMod.Brakes)
                Case -1
                    BrakeTemp = CSng(BrakeTemp - (Main.CurVeh.Speed / 150) * 0.02 - ((System.Math.Pow(BrakeTemp, 3)) / 1000000) * 0.06)
                Case 0
                    BrakeTemp = CSng(BrakeTemp - (Main.CurVeh.Speed / 150) * 0.025 - ((System.Math.Pow(BrakeTemp, 3)) / 1000000) * 0.07)
                Case 1
                    BrakeTemp = CSng(BrakeTemp - (Main.CurVeh.Speed / 150) * 0.029 - ((System.Math.Pow(BrakeTemp, 3)) / 1000000) * 0.073)
                Case 2
                    BrakeTemp = CSng(BrakeTemp - (Main.CurVeh.Speed / 150) * 0.031 - ((System.Math.Pow(BrakeTemp, 3)) / 1000000) * 0.078)
            End Select
        End If
        ' Engine health above 999.5 resets both brake values to new.
        If Main.CurVeh.EngineHealth > 999.5 Then
            BrakeTemp = 5
            BrakeHealth = 1000
        End If
        If Main.CurVeh.Speed > 4 And Game.IsControlPressed(5, GTA.Control.VehicleBrake) Then
            ' Wear per call is pedal/3000 plus speed/400. Full pedal 254 at speed 20 costs about
            ' 0.085 + 0.05 = 0.135.
            BrakeHealth = CSng(BrakeHealth - Game.GetControlValue(5, GTA.Control.VehicleBrake) / 3000 - Main.CurVeh.Speed / 400)
            ' Between 30 and 45 degrees, the brakes ease tire force by one step.
            If BrakeTemp <= 45 And BrakeTemp >= 30 Then TiresBehavior.DecForceMod(1)
            ' Worn or hot brakes push forward, the worst state first so that it gets the most.
            If BrakeHealth < 200 Or BrakeTemp > 90 Then
                TiresBehavior.AccForceMod(3)
                TiresBehavior.AccForceMod(2)
            ElseIf BrakeHealth < 300 Or BrakeTemp > 80 Then
                TiresBehavior.AccForceMod(3)
                TiresBehavior.AccForceMod(1)
            ElseIf BrakeHealth < 400 Or BrakeTemp > 70 Then
                TiresBehavior.AccForceMod(3)
            ElseIf BrakeHealth < 500 Or BrakeTemp > 60 Then
                TiresBehavior.AccForceMod(2)
            ElseIf BrakeHealth < 700 Or BrakeTemp > 50 Then
                TiresBehavior.AccForceMod(1)
            End If
        End If
        ' The brakes icon colour. At temperature 5, blue is 212 and green is 42. Red reaches 255 at
        ' 62.5 degrees.
        Dim BrakeBlue, BrakeGreen, BrakeRed As Long
        ' Blue fades to near 0 as the temperature nears 30. Green rises with temperature below 30,
        ' then above 30 falls with both heat and wear.
        If BrakeTemp < 30 Then
            BrakeBlue = CLng(253.9 - (BrakeTemp * 8.466))
        Else
            BrakeBlue = 0
        End If
        If BrakeTemp > 30 Then
            BrakeGreen = CLng(255 - (BrakeTemp * 1.55) - ((1000 - BrakeHealth) / 10))
        Else
            BrakeGreen = CLng(BrakeTemp * 8.466)
        End If
        If BrakeTemp > 50 Then
            BrakeRed = CLng(BrakeTemp * 4.08)
        Else
            BrakeRed = 0
        End If
        ' Below 700, wear overrides the heat-based red with health * 0.36, so 600 gives 216. Only
        ' red is clamped, and FromArgb throws on any channel outside 0..255.
        If BrakeHealth < 700 Then
            BrakeRed = CLng((BrakeHealth * 0.36))
        End If
        If BrakeRed > 254 Then BrakeRed = 255
        If Game.Player.Character.IsInVehicle Then
            If BrakeHealth > 100 Then
                UI.DrawTexture("./Scripts/TiresHealth/Brakes.png", 1, 1, 200, New Point(300, 683), New Size(25, 25), 0,
            Color.FromArgb(255, CInt(BrakeRed), CInt(BrakeGreen), CInt(BrakeBlue)))
            Else
                UI.DrawTexture("./Scripts/TiresHealth/Brakes.png", 1, 1, 200, New Point(300, 683), New Size(25, 25), 0,
            Color.FromArgb(255, 0, 0, 0))
                ' This check and the block use control group 3, while the rest of the method reads
                ' group 5.
                If Game.IsControlPressed(3, GTA.Control.VehicleBrake) Then Game.DisableControlThisFrame(3, GTA.Control.VehicleBrake)
            End If
        End If
    End Sub

    Public Shared Sub ShocksNsprings()
        ' Grounded and moving, the body is pushed down once per mod level plus one: once at mod 0,
        ' up to four times at mod 3. Stock suspension gets no push.
        If Main.CurVeh.IsOnAllWheels And Main.CurVeh.Speed > 1 Then
            Select Case Main.CurVeh.GetMod(VehicleMod.Suspension)
                Case 0
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                Case 1
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                Case 2
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                Case 3
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeBottom, Zero, ForceType.MinForce2)
            End Select
        End If
        ' Airborne, the body is pushed up once per level for mods 1..3. Mod 0 and stock suspension
        ' get no push.
        If Not Main.CurVeh.IsOnAllWheels And Main.CurVeh.Speed > 1 Then
            Select Case Main.CurVeh.GetMod(VehicleMod.Suspension)
                Case 1
                    Main.CurVeh.ApplyForceRelative(RelativeTop, Zero, ForceType.MinForce2)
                Case 2
                    Main.CurVeh.ApplyForceRelative(RelativeTop, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeTop, Zero, ForceType.MinForce2)
                Case 3
                    Main.CurVeh.ApplyForceRelative(RelativeTop, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeTop, Zero, ForceType.MinForce2)
                    Main.CurVeh.ApplyForceRelative(RelativeTop, Zero, ForceType.MinForce2)
            End Select
        End If
    End Sub
End Class
