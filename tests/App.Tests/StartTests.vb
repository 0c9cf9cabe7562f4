Imports System.IO

Public Class StartTests

    <Fact>
    Public Sub FirstRequestLandsOnNoKeyWithTheLinksDisabled()
        Using site As New Site()
            Dim browser As New Browser(site)

            browser.Get("/")

            Assert.EndsWith("/NoKey.aspx", browser.Url)
            Assert.Contains("No valid licence", browser.Html)
            For Each link As String In {"HyperLink_Printing", "HyperLink_Admin", "HyperLink_Help"}
                Assert.Matches("<a id=""ctl00_" & link & """(?![^>]*href)[^>]*class=""aspNetDisabled""", browser.Html)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub WithoutTheAppPathsEntryLandsOnTheNotInstalledPage()
        Using site As New Site()
            Directory.Delete(Path.Combine(site.Run, "registry"), True)
            Dim browser As New Browser(site)

            browser.Get("/")

            Assert.Contains("desktop label program is not installed", browser.Html)
            Assert.DoesNotContain("NoKey", browser.Url)
        End Using
    End Sub

End Class
