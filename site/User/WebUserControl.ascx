<%@ Control Language="C#" Inherits="WebUserControl" AutoEventWireup="false" %>
<h3><asp:Label ID="Label_ChangePWD" runat="server" Text="Change your password" /></h3>
<table><tr><td>
<asp:Label ID="CurrentPasswordLabel" runat="server" AssociatedControlID="CurrentPassword" Text="Password:" /></td><td>
<asp:TextBox ID="CurrentPassword" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator ID="CurrentPasswordRequired" runat="server" ControlToValidate="CurrentPassword" ErrorMessage="Password is required." Text="*" />
<asp:CustomValidator ID="CustomValidator1" runat="server" ControlToValidate="CurrentPassword" OnServerValidate="CurrentPasswordValidate" ErrorMessage="Password is not right." Text="Password is not right." /></td></tr><tr><td>
<asp:Label ID="NewPasswordLabel" runat="server" AssociatedControlID="NewPassword" Text="New password:" /></td><td>
<asp:TextBox ID="NewPassword" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator ID="NewPasswordRequired" runat="server" ControlToValidate="NewPassword" ErrorMessage="New password is required." Text="*" /></td></tr><tr><td>
<asp:Label ID="ConfirmNewPasswordLabel" runat="server" AssociatedControlID="ConfirmNewPassword" Text="Confirm new password:" /></td><td>
<asp:TextBox ID="ConfirmNewPassword" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator ID="ConfirmNewPasswordRequired" runat="server" ControlToValidate="ConfirmNewPassword" ErrorMessage="Confirm new password is required." Text="*" />
<asp:CompareValidator ID="NewPasswordCompare" runat="server" ControlToCompare="NewPassword" ControlToValidate="ConfirmNewPassword" Display="Dynamic" ErrorMessage="The confirmation must match the new password." Text="The confirmation must match the new password." /></td></tr><tr><td>
<asp:Button ID="ChangePasswordPushButton" runat="server" Text="Change password" />
<asp:Button ID="CancelPushButton" runat="server" Text="Cancel" CausesValidation="false" PostBackUrl="~/User/formatView.aspx" /></td></tr></table>
