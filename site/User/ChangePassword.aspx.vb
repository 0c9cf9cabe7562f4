Imports UtilityClass

Public Class User_ChangePassword
    Inherits System.Web.UI.Page

    Protected WithEvents Panel_ChangePassword As System.Web.UI.WebControls.Panel

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' CBool turns a missing isMobileDevice value into False, so such a session is given
        ' WebUserControl.ascx.
        If CBool(Session("isMobileDevice")) Then
            Panel_ChangePassword.Controls.Add(Me.LoadControl("~/User/MobileChangePassword.ascx"))
        Else
            Panel_ChangePassword.Controls.Add(Me.LoadControl("~/User/WebUserControl.ascx"))
        End If
    End Sub

    ''' <summary>
    ''' This runs here because InitializeCulture comes ahead of control creation, so the loaded
    ''' control already sees the session's culture.
    ''' </summary>
    Protected Overrides Sub InitializeCulture()
        Utility.setupCulture(Session("Language"))
        MyBase.InitializeCulture()
    End Sub

End Class
