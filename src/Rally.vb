' Runs a rally mini-game from the script tick. When the player's last vehicle is on a fixed list
' of model hashes, a RALLY label is drawn and Starts checks whether that vehicle stands at one of
' three start blips. Holding handbrake and throttle there sets that race's toggle, hides the start
' blips and begins a stage. The stage creates its checkpoint blips when they are missing and
' clears one per tick as the vehicle comes within 10 units. While a toggle is set, each tick
' advances the shared tick-based timer. Reaching the finish clears the toggle, reports the time,
' redraws the start blips and zeroes the timer; pressing Down clears all toggles and zeroes the
' timer.
Imports System.Windows.Forms
Imports System.Drawing
Imports GTA
Imports GTA.Math
Imports Blips
Imports Main
Imports Rally.Timer
Imports Rally.RallyRaces

''' <summary>
''' All race state lives in Shared fields, so every member works on one game-wide race, however many
''' instances exist.
''' </summary>
Public Class Rally
    Inherits GTA.Script

    Public Sub New()
        ' RallyMain is Shared, so the whole rally flow is driven from this one Tick subscription.
        AddHandler Tick, AddressOf RallyMain
    End Sub

    ''' <summary>
    ''' Recomputed by Vehicles only on ticks when the player is in a vehicle, so on foot it keeps
    ''' its last value.
    ''' </summary>
    Public Shared IsRallyVeh As Boolean ' ключ к расширенной системе раллийных гонок
    ''' <summary>
    ''' Only three models assign a class; the other listed models leave whatever class was set last.
    ''' </summary>
    Public Shared RallyClass As Char

    Public Shared Sub RallyMain(ByVal sender As Object, ByVal e As EventArgs)

        ' Vehicles, and through it the race stages and the timer, runs only while the player sits
        ' in a vehicle. A race in progress therefore stops counting time and testing checkpoints
        ' while the player is out.
        If Game.Player.Character.IsInVehicle = True Then

            Call Vehicles()

        End If

        ' Checked on every tick, in or out of a vehicle, so a race can be abandoned at any point.
        If Game.IsKeyPressed(Keys.Down) = True Then

            Call BlipsRemove(1)
            Call BlipsRemove(2)
            Race1Toggle = False
            Race2Toggle = False
            Race3Toggle = False
            Reset()

        End If

    End Sub

    Public Shared Sub Vehicles()

        ' The model is matched by its string form, so each Case literal must equal exactly the
        ' text Model.ToString produces.
        Dim VehModel As String = Game.Player.Character.LastVehicle.Model.ToString

        Select Case VehModel

            Case "0x51D83328" ' EVO9
                IsRallyVeh = True
                RallyClass = "D"

            Case "0xEDD516C6" ' S2000
                IsRallyVeh = True

            Case "0xE2C013E" ' GTR34
                IsRallyVeh = True

            Case "0xDCBC1C3B" ' Evo9 MR
                IsRallyVeh = True

            Case "0xAE2BFE94" ' RoS
                IsRallyVeh = True

            Case "0xD1AD4937" ' WRX STI
                IsRallyVeh = True

            Case "0x39DA2754" ' 911 RSR
                IsRallyVeh = True

            Case "0x3822BDFE" ' Stratum
                IsRallyVeh = True

            Case "0x322CF98F" ' Savestra
                IsRallyVeh = True

            Case "0xEE6024BC" ' Subaru MR
                IsRallyVeh = True
                RallyClass = "B"

            Case "0x2BEC3CBE" ' 2000GT
                IsRallyVeh = True
                RallyClass = "C"

            ' Any unlisted model clears IsRallyVeh, which stops the race logic below for that
            ' vehicle, including during an active race.
            Case Else
                IsRallyVeh = False

        End Select

        If IsRallyVeh = True Then ' Рисуем текст "Rally" и стартуем гонку

            Dim RallyText As UIText = New UIText("RALLY", New Point(210, 666), 0.3F, Drawing.Color.Red)
            RallyText.Enabled = True
            RallyText.Draw()

            ' Starts is the only route into the race stages, so a race advances only on ticks
            ' where the current vehicle qualifies.
            Call RallyRaces.Starts()


        End If

    End Sub

    ''' <summary>
    ''' Starts tests these in the order 1, 2, 3, so if more than one were set, only the first would
    ''' run.
    ''' </summary>
    Public Shared Race1Toggle As Boolean = False
    Public Shared Race2Toggle As Boolean = False
    Public Shared Race3Toggle As Boolean = False
    Public Shared RaceToggle As Boolean = False

    Public Shared Race1Blip As Blip = New Blip(2)
    ''' <summary>
    ''' Checkpoint blips shared by all three stages; each stage reassigns them with its own
    ''' coordinates when its guard blip does not exist.
    ''' </summary>
    Public Shared Blip1 As Blip = New Blip(1)
    Public Shared Blip2 As Blip = New Blip(1)
    Public Shared Blip3 As Blip = New Blip(1)
    Public Shared Blip4 As Blip = New Blip(1)
    Public Shared Blip5 As Blip = New Blip(1)
    Public Shared Blip6 As Blip = New Blip(1)

    Public Class RallyRaces

        Public Shared Sub Starts()

            ' The start zone is 10 units around the start blip, measured from the last vehicle.
            ' The toggle test keeps a running race from being offered again.
            If Game.Player.Character.LastVehicle.Position.DistanceTo(Rally1Blip.Position) < 10 And Race1Toggle = False Then

                Dim HB As UIText = New UIText("Hold handbrake and throttle to start race!", New Point(460, 680), 0.5, Drawing.Color.Aqua)
                HB.Draw()

                ' Both controls must be held on the same tick for the race to start.
                If Game.IsControlPressed(4, GTA.Control.VehicleHandbrake) = True And Game.IsControlPressed(5, GTA.Control.VehicleAccelerate) Then

                    ' Hides the start blips for the duration of the race; each stage's finish
                    ' branch brings them back with BlipsDraw(2).
                    Rally1Blip.Remove()
                    Rally1Blip.HideNumber()
                    Rally2Blip.Remove()
                    Rally2Blip.HideNumber()
                    Rally3Blip.Remove()
                    Rally3Blip.HideNumber()

                    Race1Toggle = True

                    UI.Notify("START!")

                    ' Running the stage at once creates its checkpoints and counts this tick. Exit
                    ' Sub keeps the toggle branch below from running the stage a second time in
                    ' the same tick.
                    Call RaceOne()
                    Exit Sub

                End If

            ElseIf Game.Player.Character.LastVehicle.Position.DistanceTo(Rally2Blip.Position) < 10 And Race2Toggle = False Then

                Dim HB As UIText = New UIText("Hold handbrake and throttle to start race!", New Point(460, 680), 0.5, Drawing.Color.Aqua)
                HB.Draw()

                If Game.IsControlPressed(4, GTA.Control.VehicleHandbrake) = True And Game.IsControlPressed(5, GTA.Control.VehicleAccelerate) Then

                    Rally1Blip.Remove()
                    Rally1Blip.HideNumber()
                    Rally2Blip.Remove()
                    Rally2Blip.HideNumber()
                    Rally3Blip.Remove()
                    Rally3Blip.HideNumber()

                    Race2Toggle = True
                    UI.Notify("START!")
                    Call RaceTwo()
                    Exit Sub

                End If

            ElseIf Game.Player.Character.LastVehicle.Position.DistanceTo(Rally3Blip.Position) < 10 And Race3Toggle = False Then

                Dim HB As UIText = New UIText("Hold handbrake and throttle to start race!", New Point(460, 680), 0.5, Drawing.Color.Aqua)
                HB.Draw()

                If Game.IsControlPressed(4, GTA.Control.VehicleHandbrake) = True And Game.IsControlPressed(5, GTA.Control.VehicleAccelerate) Then

                    ' Race three clears the start blips through Blips.BlipsRemove(2) instead of
                    ' removing each one here.
                    Call Blips.BlipsRemove(2)

                    Race3Toggle = True
                    UI.Notify("START!")
                    Call RaceThree()
                    Exit Sub

                End If

            End If

            ' This runs the active stage on every later tick, which is what advances the timer and
            ' tests the checkpoints. The start tick has run it already and left above.
            If Race1Toggle = True Then

                Call RaceOne()
                Exit Sub

            ElseIf Race2Toggle = True Then

                Call RaceTwo()
                Exit Sub
            ElseIf Race3Toggle = True Then

                Call RaceThree()
                Exit Sub

            End If

        End Sub

        ''' <summary>
        ''' Each call is one tick of stage one: it advances the timer, makes sure the checkpoints
        ''' exist, then handles at most one reached checkpoint.
        ''' </summary>
        Public Shared Sub RaceOne()

            Call Timer.Count()

            ' Blip6 is the finish and is removed last. Its absence marks a stage that needs its
            ' blips made, both on the first tick and after an earlier finish.
            If Blip6.Exists = False Then

                Blip1 = World.CreateBlip(New Vector3(2795.62, 3836.96, 43.68))
                Blip1.Sprite = 280
                Blip1.Name = "Checkpoint 1"
                Blip1.IsShortRange = True
                ' Only the first checkpoint starts with a route; each reached checkpoint passes
                ' the route on to the next.
                Blip1.ShowRoute = True

                Blip2 = World.CreateBlip(New Vector3(2580.28, 4002.96, 41.16))
                Blip2.Sprite = 280
                Blip2.Name = "Checkpoint 2"
                Blip2.IsShortRange = True

                Blip3 = World.CreateBlip(New Vector3(2399.19, 3828.02, 37.8))
                Blip3.Sprite = 280
                Blip3.Name = "Checkpoint 3"
                Blip3.IsShortRange = True

                Blip4 = World.CreateBlip(New Vector3(2129.38, 3648.89, 36.81))
                Blip4.Sprite = 280
                Blip4.Name = "Checkpoint 4"
                Blip4.IsShortRange = True

                Blip5 = World.CreateBlip(New Vector3(2037.37, 3659.47, 33.78))
                Blip5.Sprite = 280
                Blip5.Name = "Checkpoint 5"
                Blip5.IsShortRange = True

                Blip6 = World.CreateBlip(New Vector3(1147.77, 3265.06, 38.56))
                Blip6.Sprite = 309
                Blip6.Name = "Finish"
                Blip6.IsShortRange = True

            End If

            ' The ElseIf chain tests checkpoints in a fixed order and acts on the first one within
            ' 10 units, so one tick clears at most one blip. Distance here comes from Main.CurVeh,
            ' not from the LastVehicle used by Starts.
            If Main.CurVeh.Position.DistanceTo(Blip1.Position) < 10 Then
                Blip1.Remove()
                Blip1.HideNumber()
                Blip2.ShowRoute = True
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip2.Position) < 10 Then
                Blip2.Remove()
                Blip2.HideNumber()
                Blip3.ShowRoute = True
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip3.Position) < 10 Then
                Blip3.Remove()
                Blip3.HideNumber()
                Blip4.ShowRoute = True
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip4.Position) < 10 Then
                Blip4.Remove()
                Blip4.HideNumber()
                Blip5.ShowRoute = True
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip5.Position) < 10 Then
                Blip5.Remove()
                Blip5.HideNumber()
                Blip6.ShowRoute = True
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip6.Position) < 10 Then
                ' Clearing Race1Toggle stops Starts from calling this stage, and the time is shown
                ' before Reset zeroes it. Example: finishing on tick 1,835 gives 61 S rollovers
                ' and 5 leftover calls, shown as m1 s1 ms15.
                Blip6.Remove()
                Blip6.HideNumber()
                Race1Toggle = False
                UI.Notify("Race done!")
                UI.ShowSubtitle("Race time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                BlipsDraw(2)
                Reset()
            End If

        End Sub

        ''' <summary>
        ''' Follows RaceOne's pattern with four blips, where Blip4 is both the finish and the guard.
        ''' Each checkpoint also shows the running time as a sector subtitle.
        ''' </summary>
        Public Shared Sub RaceTwo()

            Call Timer.Count()

            If Blip4.Exists = False Then

                Blip1 = World.CreateBlip(New Vector3(-709.4, 4400.99, 22.43))
                Blip1.Sprite = 280
                Blip1.Name = "Checkpoint 1"
                Blip1.IsShortRange = True
                Blip1.ShowRoute = True

                Blip2 = World.CreateBlip(New Vector3(-1293.48, 4346.84, 6.03))
                Blip2.Sprite = 280
                Blip2.Name = "Checkpoint 2"
                Blip2.IsShortRange = True

                Blip3 = World.CreateBlip(New Vector3(-1647.87, 4436.76, 2.54))
                Blip3.Sprite = 280
                Blip3.Name = "Checkpoint 3"
                Blip3.IsShortRange = True

                Blip4 = World.CreateBlip(New Vector3(-1915.9, 4478.2, 29.01))
                Blip4.Sprite = 309
                Blip4.Name = "Finish"
                Blip4.IsShortRange = True
                
            End If

            If Main.CurVeh.Position.DistanceTo(Blip1.Position) < 10 Then
                Blip1.Remove()
                Blip1.HideNumber()
                Blip2.ShowRoute = True
                ' The sector time is the cumulative time since the start, because the timer is
                ' never reset between checkpoints.
                UI.ShowSubtitle("Sector 1 time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip2.Position) < 10 Then
                Blip2.Remove()
                Blip2.HideNumber()
                Blip3.ShowRoute = True
                UI.ShowSubtitle("Sector 2 time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip3.Position) < 10 Then
                Blip3.Remove()
                Blip3.HideNumber()
                Blip4.ShowRoute = True
                UI.ShowSubtitle("Sector 3 time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip4.Position) < 10 Then
                Blip4.Remove()
                Blip4.HideNumber()
                Race2Toggle = False
                UI.Notify("Race done!")
                UI.ShowSubtitle("Race time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                BlipsDraw(2)
                Reset()
            End If

        End Sub

        ''' <summary>
        ''' Same pattern as RaceTwo on another route, using the same Blip fields as the other
        ''' stages.
        ''' </summary>
        Public Shared Sub RaceThree()

            Call Timer.Count()

            If Blip4.Exists = False Then

                Blip1 = World.CreateBlip(New Vector3(-1889.52, 4426.68, 44.87))
                Blip1.Sprite = 280
                Blip1.Name = "Checkpoint 1"
                Blip1.IsShortRange = True
                Blip1.ShowRoute = True

                Blip2 = World.CreateBlip(New Vector3(-1411.38, 4192.35, 47.56))
                Blip2.Sprite = 280
                Blip2.Name = "Checkpoint 2"
                Blip2.IsShortRange = True

                ' This checkpoint sits far higher than the others. DistanceTo on Vector3 measures
                ' in 3D, so the vehicle must reach it near that height.
                Blip3 = World.CreateBlip(New Vector3(-878.55, 4092.36, 163.47))
                Blip3.Sprite = 280
                Blip3.Name = "Checkpoint 3"
                Blip3.IsShortRange = True

                Blip4 = World.CreateBlip(New Vector3(-264, 3934.75, 41.48))
                Blip4.Sprite = 309
                Blip4.Name = "Finish"
                Blip4.IsShortRange = True

            End If

            If Main.CurVeh.Position.DistanceTo(Blip1.Position) < 10 Then
                Blip1.Remove()
                Blip1.HideNumber()
                Blip2.ShowRoute = True
                UI.ShowSubtitle("Sector 1 time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip2.Position) < 10 Then
                Blip2.Remove()
                Blip2.HideNumber()
                Blip3.ShowRoute = True
                UI.ShowSubtitle("Sector 2 time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip3.Position) < 10 Then
                Blip3.Remove()
                Blip3.HideNumber()
                Blip4.ShowRoute = True
                UI.ShowSubtitle("Sector 3 time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                Exit Sub
            ElseIf Main.CurVeh.Position.DistanceTo(Blip4.Position) < 10 Then
                Blip4.Remove()
                Blip4.HideNumber()
                Race3Toggle = False
                UI.Notify("Race done!")
                UI.ShowSubtitle("Race time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString)
                BlipsDraw(2)
                Reset()
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Counts calls, not real time: MS grows by 3 per call and rolls over at 90, so 30 calls make
    ''' one S unit at any frame rate.
    ''' </summary>
    Public Class Timer

        Public Shared MS As Integer ' миллисекунды
        Public Shared S As Integer ' секунды
        Public Shared M As Integer ' минуты

        ''' <summary>
        ''' Because S is overwritten with StartFrom on every call, S ends each call as StartFrom or
        ''' StartFrom−1. Example: StartFrom 10 with MS 3 gives MS 0, then S 9 and MS 90.
        ''' </summary>
        Public Shared Sub CountDec(ByVal StartFrom As Integer)

            S = StartFrom

            MS -= 3

            ' The exact zero test works only while MS stays a multiple of 3, and a borrow happens
            ' only while S is above 0.
            If MS = 0 And S > 0 Then
                S -= 1
                MS = 90
            End If

        End Sub

        Public Shared Sub Count() ' расчёт времени идёт в абсолютной величине

            MS += 3

            ' The equality test relies on MS staying a multiple of 3, which Reset ensures.
            ' Starting from 0, MS reaches 90 exactly on the 30th call.
            If MS = 90 Then
                S += 1
                MS = 0
            End If

            ' A minute therefore takes 60 × 30 = 1,800 calls.
            If S = 60 Then
                M += 1
                S = 0
            End If

            ' Drawn on each call, so the on-screen time appears and updates only while a stage is
            ' calling Count.
            Dim timetext As UIText = New UIText("Time: m" + M.ToString + " s" + S.ToString + " ms" + MS.ToString, New Point(280, 500), 0.3F, Drawing.Color.Aqua)
            timetext.Draw()
            timetext.Enabled = True

        End Sub

        ''' <summary>
        ''' Called at every finish and by the Down key. Count only ever adds, so the next race
        ''' starts from zero only after this runs.
        ''' </summary>
        Public Shared Sub Reset()

            MS = 0
            S = 0
            M = 0

        End Sub

    End Class

End Class
