Imports System.Net

<Collection("site")>
Public Class SiteTests
    Private ReadOnly _site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        _site = site
    End Sub

    <Fact>
    Public Sub VisitorWhoHasNotSignedInIsSentToTheSignInPage()
        ' A new Browser has no session cookie, so the request is not signed in.
        Using response = New Browser(_site).Send("/Insurance/InsPrintPreview.aspx?BatchNo=B1")
            Assert.Equal(HttpStatusCode.Found, response.StatusCode)
            ' Both sides are lower-cased so the comparison does not depend on the letter case of
            ' percent escapes.
            Assert.Equal(("/Login.aspx?ReturnUrl=" & WebUtility.UrlEncode("/Insurance/InsPrintPreview.aspx?BatchNo=B1")).ToLower(),
                         response.Headers("Location").ToLower())
        End Using
    End Sub

    <Fact>
    Public Sub SignedInVisitorGetsThePage()
        Dim browser = New Browser(_site)
        Dim page = browser.SignInAndOpen("/Insurance/InsPrintPreview.aspx")
        Assert.Contains("<span id=""spTitle"">", page)
        Assert.Contains("<div id=""PrintAreaDiv""", page)
        ' Reusing the same Browser sends the session cookie, so this request is still signed in.
        Using response = browser.Send("/Insurance/InsPrintPreview.aspx")
            Assert.Equal("text/html; charset=utf-8", response.ContentType)
        End Using
    End Sub
End Class
