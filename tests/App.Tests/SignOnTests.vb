Imports System.IO

''' <summary>
''' Every test here shares one Site through IClassFixture, so users added by one test stay in
''' Users.xml for the others; each test therefore adds its own user names (carl, gina, dora, emil,
''' fred).
''' </summary>
Public Class SignOnTests
    Implements IClassFixture(Of Site)

    Private ReadOnly server As Site

    Public Sub New(ByVal server As Site)
        Me.server = server
    End Sub

    ''' <summary>Adds a user through the admin's add-user page and returns the page's answer.</summary>
    Public Shared Function AddUser(ByVal admin As Browser, ByVal name As String, ByVal password As String, ByVal confirmation As String) As String
        ' Post takes no address, so the add-user form is fetched first and the fields are posted
        ' from it.
        admin.Get("/Admin/addUser.aspx")
        ' The password and confirmation are passed separately so that tests can post mismatched
        ' pairs, and the returned page text is searched for the site's message.
        Return admin.Post("TextBox_UserName=" & name, "TextBox_Password=" & password, "TextBox_ConfirmPassword=" & confirmation, "Button_Add=Add user")
    End Function

    <Fact>
    Public Sub SignsInOnlyWithTheRightPassword()
        ' A wrong password must leave the browser on the login page with the error text, while the
        ' right one lands on formatView.aspx.
        Dim wrong As Browser = Browser.SignedIn(server, "Admin", "wrong")
        Dim right As Browser = Browser.SignedIn(server, "Admin", "admin")

        Assert.Contains("/Login.aspx", wrong.Url)
        Assert.Contains("The user name or password is not right.", wrong.Html)
        Assert.EndsWith("/User/formatView.aspx", right.Url)
    End Sub

    <Fact>
    Public Sub AdminPagesLetInTheAdminRoleOnly()
        Dim admin As Browser = Browser.SignedIn(server, "Admin", "admin")
        ' carl is created by the admin but given no admin role, so he is the ordinary user for the
        ' comparison below.
        AddUser(admin, "carl", "carl1", "carl1")
        Dim user As Browser = Browser.SignedIn(server, "carl", "carl1")

        admin.Get("/Admin/Admin.aspx")
        user.Get("/Admin/Admin.aspx")

        Assert.EndsWith("/Admin/Admin.aspx", admin.Url)
        ' A signed-in user without the role is sent to the login page with a ReturnUrl, just as an
        ' anonymous visitor would be.
        Assert.Contains("/Login.aspx?ReturnUrl=", user.Url)
    End Sub

    <Fact>
    Public Sub HelpOpensToAnonymousUsersAndUsersWhileTheAdminPageStaysClosed()
        AddUser(Browser.SignedIn(server, "Admin", "admin"), "gina", "gina1", "gina1")
        Dim anonymous As New Browser(server)
        anonymous.Get("/")

        ' The same checks run for an anonymous browser and for a signed-in ordinary user:
        ' help.aspx must be served even though it sits in the Admin folder, while Admin.aspx
        ' redirects to the login page.
        For Each visitor As Browser In {anonymous, Browser.SignedIn(server, "gina", "gina1")}
            visitor.Get("/Admin/help.aspx")
            Assert.EndsWith("/Admin/help.aspx", visitor.Url)
            Assert.Contains("<h2>Help</h2>", visitor.Html)
            visitor.Get("/Admin/Admin.aspx")
            Assert.Contains("/Login.aspx?ReturnUrl=", visitor.Url)
        Next
    End Sub

    <Fact>
    Public Sub AddsAUserWhoCanSignInAndRefusesBadEntries()
        Dim admin As Browser = Browser.SignedIn(server, "Admin", "admin")

        ' The duplicate check only works because dora was added by the line before; emil is
        ' refused once for empty passwords and once for a mismatch.
        Assert.Contains("The user dora was added.", AddUser(admin, "dora", "dora1", "dora1"))
        Assert.Contains("already exists", AddUser(admin, "dora", "other", "other"))
        Assert.Contains("must be specified", AddUser(admin, "emil", "", ""))
        Assert.Contains("must match", AddUser(admin, "emil", "emil1", "emil2"))
        Assert.EndsWith("/User/formatView.aspx", Browser.SignedIn(server, "dora", "dora1").Url)
        Dim users As String = File.ReadAllText(server.File("Users.xml"))
        ' Splitting on the attribute gives one piece more than the number of matches, e.g. a
        ' single dora entry gives 2 pieces and 2 - 1 = 1, proving the refused second dora wrote
        ' nothing.
        Assert.Equal(1, users.Split({"User_name=""dora"""}, StringSplitOptions.None).Length - 1)
        ' Neither of emil's refused attempts may leave any trace in the file.
        Assert.DoesNotContain("emil", users)
    End Sub

    <Fact>
    Public Sub ChangesThePasswordOnlyWhenTheCurrentOneIsRight()
        Dim admin As Browser = Browser.SignedIn(server, "Admin", "admin")
        AddUser(admin, "fred", "old1", "old1")
        Dim user As Browser = Browser.SignedIn(server, "fred", "old1")
        user.Get("/User/ChangePassword.aspx")
        ' The file is captured before the wrong attempt so that the attempt can be shown to change
        ' nothing.
        Dim before As String = File.ReadAllText(server.File("Users.xml"))

        user.Post("CurrentPassword=wrong", "NewPassword=new1", "ConfirmNewPassword=new1", "ChangePasswordPushButton=Change password")
        Assert.Contains("Password is not right.", user.Html)
        Assert.Equal(before, File.ReadAllText(server.File("Users.xml")))

        user.Post("CurrentPassword=old1", "NewPassword=new1", "ConfirmNewPassword=new1", "ChangePasswordPushButton=Change password")
        ' After the change, the old password must fail and only the new one must sign in.
        Assert.Contains("/Login.aspx", Browser.SignedIn(server, "fred", "old1").Url)
        Assert.EndsWith("/User/formatView.aspx", Browser.SignedIn(server, "fred", "new1").Url)
    End Sub

    <Fact>
    Public Sub SignOnTurnsTheUserPagesRuleAndSendsAnonymousUsersToTheLoginPage()
        Dim admin As Browser = Browser.SignedIn(server, "Admin", "admin")
        admin.Get("/Admin/Admin.aspx")
        ' The whole settings form is posted, with the other fields set to fixed values, because
        ' Update saves all of them together with the sign-on check box.
        admin.Post("TextBox_ResourcePath=" & Site.Samples, "TextBox_PreviewWidth=200", "TextBox_PreviewHeight=150", "TextBox_PageSize=4", "CheckBox_SignOn=on", "Button_Update=Update")
        ' The "?" rule denies anonymous users for the User folder.
        Assert.Contains("<deny users=""?"" />", File.ReadAllText(server.File("User/Web.config")))

        ' Mono reads a changed Web.config when the server starts again.
        server.Stop()
        server.Start()
        Dim anonymous As New Browser(server)
        anonymous.Get("/")
        anonymous.Get("/User/formatView.aspx")
        Assert.Contains("/Login.aspx?ReturnUrl=", anonymous.Url)

        ' The admin signs in again on the restarted server before sending the settings form a
        ' second time.
        admin = Browser.SignedIn(server, "Admin", "admin")
        admin.Get("/Admin/Admin.aspx")
        ' An empty CheckBox_SignOn value clears the box, so the rule goes back to allowing
        ' anonymous users and the shared site is left as the other tests expect.
        admin.Post("TextBox_ResourcePath=" & Site.Samples, "TextBox_PreviewWidth=200", "TextBox_PreviewHeight=150", "TextBox_PageSize=4", "CheckBox_SignOn=", "Button_Update=Update")
        Assert.Contains("<allow users=""?"" />", File.ReadAllText(server.File("User/Web.config")))
    End Sub

End Class
