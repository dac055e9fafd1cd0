Imports Xunit

Public Class EngineTests
    <Fact>
    Public Sub NeutralGearModeAndEngineOffAndRestart()
        ' A tap releases its control when the tick ends, while a hold lasts until release, so the
        ' three ticks see brake held with a fresh weapon-select press, then handbrake held with a
        ' fresh brake press, then a fresh accelerate press.
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", EngineStarted, "hold VehicleBrake", "tap VehicleSelectNextWeapon", "tick", "release VehicleBrake",
                                   "hold VehicleHandbrake", "tap VehicleBrake", "tick", "state", "release VehicleHandbrake", "tap VehicleAccelerate", "tick", "state")
        Assert.Contains("notify: Neutral gear mod enabled", output)
        Dim stopped As String = Before(output, "money: ")
        Assert.Equal("False", Reading(stopped, "EngineRunning"))
        Assert.Equal("False", Reading(stopped, "IsDriveable"))
        Assert.Equal("True", Reading(output, "EngineRunning"))
        Assert.Equal("True", Reading(output, "IsDriveable"))
    End Sub

    <Fact>
    Public Sub PowerAndTorqueFallWithEngineHealthBelow900()
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "set EngineHealth 450", "tick", "state")
        ' 450 is half of 900, and the expected range sits at and just under one half; both
        ' multipliers must print the same text.
        Assert.InRange(Single.Parse(Reading(output, "EnginePowerMultiplier"), Globalization.CultureInfo.InvariantCulture), 0.49, 0.5)
        Assert.Equal(Reading(output, "EnginePowerMultiplier"), Reading(output, "EngineTorqueMultiplier"))
    End Sub

    ''' <summary>At 25% engine health the turbo breaks: it stays off, shown in red.</summary>
    <Fact>
    Public Sub ABrokenTurboStaysOffWithARedIcon()
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "toggle Turbo on", "set EngineHealth 250", "tick", "screen", "state")
        ' DrawTexture prints alpha, red, green and blue, so 255,255,0,0 is opaque pure red; an
        ' empty toggle mods line means Turbo was switched off.
        Assert.Contains("Turbo.png at 360,683 color 255,255,0,0", output)
        Assert.Equal("", Reading(output, "toggle mods"))
    End Sub

    ''' <summary>Below 600 engine health the alternator fails within 2000 ticks; the battery runs down until the engine cuts out.</summary>
    <Fact>
    Public Sub AFailedAlternatorDrainsTheBatteryUntilTheEngineCutsOut()
        ' The stub never changes CurrentRPM by itself, so it stays at 1 across the 8000 ticks
        ' unless the mod writes it, while the accelerate tap lasts one tick.
        Dim output As String = Run("vehicle 0x1 Sedans 0 0 0", "set EngineHealth 500", "tick", "tap VehicleAccelerate", "set CurrentRPM 1", "tick 8000", "screen", "state")
        Assert.True(Single.Parse(Captures(output, "Onboard voltage = (.*) \(").Last(), Globalization.CultureInfo.InvariantCulture) < 10)
        Assert.Equal("False", Reading(output, "EngineRunning"))
    End Sub

    ''' <summary>Held at full revs with a damaged body, the antifreeze runs low and the engine overheats and dies.</summary>
    <Fact>
    Public Sub LowAntifreezeOverheatsAndKillsTheEngine()
        Dim output As String = Run("vehicle 0x5 Sedans 100 100 10", "set EngineHealth 990", "set BodyHealth 500", "tick", "tap VehicleAccelerate", "set CurrentRPM 1", "tick 1100", "screen", "state")
        ' The pattern takes a whole line holding a bare red number, and Single demands that
        ' exactly one such line was drawn in the last tick.
        Assert.InRange(Single.Parse(Captures(output, "(?m)^text: ([0-9.-]+) \(Red\)$").Single(), Globalization.CultureInfo.InvariantCulture), 170, 180)
        Assert.Contains("Overheat.png", output)
        Assert.True(Single.Parse(Reading(output, "EngineHealth"), Globalization.CultureInfo.InvariantCulture) <= 0)
        Assert.Equal("False", Reading(output, "EngineRunning"))
    End Sub

    ''' <summary>The readout is the only text that is a bare number.</summary>
    Private Shared Function Temperature(weather As String) As Single
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "weather " & weather, "hour 12", "set EngineHealth 950", EngineStarted, "tick 200", "screen")
        Return Single.Parse(Captures(output, "(?m)^text: ([0-9.]+) \(Blue\)$").Single(), Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub EngineWarmsFasterOnASunnyNoonThanAtChristmas()
        ' Exact equality on Single: both readouts must land on these values after 200 ticks, not
        ' merely near them.
        Assert.Equal(3.0F, Temperature("ExtraSunny"))
        Assert.Equal(0.4F, Temperature("Christmas"))
    End Sub
End Class
