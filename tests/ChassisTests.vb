Imports Xunit

Public Class ChassisTests
    <Fact>
    Public Sub BrakingHeatsTheBrakesAndWornBrakesBlockTheControl()
        ' Hold keeps the brake at 254, so its normal reads (254 - 127) / 127 = 1, full braking;
        ' screen lists what the last tick drew, so the expected colours belong to the two screen
        ' commands, after 50 and after 1650 ticks.
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "set EngineHealth 990", "set Speed 200", "hold VehicleBrake", "tick 50", "screen", "tick 1600", "screen", "state")
        Assert.Equal({"255,0,137,117", "255,0,0,0"}, Captures(output, "Brakes.png at 300,683 color (.*)"))
        ' The host keeps the disabled controls of the last tick only, clearing them after each
        ' tick.
        Assert.Equal("VehicleBrake", Reading(output, "disabled controls"))
        ' Worn and hot, past the 30 to 45 band that adds a back push: the strongest forward push.
        Assert.Equal({"ApplyForceRelative 0,1,0 0,0,0 MinForce2 x5"}, Captures(output, "force: (.*)"))
    End Sub

    <Fact>
    Public Sub BodyHealthUnder500AtSpeedLosesControl()
        ' The force counts come only from the single tick before state, so x2 means two identical
        ' calls within that tick.
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "set MaxHealth 10000", "set BodyHealth 400", "set Speed 10", "tick", "state")
        Assert.Contains("force: ApplyForce 0,0,1 x2", output)
        Assert.Contains("force: ApplyForceRelative 0,-1,0 0,0,0 MinForce2 x2", output)
        Assert.Equal("True", Reading(output, "IsAxlesStrong"))
    End Sub

    <Fact>
    Public Sub RearNeonFollowsTheLights()
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "neon Back on", "set LightsOn True", "tick", "state", "set LightsOn False", "tick", "state")
        Assert.Equal("Back Front Left Right", Reading(Before(output, "money: "), "neon"))
        Assert.Equal("", Reading(output, "neon"))
    End Sub

    <Fact>
    Public Sub SuspensionPushesByModLevelOnTheGroundAndInTheAir()
        ' Each state shows only the forces of the tick just before it: the downward push comes
        ' from the tick on all wheels, the upward one from the airborne tick.
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", "mod Suspension 2", "set Speed 10", "tick", "state", "set IsOnAllWheels False", "tick", "state")
        Assert.Contains("force: ApplyForceRelative 0,0,-1 0,0,0 MinForce2 x3", output)
        Assert.Contains("force: ApplyForceRelative 0,0,1 0,0,0 MinForce2 x2", output)
    End Sub
End Class
