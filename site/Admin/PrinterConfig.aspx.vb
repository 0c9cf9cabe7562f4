Imports UtilityClass

Public Class Admin_PrinterConfig
    Inherits System.Web.UI.Page

    Protected WithEvents Panel_PrinterConfig As System.Web.UI.WebControls.Panel

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' CBool of a missing session value gives False, so a session without isMobileDevice gets
        ' the desktop control.
        If CBool(Session("isMobileDevice")) Then
            Panel_PrinterConfig.Controls.Add(Me.LoadControl("~/Admin/Control_MobileConfigPrinter.ascx"))
        Else
            Panel_PrinterConfig.Controls.Add(Me.LoadControl("~/Admin/Control_ConfigPrinter.ascx"))
        End If
    End Sub

    ''' <summary>
    ''' InitializeCulture runs before the page's controls are built, so the culture set from the
    ''' session's language applies to all of them.
    ''' </summary>
    Protected Overrides Sub InitializeCulture()
        Utility.setupCulture(Session("Language"))
        MyBase.InitializeCulture()
    End Sub

End Class
