' On load, turns off the printing, admin and help links in the master page, and picks the culture
' from the Language value kept in session.
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.Profile

Imports UtilityClass

Partial Public Class NoKey
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try

            ' A missing link makes the Enabled set fail, so the remaining links stay enabled and
            ' the message is written into the page output.
            DirectCast(Me.Master.FindControl("HyperLink_Printing"), HyperLink).Enabled = False
            DirectCast(Me.Master.FindControl("HyperLink_Admin"), HyperLink).Enabled = False
            DirectCast(Me.Master.FindControl("HyperLink_Help"), HyperLink).Enabled = False

        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub

    Protected Overrides Sub InitializeCulture()
        ' Sets the session's culture ahead of the base setup.
        Utility.setupCulture(CStr(Session("Language")))
        MyBase.InitializeCulture()
    End Sub

End Class
