Imports Xunit

''' <summary>
''' Drives the store menus from the store position, where the first ticks open the GlobalVMod -
''' Store menu. Down, Accept and Back are tap-then-tick sequences, so each step redraws the menu
''' that screen then prints. Purchases take money only when enough is held, bought engine parts show
''' up as power and torque multipliers, and opening the ECU page holds the handbrake until Back.
''' </summary>
Public Class StoreTests
    <Fact>
    Public Sub StoreMenusMoveWithUpDownSelectAndBackAndKeepTheirItemsOnReentry()
        ' Leaving and re-entering gives the same four items with the cursor back on Tires.
        Dim output As String = Run(AtStore, "tick", "exit", "tick", "enter", "tick 2", "screen")
        Assert.Equal({"menu: GlobalVMod - Store" & vbLf & "  > Tires" & vbLf & "    Engine" & vbLf & "    Suspension" & vbLf & "    Body" & vbLf}, MenusShown(output))
        ' Down twice then Up lands on Engine; Back returns to Store at Tires; Down twice and
        ' Accept twice go through Suspension to its Brakes menu.
        output = Run(AtStore, "tick", Down, Down, "tap FrontendUp", "tick", Accept, "screen", Back, "screen", Down, Down, Accept, Accept, "screen")
        Dim shown As String() = MenusShown(output)
        Assert.StartsWith("menu: GlobalVMod - Engine" & vbLf & "  > Engine info", shown(0))
        Assert.StartsWith("menu: GlobalVMod - Store" & vbLf & "  > Tires", shown(1))
        Assert.StartsWith("menu: GlobalVMod - Brakes" & vbLf & "  > Info", shown(2))
    End Sub

    <Fact>
    Public Sub DonutStoreOpensWithin50()
        ' The position moves 20 along y between the two screens, and only the first draws a menu.
        Dim output As String = Run("vehicle 0x5 Sedans 1145 -736 56.88", "tick 3", "screen", "set Position 1145,-716,56.88", "tick", "screen")
        Assert.Single(MenusShown(output))
        Assert.Empty(MenusShown(After(output, "texture: ./Scripts/TiresHealth/Engine.png")))
    End Sub

    <Fact>
    Public Sub PurchaseGoesThroughWithTheMoneyAndIsRefusedWithout()
        ' After stock tyres take 500, the next purchase costs more than the 500 left and is
        ' refused.
        Dim output As String = Run(AtStore, "money 1000", "tick", Accept, Down, Accept, Down, Accept, "state")
        Assert.Contains("notify: Stock tires installed!", output)
        Assert.Contains("notify: You have not enough money!", output)
        Assert.Equal("500", Reading(output, "money"))
        ' Fixing an engine at 600 costs the 400 it gives back.
        output = Run(AtStore, "money 1000", "set EngineHealth 600", "tick", Down, Accept, Down, Down, Accept, "state")
        Assert.Contains("notify: Engine is fixed!", output)
        Assert.Equal("600", Reading(output, "money"))
    End Sub

    <Fact>
    Public Sub InfoPagesShowBrakesAndEngineAndTheEcuHoldsTheHandbrake()
        Dim output As String = Run(AtStore, "tick", Down, Down, Accept, Accept, Accept, "screen")
        Assert.Contains("Brakes health - 1000" & vbLf & "    Brakes temperature (%) - 5" & vbLf & "    Stock brakes", MenusShown(output)(0))
        ' Turbo shows in the engine info and raises power to 110% on the ECU page; the state
        ' prints come before and after Back.
        output = Run(AtStore, "toggle Turbo on", "tick", Down, Accept, Accept, "screen", Repeat(Down, 4), Accept, "screen", "state", Back, "state")
        Dim shown As String() = MenusShown(output)
        Assert.Contains("Stock engine block" & vbLf & "    Turbo/compressor installed" & vbLf & "    Antifreeze level (%) - 100", shown(0))
        Assert.StartsWith("menu: GlobalVMod - ECU" & vbLf & "  > Engine temperature (deg C) - ", shown(1))
        Assert.Contains("Engine power (% from stock) - 110", shown(1))
        ' Before cuts at the last state print, so this reading is from while the ECU page was
        ' open.
        Assert.Equal("True", Reading(Before(output, "money: "), "HandbrakeOn"))
        Assert.Equal("False", Reading(output, "HandbrakeOn"))
    End Sub

    <Fact>
    Public Sub BoughtEnginePartsRaiseThePowerAndTorqueMultipliers()
        ' Down five in the Engine menu reaches a part and two Accepts buy it for 300; the extra
        ' tick lets the multipliers apply.
        Dim output As String = Run(AtStore, "money 1000", "tick", Down, Accept, Repeat(Down, 5), Accept, Accept, "tick", "state")
        Assert.Equal("1.03", Reading(output, "EnginePowerMultiplier"))
        Assert.Equal("1.01", Reading(output, "EngineTorqueMultiplier"))
        Assert.Equal("700", Reading(output, "money"))
    End Sub
End Class
