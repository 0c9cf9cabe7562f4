<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Title="Applying settings" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <meta http-equiv="refresh" content="1;url=Admin.aspx?from=Process" />
    <h3>The settings are saved and the format previews are being prepared.</h3>
    <a href="Admin.aspx?from=Process">Back to the configuration</a>
</asp:Content>
