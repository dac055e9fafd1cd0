' Computes per-tick tyre wear amounts for the player's last vehicle, and reads and writes settings
' in the TiresHealth.ini file under the Scripts folder. TiresSpending has one shared property for
' forward wear and four for single tyres. Each reads live speed, heading and control input, and
' some draw a brake-warning icon as a side effect of being read. The tyre properties store scaled
' speed and slip angle in the shared VehSpeed and AngleY fields, and ForwardSpendingVal also reads
' VehSpeed, so the value it sees depends on which code wrote it last. INIUsing opens the file
' fresh on every call: FromINI scans for a group header and then a parameter line, and ToINI edits
' the whole text in memory and rewrites the file.
Imports System.Drawing

Public Class TiresSpending

    Public Shared ForwSpend = 0
    Public Vehicle
    ''' <summary>
    ''' These shared initialisers read the player's last vehicle when the class is first used, so a
    ''' vehicle must exist at that moment. Later reads see the values that Main.BasicTick and the
    ''' tyre properties write back.
    ''' </summary>
    Public Shared VehSteer As Single = GTA.Game.Player.Character.LastVehicle.SteeringScale
    Public Shared VehSpeed As Single = GTA.Game.Player.Character.LastVehicle.Speed
    Public Shared AngleY As Single = GTA.Game.Player.Character.LastVehicle.ForwardVector.ToHeading() - GTA.Game.Player.Character.LastVehicle.Velocity.ToHeading()
    Public Sub New()
        Vehicle = GTA.Game.Player.Character.LastVehicle
    End Sub

    ''' <summary>
    ''' Wear per tick from rolling plus hard braking. A larger divisor per wheels type means slower
    ''' wear: 95 for dirt, 100 for stock, 110 for muscle, 115 for hard and drift, 125 for medium and
    ''' 140 for soft. If WheelsType matches no case, Fspend stays 0 and the result is 0.
    ''' </summary>
    Public Shared ReadOnly Property ForwardSpendingVal As Single
        Get
            Dim Fspend As Single
            Select Case TiresScript.WheelsType
                Case TiresScript.WheelsTypeStock
                    Fspend = GTA.Game.Player.Character.LastVehicle.Speed / 100 * 1.5

                    ' The 254/VehSpeed term sits on both sides, so in effect the test is a brake
                    ' control value above 210 while the current vehicle moves faster than 5.
                    If Main.CurVeh.Speed > 5.0 And GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) + 254 / VehSpeed > 210 + 254 / VehSpeed Then
                        ' Braking adds Sqrt(VehSpeed*0.5) plus the brake value over 1000. Stock
                        ' and hard use 1000 and the other types use 500, so the same pedal counts
                        ' double for them. VehSpeed here is whatever was last stored in the shared
                        ' field.
                        Fspend = Fspend + Math.Sqrt(VehSpeed * 0.5) + GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) / 1000

                        ' The icon alpha is the brake value minus 110, so the warning gets more
                        ' opaque the harder the pedal is held.
                        GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, Drawing.Color.FromArgb(GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) - 110, 255, 255, 0))
                    End If

                Case TiresScript.WheelsTypeHard
                    Fspend = GTA.Game.Player.Character.LastVehicle.Speed / 115 * 1.5

                    If Main.CurVeh.Speed > 5.0 And GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) + 254 / VehSpeed > 210 + 254 / VehSpeed Then
                        Fspend = Fspend + Math.Sqrt(VehSpeed * 0.5) + GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) / 1000

                        GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, Drawing.Color.FromArgb(GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) - 110, 255, 255, 0))
                    End If
                Case TiresScript.WheelsTypeMedium
                    Fspend = Main.CurVeh.Speed / 125 * 1.5

                    If Main.CurVeh.Speed > 5.0 And GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) + 254 / VehSpeed > 210 + 254 / VehSpeed Then
                        Fspend = Fspend + Math.Sqrt(VehSpeed * 0.5) + GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) / 500

                        GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, Drawing.Color.FromArgb(GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) - 110, 255, 255, 0))
                    End If
                Case TiresScript.WheelsTypeSoft
                    Fspend = Main.CurVeh.Speed / 140 * 1.5

                    If Main.CurVeh.Speed > 5.0 And GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) + 254 / VehSpeed > 210 + 254 / VehSpeed Then
                        Fspend = Fspend + Math.Sqrt(VehSpeed * 0.5) + GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) / 500

                        GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, Drawing.Color.FromArgb(GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) - 110, 255, 255, 0))
                    End If
                Case TiresScript.WheelsTypeDirt
                    Fspend = Main.CurVeh.Speed / 95 * 1.5

                    If Main.CurVeh.Speed > 5.0 And GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) + 254 / VehSpeed > 210 + 254 / VehSpeed Then
                        Fspend = Fspend + Math.Sqrt(VehSpeed * 0.5) + GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) / 500

                        GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, Drawing.Color.FromArgb(GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) - 110, 255, 255, 0))
                    End If
                Case TiresScript.WheelsTypeMuscle
                    Fspend = Main.CurVeh.Speed / 110 * 1.5

                    If Main.CurVeh.Speed > 5.0 And GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) + 254 / VehSpeed > 210 + 254 / VehSpeed Then
                        Fspend = Fspend + Math.Sqrt(VehSpeed * 0.5) + GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) / 500

                        GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, Drawing.Color.FromArgb(GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) - 110, 255, 255, 0))
                    End If
                Case TiresScript.WheelsTypeDrift
                    Fspend = Main.CurVeh.Speed / 115 * 1.5

                    If Main.CurVeh.Speed > 5.0 And GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) + 254 / VehSpeed > 210 + 254 / VehSpeed Then
                        Fspend = Fspend + Math.Sqrt(VehSpeed * 0.5) + GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) / 500

                        GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, Drawing.Color.FromArgb(GTA.Game.GetControlValue(10, GTA.Control.VehicleBrake) - 110, 255, 255, 0))
                    End If
            End Select

            ' The square root and the 0.01 scale flatten the curve. For example, stock at speed 30
            ' gives 30/100*1.5 = 0.45, which becomes Sqrt(0.45)*0.01 ≈ 0.0067, and a fourfold
            ' input only doubles the output.
            Fspend = Math.Sqrt(Fspend) * 0.01
            Return Fspend

        End Get
    End Property
    ''' <summary>
    ''' Wear for the tyre that reacts to negative slip angles. Base wear is scaled speed squared
    ''' times 0.02, and a slide adds (angle/60) squared. Both are multiplied by
    ''' TiresScript.LRSpending.
    ''' </summary>
    Public Shared ReadOnly Property Tire1RSpendingVal As Single
        Get
            ' Stores scaled speed in the shared field. Speed 20 gives (20/10)^2*0.05 = 0.2, so
            ' base wear is 0.2^2*0.02 = 0.0008.
            VehSpeed = Math.Pow(Main.CurVeh.Speed / 10, 2) * 0.05
            ' Slip angle is the heading gap between where the car points and where it moves,
            ' wrapped to -180..180 so headings either side of north give a small gap. Gaps from
            ' -0.6 to -90 count here as a right-side slide.
            AngleY = (GTA.Game.Player.Character.LastVehicle.ForwardVector.ToHeading() - GTA.Game.Player.Character.LastVehicle.Velocity.ToHeading() + 540) Mod 360 - 180
            Dim spend As Single

            If AngleY < -0.6 And AngleY > -90 And Main.CurVeh.Speed > 5 Then
                ' (VehSpeed^4)^0.5 equals VehSpeed squared. For example, AngleY -30 at speed 20
                ' gives 0.25 + 0.0008 = 0.2508, times LRSpending.
                spend = (((-AngleY / 60) ^ 2) + ((VehSpeed ^ 4) ^ 0.5) * 0.02) * TiresScript.LRSpending
            Else
                spend = ((VehSpeed / 1) ^ 4) ^ 0.5 * 0.02 * TiresScript.LRSpending
            End If

            Return spend
        End Get
    End Property
    ''' <summary>
    ''' Mirror of Tire1RSpendingVal for positive slip angles between 0.6 and 90.
    ''' </summary>
    Public Shared ReadOnly Property Tire2LSpendingVal As Single
        Get
            VehSpeed = Math.Pow(Main.CurVeh.Speed / 10, 2) * 0.05
            AngleY = (GTA.Game.Player.Character.LastVehicle.ForwardVector.ToHeading() - GTA.Game.Player.Character.LastVehicle.Velocity.ToHeading() + 540) Mod 360 - 180
            Dim spend As Single

            If AngleY > 0.6 And AngleY < 90 And Main.CurVeh.Speed > 5 Then
                ' VB's ^ is left-associative, so VehSpeed ^ 4 ^ 0.5 is (VehSpeed^4)^0.5, the same
                ' term as in the Else branch.
                spend = ((AngleY / 60) ^ 2 + VehSpeed ^ 4 ^ 0.5 * 0.02) * TiresScript.LRSpending
            Else
                spend = ((VehSpeed / 1) ^ 4) ^ 0.5 * 0.02 * TiresScript.LRSpending
            End If

            Return spend
        End Get
    End Property

    ''' <summary>
    ''' Like Tire1RSpendingVal, but it reacts from -0.1 degrees and uses a divisor of 50, so it
    ''' wears faster for the same slide. It also adds a deep-slide term and a handbrake term.
    ''' </summary>
    Public Shared ReadOnly Property Tire3RSpendingVal As Single
        Get
            VehSpeed = Math.Pow(Main.CurVeh.Speed / 10, 2) * 0.05
            AngleY = (GTA.Game.Player.Character.LastVehicle.ForwardVector.ToHeading() - GTA.Game.Player.Character.LastVehicle.Velocity.ToHeading() + 540) Mod 360 - 180
            Dim spend As Single

            If AngleY < -0.1 And AngleY > -90 And Main.CurVeh.Speed > 5 Then
                spend = ((-AngleY / 50) ^ 2 + VehSpeed ^ 4 ^ 0.5 * 0.02) * TiresScript.LRSpending
            Else
                spend = VehSpeed ^ 4 ^ 0.5 * 0.02 * TiresScript.LRSpending
            End If

            ' Slides past 12 degrees add |angle|/100 times the root of scaled speed. At -30 and
            ' speed 20 that is 0.3*0.447 ≈ 0.134. This range reaches -120, wider than the first
            ' test.
            If AngleY < -12 And AngleY > -120 And Main.CurVeh.Speed > 5 Then
                spend = spend + (-AngleY / 100) * Math.Sqrt(VehSpeed)
            End If

            ' The handbrake adds speed/20 per read regardless of angle (1.0 at speed 20) and shows
            ' the warning icon in a fixed amber.
            If Main.CurVeh.Speed > 3 And GTA.Game.IsControlPressed(1, GTA.Control.VehicleHandbrake) Then
                spend = spend + Main.CurVeh.Speed / 20

                GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, Drawing.Color.FromArgb(200, 255, 191, 0))
            End If

            Return spend
        End Get
    End Property


    ''' <summary>
    ''' Mirror of Tire3RSpendingVal for positive slip angles, with the same deep-slide and handbrake
    ''' terms.
    ''' </summary>
    Public Shared ReadOnly Property Tire4LSpendingVal As Single
        Get
            VehSpeed = Math.Pow(Main.CurVeh.Speed / 10, 2) * 0.05
            AngleY = (GTA.Game.Player.Character.LastVehicle.ForwardVector.ToHeading() - GTA.Game.Player.Character.LastVehicle.Velocity.ToHeading() + 540) Mod 360 - 180
            Dim spend As Single

            If AngleY > 0.1 And AngleY < 90 And Main.CurVeh.Speed > 5 Then
                spend = ((AngleY / 50) ^ 2 + VehSpeed ^ 4 ^ 0.5 * 0.02) * TiresScript.LRSpending
            Else
                spend = VehSpeed ^ 4 ^ 0.5 * 0.02 * TiresScript.LRSpending
            End If

            If AngleY > 12 And AngleY < 120 And Main.CurVeh.Speed > 5 Then
                spend = spend + (AngleY / 100) * Math.Sqrt(VehSpeed)
            End If

            If Main.CurVeh.Speed > 3 And GTA.Game.IsControlPressed(1, GTA.Control.VehicleHandbrake) Then
                spend = spend + Main.CurVeh.Speed / 20

                GTA.UI.DrawTexture("./Scripts/TiresHealth/BrakeWarning.png", 0, 0, 200, New Point(306, 600), New Size(26, 25), 0.0, System.Drawing.Color.FromArgb(200, 255, 191, 0))
            End If


            Return spend
        End Get
    End Property

