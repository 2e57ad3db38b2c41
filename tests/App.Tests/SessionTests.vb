Imports System.Net
Imports System.Net.Http

Public Class SessionTests

    <Fact>
    Public Sub RequestWithoutSessionGoesToSignInAndRendersNothing()
        ' Redirects are not followed, so the 302 and its Location header can be inspected.
        Dim _browser As New Browser(followRedirects:=False)
        Dim _response As HttpResponseMessage = _browser.Request(HttpMethod.Get, Browser.PagePath & "?IpNo=IP1&Pt_No=P1")
        Assert.Equal(HttpStatusCode.Found, _response.StatusCode)
        ' Both sides are lower-cased, so the check does not depend on the letter case of the URL
        ' encoding.
        Assert.Equal(("/SignIn.ashx?ReturnUrl=" & WebUtility.UrlEncode(Browser.PagePath & "?IpNo=IP1&Pt_No=P1")).ToLowerInvariant(), _response.Headers.Location.OriginalString.ToLowerInvariant())
        ' The absence of view state and the title div shows that the page body was never rendered.
        Assert.DoesNotContain("__VIEWSTATE", _browser.Html)
        Assert.DoesNotContain("divTitle", _browser.Html)
    End Sub

    <Fact>
    Public Sub SignedInUserOpensThePage()
        Dim _dpCode As String = ""
        Dim _doCode As String = NewDoctor(_dpCode)
        Dim _browser As Browser = Browser.Open("U1", "?IpNo=" & NewCode("IP") & "&Pt_No=" & NewCode("PT") & "&DoCode=" & _doCode)
        ' The form posts back to DischargeSummary.aspx and carries the request's query string.
        Assert.Contains("<form method=""post"" action=""DischargeSummary.aspx?IpNo=", _browser.Html)
        Assert.Contains("id=""btnSave""", _browser.Html)
    End Sub
End Class
