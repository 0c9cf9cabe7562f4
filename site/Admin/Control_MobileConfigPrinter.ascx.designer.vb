Option Strict On
Option Explicit On


Partial Public Class Admin_Control_MobileConfigPrinter

    '''<summary>
    '''Label_Select control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label_Select As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label_Number control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label_Number As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label_Printers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label_Printers As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ListBox_Printers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ListBox_Printers As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''Button_Transfer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Transfer As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button_removePrt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_removePrt As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ListBox_SelectedPrinter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ListBox_SelectedPrinter As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''ButtonSave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ButtonSave As Global.System.Web.UI.WebControls.Button
End Class
