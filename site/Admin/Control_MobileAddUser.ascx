<%@ Control Language="C#" Inherits="Admin_Control_AddUser" AutoEventWireup="false" %>
<h3>Add a user</h3>
<div>
User name:<br /><asp:TextBox ID="TextBox_UserName" runat="server" /><br />
Password:<br /><asp:TextBox ID="TextBox_Password" runat="server" TextMode="Password" /><br />
Confirm password:<br /><asp:TextBox ID="TextBox_ConfirmPassword" runat="server" TextMode="Password" /><br />
Role:<br /><asp:DropDownList ID="DropDownList_Role" runat="server"><asp:ListItem>User</asp:ListItem><asp:ListItem>Admin</asp:ListItem></asp:DropDownList><br />
Format folder:<br /><asp:TextBox ID="TextBox_FormatFolder" runat="server" /><br />
<br /><asp:CheckBox ID="CheckBox_UseSystemFormatFolder" runat="server" Checked="true" Text="Also use the system format folder" /><br />
<br /><asp:Button ID="Button_Add" runat="server" Text="Add user" /></div>
<asp:Label ID="Label_Message" runat="server" ForeColor="Red" />
