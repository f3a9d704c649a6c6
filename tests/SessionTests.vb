''' <summary>
''' Checks over HTTP that requests without sign-in get the session-expired reply, known type or not,
''' while a signed-in unknown request type gets empty text.
''' </summary>
Public Class SessionTests
    <Fact>
    Public Sub WithoutSignInEveryReqTypeAnswersSessionExpired()
        Dim anonymous As New Site
        Assert.Equal("Session Expired.", anonymous.Page("GetTaxes", "sWord", "a"))
        Assert.Equal("Session Expired.", anonymous.Page("NoSuchReqType"))
    End Sub

    <Fact>
    Public Sub SignedInUnknownReqTypeAnswersEmpty()
        ' SignedIn asserts the sign-in reply first, so a failed sign-in fails the test before the
        ' page is called.
        Assert.Equal("", Site.SignedIn().Page("NoSuchReqType"))
    End Sub
End Class
