Imports System.Web
Imports System.Web.Profile
Imports System.Web.Security
Imports System.Xml
Imports System.IO

Public Class MobileChangePassword
    Inherits System.Web.UI.UserControl

    Protected WithEvents Label_ChangePWD As System.Web.UI.WebControls.Label
    Protected WithEvents CurrentPasswordLabel As System.Web.UI.WebControls.Label
    Protected WithEvents CurrentPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents CurrentPasswordRequired As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents NewPasswordLabel As System.Web.UI.WebControls.Label
    Protected WithEvents NewPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents NewPasswordRequired As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ConfirmNewPasswordLabel As System.Web.UI.WebControls.Label
    Protected WithEvents ConfirmNewPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents ConfirmNewPasswordRequired As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents NewPasswordCompare As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents CustomValidator1 As System.Web.UI.WebControls.CustomValidator
    Protected WithEvents ChangePasswordPushButton As System.Web.UI.WebControls.Button
    Protected WithEvents CancelPushButton As System.Web.UI.WebControls.Button

    ' *** Perform the actual update of the password in the account store.
    Protected Sub ChangePassword1_ChangedPassword(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangePasswordPushButton.Click
        Dim users As XmlDocument = New XmlDocument()
        Dim root As XmlElement
        Dim filename As String
        Dim xmlWr As XmlTextWriter = Nothing
        Dim nodeNo As Integer

        ' The data file path is the application's physical root joined with the file name kept in
        ' Application state, so both methods read and write the same file.
        filename = Request.PhysicalApplicationPath + Application("UsersDataFile")

        ' Validation runs before the lock is taken, and it includes the server-side
        ' current-password check, so a wrong current password or mismatched new passwords stop
        ' here and the file is never touched.
        Page.Validate()
        If Page.IsValid = False Then
            ' Exit if Page is not valid
            Exit Sub
        End If

        ' One change at a time reads and writes the user data file, so none is lost.
        Application.Lock()
        Try
            ' Load user data file
            users.XmlResolver = Nothing
            ' Disabling the resolver above means external resources referenced by the file are not
            ' fetched when it loads.
            users.Load(filename)
            root = users.DocumentElement
            If root.HasChildNodes = True Then
                For nodeNo = 0 To root.ChildNodes.Count - 1
                    ' Each child of the root is one user, matched by the attribute named in
                    ' Application state against the signed-in name. Only the first match is
                    ' changed. If no user matches, the file is still rewritten, unchanged.
                    If root.ChildNodes.Item(nodeNo).Attributes(Application("UserNameAttribute")).Value = HttpContext.Current.User.Identity.Name Then
                        ' User name Found, update password
                        root.ChildNodes.Item(nodeNo).Attributes(Application("UserPWDAttribute")).Value = FormsAuthentication.HashPasswordForStoringInConfigFile(NewPassword.Text, Application("PasswordFormat"))
                        Exit For
                    End If
                Next
            End If
            users.PreserveWhitespace = True
            ' Creating the writer truncates the file before anything is written, and the whole
            ' document is then written back as indented UTF-8.
            xmlWr = New XmlTextWriter(filename, System.Text.Encoding.UTF8)
            xmlWr.Formatting = Formatting.Indented

            users.WriteTo(xmlWr)
            xmlWr.Close()

        Catch ex As Exception
            ' A load, lookup or write failure, including a user entry missing the name attribute,
            ' is shown through CustomValidator1, and the page is marked invalid so it reports the
            ' failure.
            CustomValidator1.Text = ex.Message
            CustomValidator1.IsValid = False
        Finally
            ' If an exception happens after the writer opens, the writer is still closed here,
            ' releasing the file handle before the lock is freed.
            If xmlWr IsNot Nothing Then
                xmlWr.Close()
            End If
            ' The unlock runs on every path, so a failed change does not block later changes.
            Application.UnLock()
        End Try
    End Sub

    ' *** Verify Current password - Responsible for "Current Password" ServerValidate event
    Sub CurrentPasswordValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs)
        Dim users As XmlDocument = New XmlDocument()
        Dim root As XmlElement
        Dim filename As String
        Dim nodeNo As Integer

        filename = Request.PhysicalApplicationPath + Application("UsersDataFile")

        ' Setting IsValid result
        args.IsValid = False

        ' The result starts as invalid, so a missing user, a lookup error or an unreadable file
        ' all count as a wrong current password.
        Try
            ' Load user data file
            users.XmlResolver = Nothing
            users.Load(filename)
            root = users.DocumentElement
            If root.HasChildNodes = True Then
                For nodeNo = 0 To root.ChildNodes.Count - 1
                    If root.ChildNodes.Item(nodeNo).Attributes(Application("UserNameAttribute")).Value = HttpContext.Current.User.Identity.Name Then
                        ' The typed password is hashed with the same format used when saving, so
                        ' equal hashes mean the password is correct, for example when the stored
                        ' value was written by the change handler above.
                        If root.ChildNodes.Item(nodeNo).Attributes(Application("UserPWDAttribute")).Value = FormsAuthentication.HashPasswordForStoringInConfigFile(CurrentPassword.Text, Application("PasswordFormat")) Then
                            ' Current password is OK
                            args.IsValid = True
                        Else
                            args.IsValid = False
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' The error text is shown, but validation still fails because the result stays
            ' invalid.
            CustomValidator1.Text = ex.Message
        End Try
    End Sub

End Class
