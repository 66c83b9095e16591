Imports Xunit

Public Class EnvaseTests
    <Fact>
    Public Sub Placeholder()
        Assert.True(True)
    End Sub
End Class
