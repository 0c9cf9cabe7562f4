<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="NoKey" AutoEventWireup="false" Title="No licence" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2><asp:Localize ID="Label_NoKey" runat="server" Text="No valid licence for the net print server was found. Printing is not available." /></h2>
</asp:Content>
