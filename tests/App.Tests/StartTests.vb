Imports System.IO
Imports System.Net
Imports System.Net.Http

''' <summary>
''' Each test starts a Site of its own inside Using, so both begin from a freshly copied site and
''' neither affects the other.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub FirstRequestFromAnyFolderGetsOnlyTheRedirectToTheRootsNoKeyWithTheLinksDisabled()
        Using site As New Site()
            For Each address As String In {"/", "/User/formatView.aspx", "/Admin/help.aspx"}
                ' Redirects are not followed, so the raw 302 response for a first request can be
                ' checked.
                Dim response As HttpResponseMessage = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}).
                    GetAsync("http://127.0.0.1:" & site.Port & address).Result
                Assert.Equal(HttpStatusCode.Found, response.StatusCode)
                ' Whatever folder the first request asks for, it is sent to the root's /NoKey.aspx
                ' with no page body.
                Assert.Equal("/NoKey.aspx", response.Headers.Location.OriginalString)
                Assert.DoesNotContain("<!DOCTYPE", response.Content.ReadAsStringAsync().Result)
            Next
            Dim browser As New Browser(site)

            ' Browser follows the redirect, so its final Url is the NoKey page.
            browser.Get("/User/formatView.aspx")

            Assert.Equal("http://127.0.0.1:" & site.Port & "/NoKey.aspx", browser.Url)
            Assert.Contains("No valid licence", browser.Html)
            For Each link As String In {"HyperLink_Printing", "HyperLink_Admin", "HyperLink_Help"}
                ' The anchor must carry its ctl00_ id and the aspNetDisabled class, with no href
                ' appearing before the class attribute.
                Assert.Matches("<a id=""ctl00_" & link & """(?![^>]*href)[^>]*class=""aspNetDisabled""", browser.Html)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub WithoutTheAppPathsEntryEveryFirstRequestGetsTheNotInstalledPageAlone()
        Using site As New Site()
            ' The run folder's registry folder is deleted before any request reaches the site.
            Directory.Delete(Path.Combine(site.Run, "registry"), True)

            For Each address As String In {"/Admin/help.aspx", "/", "/User/formatView.aspx"}
                ' A new Browser for each address makes every request a first request.
                Dim browser As New Browser(site)
                browser.Get(address)

                Assert.EndsWith(address, browser.Url)
                Assert.Contains("desktop label program is not installed", browser.Html)
                ' Exactly one DOCTYPE means a single page was sent, and the missing "refresh"
                ' shows it does not move on elsewhere.
                Assert.Equal(1, browser.Html.Split({"<!DOCTYPE"}, StringSplitOptions.None).Length - 1)
                Assert.DoesNotContain("refresh", browser.Html)
            Next
        End Using
    End Sub

End Class
