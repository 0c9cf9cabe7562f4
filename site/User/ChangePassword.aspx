<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="User_ChangePassword" AutoEventWireup="false" Title="Change password" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Panel ID="Panel_ChangePassword" runat="server" />
</asp:Content>
