<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="formatView" AutoEventWireup="false" Title="Label formats" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="Label_DemoVersion" runat="server" Visible="false" Text="Demo version" />
    <asp:Label ID="Label_DemoMessage" runat="server" Visible="false" Text="&lt;p align=center&gt;This demo version prints a limited number of labels.&lt;/p&gt;" />
    <asp:LoginStatus ID="LoginStatus1" runat="server" />
    <asp:HyperLink ID="HyperLink_ChangePWD" runat="server" NavigateUrl="~/User/ChangePassword.aspx" Text="Change password" />
    <p>
        <asp:Localize ID="ClickFMT_Label" runat="server" Text="Click a format to print it, or choose one here:" />
        <asp:DropDownList ID="DropDownList_Format" runat="server" />
        <asp:Button ID="Button_FMTPrevierw" runat="server" Text="Print" />
    </p>
    <asp:Panel ID="Panel_Paging" runat="server"><asp:HyperLink ID="HyperLink_Prev" runat="server" Text="&lt; Previous" /><asp:HyperLink ID="HyperLink_next" runat="server" Text="Next &gt;" /></asp:Panel>
    <asp:PlaceHolder ID="PlaceHolder1" runat="server" />
</asp:Content>
