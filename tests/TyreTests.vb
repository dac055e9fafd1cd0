Imports Xunit

Public Class TyreTests
    ''' <summary>At 40 with the handbrake held the rear tyres lose about 0.4 a tick and burst on the 614th.</summary>
    Private Const RearTyresWorn As String = "set EngineHealth 990" & vbLf & "set Speed 40" & vbLf & "hold VehicleHandbrake"

    <Fact>
    Public Sub VehicleClassPicksTheTyreTypeAndItsIcon()
        Assert.Contains("Dirt.png", Run("vehicle 0x1 OffRoad 0 0 0", "tick", "screen"))
    End Sub

    ''' <summary>The handbrake stays held for 30 ticks past the burst: a burst tyre takes no more side wear.</summary>
    <Fact>
    Public Sub HandbrakeWearsTheRearTyresUntilTheyBurstWithHazardLights()
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", RearTyresWorn, "tick 100", "screen", "tick 545", "release VehicleHandbrake", "tick", "screen", "state")
        Assert.Contains("BrakeWarning.png at 306,600 color 200,255,191,0", output)
        Assert.Equal("4 5", Reading(output, "burst tires"))
        Assert.Equal("True", Reading(output, "LeftIndicatorLightOn"))
        Assert.Equal("True", Reading(output, "RightIndicatorLightOn"))
        Dim burst As String = After(output, "texture: ./Scripts/TiresHealth/Engine.png")
        Assert.Contains("Hazard.png", burst)
        Assert.Contains("Tire.png at 300,620 color 255,254,1,0", burst)
        Assert.Contains("Tire.png at 300,580 color 255,5,250,0", burst)
        ' At 5 the handbrake adds no side wear, so the rear tyres wear like the front ones.
        Dim slow As String = Run("vehicle 0x1 Sports 0 0 0", "set EngineHealth 990", "set Speed 5", "hold VehicleHandbrake", "tick 200", "screen")
        Assert.Single(Captures(slow, "Tire.png at \S+ color (.*)").Distinct())
    End Sub

    ''' <summary>The worn rear right tyre lifts the back and pushes left; a slide across north counts as a small one.</summary>
    <Fact>
    Public Sub WornRearTyrePushesWhereAFreshFrontTyreDoesNot()
        Dim output As String = Run("vehicle 0x1 Sports 0 0 0", RearTyresWorn, "tick 390", "release VehicleHandbrake",
                                   "set Speed 10", "set SteeringScale -0.5", "tick", "state",
                                   "set SteeringScale 0", "set ForwardVector 0.087,1,0", "set Velocity -0.087,1,0", "tick", "state")
        Dim pushes As String() = {"ApplyForceRelative 0,0,1 0,-1,0 MinForce2 x4", "ApplyForceRelative 0,0,0 -1,0,0 MinForce2 x1"}
        Assert.Equal(pushes, Captures(Before(output, "money: "), "force: (.*)"))
        Assert.Equal(pushes, Captures(After(output, "money: "), "force: (.*)"))
    End Sub

    ''' <summary>Rolling at 3 the engine adds two pushes; hard tyres add a launch push, stock tyres none.</summary>
    <Fact>
    Public Sub HardTyresAddALaunchPushThatStockTyresDoNot()
        Assert.Contains("force: ApplyForceRelative 0,1,0 0,0,0 MinForce2 x3", Run("vehicle 0x1 Sports 0 0 0", "set Speed 3", "tick", "state"))
        Assert.Contains("force: ApplyForceRelative 0,1,0 0,0,0 MinForce2 x2", Run("vehicle 0x1 Sedans 0 0 0", "set Speed 3", "tick", "state"))
    End Sub

    ''' <summary>
    ''' A burst tyre is fixed only while the four together are below 760, so all four are worn first:
    ''' braking at 200 bursts them all within 6900 ticks. Dirt tyres cost 4 a tick.
    ''' </summary>
    <Fact>
    Public Sub StoreSpotRepairsBurstTyresForAFeeEachTick()
        Dim output As String = Run("vehicle 0x1 OffRoad 0 0 0", "set EngineHealth 999.7", "set Speed 200", "hold VehicleBrake", "tick 6900",
                                   "release VehicleBrake", "set Speed 0", "set MaxTraction 100", "money 1000",
                                   "set Position 918.01,3566.19,33.2", "tick", "state", "tick 40", "state")
        Assert.Equal("996", Reading(output.Substring(0, output.IndexOf("disabled controls")), "money"))
        Assert.Contains("notify: FL Tire is fixed!", output)
        Assert.Contains("notify: RR Tire is fixed!", output)
        Assert.Equal("", Reading(output, "burst tires"))
        Assert.Equal("852", Reading(output, "money"))
    End Sub
End Class
