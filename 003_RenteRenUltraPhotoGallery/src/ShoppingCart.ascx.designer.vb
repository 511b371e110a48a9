Partial Class ShoppingCart

    '''<summary>
    '''tblMyCart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblMyCart As System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''imgCart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgCart As System.Web.UI.WebControls.Image

    '''<summary>
    '''lnkCheckout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkCheckout As System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lblJavascript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblJavascript As System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlShoppingCart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlShoppingCart As System.Web.UI.WebControls.Panel
End Class
