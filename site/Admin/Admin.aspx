<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="Admin_Admin" AutoEventWireup="true" Title="Configuration" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="Label_Management" runat="server" Text="Management:" />
    <asp:HyperLink ID="HyperLink_adddUser" runat="server" NavigateUrl="~/Admin/addUser.aspx" Text="Add user" />
    <asp:HyperLink ID="HyperLink_manageUser" runat="server" Visible="false" Text="Manage users" />
    <asp:HyperLink ID="HyperLink_ChangePWD" runat="server" NavigateUrl="~/User/ChangePassword.aspx" Text="Change password" />
    <asp:HyperLink ID="HyperLink_PrinterCFG" runat="server" NavigateUrl="~/Admin/PrinterConfig.aspx" Text="Printers" />
    <asp:LoginStatus ID="LoginStatus1" runat="server" />
    <hr />
    <h3><asp:Label ID="Label_GenConfig" runat="server" Text="General configuration" /></h3>
    <table>
        <tr><td><asp:Label ID="Label_Resource" runat="server" Text="Format folder:" /></td>
            <td><asp:TextBox ID="TextBox_ResourcePath" runat="server" Columns="60" /></td></tr>
        <tr><td><asp:Label ID="Label_PreviewSize" runat="server" Text="Preview size:" /></td>
            <td><asp:CheckBox ID="CheckBox_AutoPreview" runat="server" AutoPostBack="true" Text="Auto preview" /></td></tr>
        <tr><td><asp:Label ID="Label_PreviewWidth" runat="server" Text="Preview width:" /></td>
            <td><asp:TextBox ID="TextBox_PreviewWidth" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label_PreviewHeight" runat="server" Text="Preview height:" /></td>
            <td><asp:TextBox ID="TextBox_PreviewHeight" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label_PageSize" runat="server" Text="Page size:" /></td>
            <td><asp:TextBox ID="TextBox_PageSize" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label_ImageType" runat="server" Text="Image type:" /></td>
            <td><asp:DropDownList ID="DropDownList_IMGType" runat="server">
                <asp:ListItem>JPEG</asp:ListItem>
                <asp:ListItem>Gif</asp:ListItem>
            </asp:DropDownList></td></tr>
        <tr><td><asp:Label ID="Label_Culture" runat="server" Text="Language:" /></td>
            <td><asp:DropDownList ID="DropDownList_Culture" runat="server">
                <asp:ListItem Text="Auto" Value="Auto" />
                <asp:ListItem Text="English (United States)" Value="en-US" />
                <asp:ListItem Text="Deutsch (Deutschland)" Value="de-DE" />
                <asp:ListItem Text="français (France)" Value="fr-FR" />
            </asp:DropDownList></td></tr>
        <tr><td></td><td><asp:CheckBox ID="CheckBox_SignOn" runat="server" Text="Users must sign on" /></td></tr>
    </table>
    <asp:Label ID="Label_Error" runat="server" ForeColor="Red" Visible="false" />
    <asp:Label ID="Label_NoSystemFormatFolder" runat="server" Visible="false" Text="The format folder does not exist." />
    <asp:Localize ID="Localize_NeedSpecified" runat="server" Visible="false" Text=" must be specified." />
    <asp:Localize ID="Localize_NeedInteger" runat="server" Visible="false" Text=" must be an integer." />
    <asp:Localize ID="Localize_LargeThan0" runat="server" Visible="false" Text=" must be larger than 0." />
    <br />
    <asp:Button ID="Button_Update" runat="server" Text="Update" />
    <asp:Button ID="Button_Cancel" runat="server" Text="Cancel" />
</asp:Content>
