Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports UtilityClass
Imports System.Web


Partial Public Class Admin_help
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Applies the culture stored under the session's Language key first, then lets the base page
    ''' run its own culture setup.
    ''' </summary>
    Protected Overrides Sub InitializeCulture()
        Utility.setupCulture(Session("Language"))
        MyBase.InitializeCulture()
    End Sub

End Class
