Imports System.Web.Security
Imports System.Xml

' Code-behind of both Control_AddUser.ascx and Control_MobileAddUser.ascx.
Public Class Admin_Control_AddUser
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' These fields are bound by ID to the controls of whichever of the two .ascx files is loaded,
    ''' so each markup must declare controls with these IDs.
    ''' </summary>
    Protected WithEvents TextBox_UserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_Password As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_ConfirmPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents DropDownList_Role As System.Web.UI.WebControls.DropDownList
    Protected WithEvents TextBox_FormatFolder As System.Web.UI.WebControls.TextBox
    Protected WithEvents CheckBox_UseSystemFormatFolder As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Button_Add As System.Web.UI.WebControls.Button
    Protected WithEvents Label_Message As System.Web.UI.WebControls.Label

    ' Adds a User element to Users.xml with the hashed password, role and format folder settings.
    Protected Sub Button_Add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Add.Click
        Dim users As New XmlDocument
        ' PhysicalApplicationPath is the site's root folder, so the UsersDataFile setting is a
        ' path relative to it; the login page reads the same file the same way.
        Dim filename As String = Request.PhysicalApplicationPath + Application("UsersDataFile")
        Dim user As XmlElement
        Dim writer As XmlTextWriter

        ' Or evaluates both sides, and a blank name or a blank password stops the add before the
        ' file is read.
        If TextBox_UserName.Text = "" Or TextBox_Password.Text = "" Then
            Label_Message.Text = "User name and password must be specified."
            Exit Sub
        End If
        If TextBox_Password.Text <> TextBox_ConfirmPassword.Text Then
            Label_Message.Text = "The confirmation must match the password."
            Exit Sub
        End If

        ' With no resolver, loading does not fetch external DTDs or entities that the file refers
        ' to.
        users.XmlResolver = Nothing
        users.Load(filename)
        ' A name is refused if any existing child of the root carries it. The login loop stops at
        ' its first match, and this check keeps that match the only entry for the name.
        For Each node As XmlNode In users.DocumentElement.ChildNodes
            If node.Attributes.ItemOf(Application("UserNameAttribute")).Value = TextBox_UserName.Text Then
                Label_Message.Text = "The user " & TextBox_UserName.Text & " already exists."
                Exit Sub
            End If
        Next

        user = users.CreateElement(Application("UserNode"))
        user.SetAttribute(Application("UserNameAttribute"), TextBox_UserName.Text)
        ' The hash uses the PasswordFormat setting, and the login page hashes the same way before
        ' comparing. Changing that setting therefore stops already stored passwords from matching.
        user.SetAttribute(Application("UserPWDAttribute"), FormsAuthentication.HashPasswordForStoringInConfigFile(TextBox_Password.Text, Application("PasswordFormat")))
        user.SetAttribute(Application("UserRoleAttribute"), DropDownList_Role.SelectedValue)
        user.SetAttribute(Application("FormatFolderAttribute"), TextBox_FormatFolder.Text)
        user.SetAttribute(Application("UseSystemFormatFolderAttribute"), CheckBox_UseSystemFormatFolder.Checked.ToString())
        users.DocumentElement.AppendChild(user)

        ' The whole document is written over the file in UTF-8 with indentation, replacing what
        ' was loaded above.
        writer = New XmlTextWriter(filename, System.Text.Encoding.UTF8)
        writer.Formatting = Formatting.Indented
        users.WriteTo(writer)
        writer.Close()
        Label_Message.Text = "The user " & TextBox_UserName.Text & " was added."
    End Sub

End Class
