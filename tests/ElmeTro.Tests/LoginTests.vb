Imports Xunit

''' <summary>The login rule of the start: checkLogin asks the web API, through the program's own encryption.</summary>
Public Class LoginTests
    Implements IClassFixture(Of ApiFixture)

    Public Sub New(ByVal api As ApiFixture)
        ElmeTro.ObjConMod.ApiUrl = api.Url
    End Sub

    <Fact>
    Public Sub CheckLoginAcceptsTheRightPasswordOnly()
        Assert.True(ElmeTro.MainModule.checkLogin("demo@example.com", "demo123"))
        Assert.False(ElmeTro.MainModule.checkLogin("demo@example.com", "wrong"))
        Assert.False(ElmeTro.MainModule.checkLogin("nobody@example.com", "demo123"))
    End Sub
End Class