End Class

''' <summary>
''' Every call opens and closes the file itself, so nothing is cached between calls and each read
''' sees the last ToINI write.
''' </summary>
Public Class INIUsing

    ''' <summary>
    ''' Returns the text after the parameter name and one separator character, or Nothing if the
    ''' group or parameter is missing. For example, in group General the line RehealthToggle=True
    ''' yields True. The return type is Object.
    ''' </summary>
    Public Shared Function FromINI(InputGrp As String, InputPar As String)
        Dim CONFIG_FILE As New IO.StreamReader(".\Scripts\TiresHealth.ini", System.Text.Encoding.UTF8)
        Dim LineString As String

        Dim ToOutput As String = "NULL"

        Do
            LineString = CONFIG_FILE.ReadLine

            ' Every line longer than one character loses its first and last character before the
            ' comparison, which turns [General] into General. Body lines are stripped the same way
            ' while searching.
            If Len(LineString) > 1 Then LineString = Mid(LineString, 2, Len(LineString) - 2)
        Loop Until LineString = InputGrp Or CONFIG_FILE.EndOfStream

        ' Reaching the end of the stream here counts as group not found, and the user sees a
        ' subtitle.
        If CONFIG_FILE.EndOfStream Then
            GTA.UI.ShowSubtitle("Group " + InputGrp + " not found in .ini")

            CONFIG_FILE.Close()

            FromINI = Nothing

        Else
            ' The search stops at the next group header or the end of the file, and then the
            ' parameter is not in the group and the value is Nothing.
            Do
                LineString = CONFIG_FILE.ReadLine()
            Loop Until InputPar = Left(LineString, Len(InputPar)) Or Left(LineString, 1) = "[" Or CONFIG_FILE.EndOfStream

            ' The parameter matches as a prefix of the line, and Mid from Len+2 skips the name and
            ' the = sign.
            ToOutput = If(InputPar = Left(LineString, Len(InputPar)), Mid(LineString, Len(InputPar) + 2), Nothing)

            CONFIG_FILE.Close()

            FromINI = ToOutput
        End If


    End Function

    ''' <summary>
    ''' Edits the file as one string and writes it back in full, replacing the old contents. Group
    ''' and parameter are found by plain substring search, not line by line.
    ''' </summary>
    Public Shared Sub ToINI(InputGrp As String, InputPar As String, ParVal As String)
        Dim CONFIG_FILE As New IO.StreamReader(".\Scripts\TiresHealth.ini", System.Text.Encoding.UTF8)
        Dim INIString As String = CONFIG_FILE.ReadToEnd
        CONFIG_FILE.Close()
        Dim ParPos As Integer
        Dim OldValue As String
        Dim INIwriter
        ' Contains matches the group name anywhere in the text, not only inside a header.
        If INIString.Contains(InputGrp) Then 'Join Group
            ' The parameter search starts just past the group name, so the first later occurrence
            ' is used.
            ParPos = INIString.IndexOf(InputPar, INIString.IndexOf(InputGrp) + InputGrp.Length + 1)

            ' A parameter not yet in the file goes on the line after the group header.
            If ParPos = -1 Then
                ' The +3 skips the ] and the CrLf. For [General] at the start of the file, IndexOf
                ' gives 1, and 1+7+3 = 11 is the first character of the next line. New parameter
                ' lines start with a backtick.
                INIString = INIString.Insert(INIString.IndexOf(InputGrp) + InputGrp.Length + 3, "`" & InputPar & "=" & ParVal & vbCrLf)
                GTA.UI.Notify("Parameter " + InputPar + " set to " + ParVal)
            ElseIf INIString.Substring(ParPos + InputPar.Length + 3, 1) = "`" Then
                INIString = INIString.Insert(ParPos + InputPar.Length + 1, ParVal)

                GTA.UI.Notify("Inserted")
            Else
                ' The old value runs from after = to the end of its line, and only it is replaced.
                OldValue = INIString.Substring(ParPos + InputPar.Length + 1, INIString.IndexOf(vbCrLf, ParPos) - ParPos - InputPar.Length - 1)

                ' Replace with a start position returns only the text from that position on, here
                ' from the = sign, with the first match of OldValue swapped. Left restores
                ' everything before it.
                INIString = Left(INIString, ParPos + InputPar.Length) & Replace(INIString, OldValue, ParVal, ParPos + InputPar.Length + 1, 1)

                GTA.UI.Notify("Replaced " + OldValue + " to " + ParVal)
            End If

            ' OpenTextFileWriter with append False replaces the file's contents.
            INIwriter = My.Computer.FileSystem.OpenTextFileWriter(".\Scripts\TiresHealth.ini", False)
            INIwriter.Write(INIString)
            INIwriter.Close()

        Else 'Add Group and Write Parametrs
            ' A missing group is appended at the end with its one parameter.
            INIString = INIString & "[" & InputGrp & "]" & vbCrLf
            INIString = INIString & "`" & InputPar & "=" & ParVal & vbCrLf
            GTA.UI.Notify("Group " + InputGrp + " added")
            GTA.UI.Notify("Parameter " + InputPar + " set to " + ParVal)

            INIwriter = My.Computer.FileSystem.OpenTextFileWriter(".\Scripts\TiresHealth.ini", False)
            INIwriter.Write(INIString)
            INIwriter.Close()

        End If


        GC.Collect()
    End Sub
End Class
