Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>The site after an admin's update that points the format folder at the samples.</summary>
Public Class SampleSite
    Inherits Site

    ''' <summary>
    ''' Every test of FormatTests shares this browser through the fixture, so each test begins by
    ''' loading the page it then posts.
    ''' </summary>
    Public ReadOnly Browser As Browser

    Public Sub New()
        ' Sign-in, the format folder update and the printer selection run once, in this order,
        ' before the first test of the class.
        Browser = Browser.SignedIn(Me, "Admin", "admin")
        Update(Browser, Samples)
        SelectPrinters("Dock 1", "Office", "Warehouse")
    End Sub

    ''' <summary>
    ''' This is shared so a test can point the folder elsewhere with its own admin. A page size of 3
    ''' splits the four samples into pages of 3 and 1.
    ''' </summary>
    Public Shared Sub Update(ByVal admin As Browser, ByVal folder As String)
        admin.Get("/Admin/Admin.aspx")
        admin.Post("TextBox_ResourcePath=" & folder, "TextBox_PreviewWidth=200", "TextBox_PreviewHeight=150", "TextBox_PageSize=3", "DropDownList_IMGType=Gif", "Button_Update=Update")
    End Sub

End Class

Public Class FormatTests
    Implements IClassFixture(Of SampleSite)

    Private ReadOnly server As SampleSite
    Private ReadOnly browser As Browser

    Public Sub New(ByVal server As SampleSite)
        Me.server = server
        browser = server.Browser
    End Sub

    Private Function Formats() As String()
        ' The file name is taken after the last encoded slash, %2f, in a PrintLabel link. Distinct
        ' drops repeats when a format is linked more than once.
        Return Regex.Matches(browser.Html, "PrintLabel\.aspx\?FileName=[^""]*%2f(\w+\.fmt)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).Distinct().ToArray()
    End Function

    Private Function PreviewImage() As String
        ' The src is HTML-decoded so its & separators are real. With no preview image on the page,
        ' the result is empty.
        Return Net.WebUtility.HtmlDecode(Regex.Match(browser.Html, "<img id=""[^""]*Format Preview Image"" src=""([^""]*)""").Groups(1).Value)
    End Function

    <Fact>
    Public Sub ListsTheFormatsAPageAtATimeWithTheirPreviewsAndDescriptions()
        browser.Get("/User/formatView.aspx")
        Dim first As String() = Formats()
        Dim firstPage As String = browser.Html
        ' Page size 3 from SampleSite puts three formats on the first page, with a next link and
        ' no previous one.
        Assert.Equal(3, first.Length)
        Assert.Contains("href=""formatView.aspx?Page=2"">2</a>", firstPage)
        Assert.Matches("id=""ctl00_ContentPlaceHolder1_HyperLink_next"" href=""formatView.aspx\?Page=2""", firstPage)
        Assert.DoesNotContain("HyperLink_Prev", firstPage)

        browser.Get("/User/formatView.aspx?Page=2")
        ' The fourth format comes on page 2; sorted together, both pages hold each sample exactly
        ' once.
        Assert.Equal({"asset.fmt", "parts.fmt", "price.fmt", "ship.fmt"}, first.Concat(Formats()).OrderBy(Function(n) n))
        Assert.Matches("id=""ctl00_ContentPlaceHolder1_HyperLink_Prev"" href=""formatView.aspx\?Page=1""", browser.Html)
        For Each format As String In {"asset", "parts", "price", "ship"}
            Assert.True(File.Exists(server.File("FormatImage/" & format & ".Gif")))
            Assert.Contains("src=""../FormatImage/" & format & ".Gif""", firstPage & browser.Html)
        Next
        Assert.Contains("Shipping label", firstPage & browser.Html)

        ' Case is ignored, since the server's URL encoding may write hex digits in a different
        ' case than WebUtility.UrlEncode.
        browser.Post("DropDownList_Format=" & Path.Combine(Site.Samples, "price.fmt"), "Button_FMTPrevierw=Print")
        Assert.EndsWith("/User/PrintLabel.aspx?FileName=" & Net.WebUtility.UrlEncode(Path.Combine(Site.Samples, "price.fmt")), browser.Url, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub AFolderWithoutFormatsShowsNone()
        ' A separate admin session changes the shared site's format folder to an empty one.
        Dim admin As Browser = Browser.SignedIn(server, "Admin", "admin")
        Directory.CreateDirectory(server.File("empty"))
        SampleSite.Update(admin, server.File("empty"))

        admin.Get("/User/formatView.aspx")

        Assert.DoesNotContain("PrintLabel.aspx", admin.Html)
        Assert.DoesNotContain("formatView.aspx?Page=", admin.Html)

        ' With no format to choose, Print is expected to answer OK and stay on formatView.aspx.
        admin.Post("Button_FMTPrevierw=Print")
        Assert.Equal(Net.HttpStatusCode.OK, admin.Status)
        Assert.EndsWith("/User/formatView.aspx", admin.Url)
    End Sub

    <Fact>
    Public Sub OffersEachFieldAndOnlyTheSelectedPrintersThatFitTheFormat()
        ' Of the three selected printers, only Dock 1 is expected for ship.fmt and only Office for
        ' price.fmt. Dock 2 is not selected, so it never appears.
        browser.Get("/User/PrintLabel.aspx?FileName=" & Path.Combine(Site.Samples, "ship.fmt"))
        Assert.Matches("<input type=""text"" maxlength=""30"" name=""[^""]*\$Customer_0""", browser.Html)
        Assert.Matches("<input type=""text"" name=""[^""]*\$Quantity_1""", browser.Html)
        Assert.Matches("<option value=""Road"">Road</option>\s*<option value=""Rail"">Rail</option>\s*<option value=""Air"">Air</option>", browser.Html)
        Assert.Equal({"*Dock 1"}, browser.Options("PrinterIndex"))
        Assert.DoesNotContain("SQL Where Clause", browser.Html)

        browser.Get("/User/PrintLabel.aspx?FileName=" & Path.Combine(Site.Samples, "price.fmt"))
        Assert.Equal({"*Office"}, browser.Options("PrinterIndex"))

        ' When no selected printer fits, the list holds just 0 - NONE. Parts.fmt also shows the
        ' SQL Where Clause input, while asset.fmt shows a message and disables Print.
        browser.Get("/User/PrintLabel.aspx?FileName=" & Path.Combine(Site.Samples, "parts.fmt"))
        Assert.Equal({"0 - NONE"}, browser.Options("PrinterIndex"))
        Assert.Contains("SQL Where Clause", browser.Html)

        browser.Get("/User/PrintLabel.aspx?FileName=" & Path.Combine(Site.Samples, "asset.fmt"))
        Assert.Equal({"0 - NONE"}, browser.Options("PrinterIndex"))
        Assert.Contains("No selected printer fits this format.", browser.Html)
        Assert.Matches("name=""[^""]*\$printBtn""[^>]*disabled=""disabled""", browser.Html)
    End Sub

    <Fact>
    Public Sub ChoosingAKeyListsTheNextKeysOfTheTable()
        browser.Get("/User/PrintLabel.aspx?FileName=" & Path.Combine(Site.Samples, "parts.fmt"))
        ' Each PostBack posts a key's choice as a change of that list, and the next key's options
        ' are then expected to narrow to that choice.
        Assert.Equal({"$ALL", "North", "South", "Eastgate"}, browser.Options("Part@#Key1"))

        browser.PostBack("Part@#Key1", "Part@#Key1=North")
        Assert.Equal({" ", "L1", "L2"}, browser.Options("Part@#Key2"))

        browser.PostBack("Part@#Key2", "Part@#Key2=L1")
        Assert.Equal({"*P-100", "P-101"}, browser.Options("Part@#Key3"))
    End Sub

    <Fact>
    Public Sub HidesShowsAndUpdatesThePreview()
        browser.Get("/User/PrintLabel.aspx?FileName=" & Path.Combine(Site.Samples, "ship.fmt"))
        ' The preview URL carries Test=True on first view and Test=False after Show or an update,
        ' and the Customer_0 value survives the postback.
        Assert.EndsWith("&Test=True", PreviewImage())

        ' Hiding removes the preview image, so PreviewImage returns empty, and it disables the
        ' update button.
        browser.Post("showorHideBtn=Hide")
        Assert.Equal("", PreviewImage())
        Assert.Matches("name=""[^""]*\$PreviewUpdateBtn""[^>]*disabled=""disabled""", browser.Html)

        browser.Post("showorHideBtn=Show")
        Assert.EndsWith("&Test=False", PreviewImage())

        browser.Post("Customer_0=ACME", "PreviewUpdateBtn=Update preview")
        Assert.EndsWith("&Test=False", PreviewImage())
        Assert.Matches("value=""ACME"" maxlength=""30""", browser.Html)
    End Sub

    <Fact>
    Public Sub PrintMeetsTheLicenceCheckAndSpoolsNothing()
        ' The spool file is compared before and after, so printing must end at NoKey.aspx with
        ' nothing spooled.
        Dim spool As String = Path.Combine(Site.Repository, "stubs/labelprogram/spool.txt")
        Dim before As String = If(File.Exists(spool), File.ReadAllText(spool), "")
        browser.Get("/User/PrintLabel.aspx?FileName=" & Path.Combine(Site.Samples, "ship.fmt"))

        browser.Post("Customer_0=ACME", "printBtn=Print")

        Assert.EndsWith("/NoKey.aspx", browser.Url)
        Assert.Equal(before, If(File.Exists(spool), File.ReadAllText(spool), ""))
    End Sub

    <Fact>
    Public Sub PreviewImageIsAGifScaledOnRequestOrTheErrorImage()
        ' Bytes fills type from the response's content type through its ByRef argument.
        Dim type As String = Nothing
        browser.Get("/User/PrintLabel.aspx?FileName=" & Path.Combine(Site.Samples, "ship.fmt"))
        Dim image As String = "/User/" & PreviewImage()

        Using gif As Drawing.Image = Drawing.Image.FromStream(New MemoryStream(browser.Bytes(image, type)))
            Assert.Equal("image/gif", type)
            Assert.Equal(Drawing.Imaging.ImageFormat.Gif, gif.RawFormat)
        End Using
        ' The Width and Heigth query values ask for 100 by 80, and the image is expected to come
        ' back within 90 by 60.
        Using scaled As Drawing.Image = Drawing.Image.FromStream(New MemoryStream(browser.Bytes(image & "&Width=100&Heigth=80", type)))
            Assert.InRange(scaled.Width, 1, 90)
            Assert.InRange(scaled.Height, 1, 60)
        End Using
        ' A format that does not exist gives the 200 by 120 error image instead of a failure.
        Using errorImage As Drawing.Image = Drawing.Image.FromStream(New MemoryStream(browser.Bytes("/User/printPreviewImage.aspx?FormatName=/none.fmt", type)))
            Assert.Equal(New Drawing.Size(200, 120), errorImage.Size)
        End Using

        ' Another session's label and a format outside the session's folders give the error image too.
        Dim otherSession As Browser = Browser.SignedIn(server, "Admin", "admin")
        Using errorImage As Drawing.Image = Drawing.Image.FromStream(New MemoryStream(otherSession.Bytes(image, type)))
            Assert.Equal(New Drawing.Size(200, 120), errorImage.Size)
        End Using
        Directory.CreateDirectory(server.File("other"))
        File.Copy(Path.Combine(Site.Samples, "ship.fmt"), server.File("other/ship.fmt"), True)
        Using errorImage As Drawing.Image = Drawing.Image.FromStream(New MemoryStream(browser.Bytes("/User/printPreviewImage.aspx?FormatName=" & server.File("other/ship.fmt"), type)))
            Assert.Equal(New Drawing.Size(200, 120), errorImage.Size)
        End Using
    End Sub

    <Fact>
    Public Sub APreviewOfAHandleThatIsNoNumberFailsIntoTheEventLog()
        ' The value abc is not a number, so the request fails with status 500. The parse error's
        ' message is expected in some file under the run's eventlog folder.
        browser.Get("/User/printPreviewImage.aspx?fp=abc")

        Assert.Equal(Net.HttpStatusCode.InternalServerError, browser.Status)
        Assert.Contains(Directory.GetFiles(Path.Combine(server.Run, "eventlog"), "*", SearchOption.AllDirectories),
                        Function(entry) File.ReadAllText(entry).Contains("Input string was not in a correct format"))
    End Sub

End Class
