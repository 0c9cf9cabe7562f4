Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Xml


Partial Class WebUserControl
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Hashes the new password with the configured format and stores it on the signed-in user's
    ''' element, then rewrites the whole user data file.
    ''' </summary>
    Protected Sub ChangePassword1_ChangedPassword(ByVal sender As Object, ByVal e As EventArgs) Handles ChangePasswordPushButton.Click
        Dim doc As New XmlDocument()
        Dim root As XmlElement
        Dim filename As String = Request.PhysicalApplicationPath + Application("UsersDataFile")
        Dim writer As XmlTextWriter = Nothing

        Page.Validate()
        ' Any failed validator, including a wrong current password or mismatched new password,
        ' stops the change before the file is touched.
        If Not Page.IsValid Then
            Return
        End If
        ' One change at a time reads and writes the user data file, so none is lost.
        Application.Lock()
        Try
            doc.Load(filename)

            root = doc.DocumentElement

            If root.HasChildNodes Then
                For i As Integer = 0 To root.ChildNodes.Count - 1
                    ' Only the first element whose user-name attribute equals the identity name is
                    ' updated; with no match the file is rewritten unchanged.
                    If root.ChildNodes(i).Attributes.ItemOf(Application("UserNameAttribute")).Value = System.Web.HttpContext.Current.User.Identity.Name Then
                        root.ChildNodes(i).Attributes.ItemOf(Application("UserPWDAttribute")).Value = FormsAuthentication.HashPasswordForStoringInConfigFile(NewPassword.Text, CStr(Application("PasswordFormat")))
                        Exit For
                    End If
                Next i
            End If

            doc.PreserveWhitespace = True
            ' The writer overwrites the existing file in UTF-8, with indentation applied on
            ' output.
            writer = New XmlTextWriter(filename, System.Text.Encoding.UTF8)
            writer.Formatting = Formatting.Indented
            doc.WriteTo(writer)
            writer.Close()
        Catch ex As Exception
            ' Errors such as a missing file or an element without the expected attribute are shown
            ' through the compare validator instead of escaping the page.
            NewPasswordCompare.Text = ex.Message
            NewPasswordCompare.IsValid = False
        Finally
            If writer IsNot Nothing Then
                writer.Close()
            End If
            ' Unlocking in Finally releases the application lock on both success and failure.
            Application.UnLock()
        End Try
    End Sub


    ''' <summary>
    ''' Compares the stored hash with a hash of the typed current password in the same configured
    ''' format, so both must use one algorithm.
    ''' </summary>
    Public Sub CurrentPasswordValidate(ByVal source As Object, ByVal args As ServerValidateEventArgs)
        Dim doc As New XmlDocument()
        Dim root As XmlElement
        Dim filename As String = Request.PhysicalApplicationPath + Application("UsersDataFile")

        ' Starting invalid means an empty file, an unknown user or an exception all reject the
        ' password.
        args.IsValid = False
        Try
            doc.Load(filename)
            root = doc.DocumentElement
            If root.HasChildNodes Then
                For i As Integer = 0 To root.ChildNodes.Count - 1
                    If root.ChildNodes(i).Attributes.ItemOf(Application("UserNameAttribute")).Value = System.Web.HttpContext.Current.User.Identity.Name Then
                        If root.ChildNodes(i).Attributes.ItemOf(Application("UserPWDAttribute")).Value = FormsAuthentication.HashPasswordForStoringInConfigFile(CurrentPassword.Text, CStr(Application("PasswordFormat"))) Then
                            args.IsValid = True
                        Else
                            args.IsValid = False
                        End If
                        Exit For
                    End If

                Next
            End If

        Catch ex As Exception

            CustomValidator1.Text = ex.Message
        End Try

    End Sub

End Class
