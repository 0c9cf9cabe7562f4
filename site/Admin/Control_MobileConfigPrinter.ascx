<%@ Control Language="C#" Inherits="Admin_Control_MobileConfigPrinter" AutoEventWireup="false" %>
<h3><asp:Label ID="Label_Select" runat="server" Text="Printers the site may print to, at most:" />
<asp:Label ID="Label_Number" runat="server" /></h3>
<asp:Label ID="Label_Printers" runat="server" Text="Printers of this server" />
<div>
<asp:ListBox ID="ListBox_Printers" runat="server" SelectionMode="Multiple" Rows="8" Width="220" /><br />
<asp:Button ID="Button_Transfer" runat="server" Text="&gt;&gt;" /><br />
<asp:Button ID="Button_removePrt" runat="server" Text="&lt;&lt;" /><br />
<asp:ListBox ID="ListBox_SelectedPrinter" runat="server" SelectionMode="Multiple" Rows="8" Width="220" /></div>
<asp:Button ID="ButtonSave" runat="server" Text="Save" />
