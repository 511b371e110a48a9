Partial Public MustInherit Class PhotoCalendar

    '''<summary>
    '''tblMyCart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblMyCart As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lstCalendar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstCalendar As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''pnlShoppingCart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlShoppingCart As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkPreviousMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkPreviousMonth As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkNextMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkNextMonth As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkCurrentMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkCurrentMonth As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblCurrentMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCurrentMonth As Global.System.Web.UI.WebControls.Label
End Class
