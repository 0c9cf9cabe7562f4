<%@ Control Language="C#" Inherits="Admin_Control_AddUser" AutoEventWireup="false" %>
<h3>Add a user</h3>
<table><tr><td>
User name:</td><td><asp:TextBox ID="TextBox_UserName" runat="server" /></td></tr><tr><td>
Password:</td><td><asp:TextBox ID="TextBox_Password" runat="server" TextMode="Password" /></td></tr><tr><td>
Confirm password:</td><td><asp:TextBox ID="TextBox_ConfirmPassword" runat="server" TextMode="Password" /></td></tr><tr><td>
Role:</td><td><asp:DropDownList ID="DropDownList_Role" runat="server"><asp:ListItem>User</asp:ListItem><asp:ListItem>Admin</asp:ListItem></asp:DropDownList></td></tr><tr><td>
Format folder:</td><td><asp:TextBox ID="TextBox_FormatFolder" runat="server" /></td></tr><tr><td>
</td><td><asp:CheckBox ID="CheckBox_UseSystemFormatFolder" runat="server" Checked="true" Text="Also use the system format folder" /></td></tr><tr><td>
</td><td><asp:Button ID="Button_Add" runat="server" Text="Add user" /></td></tr></table>
<asp:Label ID="Label_Message" runat="server" ForeColor="Red" />
