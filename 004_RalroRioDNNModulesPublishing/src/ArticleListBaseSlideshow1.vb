' Base behaviour for article-list controls that render their articles as a slideshow. On Init,
' ReadSlideshowSettings copies the module's settings into public option fields, with defaults
' where a key is absent. LoadSlideshowArticles then uses the slide type read there and, in
' "Multiple" mode, replaces Articles with the articles of several tabs. On PreRender the client
' scripts are registered once per page, and GetShowCaseCallScript turns the option fields into the
' awShowcase start-up call. Settings must therefore be read before articles are loaded and before
' PreRender. GetArticleImage gives templates resized image URLs for the loaded articles.
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports RalroRio.DNN.Modules.Publishing.Admin
Imports DotNetNuke.Services.Log.EventLog
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports RalroRio.DNN.Modules.Publishing.DAL

''' <summary>
''' Derived controls inherit the article loading of ArticleListBase and only add slideshow options
''' and scripts on top of it.
''' </summary>
Public MustInherit Class ArticleListBaseSlideshow1
	Inherits ArticleListBase

#Region "memberVars"

#Region "Controls"
	''' <summary>
	''' These protected fields are bound to controls with the same ID in the derived control's
	''' markup. If the markup has no such control they stay Nothing, and the thumbnail position and
	''' direction defaults are kept.
	''' </summary>
	Protected WithEvents LitThumbnailsPosition As Literal
	Protected WithEvents LitThumbnailsDirection As Literal
#End Region

#Region "SlideShowSettingKeys"
	''' <summary>
	''' All keys here except SlideType and SlideMultipleSlides are looked up directly in Settings.
	''' Those two go through GetSettingKey in ReadSlideshowSettings.
	''' </summary>
	Public Const ContentWidthKey As String = "ContentWidth"
	Public Const SlideDesignTemplateKey As String = "SlideDesignTemplate"
	Public Const ContentHeightKey As String = "ContentHeight"
	Public Const FitToParentKey As String = "FitToParent"
	Public Const AutoPlayKey As String = "AutoPlay"
	Public Const IntervalKey As String = "Interval"
	Public Const ContinuousKey As String = "Continuous"
	Public Const LoadingKey As String = "Loading"
	Public Const ToolTipWidthKey As String = "ToolTipWidth"
	Public Const ToolTipIconWidthKey As String = "ToolTipIconWidth"
	Public Const ToolTipIconHeightKey As String = "ToolTipIconHeight"
	Public Const ToolTipOffSetXKey As String = "ToolTipOffSetX"
	Public Const ToolTipOffSetYKey As String = "ToolTipOffSetY"
	Public Const ArrowsKey As String = "Arrows"
	Public Const ButtonsKey As String = "Buttons"
	Public Const BtnNumbersKey As String = "BtnNumbers"
	Public Const KeyBordKeysKey As String = "KeyBordKeys"
	Public Const MouseTraceKey As String = "MouseTrace"
	Public Const PauseOnOverKey As String = "PauseOnOver"
	Public Const StopOnClickKey As String = "StopOnClick"
	Public Const TransitionKey As String = "Transition"
	Public Const TransitionDelayKey As String = "TransitionDelay"
	Public Const TransitionSpeedKey As String = "TransitionSpeed"
	Public Const ShowCaptionKey As String = "ShowCaption"
	Public Const ThumbnailsKey As String = "Thumbnails"
	Public Const ThumbnailsPositionKey As String = "ThumbnailsPosition-last"
	Public Const ThumbnailsDirectionKey As String = "ThumbnailsDirection"
	Public Const ThumbnailsSlidexKey As String = "ThumbnailsSlidex"
	Public Const DynamicHeightKey As String = "DynamicHeight"
	Public Const SpeedChangeKey As String = "SpeedChange"
	Public Const ViewLineKey As String = "ViewLine"

#End Region

#Region "Default Values"
	''' <summary>
	''' Each option pairs a Shared default with an instance field initialised from it. A default
	''' changed at run time is shared by every instance and applies to controls created afterwards.
	''' </summary>
	Public Shared DefaultContentWidth As Integer = 700
	Public ContentWidth As Integer = DefaultContentWidth
	''' <summary>
	''' Starts equal to ContentWidth and is reset to it whenever the ContentWidth setting is read.
	''' Nothing else in this class changes it.
	''' </summary>
	Public ContentCalculatedWidth As Integer = DefaultContentWidth
	Public Shared DefaultContentHeight As Integer = 470
	Public ContentHeight As Integer = DefaultContentHeight
	Public Shared DefaultFitToParent As Boolean = False
	Public FitToParent As Boolean = DefaultFitToParent
	Public Shared DefaultAutoPlay As Boolean = False
	Public AutoPlay As Boolean = DefaultAutoPlay
	Public Shared DefaultInterval As Integer = 3000
	Public Interval As Integer = DefaultInterval
	Public Shared DefaultContinuous As Boolean = False
	Public Continuous As Boolean = DefaultContinuous
	Public Shared DefaultLoading As Boolean = True
	Public Loading As Boolean = DefaultLoading
	Public Shared DefaultToolTipWidth As Integer = 200
	Public ToolTipWidth As Integer = DefaultToolTipWidth
	Public Shared DefaultToolTipIconWidth As Integer = 32
	Public ToolTipIconWidth As Integer = DefaultToolTipIconWidth
	Public Shared DefaultToolTipIconHeight As Integer = 32
	Public ToolTipIconHeight As Integer = DefaultToolTipIconHeight
	Public Shared DefaultToolTipOffSetX As Integer = 18
	Public ToolTipOffSetX As Integer = DefaultToolTipOffSetX
	Public Shared DefaultToolTipOffSetY As Integer = 0
	Public ToolTipOffSetY As Integer = DefaultToolTipOffSetY
	Public Shared DefaultArrows As Boolean = True
	Public Arrows As Boolean = DefaultArrows
	Public Shared DefaultButtons As Boolean = False
	Public Buttons As Boolean = DefaultButtons
	Public Shared DefaultBtnNumbers As Boolean = False
	Public BtnNumbers As Boolean = DefaultBtnNumbers
	Public Shared DefaultKeyBordKeys As Boolean = False
	Public KeyBordKeys As Boolean = DefaultKeyBordKeys
	Public Shared DefaultMouseTrace As Boolean = False
	Public MouseTrace As Boolean = DefaultMouseTrace
	Public Shared DefaultPauseOnOver As Boolean = True
	Public PauseOnOver As Boolean = DefaultPauseOnOver
	Public Shared DefaultStopOnClick As Boolean = True
	Public StopOnClick As Boolean = DefaultStopOnClick
	''' <summary>
	''' Transition, ShowCaption, ThumbnailsPosition and ThumbnailsDirection are written into the
	''' start-up script as single-quoted JavaScript strings.
	''' </summary>
	Public Shared DefaultTransition As String = "vslide"
	Public Transition As String = DefaultTransition
	Public Shared DefaultTransitionDelay As Integer = 300
	Public TransitionDelay As Integer = DefaultTransitionDelay
	Public Shared DefaultTransitionSpeed As Integer = 500
	Public TransitionSpeed As Integer = DefaultTransitionSpeed
	Public Shared DefaultShowCaption As String = "onload"
	Public ShowCaption As String = DefaultShowCaption
	Public Shared DefaultThumbnails As Boolean = True
	Public Thumbnails As Boolean = DefaultThumbnails
	Public Shared DefaultThumbnailsPosition As String = "inside-first"
	Public ThumbnailsPosition As String = DefaultThumbnailsPosition
	Public Shared DefaultThumbnailsDirection As String = "vertical"
	Public ThumbnailsDirection As String = DefaultThumbnailsDirection
	Public Shared DefaultThumbnailsSlidex As Integer = 0
	Public ThumbnailsSlidex As Integer = DefaultThumbnailsSlidex
	Public Shared DefaultDynamicHeight As Boolean = False
	Public DynamicHeight As Boolean = DefaultDynamicHeight
	Public Shared DefaultSpeedChange As Boolean = False
	Public SpeedChange As Boolean = DefaultSpeedChange
	Public Shared DefaultViewLine As Boolean = False
	Public ViewLine As Boolean = DefaultViewLine
	''' <summary>
	''' Overwritten by the SlideDesignTemplate setting when that key exists.
	''' </summary>
	Public Const defaultSlideDesignTemplate As String = "Slideshow_Cassiopeia.ascx"
	Public SlideDesignTemplate As String = defaultSlideDesignTemplate
	Public Const ThumbNailWidthKey As String = "ThumbNailWidth"
	Public Shared DefaultThumbNailWidth As Integer = 140
	Public ThumbNailWidth As Integer = DefaultThumbNailWidth
	Public Const ThumbNailHeightKey As String = "ThumbNailHeight"
	Public Shared DefaultThumbNailHeight As Integer = 140
	Public ThumbNailHeight As Integer = DefaultThumbNailHeight
	'Slideshow single or multiple
	Public Shared defaultSlideSlideType As String = "Single"
	'setting key for slide type save setting
	Protected settingSlideType As String = defaultSlideSlideType
	''' <summary>
	''' A comma-separated list of tab ids, used only when settingSlideType is "Multiple". For
	''' example, "57,63" creates two loaders, and the articles of tab 57 come before those of tab
	''' 63.
	''' </summary>
	Protected settingSlideMultipleSlides As String = ""

#End Region

#End Region

	''' <summary>
	''' Sets the slideshow flags for every slide type, but changes Articles only in "Multiple" mode.
	''' In "Single" mode the articles already loaded by the base class stay as they are.
	''' </summary>
	Private Sub LoadSlideshowArticles()
		IsSlideShowTemplate = True
		'added for slideshow settings
		IsSlideShow = True
		' The comparison is case-sensitive, so a stored value of "multiple" is handled like
		' "Single".
		If (settingSlideType = "Multiple") Then
			' In Multiple mode an empty slide list is an error. The exception propagates out of
			' Page_Init.
			If (String.IsNullOrEmpty(settingSlideMultipleSlides)) Then
				Throw New ArgumentException("No slides found")
			End If
			' Each entry goes through Int32.Parse. A blank entry (for example from a trailing
			' comma, "57,") or a non-numeric one throws FormatException.
			Dim slideSources() As String = settingSlideMultipleSlides.Split(","c)
			Dim consolArticles As New List(Of InfoArticle)
			'Load Every slide
			For Each slide As String In slideSources
				' A fresh loader is created for each tab. It gets this module's configuration, so
				' ReadSettings reads the same module settings, while ListTabID points it at the
				' tab being collected.
				Dim loader As New ArticleLoader
				loader.ID = "ArticleList" & ModuleId.ToString
				loader.ListTabID = Int32.Parse(slide)
				loader.ModuleConfiguration = ModuleConfiguration
				loader.ReadSettings()
				Dim strErrMsg As String = ""
				loader.IsSlideShow = True
				loader.LoadArticles(False, strErrMsg)
				' Results are appended in list order. A tab listed twice contributes its articles
				' twice.
				consolArticles.AddRange(loader.Articles)
			Next
			' Replaces whatever Articles held before with the combined list.
			Me.Articles = consolArticles
		End If
	End Sub

	''' <summary>
	''' Each option is overwritten only when its key is present; otherwise the field keeps its
	''' default. Integer.Parse and Boolean.Parse throw FormatException on malformed values, such as
	''' "yes" for a Boolean. That stops reading the remaining keys and aborts Init. Boolean.Parse
	''' accepts "True" or "false" in any letter case.
	''' </summary>
	Private Sub ReadSlideshowSettings()
		' The two slide-type keys are mapped through GetSettingKey, unlike the raw keys used for
		' the display options below.
		If Not Settings(GetSettingKey("SlideType")) Is Nothing Then
			settingSlideType = CType(Settings(GetSettingKey("SlideType")).ToString, String)
		End If
		If Not Settings(GetSettingKey("SlideMultipleSlides")) Is Nothing Then
			settingSlideMultipleSlides = CType(Settings(GetSettingKey("SlideMultipleSlides")).ToString, String)
		End If
		' Setting ContentWidth also resets ContentCalculatedWidth, so the two agree after reading.
		If Not Settings(ContentWidthKey) Is Nothing Then
			ContentWidth = Integer.Parse(Settings(ContentWidthKey).ToString)
			ContentCalculatedWidth = ContentWidth
		End If
		If Not Settings(SlideDesignTemplateKey) Is Nothing Then
			SlideDesignTemplate = CType(Settings(SlideDesignTemplateKey).ToString, String)
		End If
		If Not Settings(ContentHeightKey) Is Nothing Then
			ContentHeight = Integer.Parse(Settings(ContentHeightKey).ToString)
		End If
		If Not Settings(FitToParentKey) Is Nothing Then
			FitToParent = Boolean.Parse(Settings(FitToParentKey).ToString)
		End If
		If Not Settings(AutoPlayKey) Is Nothing Then
			AutoPlay = Boolean.Parse(Settings(AutoPlayKey).ToString)
		End If
		If Not Settings(IntervalKey) Is Nothing Then
			Interval = Integer.Parse(Settings(IntervalKey).ToString)
		End If
		If Not Settings(ContinuousKey) Is Nothing Then
			Continuous = Boolean.Parse(Settings(ContinuousKey).ToString)
		End If
		If Not Settings(LoadingKey) Is Nothing Then
			Loading = Boolean.Parse(Settings(LoadingKey).ToString)
		End If
		If Not Settings(ToolTipWidthKey) Is Nothing Then
			ToolTipWidth = Integer.Parse(Settings(ToolTipWidthKey).ToString)
		End If
		If Not Settings(ToolTipIconWidthKey) Is Nothing Then
			ToolTipIconWidth = Integer.Parse(Settings(ToolTipIconWidthKey).ToString)
		End If
		If Not Settings(ToolTipIconHeightKey) Is Nothing Then
			ToolTipIconHeight = Integer.Parse(Settings(ToolTipIconHeightKey).ToString)
		End If
		If Not Settings(ToolTipOffSetXKey) Is Nothing Then
			ToolTipOffSetX = Integer.Parse(Settings(ToolTipOffSetXKey).ToString)
		End If
		If Not Settings(ToolTipOffSetYKey) Is Nothing Then
			ToolTipOffSetY = Integer.Parse(Settings(ToolTipOffSetYKey).ToString)
		End If
		If Not Settings(ArrowsKey) Is Nothing Then
			Arrows = Boolean.Parse(Settings(ArrowsKey).ToString)
		End If
		If Not Settings(ButtonsKey) Is Nothing Then
			Buttons = Boolean.Parse(Settings(ButtonsKey).ToString)
		End If
		If Not Settings(BtnNumbersKey) Is Nothing Then
			BtnNumbers = Boolean.Parse(Settings(BtnNumbersKey).ToString)
		End If
		If Not Settings(KeyBordKeysKey) Is Nothing Then
			KeyBordKeys = Boolean.Parse(Settings(KeyBordKeysKey).ToString)
		End If
		If Not Settings(MouseTraceKey) Is Nothing Then
			MouseTrace = Boolean.Parse(Settings(MouseTraceKey).ToString)
		End If
		If Not Settings(PauseOnOverKey) Is Nothing Then
			PauseOnOver = Boolean.Parse(Settings(PauseOnOverKey).ToString)
		End If
		If Not Settings(StopOnClickKey) Is Nothing Then
			StopOnClick = Boolean.Parse(Settings(StopOnClickKey).ToString)
		End If
		If Not Settings(TransitionKey) Is Nothing Then
			Transition = CType(Settings(TransitionKey).ToString, String)
		End If
		If Not Settings(TransitionDelayKey) Is Nothing Then
			TransitionDelay = Integer.Parse(Settings(TransitionDelayKey).ToString)
		End If
		If Not Settings(TransitionSpeedKey) Is Nothing Then
			TransitionSpeed = Integer.Parse(Settings(TransitionSpeedKey).ToString)
		End If
		If Not Settings(ShowCaptionKey) Is Nothing Then
			ShowCaption = CType(Settings(ShowCaptionKey).ToString, String)
		End If
		' Thumbnail position and direction come from the Text of the template's literals, not from
		' Settings, so each template fixes them in its markup. An empty literal produces an empty
		' quoted string in the script.
		If Not LitThumbnailsPosition Is Nothing Then
			ThumbnailsPosition = LitThumbnailsPosition.Text
		End If
		If Not LitThumbnailsDirection Is Nothing Then
			ThumbnailsDirection = LitThumbnailsDirection.Text
		End If
		If Not Settings(DynamicHeightKey) Is Nothing Then
			DynamicHeight = Boolean.Parse(Settings(DynamicHeightKey).ToString)
		End If
		If Not Settings(SpeedChangeKey) Is Nothing Then
			SpeedChange = Boolean.Parse(Settings(SpeedChangeKey).ToString)
		End If
		If Not Settings(ViewLineKey) Is Nothing Then
			ViewLine = Boolean.Parse(Settings(ViewLineKey).ToString)
		End If
		If Not Settings(ThumbNailWidthKey) Is Nothing Then
			ThumbNailWidth = Integer.Parse(Settings(ThumbNailWidthKey).ToString)
		End If
		If Not Settings(ThumbNailHeightKey) Is Nothing Then
			ThumbNailHeight = Integer.Parse(Settings(ThumbNailHeightKey).ToString)
		End If
	End Sub

	''' <summary>
	''' Builds a URL to the image resize handler for Articles(articleIndex). The index must be
	''' within Articles, or the list indexer throws. The file name is URL-encoded, and the
	''' separators are written as "&amp;amp;" so the result can go straight into an HTML attribute.
	''' For example, width 140, height 100 and PortalId 0 end in
	''' "&amp;amp;height=100&amp;amp;width=140&amp;amp;portalID=0". ResolveUrl turns the leading ~
	''' into the application path.
	''' </summary>
	Public Function GetArticleImage(ByVal articleIndex As Integer, ByVal width As Integer, ByVal height As Integer) As String
		Dim imgURL As String = ""
		imgURL = ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & HttpUtility.UrlEncode(Articles(articleIndex).ImageFile) & "&amp;height=" & height.ToString & "&amp;width=" & width.ToString & "&amp;portalID=" & PortalId)
		Return imgURL
	End Function


	''' <summary>
	''' Builds the awShowcase options for the element with id "showcase". Boolean.ToString gives
	''' "True" or "False", so ToLower is needed to produce the JavaScript literals true and
	''' false. String options are wrapped in single quotes. The last option has no trailing
	''' comma. It uses CalviVex.jQ, which exists only after the no-conflict blocks registered in
	''' PreRender.
	''' </summary>
	Public Function GetShowCaseCallScript() As String
		' The script is concatenated from the current field values, so it reflects whatever
		' ReadSlideshowSettings set. With defaults it starts with "content_width: 700," and
		' "content_height: 470,". The tabs are only whitespace inside the object literal.
		Dim script As String = ""
		script += "<script type=""text/javascript"">"
		script += "CalviVex.jQ(document).ready(function()"
		script += "{"
		script += "CalviVex.jQ(""#showcase"").awShowcase("
		script += "{"
		script += "content_width:			" + ContentWidth.ToString + ","
		script += "content_height:			" + ContentHeight.ToString + ","
		' FitToParent False becomes "False" and then "false" after ToLower.
		script += "fit_to_parent:			" + FitToParent.ToString.ToLower + ","
		script += "auto:			" + AutoPlay.ToString.ToLower + ","
		script += "interval:			" + Interval.ToString + ","
		script += "continuous:			" + Continuous.ToString.ToLower + ","
		script += "loading:			" + Loading.ToString.ToLower + ","
		script += "tooltip_width:			" + ToolTipWidth.ToString + ","
		script += "tooltip_icon_width:			" + ToolTipIconWidth.ToString + ","
		script += "tooltip_icon_height:			" + ToolTipIconHeight.ToString + ","
		script += "tooltip_offsetx:			" + ToolTipOffSetX.ToString + ","
		script += "tooltip_offsety:			" + ToolTipOffSetY.ToString + ","
		script += "arrows:			" + Arrows.ToString.ToLower + ","
		script += "buttons:			" + Buttons.ToString.ToLower + ","
		script += "btn_numbers:			" + BtnNumbers.ToString.ToLower + ","
		script += "keybord_keys:			" + KeyBordKeys.ToString.ToLower + ","
		script += "mousetrace:			" + MouseTrace.ToString.ToLower + ","
		script += "pauseonover:			" + PauseOnOver.ToString.ToLower + ","
		script += "stoponclick:			" + StopOnClick.ToString.ToLower + ","
		' Quoted string values are inserted as they are, so their text goes into the literal
		' unchanged.
		script += "transition:			'" + Transition.ToString + "',"
		script += "transition_delay:			" + TransitionDelay.ToString + ","
		script += "transition_speed:			" + TransitionSpeed.ToString + ","
		script += "show_caption:			'" + ShowCaption.ToString + "',"
		script += "thumbnails:			" + Thumbnails.ToString.ToLower + ","
		script += "thumbnails_position:			'" + ThumbnailsPosition.ToString + "',"
		script += "thumbnails_direction:			'" + ThumbnailsDirection.ToString + "',"
		script += "thumbnails_slidex:			" + ThumbnailsSlidex.ToString + ","
		script += "dynamic_height:			" + DynamicHeight.ToString.ToLower + ","
		script += "speed_change:			" + SpeedChange.ToString.ToLower + ","
		script += "viewline:			" + ViewLine.ToString.ToLower
		script += "});"
		script += "});"
		script += "</script>"
		Return script
	End Function

	''' <summary>
	''' The order matters: settingSlideType and settingSlideMultipleSlides must be read before
	''' LoadSlideshowArticles looks at them. Both run in Init, well before PreRender builds the
	''' script from the fields.
	''' </summary>
	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		ReadSlideshowSettings()
		LoadSlideshowArticles()
	End Sub

	Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
		' All registration is gated on the first block's key under GetType(Page). A second
		' slideshow instance on the same page registers nothing, so only the first instance's
		' options reach the ShowCaseCall script. That script always targets the element with id
		' "showcase".
		If Not Page.ClientScript.IsClientScriptBlockRegistered("jQueryNoConflictCalviVex1") Then
			' Saves the page's existing jQuery, if any, before the bundled copy loads and
			' overwrites the global jQuery.
			Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jQueryNoConflictCalviVex1", "var tempCalviVex = {}; if(typeof jQuery != 'undefined'){tempCalviVex.jQ=jQuery;}", True)
			' Blocks and includes registered through ClientScriptManager render in registration
			' order. The saving block therefore comes first, then the bundled jQuery and its
			' plugins, and then the block that swaps them.
			Page.ClientScript.RegisterClientScriptInclude("jqueryCalviVex", ResolveUrl("~/DesktopModules/Ralroriopublish/Resources/scripts/jquery-1.5.1.min.js"))
			Page.ClientScript.RegisterClientScriptInclude("jqueryscrollCalviVex", ResolveUrl("~/DesktopModules/Ralroriopublish/Resources/scripts/jquery.scrollable.js"))
			Page.ClientScript.RegisterClientScriptInclude("modalCalviVex", ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/scripts/modal.js"))
			Page.ClientScript.RegisterClientScriptInclude("imageResize", ResolveUrl(Common.PathToResources + "scripts/slideshow/imageResize.js"))
			Page.ClientScript.RegisterClientScriptInclude("ShowCase", ResolveUrl(Common.PathToResources + "scripts/slideshow/slideshow_ShowCase.js"))
			' Runs after the bundled jQuery and its plugins are loaded. noConflict(true) moves
			' the bundled copy, with the plugins attached, into CalviVex.jQ, and then the
			' page's own jQuery is put back. When the page had no jQuery, the global jQuery
			' and CalviVex.jQ both end up as the bundled copy.
			Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jQueryNoConflictCalviVex2", "if(typeof tempCalviVex.jQ == 'undefined'){tempCalviVex.jQ=jQuery.noConflict();} var CalviVex = {}; CalviVex.jQ =jQuery.noConflict(true); jQuery = tempCalviVex.jQ;", True)
			' addScriptTags is False because GetShowCaseCallScript already wraps its code in
			' script tags. Registered after the swap block, the call finds CalviVex.jQ already
			' defined.
			If Not Page.ClientScript.IsClientScriptBlockRegistered("ShowCaseCall") Then
				Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "ShowCaseCall", GetShowCaseCallScript, False)
			End If
		End If
		If Not Page.IsPostBack Then
			Try
			Catch exc As Exception
				' Reports the exception through the DNN module load exception handler with the
				' message given here.
				ProcessModuleLoadException("Error Loading the Article List:", Me, exc, True)
			End Try
		End If
	End Sub


End Class
