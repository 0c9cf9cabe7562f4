Imports System.IO

''' <summary>
''' xUnit shares one Site across this class's tests but builds the class anew for each test. Every
''' test therefore gets a freshly signed-in admin, while file changes carry over between tests.
''' </summary>
Public Class AdminTests
    Implements IClassFixture(Of Site)

    Private ReadOnly server As Site
    Private ReadOnly admin As Browser

    Public Sub New(ByVal server As Site)
        Me.server = server
        admin = Browser.SignedIn(server, "Admin", "admin")
    End Sub

    ''' <summary>
    ''' The Get is needed because Post sends the form of the last page. The given fields are applied
    ''' after the defaults, so one that names a default field replaces it:
    ''' Update("TextBox_PageSize=") posts an empty page size instead of 2.
    ''' </summary>
    Private Function Update(ByVal ParamArray fields() As String) As String
        admin.Get("/Admin/Admin.aspx")
        Return admin.Post({"TextBox_ResourcePath=" & Site.Samples, "TextBox_PreviewWidth=120", "TextBox_PreviewHeight=90",
                           "TextBox_PageSize=2", "DropDownList_IMGType=Gif", "DropDownList_Culture=en-US", "Button_Update=Update"}.Concat(fields).ToArray())
    End Function

    <Fact>
    Public Sub UpdateSavesTheSettingsRebuildsThePreviewsAndShowsTheSavedValues()
        ' This text is no image, so the FromFile checks below fail unless the update rewrites
        ' ship.Gif.
        File.WriteAllText(server.File("FormatImage/ship.Gif"), "stale")

        Update()

        ' The redirect to Progress.aspx is followed, so Url is that page's address, and that page
        ' links back to Admin.aspx?from=Process.
        Assert.EndsWith("/Admin/Progress.aspx", admin.Url)
        Assert.Contains("Admin.aspx?from=Process", admin.Html)
        Dim config As String = File.ReadAllText(server.File("GeneralConfig.xml"))
        For Each element As String In {"<Resource_Folder>" & Site.Samples & "<", "<Page_Size>2<", "<Preview_Width>120<", "<Preview_Height>90<",
                                       "<IMGType>Gif<", "<Language>en-US<", "<Culture>English (United States)<", "<Auto_Preview>False<"}
            Assert.Contains(element, config)
        Next
        For Each format As String In {"ship", "parts", "price", "asset"}
            Using image As Drawing.Image = Drawing.Image.FromFile(server.File("FormatImage/" & format & ".Gif"))
                Assert.InRange(image.Width, 1, 108)
                Assert.InRange(image.Height, 1, 67)
            End Using
        Next

        admin.Get("/Admin/Admin.aspx?from=Process")
        For Each value As String In {Site.Samples, "120", "90", "2"}
            Assert.Contains("value=""" & value & """", admin.Html)
        Next
        ' Options marks the selected entry with a leading *.
        Assert.Contains("*Gif", admin.Options("DropDownList_IMGType"))
        Assert.Contains("*English (United States)", admin.Options("DropDownList_Culture"))

        ' This second update posts 120 by 90 again. With auto preview on, the stored size is
        ' expected to be 200 by 150 and ship.Gif to be rebuilt at 179 by 112.
        Update("CheckBox_AutoPreview=on")
        config = File.ReadAllText(server.File("GeneralConfig.xml"))
        For Each element As String In {"<Auto_Preview>True<", "<Preview_Width>200<", "<Preview_Height>150<"}
            Assert.Contains(element, config)
        Next
        Using image As Drawing.Image = Drawing.Image.FromFile(server.File("FormatImage/ship.Gif"))
            Assert.Equal(New Drawing.Size(179, 112), image.Size)
        End Using
    End Sub

    <Fact>
    Public Sub NavImagesFollowTheSessionsLanguageAndFallBackToThePlainOnes()
        ' Only Printing and Help get de-DE copies, so Admin is the image that must fall back to
        ' its plain name.
        File.Copy(server.File("Image/Printing.GIF"), server.File("Image/Printing_de-DE.GIF"), True)
        File.Copy(server.File("Image/Help.GIF"), server.File("Image/Help_de-DE.GIF"), True)

        Update("DropDownList_Culture=de-DE")
        admin.Get("/Admin/help.aspx")

        Assert.Contains("src=""../Image/Printing_de-DE.GIF""", admin.Html)
        Assert.Contains("src=""../Image/Admin.GIF""", admin.Html)
        Assert.Contains("src=""../Image/Help_de-DE.GIF""", admin.Html)
    End Sub

    <Fact>
    Public Sub EachInvalidFieldShowsItsMessageAndLeavesTheFileAsItWas()
        Dim before As String = File.ReadAllText(server.File("GeneralConfig.xml"))
        Dim cases As New Dictionary(Of String, String) From {
            {"TextBox_PageSize=", "Page size must be specified."},
            {"TextBox_PageSize=many", "Page size must be an integer."},
            {"TextBox_PageSize=0", "Page size must be larger than 0."},
            {"TextBox_PreviewWidth=", "Preview width must be specified."},
            {"TextBox_PreviewHeight=-5", "Preview height must be larger than 0."},
            {"TextBox_ResourcePath=" & Site.Samples & "/none", "The format folder does not exist."}}

        For Each invalid As KeyValuePair(Of String, String) In cases
            Update(invalid.Key)
            Assert.EndsWith("/Admin/Admin.aspx", admin.Url)
            Assert.Contains(invalid.Value, admin.Html)
            ' The file is compared with its content from before all cases, so any rejected update
            ' that still wrote the file fails here.
            Assert.Equal(before, File.ReadAllText(server.File("GeneralConfig.xml")))
        Next
    End Sub

    <Fact>
    Public Sub PrinterPageListsThePrintersAndSelectsNoneAtAQuotaOfZero()
        ' At the licence's quota of 0, the stored Dock 1 selection is expected to be dropped from
        ' GeneralConfig.xml and all four printers to stay available.
        server.SelectPrinters("Dock 1")

        admin.Get("/Admin/PrinterConfig.aspx")
        Assert.Equal({"Dock 1", "Dock 2", "Office", "Warehouse"}, admin.Options("ListBox_Printers"))
        Assert.Empty(admin.Options("ListBox_SelectedPrinter"))
        Assert.DoesNotContain("Dock 1", File.ReadAllText(server.File("GeneralConfig.xml")))

        ' The transfer is refused at a quota of 0, so both lists come back unchanged.
        admin.Post("ListBox_Printers=Dock 1", "Button_Transfer=>>")
        Assert.Equal({"Dock 1", "Dock 2", "Office", "Warehouse"}, admin.Options("ListBox_Printers"))
        Assert.Empty(admin.Options("ListBox_SelectedPrinter"))
    End Sub

End Class
