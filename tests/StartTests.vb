Imports Xunit

Public Class StartTests
    <Fact>
    Public Sub FirstTickNotifiesAndReadsTheIni()
        Dim output As String = Run("tick")
        Assert.Contains("notify: Tires script started", output)
    End Sub
End Class
