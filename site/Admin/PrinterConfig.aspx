<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="Admin_PrinterConfig" AutoEventWireup="false" Title="Printers" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Panel ID="Panel_PrinterConfig" runat="server" />
</asp:Content>
