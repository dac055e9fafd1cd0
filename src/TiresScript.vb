' Tracks wear on the player vehicle's four tires, using four handlers that run on every script
' Tick and share state through Shared fields here and on Main and TiresSpending. Vehicles_class
' picks a tire compound into WheelsType from the last vehicle's class, or from ModdedVehWh when
' the current vehicle is ModdedVeh. Tires_type turns WheelsType into RehealthCost, applies
' TiresBehavior and draws the compound icon. Tires_spending lowers Main.Tire1Health to Tire4Health
' and bursts a tire once it falls under 5. tires_rehealth, called from TiresMainProcess, charges
' the most recent RehealthCost and raises health at a repair spot.
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports NativeUI
Imports Font = GTA.Font
Imports System.Math
Imports VehCam
Imports System

Public Class TiresScript
    Inherits Script

    ''' <summary>
    ''' Current compound, compared against the WheelsType* strings below; Tires_type reads it to
    ''' choose cost, behavior and icon. Declared without a type, so it holds an Object and the
    ''' comparisons are late-bound.
    ''' </summary>
    Public Shared WheelsType
    ''' <summary>
    ''' When Main.CurVeh is this vehicle, Vehicles_class copies ModdedVehWh into WheelsType instead
    ''' of the class default.
    ''' </summary>
    Public ModdedVeh As Object
    Public Shared ModdedVehWh
    ''' <summary>
    ''' While True, Vehicles_class skips every class check, so whatever WheelsType already holds is
    ''' kept.
    ''' </summary>
    Public Shared TiresChanged As Boolean = False
    Public Shared ReadOnly WheelsTypeStock As String = "Stock"
    Public Shared ReadOnly WheelsTypeHard As String = "Hard"
    Public Shared ReadOnly WheelsTypeMedium As String = "Medium"
    Public Shared ReadOnly WheelsTypeSoft As String = "Soft"
    Public Shared ReadOnly WheelsTypeDirt As String = "Dirt"
    Public Shared ReadOnly WheelsTypeMuscle As String = "Muscle"
    Public Shared ReadOnly WheelsTypeDrift As String = "Drift"

    Public SelCase = 0
    Public Toggle As Boolean = True
    ''' <summary>
    ''' Set per compound by Tires_type and taken from the player's money on each tick that
    ''' tires_rehealth's outer condition holds.
    ''' </summary>
    Public Shared RehealthCost As Single

    ''' <summary>
    ''' Stores the speed for tires_rehealth, runs the selling-spot check only while seated, then
    ''' runs the repair step on every tick.
    ''' </summary>
    Public Sub TiresMainProcess(sender As Object, e As EventArgs) Handles MyBase.Tick

        ' Taken from LastVehicle rather than only a vehicle the player sits in. This lets
        ' tires_rehealth's speed-below-7 test still pass after the player steps out next to a
        ' stopped car.
        TiresSpending.VehSpeed = Game.Player.Character.LastVehicle.Speed
        If Game.Player.Character.IsInVehicle Then
            Main.tires_selling_spots()

        End If
        tires_rehealth()

    End Sub

    ''' <summary>
    ''' Defaults: Sports and Super get Hard. Compacts, Coupes, Emergency, Sedans and SUVs get Stock.
    ''' Muscle and SportsClassics get Muscle, and OffRoad gets Dirt. Any other class leaves
    ''' WheelsType as it was. This method assigns Medium, Soft or Drift only by copying ModdedVehWh.
    ''' </summary>
    Private Sub Vehicles_class(sender As Object, e As EventArgs) Handles MyBase.Tick
        ' Uses Or, not OrElse, so both sides are evaluated; the block also runs on foot as long as
        ' Main.CurVeh exists.
        If Game.Player.Character.IsInVehicle = True Or Main.CurVeh.Exists Then
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.Sports And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then

                    WheelsType = WheelsTypeHard
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.Super And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeHard
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.Compacts And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeStock
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.Coupes And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeStock
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.Emergency And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeStock
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.Muscle And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeMuscle
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.OffRoad And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeDirt
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.Sedans And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeStock
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.SportsClassics And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeMuscle
                Else
                    WheelsType = ModdedVehWh
                End If
            End If
            If Game.Player.Character.LastVehicle.ClassType = VehicleClass.SUVs And TiresChanged = False Then
                If Main.CurVeh <> ModdedVeh Then
                    WheelsType = WheelsTypeStock
                Else
                    WheelsType = ModdedVehWh
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Per-tick cost table: Stock 1, Hard 3, Muscle 3, Dirt 4, Medium 5, Soft 10, Drift 18. A
    ''' WheelsType matching none of these does nothing, and RehealthCost keeps its previous value.
    ''' </summary>
    Private Sub Tires_type(sender As Object, e As EventArgs) Handles MyBase.Tick
        If Game.Player.Character.IsInVehicle Then
            If WheelsType = WheelsTypeStock Then

                ' Stock is the only compound that never calls TiresBehavior.VehAccDec.
                RehealthCost = 1
                TiresBehavior.MainBeh()
                ' Redrawn every tick with a 200 ms lifetime, so the icon stays up only while this
                ' branch keeps running.
                UI.DrawTexture("./Scripts/TiresHealth/Stock.png", 0, 0, 200, New Point(304, 650), New Size(36, 32), 0.0F, Color.FromArgb(200, 255, 255, 255))
            End If
            If WheelsType = WheelsTypeHard Then

                RehealthCost = 3
                TiresBehavior.MainBeh()
                ' VehAccDec is applied only while the vehicle is moving.
                If Main.CurVeh.Speed <> 0 Then
                    TiresBehavior.VehAccDec()
                End If
                UI.DrawTexture("./Scripts/TiresHealth/Hard.png", 0, 0, 200, New Point(303, 650), New Size(36, 30), 0.0F, Color.FromArgb(200, 255, 255, 255))
            End If
            If WheelsType = WheelsTypeMedium Then

                RehealthCost = 5
                TiresBehavior.MainBeh()
                If Main.CurVeh.Speed <> 0 Then
                    TiresBehavior.VehAccDec()
                End If
                UI.DrawTexture("./Scripts/TiresHealth/Medium.png", 0, 0, 200, New Point(300, 650), New Size(38, 32), 0.0F, Color.FromArgb(200, 255, 255, 255))
            End If
            If WheelsType = WheelsTypeSoft Then

                RehealthCost = 10
                TiresBehavior.MainBeh()
                If Main.CurVeh.Speed <> 0 Then
                    TiresBehavior.VehAccDec()
                End If
                UI.DrawTexture("./Scripts/TiresHealth/Soft.png", 0, 0, 200, New Point(302, 650), New Size(36, 27), 0.0F, Color.FromArgb(200, 255, 255, 255))
            End If
            If WheelsType = WheelsTypeDirt Then

                RehealthCost = 4
                TiresBehavior.MainBeh()
                If Main.CurVeh.Speed <> 0 Then
                    TiresBehavior.VehAccDec()
                End If
                UI.DrawTexture("./Scripts/TiresHealth/Dirt.png", 0, 0, 200, New Point(304, 650), New Size(36, 32), 0.0F, Color.FromArgb(200, 255, 255, 255))
            End If
            If WheelsType = WheelsTypeMuscle Then

                RehealthCost = 3
                TiresBehavior.MainBeh()
                If Main.CurVeh.Speed <> 0 Then
                    TiresBehavior.VehAccDec()
                End If
                UI.DrawTexture("./Scripts/TiresHealth/Muscle.png", 0, 0, 200, New Point(304, 650), New Size(36, 32), 0.0F, Color.FromArgb(200, 255, 255, 255))
            End If

            If WheelsType = WheelsTypeDrift Then

                RehealthCost = 18
                TiresBehavior.MainBeh()
                If Main.CurVeh.Speed <> 0 Then
                    TiresBehavior.VehAccDec()
                End If
                UI.DrawTexture("./Scripts/TiresHealth/Drift.png", 0, 0, 200, New Point(304, 650), New Size(36, 32), 0.0F, Color.FromArgb(200, 255, 255, 255))
            End If

        End If
    End Sub
    Public Shared ForwardSpending As Double
    Public Shared LRSpending As Double
    Public Shared Hazard As Boolean
    Public Shared NumOfBurstedWheel As Integer
    Public Shared SteeringMod As Double
    ''' <summary>
    ''' Applies forward and side wear to each tire, then bursts any tire whose health has fallen
    ''' under 5.
    ''' </summary>
    Private Sub Tires_spending(sender As Object, e As EventArgs) Handles MyBase.Tick
        If Game.Player.Character.IsInVehicle Then
            ' An engine health above 999.9 resets all four tires to 255. For example, this happens
            ' when the engine is restored to 1000.
            If Main.CurVeh.EngineHealth > 999.9 Then
                Main.Tire1Health = 255
                Main.Tire2Health = 255
                Main.Tire3Health = 255
                Main.Tire4Health = 255

            End If
            If Main.CurVeh.Exists Then
                ' Forward wear starts above speed 3, and only on tires still above 1.
                If Main.CurVeh.Speed > 3 And Main.Tire1Health > 1 Then
                    Main.Tire1Health -= TiresSpending.ForwardSpendingVal
                End If
                If Main.CurVeh.Speed > 3 And Main.Tire2Health > 1 Then
                    Main.Tire2Health -= TiresSpending.ForwardSpendingVal
                End If
                If Main.CurVeh.Speed > 3 And Main.Tire3Health > 1 Then
                    Main.Tire3Health -= TiresSpending.ForwardSpendingVal
                End If
                If Main.CurVeh.Speed > 3 And Main.Tire4Health > 1 Then
                    Main.Tire4Health -= TiresSpending.ForwardSpendingVal
                End If

                ' Side wear applies only above speed 6. Within it, like forward wear, each tire takes
                ' side wear only while its own health is above 1, so a burst tire pinned at 1 stays
                ' there.
                If Main.CurVeh.Speed > 6 Then
                    ' Tires 2 and 4 take their L values and tires 1 and 3 their R values, each
                    ' divided by 5. For example, an L value of 0.5 removes 0.1 per tick.
                    If Main.Tire2Health > 1 Then Main.Tire2Health -= TiresSpending.Tire2LSpendingVal / 5
                    If Main.Tire4Health > 1 Then Main.Tire4Health -= TiresSpending.Tire4LSpendingVal / 5

                End If
                ' Same for the other side.
                If Main.CurVeh.Speed > 6 Then
                    If Main.Tire1Health > 1 Then Main.Tire1Health -= TiresSpending.Tire1RSpendingVal / 5
                    If Main.Tire3Health > 1 Then Main.Tire3Health -= TiresSpending.Tire3RSpendingVal / 5

                End If

                ' Tire health maps to game wheel indices 0, 1, 4 and 5, which tires_rehealth
                ' reports as FL, FR, RL and RR. The IsTireBurst guard makes each burst count once
                ' in NumOfBurstedWheel.
                If Main.Tire1Health < 5 And Not Main.CurVeh.IsTireBurst(0) Then
                    Main.CurVeh.BurstTire(0)
                    Main.CurVeh.LeftIndicatorLightOn = True
                    Main.CurVeh.RightIndicatorLightOn = True
                    Hazard = True
                    ' Pinning health at 1 stops further wear, because both wear steps require
                    ' health above 1.
                    Main.Tire1Health = 1
                    NumOfBurstedWheel = NumOfBurstedWheel + 1
                End If
                If Main.Tire2Health < 5 And Not Main.CurVeh.IsTireBurst(1) Then
                    Main.CurVeh.BurstTire(1)
                    Main.CurVeh.LeftIndicatorLightOn = True
                    Main.CurVeh.RightIndicatorLightOn = True
                    Hazard = True
                    Main.Tire2Health = 1
                    NumOfBurstedWheel = NumOfBurstedWheel + 1
                End If
                If Main.Tire3Health < 5 And Not Main.CurVeh.IsTireBurst(4) Then
                    Main.CurVeh.BurstTire(4)
                    Main.CurVeh.LeftIndicatorLightOn = True
                    Main.CurVeh.RightIndicatorLightOn = True
                    Hazard = True
                    Main.Tire3Health = 1
                    NumOfBurstedWheel = NumOfBurstedWheel + 1
                End If
                If Main.Tire4Health < 5 And Not Main.CurVeh.IsTireBurst(5) Then
                    Main.CurVeh.BurstTire(5)
                    Main.CurVeh.LeftIndicatorLightOn = True
                    Main.CurVeh.RightIndicatorLightOn = True
                    Hazard = True
                    Main.Tire4Health = 1
                    NumOfBurstedWheel = NumOfBurstedWheel + 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Repair step: charges RehealthCost and raises every tire below 190, then fixes a burst tire
    ''' on the tick its health passes 190. Main.RehealthToggle and Main.RehealthSpot must both be
    ''' true.
    ''' </summary>
    Public Shared Sub tires_rehealth()
        Dim forwardSpent, sideSpent As Long

        ' The sum test means at least one tire is under 190. For example, four tires at 190 give
        ' 760 and nothing happens. The charge is taken before and regardless of the speed check
        ' below.
        If Main.RehealthToggle And Main.RehealthSpot And Main.Tire1Health + Main.Tire2Health + Main.Tire3Health + Main.Tire4Health < 760 Then
            Game.Player.Money = Game.Player.Money - RehealthCost
            ' The speed comes from TiresMainProcess, which reads the last vehicle, so repair also
            ' proceeds while on foot beside a stopped car.
            If TiresSpending.VehSpeed < 7 And Main.Tire1Health < 190 Then

                ' Gain grows as health drops. With Main.VehTract = 1, a tire at 100 gains (0.5 +
                ' 1) * 0.05 = 0.075 per tick, while a burst tire at 1 gains (50 + 1) * 0.05 =
                ' 2.55.
                Main.Tire1Health += (50 / Main.Tire1Health + Main.VehTract) * 0.05 + forwardSpent + sideSpent

                UI.DrawTexture("./Scripts/TiresHealth/Wrench.png", 0, 2, 200, New Point(300, 580), New Size(15, 22), 0.0F, Color.FromArgb(255, 255, 255, 255))
                If Not Game.Player.Character.IsInVehicle Then
                    ' Tint runs from red to green with health. For example, health 100 gives red
                    ' 155 and green 100.
                    UI.DrawTexture("./Scripts/TiresHealth/Tire.png", 0, 0, 200, New Point(300, 580), New Size(15, 22), 0.0F, Color.FromArgb(255, 255 - Main.Tire1Health, Main.Tire1Health, 0))
                End If
                ' Checked only inside the below-190 branch, so the fix fires on the same tick the
                ' gain pushes health past 190.
                If Main.Tire1Health > 190 And Main.CurVeh.IsTireBurst(0) Then
                    Main.CurVeh.FixTire(0)
                    UI.Notify("FL Tire is fixed!")
                    ' Hazard is cleared on any single fix, whatever NumOfBurstedWheel still holds.
                    Hazard = False
                    NumOfBurstedWheel = NumOfBurstedWheel - 1
                End If
            End If
            ' Same repair as tire 1, using texture slot 1 and the position to its right; tires 3
            ' and 4 below use slots 2 and 3 in the row beneath.
            If TiresSpending.VehSpeed < 7 And Main.Tire2Health < 190 Then

                Main.Tire2Health += (50 / Main.Tire2Health + Main.VehTract) * 0.05 + forwardSpent + sideSpent

                UI.DrawTexture("./Scripts/TiresHealth/Wrench.png", 1, 2, 200, New Point(325, 580), New Size(15, 22), 0.0F, Color.FromArgb(255, 255, 255, 255))
                If Not Game.Player.Character.IsInVehicle Then

                    UI.DrawTexture("./Scripts/TiresHealth/Tire.png", 1, 0, 200, New Point(325, 580), New Size(15, 22), 0.0F, Color.FromArgb(255, 255 - Main.Tire2Health, Main.Tire2Health, 0))
                End If
                If Main.Tire2Health > 190 And Main.CurVeh.IsTireBurst(1) Then
                    Main.CurVeh.FixTire(1)
                    UI.Notify("FR Tire is fixed!")
                    Hazard = False
                    NumOfBurstedWheel = NumOfBurstedWheel - 1
                End If
            End If
            If TiresSpending.VehSpeed < 7 And Main.Tire3Health < 190 Then

                Main.Tire3Health += (50 / Main.Tire3Health + Main.VehTract) * 0.05 + forwardSpent + sideSpent

                UI.DrawTexture("./Scripts/TiresHealth/Wrench.png", 2, 2, 200, New Point(300, 620), New Size(15, 22), 0.0F, Color.FromArgb(255, 255, 255, 255))
                If Not Game.Player.Character.IsInVehicle Then

                    UI.DrawTexture("./Scripts/TiresHealth/Tire.png", 2, 0, 200, New Point(300, 620), New Size(15, 22), 0.0F, Color.FromArgb(255, 255 - Main.Tire3Health, Main.Tire3Health, 0))

                End If
                If Main.Tire3Health > 190 And Main.CurVeh.IsTireBurst(4) Then
                    Main.CurVeh.FixTire(4)
                    UI.Notify("RL Tire is fixed!")
                    Hazard = False
                    NumOfBurstedWheel = NumOfBurstedWheel - 1
                End If
            End If
            If TiresSpending.VehSpeed < 7 And Main.Tire4Health < 190 Then

                Main.Tire4Health += (50 / Main.Tire4Health + Main.VehTract) * 0.05 + forwardSpent + sideSpent

                UI.DrawTexture("./Scripts/TiresHealth/Wrench.png", 3, 2, 200, New Point(325, 620), New Size(15, 22), 0.0F, Color.FromArgb(255, 255, 255, 255))
                If Not Game.Player.Character.IsInVehicle Then

                    UI.DrawTexture("./Scripts/TiresHealth/Tire.png", 3, 0, 200, New Point(325, 620), New Size(15, 22), 0.0F, Color.FromArgb(255, 255 - Main.Tire4Health, Main.Tire4Health, 0))

                End If
                If Main.Tire4Health > 190 And Main.CurVeh.IsTireBurst(5) Then
                    Main.CurVeh.FixTire(5)
                    UI.Notify("RR Tire is fixed!")
                    Hazard = False
                    NumOfBurstedWheel = NumOfBurstedWheel - 1
                End If
            End If

        End If

    End Sub
End Class
