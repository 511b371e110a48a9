' Turns a list of articles into a jQuery tabs slideshow inside a DotNetNuke module. Page_Init
' reads the module settings into the protected setting fields and copies the size and colour
' values into the public properties. For the "Multiple" slide type, it also merges the articles of
' several tabs into Articles. Page_Load then writes the tab anchors and the next/previous and
' play/pause markup into placeholder elements, found in the control itself or in the repeater's
' first or last item. PreRender loads a private jQuery copy under PFPu.jQ and registers the
' per-module startup script. That script targets the ModuleId-suffixed classes and ids written
' during Load, so markup and script names must change together.
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services
Imports System.Web.UI

''' -----------------------------------------------------------------------------
''' <summary>
''' The ArticleList class is an ascx (usercontrol) that is used to list different types of articles 
''' </summary>
''' -----------------------------------------------------------------------------
Public MustInherit Class ArticleListBaseSlideshow
    Inherits ArticleListBase

    ''' <summary>
    ''' Its underlying values 0, 1 and 2 are the integers Page_Load compares settingSlideThumbnails
    ''' against: 0 gives numbered tabs, 1 gives image or title tabs, and any other value leaves each
    ''' tab anchor empty.
    ''' </summary>
    Public Enum SlideThumbnails
        Numbers
        Thumbnails
        None
    End Enum

