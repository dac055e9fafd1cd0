Imports Xunit

''' <summary>
''' Checks the first tick and getting in and out: inside the store vehicle the store and rally blips
''' and the store menu appear, and leaving removes them and makes the car driveable again.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstTickNotifiesAndReadsTheIni()
        Dim output As String = Run("tick")
        Assert.Contains("notify: Tires script started", output)
        Assert.DoesNotContain("not found", output)
    End Sub

    <Fact>
    Public Sub GettingInShowsStoreAndRallyBlipsAndGettingOutRemovesThemAndMakesTheCarDriveable()
        Dim output As String = Run(AtStore, "tick 2", "screen", "map", "set IsDriveable False", "exit", "tick", "state", "map")
        ' Everything printed before the state print belongs to the time inside the car.
        Dim inside As String = output.Substring(0, output.IndexOf("money: "))
        Assert.Equal(15, Count(inside, ": Tuning store sprite Garage"))
        Assert.Equal(3, Count(inside, ": Rally race sprite RaceFlagWithArrow"))
        Assert.Contains("menu: GlobalVMod - Store", inside)
        Assert.DoesNotContain("blip ", After(output, "money: "))
        Assert.Equal("True", Reading(output, "IsDriveable"))
    End Sub
End Class
