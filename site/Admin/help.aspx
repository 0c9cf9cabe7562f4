<%@ Page Language="C#" MasterPageFile="~/MasterPage.Master" Inherits="Admin_help" AutoEventWireup="false" Title="Help" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2>Help</h2>
    <h3>Printing a label</h3>
    <p>Open Printing. Every label format of the format folder is shown with its preview and description,
       a page at a time; the page links and Previous / Next move between pages. Click a format, or choose
       it in the list and press the button beside it.</p>
    <p>The print page shows the format's preview (Hide and Show switch it off and on), a box for each
       variable field, and lists for fields that take their value from a list or a database. Choosing a
       first database key fills the list of second keys, and a second key the third. Press Update preview
       to see the label with the values typed.</p>
    <p>Give the number of labels, the batch size, the printer and, if you like, a description of the job,
       then press Print. Only printers that fit the format and that the administrator selected are offered.</p>
    <h3>Signing on</h3>
    <p>When the administrator turns sign-on on, sign in with your user name and password. Change password
       changes yours; Logout signs you out.</p>
    <h3>Administration</h3>
    <p>Administrators set the format folder, preview size, page size, image type, language and sign-on on
       the Admin page, add users, and select the printers the site may use.</p>
</asp:Content>
