Partial Public MustInherit Class SearchSettings

	'''<summary>
	'''btnUpdate control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button

	'''<summary>
	'''btnCancel control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

	'''<summary>
	'''cboModules control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents cboModules As Global.System.Web.UI.WebControls.DropDownList

	'''<summary>
	'''rdoString control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents rdoString As Global.System.Web.UI.WebControls.CheckBox

	'''<summary>
	'''rdoWord control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents rdoWord As Global.System.Web.UI.WebControls.CheckBox

	'''<summary>
	'''rdoLightbox control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents rdoLightbox As Global.System.Web.UI.WebControls.RadioButton

	'''<summary>
	'''rdoChosenPresentation control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents rdoChosenPresentation As Global.System.Web.UI.WebControls.RadioButton

	'''<summary>
	'''trResultsMode control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected trResultsMode As Global.System.Web.UI.HtmlControls.HtmlTableRow
End Class
