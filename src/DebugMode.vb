' Draws a debug overlay of screen text from the shared state of Main, Engine, TiresSpending and
' Suspension. It shows engine multipliers, per-tire health and spending, engine and body health,
' brake temperature and slip angle, and a separate fixed label. Every label is rebuilt on each
' call, and Main.CurVeh is read without a check.
Option Strict On
Option Explicit On

Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing
Imports GTA.Math.Vector3
Public Class DebugMode
    Public Shared AngleY As Single
    ''' <summary>
    ''' Text is laid out in two columns. Spending sits at x 10 and health at x 170, with rows 25
    ''' pixels apart from y 50. Engine health, body health, brake temperature and angle continue the
    ''' left column down to y 225.
    ''' </summary>
    Public Shared Sub DebugUI()
        Dim EngPowValue As String = "Engine power mult: " & System.Math.Round(Engine.EngPower, 2).ToString
        Dim TextEPV As New UIText(EngPowValue, New Point(280, 500), 0.3F, Color.Chocolate) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextEPV.Draw()
        Dim EngTorqValue As String = "Engine torque mult: " & System.Math.Round(Engine.EngTorque, 2).ToString
        Dim TextETV As New UIText(EngTorqValue, New Point(280, 520), 0.3F, Color.Chocolate) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextETV.Draw()
        ' Tire1 is labelled FL, Tire2 FR, Tire3 RL and Tire4 RR, as in the spending readouts.
        Dim Dfl As String = "FL health = " & System.Math.Round(Main.Tire1Health, 1)
        Dim TextDFL As New UIText(Dfl, New Point(170, 50), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextDFL.Draw()
        Dim Dfr As String = "FR health = " & System.Math.Round(Main.Tire2Health, 1)
        Dim TextDFR As New UIText(Dfr, New Point(170, 75), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextDFR.Draw()
        Dim Drl As String = "RL health = " & System.Math.Round(Main.Tire3Health, 1)
        Dim TextDRL As New UIText(Drl, New Point(170, 100), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextDRL.Draw()
        Dim Drr As String = "RR health = " & System.Math.Round(Main.Tire4Health, 1)
        Dim TextDRR As New UIText(Drr, New Point(170, 125), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextDRR.Draw()
        ' Each tire's spending is its own sideways value plus the shared forward value. The left
        ' tires take the R values and the right tires take the L values.
        Dim SFL As String = "FL spending = " & System.Math.Round(TiresSpending.Tire1RSpendingVal + TiresSpending.ForwardSpendingVal, 3)
        Dim TextSFL As New UIText(SFL, New Point(10, 50), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextSFL.Draw()
        Dim SFR As String = "FR spending = " & System.Math.Round(TiresSpending.Tire2LSpendingVal + TiresSpending.ForwardSpendingVal, 3)
        Dim TextSFR As New UIText(SFR, New Point(10, 75), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextSFR.Draw()
        Dim SRL As String = "RL spending = " & System.Math.Round(TiresSpending.Tire3RSpendingVal + TiresSpending.ForwardSpendingVal, 3)
        Dim TextSRL As New UIText(SRL, New Point(10, 100), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextSRL.Draw()
        Dim SRR As String = "RR spending = " & System.Math.Round(TiresSpending.Tire4LSpendingVal + TiresSpending.ForwardSpendingVal, 3)
        Dim TextSRR As New UIText(SRR, New Point(10, 125), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextSRR.Draw()
        Dim ENGHealth As String = "Engine health = " & System.Math.Round(Main.CurVeh.EngineHealth)
        Dim TextENGHealth As New UIText(ENGHealth, New Point(10, 150), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextENGHealth.Draw()
        Dim BodyHealth As String = "Body health = " & System.Math.Round(Main.CurVeh.BodyHealth)
        Dim TextBodyHealth As New UIText(BodyHealth, New Point(10, 175), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextBodyHealth.Draw()
        Dim BrakeTempToDisplay As String = "Brake temp = " & System.Math.Round(Suspension.BrakeTemp, 1)
        Dim TextBrakeTemp As New UIText(BrakeTempToDisplay, New Point(10, 200), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextBrakeTemp.Draw()
        ' This uses the same wrapping as Suspension.AngleY, recomputed here. Example: facing 10
        ' and moving toward 350 gives (10 - 350 + 540) Mod 360 - 180 = 20. Swapping the two
        ' headings gives -20.
        Dim AngleYtoDisp As String = "Angle Y = " & System.Math.Round((Main.CurVeh.ForwardVector.ToHeading - Main.CurVeh.Velocity.ToHeading + 540) Mod 360 - 180)
        Dim TextAngleY As New UIText(AngleYtoDisp, New Point(10, 225), 0.4F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextAngleY.Draw()
    End Sub
    ''' <summary>
    ''' Draws only a fixed label below the tire area, slightly larger than the other readouts. It
    ''' shows no value.
    ''' </summary>
    Public Shared Sub TiresBehTemp()
        Dim TBT As String = "TEMP BEHAVIOUR"
        Dim TextTBT As New UIText(TBT, New Point(245, 650), 0.45F, Color.Red) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
        TextTBT.Draw()
    End Sub
End Class
