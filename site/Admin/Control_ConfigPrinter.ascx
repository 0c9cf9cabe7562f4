<%@ Control Language="C#" Inherits="Admin_Control_ConfigPrinter" AutoEventWireup="false" %>
<h3><asp:Label ID="Label_Select" runat="server" Text="Printers the site may print to, at most:" />
<asp:Label ID="Label_Number" runat="server" /></h3>
<asp:Label ID="Label_Printers" runat="server" Text="Printers of this server" />
<table><tr><td>
<asp:ListBox ID="ListBox_Printers" runat="server" SelectionMode="Multiple" Rows="8" Width="220" /></td><td>
<asp:Button ID="Button_Transfer" runat="server" Text="&gt;&gt;" /><br />
<asp:Button ID="Button_removePrt" runat="server" Text="&lt;&lt;" /></td><td>
<asp:ListBox ID="ListBox_SelectedPrinter" runat="server" SelectionMode="Multiple" Rows="8" Width="220" /></td></tr></table>
<asp:Button ID="ButtonSave" runat="server" Text="Save" />
