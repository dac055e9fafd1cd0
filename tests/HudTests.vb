Imports Xunit

Public Class HudTests
    <Fact>
    Public Sub HandbrakeAndAimToggleEspWhichCounterSteersASlide()
        ' The handbrake is still down when aim is tapped and one tick passes before release, which
        ' is what turns ESP on for the sliding tick after it.
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "hold VehicleHandbrake", "tap VehicleAim", "tick", "release VehicleHandbrake",
                                   "set ForwardVector -0.3,1,0", "set Speed 20", "tick", "screen", "state")
        Assert.Contains("ESP.png", output)
        ' The steering value is parsed with the invariant culture because the host prints it with
        ' a dot decimal.
        Assert.InRange(Single.Parse(Reading(output, "SteeringScale"), Globalization.CultureInfo.InvariantCulture), -0.21, -0.2)
        ' Facing 355 and moving at 5 degrees is a 10 degree slide, steered back a little.
        output = Run("vehicle 0x1 Sports 0 0 0", "hold VehicleHandbrake", "tap VehicleAim", "tick", "release VehicleHandbrake",
                     "set ForwardVector 0.087,1,0", "set Velocity -0.087,1,0", "set Speed 20", "tick", "state")
        ' The mirrored, smaller slide gives a positive correction, smaller than the 0.2 of the
        ' first run.
        Assert.InRange(Single.Parse(Reading(output, "SteeringScale"), Globalization.CultureInfo.InvariantCulture), 0.15, 0.16)
    End Sub

    <Fact>
    Public Sub HudShowsDriftAngleLostTractionAndBatteryWarning()
        ' Xenon lights with low and high beams on, plus the stop-and-restart engine sequence, set
        ' up the battery warning checked below.
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "toggle XenonHeadlights on", "set LightsOn True", "set HighBeamsOn True", EngineStarted,
                                   "set ForwardVector -0.3,1,0", "set Speed 20", "tick", "screen")
        Assert.Contains("text: Drift angle = 17 (Chocolate)", output)
        Assert.Contains("LoseTraction.png", output)
        Assert.Contains("BatteryWarning.png", output)
        ' Headings either side of north, 357 and 3, are a small angle and keep traction.
        output = Run("vehicle 0x1 Sports 0 0 0", "set ForwardVector 0.05,1,0", "set Velocity -0.05,1,0", "set Speed 20", "tick", "screen")
        ' Each vector is about 2.9 degrees either side of north (atan 0.05), so the angle between
        ' them prints as 6 rather than wrapping to near 354.
        Assert.Contains("text: Drift angle = 6 (Chocolate)", output)
        Assert.DoesNotContain("LoseTraction.png", output)
    End Sub
End Class
