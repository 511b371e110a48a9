' Provides a settings screen for the HTML slideshow and stores each choice as a module setting. On
' the first load, `Page_Load` reads the stored values into the controls. It calls the
' slideshow-mode handler directly, which shows the image or free-text panel and fills the
' transition and template lists from folders under the module's HtmlSlide directory. The save
' button writes every control back under the same keys, so load and save must keep the same key
' names and value formats. All reads and writes go through the private `ModuleUserSetting`
' property, which picks a per-user key in personal gallery mode.
Imports System.IO
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services

Public MustInherit Class HtmlslideAppearance
	Inherits UPGControlBase

#Region "ModuleSetting in either user or gallery scope"
	''' <summary>
	''' Shadows the base setting property so every read and write in this class gets the
	''' personal-gallery rule. In that mode the user id is appended to the key, giving each user
	''' their own copy. For example, "Htmlslide_Easing" for user 42 becomes "Htmlslide_Easing42". In
	''' other modes the key is used as given and is shared by the whole gallery.
	''' </summary>
	Private Property ModuleUserSetting(ByVal key As String) As String
		Get
			If GalleryMode = RunMode.PersonalGallery Then
				Return MyBase.ModuleUserSetting(key & UserId.ToString)
			Else
				Return MyBase.ModuleUserSetting(key)
			End If
		End Get
		Set(ByVal Value As String)
			If GalleryMode = RunMode.PersonalGallery Then
				MyBase.ModuleUserSetting(key & UserId.ToString) = Value
			Else
				MyBase.ModuleUserSetting(key) = Value
			End If
		End Set
	End Property
#End Region

