<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="PrintLabel" AutoEventWireup="false" Title="Print a label" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        function setHiddenValue() { document.querySelector('[id$="Hidden_Trick_Button"]').value = "Print"; }
    </script>
    <asp:Label ID="Label_DemoVersion" runat="server" Visible="false" Text="Demo version" />
    <asp:Label ID="Label_DemoMessage" runat="server" Visible="false" Text="&lt;p align=center&gt;This demo version prints a limited number of labels.&lt;/p&gt;" />
    <asp:HyperLink ID="HyperLink_backToFMTSelection" runat="server" Text="Back to the formats" />
    <asp:LoginStatus ID="LoginStatus1" runat="server" />
    <asp:HyperLink ID="HyperLink_ChangePassword" runat="server" NavigateUrl="~/User/ChangePassword.aspx" Text="Change password" />
    <asp:Panel ID="Panel1" runat="server">
        <asp:PlaceHolder ID="PlaceHolder1" runat="server" />
    </asp:Panel>
    <asp:HiddenField ID="Hidden_Trick_Button" runat="server" />
    <asp:Label ID="HiddenLabel_PrintRequest" runat="server" Visible="false" Text="Print request" />
    <asp:Label ID="HiddenLabel_NumOfFormats" runat="server" Visible="false" Text="Number of labels:" />
    <asp:Label ID="HiddenLabel_BatchSize" runat="server" Visible="false" Text="Batch size:" />
    <asp:Label ID="HiddenLabel_PrinterNumber" runat="server" Visible="false" Text="Printer:" />
    <asp:Label ID="HiddenLabel_Description" runat="server" Visible="false" Text="Job description:" />
    <asp:Label ID="HiddenLabel_ValidationMSG1" runat="server" Visible="false" Text="Please correct the values marked." />
    <asp:Label ID="HiddenLabel_RequireValidation" runat="server" Visible="false" Text="The number of labels is required." />
    <asp:Label ID="HiddenLabel_CompareValidation" runat="server" Visible="false" Text="The number of labels must be a whole number above 0." />
    <asp:Label ID="HiddenLabel_CompareNumberValidation" runat="server" Visible="false" Text="The batch size must be a whole number above 0." />
    <asp:Label ID="HiddenLabel_NoPrinter" runat="server" Visible="false" Text="No selected printer fits this format." />
    <asp:Label ID="HiddenLabel_Print" runat="server" Visible="false" Text="Print" />
    <asp:Label ID="HiddenLabel_FillInVariables" runat="server" Visible="false" Text="Fill in the variable fields" />
    <asp:Label ID="HiddenLabel_UpdatePreview" runat="server" Visible="false" Text="Update preview" />
    <asp:Label ID="HiddenLabel_BtnHide" runat="server" Visible="false" Text="Hide" />
    <asp:Label ID="HiddenLabel_BtnShow" runat="server" Visible="false" Text="Show" />
    <asp:Label ID="HiddenLabel_WhereClause" runat="server" Visible="false" Text="SQL where clause:" />
</asp:Content>
