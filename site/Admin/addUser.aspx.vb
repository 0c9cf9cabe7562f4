' Hosts the add-user form, choosing a mobile or desktop user control by a session flag, and
' applies the session language's culture.
Imports UtilityClass

Partial Class Admin_addUser
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing flag converts to False, so the desktop control is the default.
        If CBool(Session("isMobileDevice")) Then
            Dim c As System.Web.UI.Control = Me.LoadControl("~/Admin/Control_MobileAddUser.ascx")
            Panel_AddUser.Controls.Add(c)
        Else

            Dim c As System.Web.UI.Control = Me.LoadControl("~/Admin/Control_AddUser.ascx")
            Panel_AddUser.Controls.Add(c)
        End If

    End Sub

    Protected Overrides Sub InitializeCulture()

        ' Setting the UI Culture here temporarily
        Utility.setupCulture(Session("Language"))

        MyBase.InitializeCulture()

    End Sub
End Class
