<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="Admin_addUser" AutoEventWireup="false" Title="Add user" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="Label_Management" runat="server" Text="Management:" />
    <asp:HyperLink ID="HyperLink_adddUser" runat="server" NavigateUrl="~/Admin/addUser.aspx" Text="Add user" />
    <asp:HyperLink ID="HyperLink_manageUser" runat="server" Visible="false" Text="Manage users" />
    <asp:HyperLink ID="HyperLink_ChangePWD" runat="server" NavigateUrl="~/User/ChangePassword.aspx" Text="Change password" />
    <asp:HyperLink ID="HyperLink_PrinterCFG" runat="server" NavigateUrl="~/Admin/PrinterConfig.aspx" Text="Printers" />
    <asp:LoginStatus ID="LoginStatus1" runat="server" />
    <hr />
    <asp:Panel ID="Panel_AddUser" runat="server" />
</asp:Content>
