<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="LoginPage" AutoEventWireup="false" Title="Sign in" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Login ID="Login1" runat="server" DisplayRememberMe="false" TitleText="Sign in"
        FailureText="The user name or password is not right." DestinationPageUrl="~/User/formatView.aspx" />
</asp:Content>
