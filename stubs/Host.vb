' Stand-in for the game's script host: loads the mod's assembly, creates each class that inherits
' Script in the order the assembly lists them, and runs them from commands read on standard input
' (see README.md).
Imports System.Globalization
Imports System.Reflection
Imports Keys = System.Windows.Forms.Keys
Imports KeyEventArgs = System.Windows.Forms.KeyEventArgs
Imports GTA
Imports GTA.Math

Module Host
    Private ReadOnly Scripts As New List(Of Script)
    Private ReadOnly Tapped As New List(Of Control)
    Private LastForces As New List(Of String)
    Private LastDisabled As New List(Of Control)

    Sub Main(args As String())
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' Loads the single assembly named on the command line; the real host loads every script
        ' file in its scripts folder.
        For Each type As Type In Assembly.LoadFrom(args(0)).GetTypes()
            If type.IsSubclassOf(GetType(Script)) AndAlso Not type.IsAbstract Then
                Try
                    Scripts.Add(CType(Activator.CreateInstance(type), Script))
                Catch ex As TargetInvocationException
                    Console.WriteLine("error: " & type.Name & " stopped: " & ex.InnerException.ToString())
                End Try
            End If
        Next
        Dim line As String = Console.ReadLine()
        Do Until line Is Nothing
            Dim words As String() = line.Split("#"c)(0).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length > 0 Then
                Try
                    Command(words)
                Catch ex As Exception
                    Console.WriteLine("bad command: " & line & " (" & ex.Message & ")")
                End Try
            End If
            line = Console.ReadLine()
        Loop
    End Sub

    Private Function ParseVector(text As String) As Vector3
        Dim parts As String() = text.Split(","c)
        Return New Vector3(Single.Parse(parts(0)), Single.Parse(parts(1)), Single.Parse(parts(2)))
    End Function

    Private Sub Command(words As String())
        Dim player As Player = Game.Player
        Dim ped As Ped = player.Character
        Select Case words(0)
            Case "vehicle"
                World.NextHandle += 1
                ped.Vehicle = New Vehicle(World.NextHandle, Convert.ToInt32(words(1), 16), CType([Enum].Parse(GetType(VehicleClass), words(2)), VehicleClass),
                                          New Vector3(Single.Parse(words(3)), Single.Parse(words(4)), Single.Parse(words(5))))
                ped.InVehicle = True
            Case "exit"
                ped.OnFootPosition = New Vector3(ped.Vehicle.Position.X + 2, ped.Vehicle.Position.Y, ped.Vehicle.Position.Z)
                ped.InVehicle = False
            Case "enter"
                ped.InVehicle = ped.Vehicle IsNot Nothing
            Case "set"
                Dim prop As PropertyInfo = GetType(Vehicle).GetProperty(words(1))
                Dim value As Object = If(prop.PropertyType Is GetType(Vector3), ParseVector(words(2)), Convert.ChangeType(words(2), prop.PropertyType, CultureInfo.InvariantCulture))
                prop.SetValue(ped.LastVehicle, value)
            Case "mod"
                ped.LastVehicle.Mods([Enum].Parse(GetType(VehicleMod), words(1))) = Integer.Parse(words(2))
            Case "toggle"
                ped.LastVehicle.ToggleMod(CType([Enum].Parse(GetType(VehicleToggleMod), words(1)), VehicleToggleMod), words(2) = "on")
            Case "neon"
                ped.LastVehicle.SetNeonLightsOn(CType([Enum].Parse(GetType(VehicleNeonLight), words(1)), VehicleNeonLight), words(2) = "on")
            Case "money"
                player.Money = Integer.Parse(words(1))
            Case "weather"
                World.Weather = CType([Enum].Parse(GetType(Weather), words(1)), Weather)
            Case "hour"
                World.CurrentDayTime = TimeSpan.FromHours(Double.Parse(words(1)))
            Case "hold", "tap"
                Dim control As Control = CType([Enum].Parse(GetType(Control), words(1)), Control)
                If Not Game.Held.ContainsKey(control) Then Game.JustPressed.Add(control)
                Game.Held(control) = If(words.Length > 2, Integer.Parse(words(2)), 254)
                If words(0) = "tap" Then Tapped.Add(control)
            Case "release"
                Game.Held.Remove(CType([Enum].Parse(GetType(Control), words(1)), Control))
            Case "key"
                Dim key As Keys = CType([Enum].Parse(GetType(Keys), words(1)), Keys)
                Game.KeysPressed.Add(key)
                For Each script As Script In Scripts
                    script.RaiseKeyDown(New KeyEventArgs(key))
                Next
            Case "tick"
                For i As Integer = 1 To If(words.Length > 1, Integer.Parse(words(1)), 1)
                    Tick()
                Next
            Case "screen"
                UI.Drawn.ForEach(AddressOf Console.WriteLine)
            Case "map"
                For Each blip As KeyValuePair(Of Integer, World.BlipData) In World.Blips
                    Console.WriteLine("blip " & blip.Key & ": " & blip.Value.Name & " sprite " & blip.Value.Sprite.ToString() & " at " & blip.Value.Position.ToString() &
                                      If(blip.Value.ShowRoute, " route", ""))
                Next
            Case "state"
                State(ped)
            Case Else
                Console.WriteLine("unknown command: " & words(0))
        End Select
    End Sub

    Private Sub Tick()
        UI.Drawn.Clear()
        World.Forces.Clear()
        ' Each surviving script ticks once per tick, in load order, whatever its Interval; the
        ' real host waits Interval milliseconds between a script's ticks.
        For Each script As Script In Scripts.ToArray()
            Try
                script.RaiseTick()
            Catch ex As Exception
                Console.WriteLine("error: " & script.GetType().Name & " stopped: " & ex.ToString())
                Scripts.Remove(script)
            End Try
        Next
        For Each control As Control In Tapped
            Game.Held.Remove(control)
        Next
        Tapped.Clear()
        Game.JustPressed.Clear()
        Game.KeysPressed.Clear()
        LastDisabled = Game.Disabled.ToList()
        Game.Disabled.Clear()
        LastForces = World.Forces.ToList()
    End Sub

    Private Sub State(ped As Ped)
        Console.WriteLine("money: " & Game.Player.Money)
        Console.WriteLine("in vehicle: " & ped.IsInVehicle().ToString())
        Dim vehicle As Vehicle = ped.LastVehicle
        For Each prop As PropertyInfo In GetType(Vehicle).GetProperties()
            Console.WriteLine(prop.Name & ": " & Convert.ToString(prop.GetValue(vehicle), CultureInfo.InvariantCulture))
        Next
        Console.WriteLine("mods: " & String.Join(" ", vehicle.Mods.Select(Function(m) m.Key.ToString() & "=" & m.Value)))
        Console.WriteLine("toggle mods: " & String.Join(" ", vehicle.ToggleMods))
        Console.WriteLine("neon: " & String.Join(" ", vehicle.Neons))
        Console.WriteLine("burst tires: " & String.Join(" ", vehicle.BurstTires))
        Console.WriteLine("disabled controls: " & String.Join(" ", LastDisabled))
        For Each force In LastForces.GroupBy(Function(f) f)
            Console.WriteLine("force: " & force.Key & " x" & force.Count())
        Next
    End Sub
End Module
