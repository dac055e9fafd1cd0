' Draws the dashboard icons and tire gauges from shared state in TiresScript, Engine, Main and
' TiresSpending. It first turns the spending values into a usage level for each tire. Then, while
' the player is in a vehicle, it draws the drift readout, warning lights, four tires coloured by
' health and a usage bar with a moving pointer for each. The usage step reads speed from the
' player's last vehicle, while the rest reads Main.CurVeh.
Option Explicit On

Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing
Imports GTA.Math.Vector3

Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Imports NativeUI


Public Class MainUI
    Public Shared Sub Icons()
        If TiresScript.Hazard Then
            UI.DrawTexture("./Scripts/TiresHealth/Hazard.png", 0, 0, 200, New Point(350, 600), New Size(26, 25), 0, Color.FromArgb(200, 255, 255, 255))
        End If
        If Engine.Check Then
            UI.DrawTexture("./Scripts/TiresHealth/RehealthOff.png", 8, 1, 200, New Point(270, 680), New Size(30, 30), 0, Color.Red)
        End If
        ' Usage stays 0 at or below speed 4, which leaves each pointer at the bottom of its bar.
        Dim Usage1 As Single = 0
        Dim Usage2 As Single = 0
        Dim Usage3 As Single = 0
        Dim Usage4 As Single = 0
        If Game.Player.Character.LastVehicle.Speed > 4 Then
            ' For non-negative spending the root and the square cancel, so usage is 600 times the
            ' forward value plus 300 times the tire's own value. Example: forward 0.01 and side
            ' 0.02 give 6 + 6 = 12.
            Usage1 = ((System.Math.Sqrt(TiresSpending.ForwardSpendingVal * 200) ^ 2) + (System.Math.Sqrt(TiresSpending.Tire1RSpendingVal * 100) ^ 2)) * 3
            Usage2 = ((System.Math.Sqrt(TiresSpending.ForwardSpendingVal * 200) ^ 2) + (System.Math.Sqrt(TiresSpending.Tire2LSpendingVal * 100) ^ 2)) * 3
            Usage3 = ((System.Math.Sqrt(TiresSpending.ForwardSpendingVal * 200) ^ 2) + (System.Math.Sqrt(TiresSpending.Tire3RSpendingVal * 100) ^ 2)) * 3
            Usage4 = ((System.Math.Sqrt(TiresSpending.ForwardSpendingVal * 200) ^ 2) + (System.Math.Sqrt(TiresSpending.Tire4LSpendingVal * 100) ^ 2)) * 3
            ' Above 17.5, usage is pinned at 18, the top of the pointer's travel, and the overuse
            ' icon is drawn. All four tires draw it at the same spot, so one icon shows however
            ' many tires are over.
            If Usage1 > 17.5 Then Usage1 = 18 : UI.DrawTexture("./Scripts/TiresHealth/RehealthOff.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0, Color.FromArgb(200, 255, 255, 255))
            If Usage2 > 17.5 Then Usage2 = 18 : UI.DrawTexture("./Scripts/TiresHealth/RehealthOff.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0, Color.FromArgb(200, 255, 255, 255))
            If Usage3 > 17.5 Then Usage3 = 18 : UI.DrawTexture("./Scripts/TiresHealth/RehealthOff.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0, Color.FromArgb(200, 255, 255, 255))
            If Usage4 > 17.5 Then Usage4 = 18 : UI.DrawTexture("./Scripts/TiresHealth/RehealthOff.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0, Color.FromArgb(200, 255, 255, 255))
        End If
        If Game.Player.Character.IsInVehicle Then
            ' Declared As Object, so the comparisons below are late-bound. This file does not set
            ' Option Strict.
            ' Wrapped to -180..180, so headings either side of north give a small angle.
            Dim DriftAngle As Object = (Main.CurVeh.ForwardVector.ToHeading - Main.CurVeh.Velocity.ToHeading + 540) Mod 360 - 180
            ' Only the size of the angle matters from here on. Below speed 2 the readout is held
            ' at 0.
            If DriftAngle < 0 Then DriftAngle = -DriftAngle
            If Main.CurVeh.Speed < 2 Then DriftAngle = 0
            If (DriftAngle > 8 And Main.CurVeh.Speed > 8) Then
                UI.DrawTexture("./Scripts/TiresHealth/LoseTraction.png", 0, 0, 200, New Point(356, 618), New Size(31, 31), 0, Color.FromArgb(200, 255, 255, 255))
            End If
            If Main.ESPToggle = True Then
                UI.DrawTexture("./Scripts/TiresHealth/ESP.png", 0, 0, 200, New Point(352, 648), New Size(31, 31), 0, Color.FromArgb(200, 255, 255, 255))
            End If
            Dim DriftAngleValue As String = "Drift angle = " & System.Math.Round(DriftAngle).ToString
            Dim TextDAV As New UIText(DriftAngleValue, New Point(280, 560), 0.3F, Color.Chocolate) With {.Font = GTA.Font.ChaletLondon, .Enabled = True}
            TextDAV.Draw()
            ' The battery light needs the engine running and either the alternator off or the
            ' voltage under 12.3.
            If Game.Player.Character.IsInVehicle And Main.CurVeh.EngineRunning And (Engine.Alternator = False Or Engine.BatteryV < 12.3) Then UI.DrawTexture("./Scripts/TiresHealth/BatteryWarning.png", 0, 1, 100, New Point(225, 680), New Size(35, 30), 0, Color.RosyBrown)
            If Engine.EngTemp > 100 Then UI.DrawTexture("./Scripts/TiresHealth/Overheat.png", 0, 1, 100, New Point(250, 683), New Size(28, 25), 0, Color.RosyBrown)
            ' The colour runs from red at health 0 to green at 255. FromArgb throws if a health
            ' outside 0..255 reaches a channel. Indexes 0 to 3 keep the four tire copies apart.
            UI.DrawTexture("./Scripts/TiresHealth/Tire.png", 0, 1, 200, New Point(300, 580), New Size(15, 22), 0, Color.FromArgb(255, 255 - Main.Tire1Health, Main.Tire1Health, 0))
            UI.DrawTexture("./Scripts/TiresHealth/Tire.png", 1, 1, 200, New Point(325, 580), New Size(15, 22), 0, Color.FromArgb(255, 255 - Main.Tire2Health, Main.Tire2Health, 0))
            UI.DrawTexture("./Scripts/TiresHealth/Tire.png", 2, 1, 200, New Point(300, 620), New Size(15, 22), 0, Color.FromArgb(255, 255 - Main.Tire3Health, Main.Tire3Health, 0))
            UI.DrawTexture("./Scripts/TiresHealth/Tire.png", 3, 1, 200, New Point(325, 620), New Size(15, 22), 0, Color.FromArgb(255, 255 - Main.Tire4Health, Main.Tire4Health, 0))
            UI.DrawTexture("./Scripts/TiresHealth/TireUsageBar.png", 0, 0, 200, New Point(285, 580), New Size(15, 22), 0, Color.FromArgb(255, 255, 255, 255))
            ' The pointer's y is the bar line minus usage, so it climbs from 593 at zero to 575 at
            ' the cap of 18. The rear pair uses 633 in the same way.
            UI.DrawTexture("./Scripts/TiresHealth/TireUsagePoint.png", 0, 1, 200, New Point(285, 593 - Usage1), New Size(15, 14), 0, Color.FromArgb(255, 255, 255, 255))
            UI.DrawTexture("./Scripts/TiresHealth/TireUsageBar.png", 1, 0, 200, New Point(340, 580), New Size(15, 22), 0, Color.FromArgb(255, 255, 255, 255))
            UI.DrawTexture("./Scripts/TiresHealth/TireUsagePoint.png", 1, 1, 200, New Point(340, 593 - Usage2), New Size(15, 14), 0, Color.FromArgb(255, 255, 255, 255))
            UI.DrawTexture("./Scripts/TiresHealth/TireUsageBar.png", 2, 0, 200, New Point(285, 620), New Size(15, 22), 0, Color.FromArgb(255, 255, 255, 255))
            UI.DrawTexture("./Scripts/TiresHealth/TireUsagePoint.png", 2, 1, 200, New Point(285, 633 - Usage3), New Size(15, 14), 0, Color.FromArgb(255, 255, 255, 255))
            UI.DrawTexture("./Scripts/TiresHealth/TireUsageBar.png", 3, 0, 200, New Point(340, 620), New Size(15, 22), 0, Color.FromArgb(255, 255, 255, 255))
            UI.DrawTexture("./Scripts/TiresHealth/TireUsagePoint.png", 3, 1, 200, New Point(340, 633 - Usage4), New Size(15, 14), 0, Color.FromArgb(255, 255, 255, 255))
        End If
    End Sub
End Class
