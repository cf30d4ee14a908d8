Imports Xunit

Public Class SessionTests
    <Fact>
    Public Sub WithoutSignInThePageAnswersSessionExpired()
        Assert.Equal("Session Expired.", New Page("").Ask("SetStore", "MHCODE", "MH1"))
    End Sub
End Class
