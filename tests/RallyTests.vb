Imports Xunit

''' <summary>
''' Checks the rally started from its second start position: holding handbrake and throttle together
''' for one tick starts the race, then Position jumps to each checkpoint in turn. Sector and race
''' times, blips and cancelling are read from what the host printed.
''' </summary>
Public Class RallyTests
    Private Const AtSecondStart As String = "vehicle 0x51D83328 Sports -216.77 4224.81 44.26"
    ''' <summary>
    ''' Both held over the same tick start the race; both are released after it.
    ''' </summary>
    Private Const Started As String = "hold VehicleHandbrake" & vbLf & "hold VehicleAccelerate" & vbLf & "tick" & vbLf & "release VehicleHandbrake" & vbLf & "release VehicleAccelerate"

    <Fact>
    Public Sub RaceStartsAtItsBlipAndRunsThroughCheckpointsToItsTime()
        ' The first screen comes before the start so it shows the prompt, and tick 30 lets the
        ' running time be drawn before the finish position is set.
        Dim output As String = Run(AtSecondStart, "tick", "screen", Started, "map", "set Position -709.4,4400.99,22.43", "tick",
                                   "set Position -1293.48,4346.84,6.03", "tick", "set Position -1647.87,4436.76,2.54", "tick 30", "screen",
                                   "set Position -1915.9,4478.2,29.01", "tick", "map")
        Assert.Contains("text: RALLY (Red)", output)
        Assert.Contains("text: Hold handbrake and throttle to start race! (Aqua)", output)
        Assert.Contains("notify: START!", output)
        Assert.Contains(": Checkpoint 1 sprite 280 at -709.4,4400.99,22.43 route", output)
        Assert.Contains("subtitle: Sector 1 time: m0 s0 ms6", output)
        Assert.Contains("subtitle: Sector 3 time: m0 s0 ms12", output)
        Assert.Contains("text: Time: m0 s1 ms9 (Aqua)", output)
        Assert.Contains("notify: Race done!" & vbLf & "subtitle: Race time: m0 s1 ms12", output)
        ' After the finish the three rally start blips seen on getting in are back.
        Assert.Equal(3, Count(After(output, "subtitle: Race time"), ": Rally race sprite"))
        Assert.DoesNotContain("Checkpoint", After(output, "subtitle: Race time"))
    End Sub

    <Fact>
    Public Sub DownKeyCancelsTheRace()
        ' Down cancels the race; the car then reaches the first checkpoint, leaves and re-enters,
        ' and a new start gives the only time printed.
        Dim output As String = Run(AtSecondStart, "tick", Started, "key Down", "tick", "map", "set Position -709.4,4400.99,22.43", "tick",
                                   "set Position -216.77,4224.81,44.26", "exit", "tick", "enter", "tick", Started, "screen")
        Assert.DoesNotContain("blip ", output)
        Assert.DoesNotContain("Sector", output)
        Assert.Equal("m0 s0 ms3", Captures(output, "text: Time: (.*) \(Aqua\)").First())
    End Sub

    <Fact>
    Public Sub TimerCarriesMillisecondsToSecondsAndSecondsToMinutes()
        ' 28 ticks leave the count at ms87 and one more carries it to s1 ms0; 1770 further ticks
        ' reach m1 s0 ms0.
        Dim output As String = Run(AtSecondStart, "tick", Started, "tick 28", "screen", "tick", "screen", "tick 1770", "screen")
        Assert.Equal({"m0 s0 ms87", "m0 s1 ms0", "m1 s0 ms0"}, Captures(output, "text: Time: (.*) \(Aqua\)"))
    End Sub
End Class
