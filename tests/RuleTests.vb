Imports Xunit

''' <summary>
''' Checks how the .ini is read and where the store's money checks fall; RunWithIni puts a different
''' TiresHealth.ini beside the usual textures for each run.
''' </summary>
Public Class RuleTests
    <Fact>
    Public Sub IniGroupThatIsNotThereGivesTheNotFoundSubtitle()
        Assert.Contains("subtitle: Group General not found in .ini", RunWithIni("[Other]" & vbLf & "RehealthToggle=True" & vbLf, "tick"))
    End Sub

    ''' <summary>A parameter is read from its own group only: the next group or the end of the file ends the search.</summary>
    <Fact>
    Public Sub IniParameterOutsideItsGroupIsNotRead()
        ' Reaching the state print shows the run went on, so the non-boolean RehealthToggle under
        ' Sounds was not taken for the General one.
        Assert.Contains("money: ", RunWithIni("[General]" & vbLf & "Other=1" & vbLf & "[Sounds]" & vbLf & "RehealthToggle=Loud" & vbLf, "tick", "state"))
        Assert.Contains("money: ", RunWithIni("[General]" & vbLf & "Other=1" & vbLf, "tick", "state"))
    End Sub

    <Fact>
    Public Sub StoreMoneyChecksAtTheirBounds()
        ' 500 is exactly the stock tyre price and leaves 0; the brakes cost 150 but need more than
        ' that, so 150 is refused and 151 goes through, leaving 1.
        Dim tyres As String = Run(AtStore, "money 500", "tick", Accept, Down, Accept, "state")
        Assert.Contains("notify: Stock tires installed!", tyres)
        Assert.Equal("0", Reading(tyres, "money"))
        Dim brakes As String = Run(AtStore, "money 150", "tick", Down, Down, Accept, Accept, Down, Accept, "money 151", Accept, "state")
        Assert.Contains("notify: You got no $150 for it" & vbLf, brakes)
        Assert.Contains("notify: Brakes replacing..." & vbLf & "wait: 10000 ms", brakes)
        Assert.Equal("1", Reading(brakes, "money"))
    End Sub
End Class