#Region "Variables"

    ''' <summary>
    ''' The transition names on offer. The first entry is the default transition, so it must stay
    ''' declared above defaultSlideTransition, because shared initializers run in declaration order.
    ''' </summary>
    Public Shared ReadOnly Transitions() As String = New String() {"linear", "swing", "easeInQuad", _
                                                                   "easeOutQuad", "easeInOutQuad", "easeInCubic", _
                                                                   "easeOutCubic", "easeInOutCubic", "easeInQuart", _
                                                                   "easeOutQuart", "easeInOutQuart", "easeInQuint", _
                                                                   "easeOutQuint", "easeInOutQuint", "easeInSine", _
                                                                   "easeOutSine", "easeInOutSine", "easeInExpo", _
                                                                   "easeOutExpo", "easeInOutExpo", "easeInCirc", _
                                                                   "easeOutCirc", "easeInOutCirc", "easeInElastic", _
                                                                   "easeOutElastic", "easeInOutElastic", "easeInBack", _
                                                                   "easeOutBack", "easeInOutBack", "easeInBounce", _
                                                                   "easeOutBounce", "easeInOutBounce"}
    ''' <summary>
    ''' Orientation choices. Element 0 ("up") seeds defaultSlideTransitionOrientation, so reordering
    ''' changes the default.
    ''' </summary>
    Public Shared ReadOnly TransitionOriantations() As String = New String() {"up", "down", "left", "right"}
    ''' <summary>
    ''' Browser events allowed as the tab switch. Element 0 ("click") is the default and is written
    ''' directly into the tabs call as its event option.
    ''' </summary>
    Public Shared ReadOnly SlideSwitches() As String = New String() {"click", "mouseover", "dblclick"}

    Private _SlideshowWidth As Integer
    Private _SlideshowHeight As Integer
    Private _ScrollableWidth As Integer
    Private _BackgroundColor As String

    Private _BorderWidth As Integer

    ''' <summary>
    ''' Each instance field is seeded from the matching shared default when the control is
    ''' constructed, and ReadSlideshowSettings overwrites only the ones that have a stored module
    ''' setting.
    ''' </summary>
    Protected settingSlideOverallWidth As Integer = defaultSlideOverallWidth
    Protected settingSlideOverallHeight As Integer = defaultSlideOverallHeight
    Protected settingSlideType As String = defaultSlideSlideType
    Protected settingSlideMultipleSlides As String = ""
    Protected settingSlideThumbnails As Integer = defaultSlideThumbnails
    Protected settingSlideThumbnailWidth As Integer = defaultSlideThumbnailWidth
    Protected settingSlideThumbnailHeight As Integer = defaultSlideThumbnailHeight
    Protected settingSlideBorderWidth As Integer = defaultSlideBorderWidth
    Protected settingSlideBackgroundColor As String = defaultSlideBackgroundColor
    Protected settingSlideHoldTime As Integer = defaultSlideHoldTime
    Protected settingSlideTransitionTime As Integer = defaultSlideTransitionTime
    Protected settingSlideStartAutomatically As Boolean = defaultSlideStartAutomatically
    Protected settingSlideStopOnMouseover As Boolean = defaultSlideStopOnMouseover
    Protected settingSlideLoopOnceOnly As Boolean = defaultSlideLoopOnceOnly
    Protected settingSlideNumbersCssClass As String = defaultSlideNumbersCssClass
    Protected settingSlideIncludePlayPause As Boolean = defaultSlideIncludePlayPause
    Protected settingSlideIncludeNextPrev As Boolean = defaultSlideIncludeNextPrev
    Protected settingSlidePreviousButton As String = defaultSlidePreviousButton
    Protected settingSlideNextButton As String = defaultSlideNextButton
    Protected settingSlideDesignTemplate As String = defaultSlideDesignTemplate
    Protected settingSlideTransitionEffect As String = defaultSlideTransitionEffect
    Protected settingSlideTransition As String = defaultSlideTransition
    Protected settingSlideTransitionOrientation As String = defaultSlideTransitionOrientation
    Protected settingSlideSwitch As String = defaultSlideSwitch
    Protected settingSlidePlayButton As String = defaultSlidePlayButton
    Protected settingSlidePauseButton As String = defaultSlidePauseButton
    Protected settingsSlideKeyboardKeys As Boolean = defaultSlideKeyboardKeys
    Protected settingsSlidePauseOnOver As Boolean = defaultSlidePauseOnOver
    Protected settingsSlideStopOnClick As Boolean = defaultSlideStopOnClick
    Protected settingSlideCaption As String = defaultSlideCaption
    Protected settingSlideUseThumbNails As Boolean = defaultSlideUseThumbNails
    Protected settingSlideUseNumbers As Boolean = defaultSlideUseNumbers
    Protected settingSlideThumbNailPosition As String = defaultSlideThumbNailPosition
    Protected settingSlideThumbNailDirection As String = defaultSlideThumbNailDirection
    Protected settingSlideThumbnailSlidex As String = defaultSlideThumbnailSlidex


    ''' <summary>
    ''' Public Shared and writable, so a change here is seen by every control constructed afterwards
    ''' in the same application.
    ''' </summary>
    Public Shared defaultSlideOverallWidth As Integer = 250
    Public Shared defaultSlideOverallHeight As Integer = 150
    Public Shared defaultSlideSlideType As String = "Single"
    Public Shared defaultSlideThumbnails As Integer = 0
    Public Shared defaultSlideThumbnailWidth As Integer = 35
    Public Shared defaultSlideThumbnailHeight As Integer = 20
    Public Shared defaultSlideBorderWidth As Integer = 1
    Public Shared defaultSlideBackgroundColor As String = "#FFFFFF"
    Public Shared defaultSlideHoldTime As Integer = 3000
    Public Shared defaultSlideTransitionTime As Integer = 200
    Public Shared defaultSlideStartAutomatically As Boolean = False
    Public Shared defaultSlideStopOnMouseover As Boolean = True
    Public Shared defaultSlideLoopOnceOnly As Boolean = False
    Public Shared defaultSlideNumbersCssClass As String = "pf_slide_numbers"
    Public Shared defaultSlideIncludePlayPause As Boolean = False
    Public Shared defaultSlideIncludeNextPrev As Boolean = False
    ''' <summary>
    ''' Built once when the class is first used, by concatenating Common.PathToResources with a
    ''' relative image path. These values are later passed through ResolveUrl before being written
    ''' out.
    ''' </summary>
    Public Shared defaultSlidePreviousButton As String = Common.PathToResources + "images/skip_backward.gif"
    Public Shared defaultSlideNextButton As String = Common.PathToResources + "images/skip_forward.gif"
    Public Shared defaultSlideDesignTemplate As String = "Slideshow.ascx"
    Public Shared defaultSlideTransitionEffect As String = "fade"
    ''' <summary>
    ''' Taken from the arrays above, e.g. Transitions(0) gives "linear". This works only because
    ''' those arrays are initialized earlier in the type.
    ''' </summary>
    Public Shared defaultSlideTransition As String = ArticleListBaseSlideshow.Transitions(0)
    Public Shared defaultSlideTransitionOrientation As String = ArticleListBaseSlideshow.TransitionOriantations(0)
    Public Shared defaultSlideSwitch As String = ArticleListBaseSlideshow.SlideSwitches(0)
    Public Shared defaultSlidePlayButton As String = Common.PathToResources + "images/play.gif"
    Public Shared defaultSlidePauseButton As String = Common.PathToResources + "images/pause.gif"
    Public Shared defaultSlideKeyboardKeys As Boolean = False
    Public Shared defaultSlidePauseOnOver As Boolean = True
    Public Shared defaultSlideStopOnClick As Boolean = True
    Public Shared defaultSlideUseThumbNails As Boolean = True
    Public Shared defaultSlideUseNumbers As Boolean = True
    Public Shared defaultSlideCaption As String = "onload"
    Public Shared defaultSlideThumbNailPosition As String = "outsidelast"
    Public Shared defaultSlideThumbNailDirection As String = "vertical"
    Public Shared defaultSlideThumbnailSlidex As String = "one"

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Set from settingSlideOverallWidth in Page_Init. Page_Load multiplies it by the article count
    ''' to get ScrollableWidth.
    ''' </summary>
    Public Property SlideshowWidth() As Integer
        Get
            Return Me._SlideshowWidth
        End Get
        Set(ByVal Value As Integer)
            Me._SlideshowWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Set from settingSlideOverallHeight in Page_Init, after the settings have been read.
    ''' </summary>
    Public Property SlideshowHeight() As Integer
        Get
            Return Me._SlideshowHeight
        End Get
        Set(ByVal Value As Integer)
            Me._SlideshowHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 unless Page_Load finds at least one loaded article. Otherwise it holds
    ''' (ArticlesLoaded + 2) * SlideshowWidth.
    ''' </summary>
    Public Property ScrollableWidth() As Integer
        Get
            Return Me._ScrollableWidth
        End Get
        Set(ByVal Value As Integer)
            Me._ScrollableWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied from settingSlideBackgroundColor in Page_Init. The default is "#FFFFFF".
    ''' </summary>
    Public Property BackgroundColor() As String
        Get
            Return Me._BackgroundColor
        End Get
        Set(ByVal Value As String)
            Me._BackgroundColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied from settingSlideBorderWidth in Page_Init. The default is 1.
    ''' </summary>
    Public Property BorderWidth() As Integer
        Get
            Return Me._BorderWidth
        End Get
        Set(ByVal Value As Integer)
            Me._BorderWidth = Value
        End Set
    End Property


#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Runs late, after Load has written the markup, so the scripts registered here can rely on the
    ''' ModuleId-suffixed elements existing.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' The guard key is the same for every instance, so with several slideshow modules on one
        ' page the jQuery setup below is registered only once. Blocks and includes render in
        ' registration order. That order matters: save any existing jQuery, load the bundled one,
        ' then move it to PFPu.jQ and restore the saved global.
        If Not Page.ClientScript.IsClientScriptBlockRegistered("jQueryNoConflictPFPu1") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jQueryNoConflictPFPu1", "var tempPFPu = {}; if(typeof jQuery != 'undefined'){tempPFPu.jQ=jQuery;}", True)
            ' If no jQuery existed before, the second block keeps the bundled copy as the global
            ' jQuery. Otherwise the page's own jQuery is put back.
            Page.ClientScript.RegisterClientScriptInclude("jqueryPFPu", ResolveUrl("~/DesktopModules/Ralroriopublish/Resources/scripts/jquery-1.3.2.min.js"))
            Page.ClientScript.RegisterClientScriptInclude("jqueryscrollPFPu", ResolveUrl("~/DesktopModules/Ralroriopublish/Resources/scripts/jquery.scrollable.js"))
            Page.ClientScript.RegisterClientScriptInclude("modalPFPu", ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/scripts/modal.js"))
            Page.ClientScript.RegisterClientScriptInclude("imageResize", ResolveUrl(Common.PathToResources + "scripts/slideshow/imageResize.js"))
            'script that sets PFPu to the correct jQuery call
            Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jQueryNoConflictPFPu2", "if(typeof tempPFPu.jQ == 'undefined'){tempPFPu.jQ=jQuery.noConflict();} var PFPu = {}; PFPu.jQ =jQuery.noConflict(true); jQuery = tempPFPu.jQ;", True)
        End If

        ' The slideshow script and the play/pause function are registered on every request,
        ' including postbacks.
        Try
            ' Called on every request, postbacks included, so each module instance registers its
            ' own keyed startup script. Any failure is reported through the module-load exception
            ' handler rather than breaking the page.
            BindJQuery()
        Catch exc As Exception
            Exceptions.Exceptions.ProcessModuleLoadException("Error Loading the Article List:", Me, exc, True)
        End Try
    End Sub

    ''' <summary>
    ''' Settings must be read before anything else here, because LoadSlideshowArticles depends on
    ''' settingSlideType and settingSlideMultipleSlides.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            'Setting Articles
            ReadSlideshowSettings()

            ' The properties receive either the stored values or the shared defaults. If the
            ' settings read throws, these copies and the article load are skipped.
            Me.SlideshowHeight = Me.settingSlideOverallHeight
            Me.SlideshowWidth = Me.settingSlideOverallWidth
            Me.BackgroundColor = Me.settingSlideBackgroundColor
            Me.BorderWidth = Me.settingSlideBorderWidth
            ' Only does anything when the slide type is "Multiple". In that case it replaces
            ' Articles with the combined list.
            LoadSlideshowArticles()
        Catch exc As Exception
            Exceptions.Exceptions.ProcessModuleLoadException("Error Loading the Article List:", Me, exc, True)
        End Try
    End Sub

    ''' <summary>
    ''' Everything here is skipped when no articles were loaded, so the placeholders stay empty and
    ''' ScrollableWidth stays 0.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Example: with 3 articles and a width of 250, ScrollableWidth becomes (3 + 2) * 250 =
            ' 1250.
            If (ArticlesLoaded > 0) Then

                'scroll
                ScrollableWidth = (ArticlesLoaded + 2) * SlideshowWidth

                'Bind Tabs
                Dim divTabs As HtmlGenericControl = CType(FindControlInRepeaterOrForm("pf_slideshow_tabs"), HtmlGenericControl)
                ' A missing tabs placeholder is tolerated. The slideshow then gets no tab anchors.
                If (Not divTabs Is Nothing) Then
                    ' An existing class is kept and the module-specific class is appended after a
                    ' space. BindJQuery selects exactly ".pf_slideshow_tabs" plus ModuleId.
                    If (Not divTabs.Attributes("class") Is Nothing) Then
                        With divTabs.Attributes
                            .Item("class") &= " pf_slideshow_tabs" & ModuleId
                        End With
                    Else
                        divTabs.Attributes.Add("class", "pf_slideshow_tabs" & ModuleId)
                    End If
                    ' Writes one anchor per loaded article, in Articles order. Anchor i therefore
                    ' pairs with the i-th pane under the .items container.
                    For index As Integer = 0 To ArticlesLoaded - 1
                        Dim tab As String = ""
                        ' Numbers mode: tab labels are 1-based, so article index 0 shows "1".
                        If Me.settingSlideThumbnails = 0 Then
                            tab = (index + 1).ToString
                        End If
                        If Me.settingSlideThumbnails = 1 Then
                            ' The title is HTML-encoded once and reused as link text, alt and
                            ' title.
                            Dim encodedTitle As String = HttpUtility.HtmlEncode(Articles(index).Title)
                            ' Articles without an image fall back to the encoded title as the tab
                            ' label.
                            If String.IsNullOrEmpty(Articles(index).ImageFile) Then
                                tab = encodedTitle
                            Else
                                ' The ampersands are written as &amp; because the URL sits inside
                                ' an HTML attribute. The image path is URL-encoded so it survives
                                ' as a single query value.
                                tab = "<img src=""" & ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & HttpUtility.UrlEncode(Articles(index).ImageFile) & "&amp;height=" & Me.settingSlideThumbnailHeight.ToString & "&amp;width=" & Me.settingSlideThumbnailWidth.ToString & "&amp;portalID=" & PortalId) & """ alt=""" & encodedTitle & """ title=""" & encodedTitle & """ />"
                            End If
                        End If
                        ' InnerHtml is appended per tab, so the element's existing markup stays in
                        ' front of the generated anchors.
                        With divTabs
                            .InnerHtml &= "<a href=""#"">" & tab & "</a>"
                        End With
                    Next
                    ' Only numbered tabs are wrapped in a div carrying the configured numbers CSS
                    ' class. Thumbnail tabs are not wrapped.
                    If Me.settingSlideThumbnails = 0 Then
                        divTabs.InnerHtml = "<div class='" + Me.settingSlideNumbersCssClass + "'>" & divTabs.InnerHtml & "</div>"
                    End If
                End If

                ' The class names "prev"/"next" plus ModuleId are what the slideshow script's prev
                ' and next options point at. Renaming one side breaks the buttons.
                If Me.settingSlideIncludeNextPrev Then
                    'next/prev
                    Dim previousSlide As HtmlGenericControl = CType(FindControlInRepeaterOrForm("previousSlide"), HtmlGenericControl)
                    ' Each button is written only if its placeholder exists, so a template may
                    ' include just one of the two.
                    If (Not previousSlide Is Nothing) Then
                        With previousSlide
                            .InnerHtml = "<a id='prev" & ModuleId & "' class='prev" & ModuleId & " browse left'  style='cursor:pointer;' alt='previous' title='previous'>"
                            .InnerHtml &= "<img src='" & ResolveUrl(Me.settingSlidePreviousButton) & "' />"
                            .InnerHtml &= "</a>"
                        End With
                    End If

                    Dim nextSlide As HtmlGenericControl = CType(FindControlInRepeaterOrForm("nextSlide"), HtmlGenericControl)
                    If (Not nextSlide Is Nothing) Then
                        With nextSlide
                            .InnerHtml = "<a id='next" & ModuleId & "' class='next" & ModuleId & " browse right'  style='cursor:pointer;'  alt='next' title='next'>"
                            .InnerHtml &= "<img src='" & ResolveUrl(Me.settingSlideNextButton) & "'/>"
                            .InnerHtml &= "</a>"
                        End With
                    End If
                End If

                ' The initial icon reflects the autoplay state. When the show starts automatically
                ' the pause icon is shown, otherwise the play icon.
                If Me.settingSlideIncludePlayPause Then
                    'play/pause button
                    Dim divPlayPause As HtmlGenericControl = CType(FindControlInRepeaterOrForm("divPlayPause"), HtmlGenericControl)
                    Dim img As String = Me.settingSlidePlayButton
                    Dim altText As String = "play"
                    If Me.settingSlideStartAutomatically Then
                        img = Me.settingSlidePauseButton
                        altText = "pause"
                    End If
                    ' The onclick calls the PlayPause function BindJQuery registers with the same
                    ' ModuleId suffix, passing the anchor wrapped by the private jQuery.
                    If (Not divPlayPause Is Nothing) Then
                        With divPlayPause
                            .InnerHtml = "<a id='playpause" & ModuleId & "' class='playpause" & ModuleId & "'  style='cursor:pointer;' onclick=""javascript:PlayPause" & ModuleId & "(PFPu.jQ(this));"" alt='" & altText & "' title='" & altText & "'>"
                            ' This src must be produced by ResolveUrl exactly as in BindJQuery.
                            ' PlayPause decides play versus stop by comparing the image src to the
                            ' resolved play button URL.
                            .InnerHtml &= "<img src='" & ResolveUrl(img) & "'/>"
                            .InnerHtml &= "</a>"
                        End With
                    End If
                End If
            End If
        Catch exc As Exception
            Exceptions.Exceptions.ProcessModuleLoadException("Error Loading the Article List:", Me, exc, True)
        End Try

    End Sub
#End Region

#Region " Methods "

    ''' <summary>
    ''' Expects a comma-separated list of tab ids, e.g. "12,40". The articles for tab 12 come first,
    ''' then those for tab 40.
    ''' </summary>
    Private Sub LoadSlideshowArticles()
        If Me.settingSlideType = "Multiple" Then
            ' An empty list raises an exception, which Page_Init's handler reports as a module
            ' load error.
            If String.IsNullOrEmpty(Me.settingSlideMultipleSlides) Then
                Throw New ArgumentException("No slides found")
            End If
            ' Each entry goes through Integer.Parse. An empty entry from a trailing comma, or any
            ' non-numeric text, throws and aborts the whole load.
            Dim slidesInfo() As String = Me.settingSlideMultipleSlides.Split(","c)
            Dim combinedListOfArticles As New List(Of DAL.InfoArticle)
            For Each t As String In slidesInfo
                ' A fresh loader per tab shares this module's configuration and control ID but
                ' lists a different tab. It reads its own settings before loading.
                Dim loader As New ArticleLoader
                loader.ID = "ArticleList" & ModuleId.ToString
                loader.ListTabID = Integer.Parse(t)
                loader.ModuleConfiguration = ModuleConfiguration
                loader.ReadSettings()
                Dim totalCount As String = ""
                loader.LoadArticles(False, totalCount)
                combinedListOfArticles.AddRange(loader.Articles)
            Next
            ' Articles is replaced only in "Multiple" mode. Otherwise it is left as it was.
            Articles = combinedListOfArticles
        End If
    End Sub

    ''' <summary>
    ''' Builds and registers the client script that turns the tab anchors into a rotating slideshow,
    ''' plus the optional play/pause function.
    ''' </summary>
    Private Sub BindJQuery()
        Dim transitionSecondsSettings As String = ""
        Dim nextPreviousSettings As String = ""

        ' Example: with a hold time of 3000 and stop-on-mouseover True, the options become
        ' ",autoplay: true, interval: 3000,autopause: true". The Boolean is lowercased because
        ' JavaScript needs true/false.
        If Me.settingSlideStartAutomatically Then
            nextPreviousSettings = ",autoplay: true, interval: " & Me.settingSlideHoldTime & ",autopause: " & Me.settingSlideStopOnMouseover.ToString().ToLower()
        End If

        Dim transitionSettings As String = ""
        Dim transitionNames As String = ""

        '/*
        '     * Slideshow
        '     */


        transitionNames = Me.settingSlideTransitionEffect

        Dim results As String = ""
        ' Binds the module's tab anchors to the div children of .items inside #mainscroll plus
        ' ModuleId, with rotate enabled and the configured switch event. The slideshow's next and
        ' prev controls are the ModuleId-suffixed classes written in Page_Load.
        results &= "PFPu.jQ('.pf_slideshow_tabs" & ModuleId.ToString() & "').tabs('#mainscroll" & ModuleId & " .items > div', { effect: '" & transitionNames & "', rotate: true, event:'" & Me.settingSlideSwitch & "' }).slideshow({next: '.next" & ModuleId & "', prev: '.prev" & ModuleId & "'" & nextPreviousSettings & "});"

        ' Both flags must be on. The onClick callback pauses the slideshow when its second
        ' argument equals the last index, e.g. 5 articles give b==4, so playback stops on the
        ' final slide.
        If Me.settingSlideStartAutomatically And Me.settingSlideLoopOnceOnly Then
            results &= "var api=PFPu.jQ('.pf_slideshow_tabs" & ModuleId.ToString() & "').data('tabs');"
            results &= "api.onClick(function(index, b) { if(b==" & Me.ArticlesLoaded - 1 & "){var api=PFPu.jQ('.pf_slideshow_tabs" & ModuleId.ToString() & "').data('slideshow'); api.pause();}});"
        End If

        ' The key includes ModuleId, so each slideshow module on the page registers its own
        ' startup script.
        Page.ClientScript.RegisterStartupScript(Page.GetType, "jQuerySlideshowPFPu" & ModuleId.ToString(), results, True)

        ' The play/pause markup from Page_Load calls this function, so both must be enabled by the
        ' same setting.
        If Me.settingSlideIncludePlayPause Then
            Dim newButtons As String = ""
            newButtons &= "<script type=""text/javascript"">"
            'This function expects the element passed that will be used to find the image used to 
            'determine if the image needs to be swapped with a different one, or what the current state of the slideShow
            newButtons &= "function PlayPause" & ModuleId & "(jqElement)"
            newButtons &= "{"
            ' Showing the play image means the show is stopped. A click then switches to the pause
            ' image and calls play(). Any other src is treated as playing and leads to stop().
            newButtons &= "  if(PFPu.jQ('img', jqElement).attr('src') == '" & ResolveUrl(Me.settingSlidePlayButton) & "')"
            newButtons &= "  {"
            newButtons &= "    jqElement.attr('title', 'pause');"
            newButtons &= "    jqElement.attr('alt', 'pause');"
            newButtons &= "    PFPu.jQ('img', jqElement).attr('src', '" & ResolveUrl(Me.settingSlidePauseButton) & "');"
            newButtons &= "    PFPu.jQ('.pf_slideshow_tabs" & ModuleId.ToString() & "').data('slideshow').play();"
            newButtons &= "  }"
            newButtons &= "  else"
            newButtons &= "  {"
            newButtons &= "    jqElement.attr('title', 'play');"
            newButtons &= "    jqElement.attr('alt', 'play');"
            newButtons &= "    PFPu.jQ('img', jqElement).attr('src', '" & ResolveUrl(Me.settingSlidePlayButton) & "');"
            newButtons &= "    PFPu.jQ('.pf_slideshow_tabs" & ModuleId.ToString() & "').data('slideshow').stop();"
            newButtons &= "  }"
            newButtons &= "}"
            newButtons &= "</script>"
            ' The last argument is False because the string already carries its own script tags.
            ' The key is per module, like the function name.
            Page.ClientScript.RegisterClientScriptBlock(Page.GetType, "jQuerySlideshowPlayPause" & ModuleId, newButtons, False)

            Dim preLoad As String = ""
            preLoad &= "<script type=""text/javascript"">"
            preLoad &= "var preloadImage1 = new Image();"
            preLoad &= "var preloadImage2 = new Image();"
            preLoad &= "preloadImage1.src = '" & ResolveUrl(Me.settingSlidePlayButton) & "';"
            preLoad &= "preloadImage2.src = '" & ResolveUrl(Me.settingSlidePauseButton) & "';"
            preLoad &= "</script>"
            ' This key has no ModuleId, so with several modules only the first registration is
            ' kept and only its button images are preloaded.
            Page.ClientScript.RegisterStartupScript(Page.GetType, "preloadPlayPauseImages", preLoad, False)
        End If
    End Sub

    ''' <summary>
    ''' Each setting is looked up through GetSettingKey. A missing key keeps the default already in
    ''' the field.
    ''' </summary>
    Private Sub ReadSlideshowSettings()
        ' Integer.Parse and Boolean.Parse throw on malformed values, and Boolean.Parse accepts
        ' only true/false text. A bad value stops the method there: earlier fields keep their read
        ' values and later ones keep defaults.
        If (Not Settings(GetSettingKey("SlideType")) Is Nothing) Then
            Me.settingSlideType = Settings(GetSettingKey("SlideType")).ToString
        End If
        If (Not Settings(GetSettingKey("SlideMultipleSlides")) Is Nothing) Then
            Me.settingSlideMultipleSlides = Settings(GetSettingKey("SlideMultipleSlides")).ToString
        End If
        If (Not Settings(GetSettingKey("SlideOverallWidth")) Is Nothing) Then
            Me.settingSlideOverallWidth = Integer.Parse(Settings(GetSettingKey("SlideOverallWidth")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideOverallHeight")) Is Nothing) Then
            Me.settingSlideOverallHeight = Integer.Parse(Settings(GetSettingKey("SlideOverallHeight")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideThumbnails")) Is Nothing) Then
            Me.settingSlideThumbnails = Integer.Parse(Settings(GetSettingKey("SlideThumbnails")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideThumbnailWidth")) Is Nothing) Then
            Me.settingSlideThumbnailWidth = Integer.Parse(Settings(GetSettingKey("SlideThumbnailWidth")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideThumbnailHeight")) Is Nothing) Then
            Me.settingSlideThumbnailHeight = Integer.Parse(Settings(GetSettingKey("SlideThumbnailHeight")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideBorderWidth")) Is Nothing) Then
            Me.settingSlideBorderWidth = Integer.Parse(Settings(GetSettingKey("SlideBorderWidth")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideBackgroundColor")) Is Nothing) Then
            Me.settingSlideBackgroundColor = Settings(GetSettingKey("SlideBackgroundColor")).ToString
        End If
        If (Not Settings(GetSettingKey("SlideHoldTime")) Is Nothing) Then
            Me.settingSlideHoldTime = Integer.Parse(Settings(GetSettingKey("SlideHoldTime")).ToString)
        End If
        If (Not Settings(GetSettingKey("SlideTransitionTime")) Is Nothing) Then
            Me.settingSlideTransitionTime = Integer.Parse(Settings(GetSettingKey("SlideTransitionTime")).ToString)
        End If
        If (Not Settings(GetSettingKey("SlideStartAutomatically")) Is Nothing) Then
            Me.settingSlideStartAutomatically = Boolean.Parse(Settings(GetSettingKey("SlideStartAutomatically")).ToString)
        End If
        If (Not Settings(GetSettingKey("SlideStopOnMouseover")) Is Nothing) Then
            Me.settingSlideStopOnMouseover = Boolean.Parse(Settings(GetSettingKey("SlideStopOnMouseover")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideLoopOnceOnly")) Is Nothing) Then
            Me.settingSlideLoopOnceOnly = Boolean.Parse(Settings(GetSettingKey("SlideLoopOnceOnly")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideNumbersCssClass")) Is Nothing) Then
            Me.settingSlideNumbersCssClass = Settings(GetSettingKey("SlideNumbersCssClass")).ToString()
        End If
        If (Not Settings(GetSettingKey("SlideIncludePlayPause")) Is Nothing) Then
            Me.settingSlideIncludePlayPause = Boolean.Parse(Settings(GetSettingKey("SlideIncludePlayPause")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideIncludeNextPrev")) Is Nothing) Then
            Me.settingSlideIncludeNextPrev = Boolean.Parse(Settings(GetSettingKey("SlideIncludeNextPrev")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideNextButton")) Is Nothing) Then
            Me.settingSlideNextButton = Settings(GetSettingKey("SlideNextButton")).ToString()
        End If
        If (Not Settings(GetSettingKey("SlidePreviousButton")) Is Nothing) Then
            Me.settingSlidePreviousButton = Settings(GetSettingKey("SlidePreviousButton")).ToString()
        End If
        If (Not Settings(GetSettingKey("SlideTransitionEffect")) Is Nothing) Then
            Me.settingSlideTransitionEffect = Settings(GetSettingKey("SlideTransitionEffect")).ToString()
        End If
        If (Not Settings(GetSettingKey("SlideTransition")) Is Nothing) Then
            Me.settingSlideTransition = Settings(GetSettingKey("SlideTransition")).ToString()
        End If
        If (Not Settings(GetSettingKey("SlideTransitionOrientation")) Is Nothing) Then
            Me.settingSlideTransitionOrientation = Settings(GetSettingKey("SlideTransitionOrientation")).ToString()
        End If
        If (Not Settings(GetSettingKey("SlideSwitch")) Is Nothing) Then
            Me.settingSlideSwitch = Settings(GetSettingKey("SlideSwitch")).ToString()
        End If
        If (Not Settings(GetSettingKey("SlideKeyboardKeys")) Is Nothing) Then
            Me.settingsSlideKeyboardKeys = Boolean.Parse(Settings(GetSettingKey("SlideKeyboardKeys")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlidePauseOnOver")) Is Nothing) Then
            Me.settingsSlidePauseOnOver = Boolean.Parse(Settings(GetSettingKey("SlidePauseOnOver")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideStopOnClick")) Is Nothing) Then
            Me.settingsSlideStopOnClick = Boolean.Parse(Settings(GetSettingKey("SlideStopOnClick")).ToString)
        End If
        If (Not Settings(GetSettingKey("SlideCaption")) Is Nothing) Then
            Me.settingSlideCaption = Settings(GetSettingKey("SlideCaption")).ToString
        End If
        If (Not Settings(GetSettingKey("SlideUseThumbNails")) Is Nothing) Then
            Me.settingSlideUseThumbNails = Boolean.Parse(Settings(GetSettingKey("SlideUseThumbNails")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideUseNumbers")) Is Nothing) Then
            Me.settingSlideUseNumbers = Boolean.Parse(Settings(GetSettingKey("SlideUseNumbers")).ToString())
        End If
        If (Not Settings(GetSettingKey("SlideThumbNailPosition")) Is Nothing) Then
            Me.settingSlideThumbNailPosition = Settings(GetSettingKey("SlideThumbNailPosition")).ToString
        End If
        If (Not Settings(GetSettingKey("SlideThumbNailDirection")) Is Nothing) Then
            Me.settingSlideThumbNailDirection = Settings(GetSettingKey("SlideThumbNailDirection")).ToString
        End If
        If (Not Settings(GetSettingKey("SlideThumbNailSlidex")) Is Nothing) Then
            Me.settingSlideThumbnailSlidex = Settings(GetSettingKey("SlideThumbNailSlidex")).ToString
        End If
    End Sub

    ''' <summary>
    ''' Looks in this control first, then in the first child of the repeater's first item, then in
    ''' the first child of its last item. It returns Nothing when none holds the control, and every
    ''' caller checks for that.
    ''' </summary>
    Public Function FindControlInRepeaterOrForm(ByVal controlName As String) As Control
        Dim retValue As Control = Me.FindControl(controlName)
        If (retValue Is Nothing) Then
            ' The first-item search runs only when the repeater has items and the first item has
            ' children.
            If (Me.rptrArticles.Controls.Count > 0) Then
                If (Me.rptrArticles.Controls(0).Controls.Count > 0) Then
                    retValue = Me.rptrArticles.Controls(0).Controls(0).FindControl(controlName)
                End If
            End If
        End If
        If (retValue Is Nothing) Then
            If (Me.rptrArticles.Controls.Count > 0) Then
                If (Me.rptrArticles.Controls(0).Controls.Count > 0) Then
                    ' Uses the last item. With a single repeater item this repeats the previous
                    ' search.
                    retValue = Me.rptrArticles.Controls(Me.rptrArticles.Controls.Count - 1).Controls(0).FindControl(controlName)
                End If
            End If
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' Builds the same resize-and-crop handler URL as the thumbnail tabs, with the image path
    ''' URL-encoded and &amp;amp; separators for use inside an HTML attribute. An out-of-range
    ''' articleIndex fails on the Articles lookup.
    ''' </summary>
    Public Function GetArticleImage(ByVal articleIndex As Integer, ByVal width As Integer, ByVal height As Integer) As String
        Dim retValue As String = ""
        retValue = ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & HttpUtility.UrlEncode(Articles(articleIndex).ImageFile) & "&amp;height=" & height.ToString & "&amp;width=" & width.ToString & "&amp;portalID=" & PortalId)
        Return retValue
    End Function

#End Region

End Class
