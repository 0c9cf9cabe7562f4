Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports System.Xml

Public Class LoginPage
    Inherits System.Web.UI.Page

    Protected WithEvents Login1 As System.Web.UI.WebControls.Login

    ' Signs the user in when Users.xml holds the name with the hash of the password given.
    Protected Sub Login1_Authenticate(ByVal sender As Object, ByVal e As AuthenticateEventArgs) Handles Login1.Authenticate
        ' The file is read fresh on every sign-in attempt, so users added by the admin control can
        ' log in at once.
        Dim users As New XmlDocument

        users.XmlResolver = Nothing
        users.Load(Request.PhysicalApplicationPath + Application("UsersDataFile"))
        ' The first node with the name decides. If none has it, e.Authenticated keeps its default
        ' of False and the login fails.
        For Each user As XmlNode In users.DocumentElement.ChildNodes
            If user.Attributes.ItemOf(Application("UserNameAttribute")).Value = Login1.UserName Then
                ' The password is hashed with the same PasswordFormat setting that the add-user
                ' control uses, so a stored hash only matches while that setting is unchanged.
                e.Authenticated = (user.Attributes.ItemOf(Application("UserPWDAttribute")).Value = FormsAuthentication.HashPasswordForStoringInConfigFile(Login1.Password, Application("PasswordFormat")))
                Exit For
            End If
        Next
    End Sub

End Class
