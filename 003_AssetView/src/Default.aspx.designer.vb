Option Strict On
Option Explicit On


Partial Public Class _Default

    '''<summary>
    '''dropGraph1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dropGraph1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''dropGraph2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dropGraph2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnCompareGraph control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCompareGraph As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''dropTypes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dropTypes As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblGraph2IMG control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGraph2IMG As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''imgGraph1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgGraph1 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''lblGraph1IMG control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGraph1IMG As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''imgGraph2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgGraph2 As Global.System.Web.UI.WebControls.Image
End Class
