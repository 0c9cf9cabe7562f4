<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="Admin_PrinterConfig" AutoEventWireup="false" Title="Printers" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        function printerList(name) { return document.querySelector('[id$="' + name + '"]'); }
        // Keeps the selection within the licensed number of printers, counting those already selected.
        function onClickPrinterList(max) {
            var printers = printerList("ListBox_Printers");
            var room = max - printerList("ListBox_SelectedPrinter").options.length;
            var chosen = 0;
            for (var i = 0; i < printers.options.length; i++)
                if (printers.options[i].selected && chosen++ >= room)
                    printers.options[i].selected = false;
            printerList("Button_Transfer").disabled = printers.selectedIndex < 0;
        }
        function onClickSelectedPrinters() {
            printerList("Button_removePrt").disabled = printerList("ListBox_SelectedPrinter").selectedIndex < 0;
        }
    </script>
    <asp:Panel ID="Panel_PrinterConfig" runat="server" />
</asp:Content>
