Option Strict On
Option Explicit On


Partial Public MustInherit Class HtmlslideAppearance

	''' <summary>
	''' rdoTemplate control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected rdoTemplate As Global.System.Web.UI.WebControls.RadioButtonList

	''' <summary>
	''' rdoSlideshow_Mode control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents rdoSlideshow_Mode As Global.System.Web.UI.WebControls.RadioButtonList

	''' <summary>
	''' pnlImageSlideshow control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected pnlImageSlideshow As Global.System.Web.UI.WebControls.Panel

	''' <summary>
	''' pnlFreetextSlideshow control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected pnlFreetextSlideshow As Global.System.Web.UI.WebControls.Panel

	''' <summary>
	''' rdoTransition_Image control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected rdoTransition_Image As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' rdoTransition_Caption control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected rdoTransition_Caption As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' rdoTransition_Freetext control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected rdoTransition_Freetext As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' rdoEasing control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected rdoEasing As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' cboMaxSlides control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected cboMaxSlides As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' cboChooseSlides control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected cboChooseSlides As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' chkDoAutoPlay control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected chkDoAutoPlay As Global.System.Web.UI.WebControls.CheckBox

	''' <summary>
	''' cboAutoPlay control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected cboAutoPlay As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' cboLoopPlay control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected cboLoopPlay As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' chkVisibility control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected chkVisibility As Global.System.Web.UI.WebControls.CheckBoxList

	''' <summary>
	''' cboArrowKey control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected cboArrowKey As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' cboMouseOver control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected cboMouseOver As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' backgroundColor control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected backgroundColor As Global.RenteRen.UltraPhotoGallery.ucColorPicker

	''' <summary>
	''' textColor control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected textColor As Global.RenteRen.UltraPhotoGallery.ucColorPicker

	''' <summary>
	''' captionTitleColor control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected captionTitleColor As Global.RenteRen.UltraPhotoGallery.ucColorPicker

	''' <summary>
	''' cboTextSize control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected cboTextSize As Global.System.Web.UI.WebControls.DropDownList

	''' <summary>
	''' btnSave control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button

	''' <summary>
	''' btnCancel control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
End Class
