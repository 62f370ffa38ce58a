Option Strict On
Option Explicit On


Partial Public Class ctlHits

    '''<summary>
    '''dg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dg As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''dgon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgon As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''graphon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents graphon As Global.System.Web.UI.WebControls.ImageButton
End Class
