<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="NoEasyLabel" AutoEventWireup="false" Title="Label program not installed" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2><asp:Localize ID="Label_NoEasy" runat="server" Text="The desktop label program is not installed on this server. Install it, then open the site again." /></h2>
</asp:Content>