#Region "Event Handlers"

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
           Try
               If Not Page.IsPostBack Then
                   ' The mode is selected before the handler is called by hand. The handler reads
                   ' the selected mode to decide which transition folders and template folder to
                   ' list. Its sender and event arguments are not used, so passing Nothing is
                   ' enough.
                   MakeSelection(rdoSlideshow_Mode, ModuleUserSetting("Htmlslide_Transition_SlideshowMode"))
                   LocalizeDropDownList(Me.rdoSlideshow_Mode)
                   rdoSlideshow_Mode_SelectedIndexChanged(Nothing, Nothing)

                   ' These selections come after the handler call, so the transition lists already
                   ' hold their file names when the stored values are applied.
                   MakeSelection(rdoTransition_Image, ModuleUserSetting("Htmlslide_Transition_Image"))
                   MakeSelection(rdoTransition_Caption, ModuleUserSetting("Htmlslide_Transition_Caption"))
                   MakeSelection(rdoTransition_Freetext, ModuleUserSetting("Htmlslide_Transition_Freetext"))
                   MakeSelection(rdoEasing, ModuleUserSetting("Htmlslide_Easing"))

                   MakeSelection(cboMaxSlides, ModuleUserSetting("Htmlslide_Transition_MaxSlides"))
                   LocalizeDropDownList(Me.cboMaxSlides)
                   MakeSelection(cboChooseSlides, ModuleUserSetting("Htmlslide_Transition_ChooseSlides"))

                   ' The flag is stored as the text of a Boolean, so only the exact string "True"
                   ' ticks the box; empty or missing values leave it unticked.
                   chkDoAutoPlay.Checked = (ModuleUserSetting("Htmlslide_Transition_DoAutoPlay") = "True")
                   MakeSelection(cboAutoPlay, ModuleUserSetting("Htmlslide_Transition_AutoPlay"))
                   MakeSelection(cboLoopPlay, ModuleUserSetting("Htmlslide_Transition_LoopPlay"))


                   ' Visibility is stored as a comma-separated list of item values. Each stored
                   ' value ticks the matching checkbox item, and values with no matching item are
                   ' ignored. An empty setting leaves every box as the markup set it.
                   Dim strVisibility As String = ModuleUserSetting("Htmlslide_Transition_Visibility")
                   If strVisibility <> "" Then
                       Dim strArr As String() = strVisibility.Split(",")

                       For i As Integer = 0 To strArr.Length - 1
                           Dim defaultListItem = Me.chkVisibility.Items.FindByValue(strArr(i))
                           If Not defaultListItem Is Nothing Then
                               defaultListItem.Selected = True
                           End If
                       Next
                   End If
               End If
               ' These steps sit outside the IsPostBack check, so they run on every request,
               ' including postbacks.
               LocalizeDropDownList(Me.chkVisibility)
               MakeSelection(cboArrowKey, ModuleUserSetting("Htmlslide_Transition_ArrowKey"))
               LocalizeDropDownList(Me.cboArrowKey)
               MakeSelection(cboMouseOver, ModuleUserSetting("Htmlslide_Transition_MouseOver"))
               LocalizeDropDownList(Me.cboMouseOver)


               backgroundColor.Color = ModuleUserSetting("Htmlslide_Transition_BgColor")
               textColor.Color = ModuleUserSetting("Htmlslide_Transition_TextColor")
               captionTitleColor.Color = ModuleUserSetting("Htmlslide_Transition_CaptionTitleColor")

               MakeSelection(cboTextSize, ModuleUserSetting("Htmlslide_Transition_TextSize"))
           Catch ex As Exception
               ProcessModuleLoadException(Me, ex)
           End Try

       End Sub

       ''' <summary>
       ''' Saves every control under the key that `Page_Load` reads it from, so a renamed key here
       ''' must be renamed there too.
       ''' </summary>
       Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
           ModuleUserSetting("Htmlslide_Template") = rdoTemplate.SelectedValue
           ModuleUserSetting("Htmlslide_Transition_SlideshowMode") = rdoSlideshow_Mode.SelectedValue
           ' Only the transition list of the visible panel is saved. The other mode's stored
           ' transition keeps its old value, so switching mode back later restores it.
           If pnlImageSlideshow.Visible Then
               ModuleUserSetting("Htmlslide_Transition_Image") = rdoTransition_Image.SelectedValue
               ModuleUserSetting("Htmlslide_Transition_Caption") = rdoTransition_Caption.SelectedValue
           Else
               ModuleUserSetting("Htmlslide_Transition_Freetext") = rdoTransition_Freetext.SelectedValue
           End If
           ModuleUserSetting("Htmlslide_Easing") = rdoEasing.SelectedValue

           ModuleUserSetting("Htmlslide_Transition_MaxSlides") = cboMaxSlides.SelectedValue
           ModuleUserSetting("Htmlslide_Transition_ChooseSlides") = cboChooseSlides.SelectedValue

           ' `Boolean.ToString` yields "True" or "False", which matches the comparison used when
           ' the checkbox is loaded.
           ModuleUserSetting("Htmlslide_Transition_DoAutoPlay") = chkDoAutoPlay.Checked.ToString
           ModuleUserSetting("Htmlslide_Transition_AutoPlay") = cboAutoPlay.SelectedValue
           ModuleUserSetting("Htmlslide_Transition_AutoPlay") = cboAutoPlay.SelectedValue
           ModuleUserSetting("Htmlslide_Transition_LoopPlay") = cboLoopPlay.SelectedValue
           ' Builds the same comma-separated form that `Page_Load` splits. The comma is added only
           ' before the second and later values, so two ticked items give "a,b" and none gives an
           ' empty string.
           Dim strVisibility As String = ""
           For i As Integer = 0 To Me.chkVisibility.Items.Count - 1
               If Me.chkVisibility.Items(i).Selected Then
                   If strVisibility <> "" Then strVisibility &= ","
                   strVisibility &= Me.chkVisibility.Items(i).Value
               End If
           Next
           ModuleUserSetting("Htmlslide_Transition_Visibility") = strVisibility

           ModuleUserSetting("Htmlslide_Transition_ArrowKey") = cboArrowKey.SelectedValue
           ModuleUserSetting("Htmlslide_Transition_MouseOver") = cboMouseOver.SelectedValue

           ModuleUserSetting("Htmlslide_Transition_BgColor") = backgroundColor.Color
           ModuleUserSetting("Htmlslide_Transition_TextColor") = textColor.Color
           ModuleUserSetting("Htmlslide_Transition_CaptionTitleColor") = captionTitleColor.Color

           ModuleUserSetting("Htmlslide_Transition_TextSize") = cboTextSize.SelectedValue

           SimpleReturn()
       End Sub

       ''' <summary>
       ''' Runs both when the user changes the mode and when `Page_Load` calls it directly. The
       ''' value "Image" selects image mode, and any other value is treated as free-text mode.
       ''' </summary>
       Private Sub rdoSlideshow_Mode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoSlideshow_Mode.SelectedIndexChanged

           If rdoSlideshow_Mode.SelectedValue = "Image" Then
               pnlImageSlideshow.Visible = True
               pnlFreetextSlideshow.Visible = False
               ' The lists are filled once and only while they are empty, so repeated calls add no
               ' duplicates. Each item's text is a .js file name without its extension. The guard
               ' tests only the image list, but the caption list is filled inside the same block.
               If rdoTransition_Image.Items.Count < 1 Then
                   Dim aryFiles As String() = Directory.GetFiles(Server.MapPath(ModulePath & "HtmlSlide/transitions/caption/"), "*.js")
                   For i As Integer = 0 To aryFiles.Length - 1
                       rdoTransition_Caption.Items.Add(Path.GetFileNameWithoutExtension(aryFiles(i)))
                   Next
                   aryFiles = Directory.GetFiles(Server.MapPath(ModulePath & "HtmlSlide/transitions/image/"), "*.js")
                   For i As Integer = 0 To aryFiles.Length - 1
                       rdoTransition_Image.Items.Add(Path.GetFileNameWithoutExtension(aryFiles(i)))
                   Next
               End If
           Else
               pnlImageSlideshow.Visible = False
               pnlFreetextSlideshow.Visible = True
               If rdoTransition_Freetext.Items.Count < 1 Then
                   Dim aryFiles As String() = Directory.GetFiles(Server.MapPath(ModulePath & "HtmlSlide/transitions/freetext/"), "*.js")
                   For i As Integer = 0 To aryFiles.Length - 1
                       rdoTransition_Freetext.Items.Add(Path.GetFileNameWithoutExtension(aryFiles(i)))
                   Next
               End If
           End If
           ' The template list is rebuilt on every call, because the template folder depends on
           ' the selected mode. One item is created per subfolder of templates/<mode>/.
           rdoTemplate.Items.Clear()
           Dim aryDirs As String() = Directory.GetDirectories(Server.MapPath(ModulePath & "HtmlSlide/templates/" & rdoSlideshow_Mode.SelectedValue & "/"))
           For i As Integer = 0 To aryDirs.Length - 1
               Dim template As String = Path.GetFileName(aryDirs(i))
               rdoTemplate.Items.Add(template)
               ' The item's title attribute holds an img tag pointing at screenshot.jpg inside
               ' that template's folder, giving each choice a preview picture.
               rdoTemplate.Items(rdoTemplate.Items.Count - 1).Attributes.Add("title", "<img src='" & ModulePath & "HtmlSlide/templates/" & rdoSlideshow_Mode.SelectedValue & "/" & template & "/screenshot.jpg' />")
           Next

           ' Reapplies the stored template after the rebuild. If no item matches the stored name,
           ' the first template is chosen, so a template is always selected whenever at least one
           ' exists.
           MakeSelection(rdoTemplate, ModuleUserSetting("Htmlslide_Template"))
           If rdoTemplate.SelectedIndex = -1 Then
               rdoTemplate.SelectedIndex = 0
           End If
       End Sub


       Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
           SimpleReturn()
       End Sub

#End Region

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

End Class
