' Renders a numbered page navigator for a DotNetNuke module and reports page changes to its host.
' Its paging state (mode, item counts, current page and link targets) lives in session entries
' keyed per control ClientID, so it survives postbacks. The host sets NumberOfItems and
' ItemsPerPage, and each load rebuilds the markup from them through BindPages. BindPages splits
' the page numbers into PagingInterval ranges, and getLinkControl turns each target into either a
' postback LinkButton or a plain HyperLink, depending on Mode. Clicking a LinkButton runs
' lb_Command, which stores the new page, raises PagingEvent with a PagingEventArgs and rebuilds.
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Containers

Public Class PagingControl
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' Ajax and Other both produce postback LinkButtons in getLinkControl. Only Postback produces
    ''' plain HyperLinks carrying the page in the query string.
    ''' </summary>
    Public Enum PagingType
        Ajax
        Postback
        Other
    End Enum

    ''' <summary>
    ''' Common prefix of every session key. It is joined with the property name and ClientID, so
    ''' instances with different ClientID values keep separate state.
    ''' </summary>
    Private Shared pagingtext As String = "RalroRio_DNN_Modules_Publishing_PagingControl"

#Region "Events"

    'Raised when a user - interacts with Paging
    Public Event PagingEvent As PagingEventHandler

    ''' <summary>
    ''' Raises PagingEvent synchronously. lb_Command calls it after storing the new page, so
    ''' handlers already see that page in CurrentPage.
    ''' </summary>
    Protected Sub OnPaging(ByVal e As PagingEventArgs)
        RaiseEvent PagingEvent(Me, e)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Stored in session. Without a stored value the mode is Other, which renders LinkButtons.
    ''' </summary>
    Public Property Mode() As PagingType
        Get
            If Not (Session(pagingtext & "Mode_" & ClientID) Is Nothing) Then
                Return CInt(Session(pagingtext + "Mode_" & ClientID))
            Else
                Return PagingType.Other
            End If
        End Get
        Set(ByVal Value As PagingType)
            Session(pagingtext & "Mode_" & ClientID) = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero when unset. BindPages renders nothing while this or NumberOfItems is zero or negative.
    ''' </summary>
    Public Property ItemsPerPage() As Integer
        Get
            If Not (Session(pagingtext & "ItemsPerPage_" & ClientID) Is Nothing) Then
                Return CInt(Session(pagingtext + "ItemsPerPage_" & ClientID))
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            Session(pagingtext & "ItemsPerPage_" & ClientID) = Value
        End Set
    End Property

    Public Property NumberOfItems() As Integer
        Get
            If Not (Session(pagingtext & "NumberOfItems_" & ClientID) Is Nothing) Then
                Return CInt(Session(pagingtext + "NumberOfItems_" & ClientID))
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            Session(pagingtext & "NumberOfItems_" & ClientID) = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1 when unset. BindPages resets 0, or a value above the page count, to 1, but it
    ''' leaves negative values as they are.
    ''' </summary>
    Public Property CurrentPage() As Integer
        Get
            If Not (Session(pagingtext & "CurrentPage_" & ClientID) Is Nothing) Then
                Return CInt(Session(pagingtext + "CurrentPage_" & ClientID))
            Else
                Return 1
            End If
        End Get
        Set(ByVal Value As Integer)
            Session(pagingtext & "CurrentPage_" & ClientID) = Value
        End Set
    End Property


    ''' <summary>
    ''' Extra query string passed to NavigateURL for Postback-mode links, used only when PageLink is
    ''' empty.
    ''' </summary>
    Public Property QuerystringParams() As String
        Get
            If Not (Session(pagingtext & "QuerystringParams_" & ClientID) Is Nothing) Then
                Return Session(pagingtext & "QuerystringParams_" & ClientID).ToString
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Session(pagingtext & "QuerystringParams_" & ClientID) = Value
        End Set
    End Property

    ''' <summary>
    ''' When non-empty, Postback-mode links are built on this URL instead of NavigateURL. A "?" in
    ''' it decides whether the page parameter is joined with "&amp;" or "?".
    ''' </summary>
    Public Property PageLink() As String
        Get
            If Not (Session(pagingtext & "PageLink_" & ClientID) Is Nothing) Then
                Return Session(pagingtext & "PageLink_" & ClientID).ToString
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Session(pagingtext & "PageLink_" & ClientID) = Value
        End Set
    End Property

    ''' <summary>
    ''' Class attribute for the outer div. Unlike the settings above, this and the next two
    ''' properties are plain fields, so they must be set again on every request.
    ''' </summary>
    Private _CssClass As String = ""
    Public Property CssClass() As String
        Get
            Return _CssClass
        End Get
        Set(ByVal Value As String)
            _CssClass = Value
        End Set
    End Property

    Private _CssClassCurrentPage As String = ""
    Public Property CssClassCurrentPage() As String
        Get
            Return _CssClassCurrentPage
        End Get
        Set(ByVal Value As String)
            _CssClassCurrentPage = Value
        End Set
    End Property

    ''' <summary>
    ''' Name of the query parameter that carries the page number in Postback-mode links. Links to
    ''' page 1 leave it out.
    ''' </summary>
    Private _PagingQueryParameterName As String = ""
    Public Property PagingQueryParameterName() As String
        Get
            Return _PagingQueryParameterName
        End Get
        Set(ByVal Value As String)
            _PagingQueryParameterName = Value
        End Set
    End Property

#End Region

    Protected Sub Page_Init(sender As Object, e As EventArgs)
        ' The First, Previous, Next and Last labels are read from this resource file.
        LocalResourceFile = PathToResources & "/controls/App_LocalResources/PagingControl.ascx.resx"
        ' On the first request the counts and page are reset, so values left in session by an
        ' earlier visit with the same ClientID do not carry over. Mode, QuerystringParams and
        ' PageLink are not reset.
        If Not IsPostBack Then
            'Set Defaults
            CurrentPage = 1
            NumberOfItems = 0
            ItemsPerPage = 0
        End If
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs)
        ' Rebuilding on every load recreates the LinkButtons with the same IDs. ASP.NET needs this
        ' to route a clicked button's Command event to lb_Command later in the same request.
        BindPages()
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the child controls from the stored state as a div holding a strong
    ''' element. That element contains First, Previous, a pipe, the page numbers, a pipe, Next and
    ''' Last. With no items or a single page it renders nothing.
    ''' </summary>
    Public Sub BindPages()
        ' Number of neighbours shown on each side of the current page. It also sizes the fixed
        ' start and end windows: 2 * 3 + 1 = 7 pages.
        Dim max_sequential_count As Integer = 3
        Me.Controls.Clear()
        ' This is 1 only when both counts are positive, which also keeps the division below from
        ' dividing by zero. The Integer is used directly as the If condition.
        Dim NumberOfItems_ok As Integer = If(NumberOfItems > 0 AndAlso ItemsPerPage > 0, 1, 0)
        If NumberOfItems_ok Then
            ' The / operator is floating-point division, so partial pages round up. For example,
            ' 25 items at 10 per page gives 2.5, which becomes 3 pages.
            Dim NumberOfPages As Integer = ((Math.Truncate(Math.Ceiling(NumberOfItems / ItemsPerPage))))

            Dim div_PagingControl As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            Dim strong_PagingControl As New System.Web.UI.HtmlControls.HtmlGenericControl("strong")

            div_PagingControl.Attributes.Add("class", CssClass)

            Dim pglist As New List(Of PagingInterval)

            If NumberOfPages > 1 Then
                'fix current page
                If CurrentPage = 0 Then
                    CurrentPage = 1
                End If
                ' Out-of-range pages, for example after NumberOfItems shrinks, fall back to page
                ' 1.
                If CurrentPage > NumberOfPages Then
                    CurrentPage = 1
                End If

                'Currentpage is first. to max_sequential_count pagings
                'if numberofpages is less than or equal to 3*(2^2), print all links. otherwise use this algorithm:

                '[page i] ..... [page j-current i] .... [current i - current i + current i] ... [current i+ current i] ..... [page n - max_sequential_count] ..... [last page]
                If NumberOfPages <= 4 * max_sequential_count Then
                    ' print all numbers
                    pglist.Add(New PagingInterval(1, NumberOfPages, False))
                End If
                ' With more than 12 pages, three windows are built: a start window 1..7, a middle
                ' placeholder 0..0 and an end window N-6..N, then stretched around CurrentPage.
                ' Example with N = 30: page 5 gives 1..8 ... 24..30, page 15 gives 1..7 ... 12..18
                ' ... 24..30, and page 25 gives 1..7 ... 22..30.
                If NumberOfPages > 4 * max_sequential_count Then
                    Dim pgi_start As New PagingInterval(1, (1 + (2 * max_sequential_count)), True)
                    Dim pgi_current As New PagingInterval(0, 0, True)
                    Dim pgi_end As New PagingInterval(NumberOfPages - (2 * max_sequential_count), NumberOfPages, False)

                    ' Near the start, the first window extends to three pages past the current
                    ' page. The end window is pushed right if the two would overlap.
                    If CurrentPage <= pgi_start.endIndex + max_sequential_count Then
                        pgi_start.endIndex = CurrentPage + max_sequential_count
                        If pgi_end.startIndex <= pgi_start.endIndex Then
                            pgi_end.startIndex = pgi_start.endIndex + 1
                        End If
                    ElseIf CurrentPage >= pgi_end.startIndex - max_sequential_count Then
                        pgi_end.startIndex = CurrentPage - max_sequential_count
                        If pgi_start.endIndex >= pgi_end.startIndex Then
                            pgi_start.endIndex = pgi_end.startIndex - 1
                        End If
                    Else
                        ' In the middle, the placeholder becomes current ±3, and ellipses follow
                        ' both the start window and the middle window.
                        pgi_current.startIndex = CurrentPage - max_sequential_count
                        pgi_current.endIndex = CurrentPage + max_sequential_count
                        pgi_current.include_elypsis = True
                        pgi_start.include_elypsis = True
                    End If

                    pglist.Add(pgi_start)
                    pglist.Add(pgi_current)
                    pglist.Add(pgi_end)
                End If

                ' On the first page, First and Previous render as plain spans rather than links.
                If CurrentPage = 1 Then
                    strong_PagingControl.Controls.Add(getSpanControl(Localization.GetString("First", LocalResourceFile), "first"))
                Else
                    strong_PagingControl.Controls.Add(getLinkControl(1, Localization.GetString("First", LocalResourceFile), "first"))
                End If
                strong_PagingControl.Controls.Add(getSpanControl("   ", "empty_space"))

                If CurrentPage = 1 Then
                    strong_PagingControl.Controls.Add(getSpanControl(Localization.GetString("Previous", LocalResourceFile), "previous"))
                Else
                    strong_PagingControl.Controls.Add(getLinkControl(CurrentPage - 1, Localization.GetString("Previous", LocalResourceFile), "previous"))
                End If
                strong_PagingControl.Controls.Add(getSpanControl("    ", "empty_space"))
                strong_PagingControl.Controls.Add(getSpanControl("|", "pipe"))

                For Each ip As PagingInterval In pglist
                    ' Intervals starting at 0 or ending before they start are skipped, which
                    ' hides the unused 0..0 middle window.
                    If ip.startIndex > 0 AndAlso ip.startIndex <= ip.endIndex Then
                        For i As Integer = ip.startIndex To ip.endIndex
                            If i = CurrentPage Then
                                ' The current page is a span, not a link, styled with
                                ' CssClassCurrentPage.
                                strong_PagingControl.Controls.Add(getSpanControl(i.ToString, CssClassCurrentPage))
                            Else
                                strong_PagingControl.Controls.Add(getLinkControl(i, i.ToString, "page"))
                            End If
                            strong_PagingControl.Controls.Add(getSpanControl(" ", "empty_space2"))
                        Next
                        If ip.include_elypsis Then
                            strong_PagingControl.Controls.Add(getSpanControl("... ", Nothing))
                        End If
                    End If
                Next

                strong_PagingControl.Controls.Add(getSpanControl("|", "pipe"))
                strong_PagingControl.Controls.Add(getSpanControl("   ", "empty_space"))

                ' This mirrors the first-page case: on the last page, Next and Last are plain
                ' spans.
                If CurrentPage = NumberOfPages Then
                    strong_PagingControl.Controls.Add(getSpanControl(Localization.GetString("Next", LocalResourceFile), "next"))
                Else
                    strong_PagingControl.Controls.Add(getLinkControl(CurrentPage + 1, Localization.GetString("Next", LocalResourceFile), "next"))
                End If
                strong_PagingControl.Controls.Add(getSpanControl("   ", "empty_space"))

                If CurrentPage = NumberOfPages Then
                    strong_PagingControl.Controls.Add(getSpanControl(Localization.GetString("Last", LocalResourceFile), "last"))
                Else
                    strong_PagingControl.Controls.Add(getLinkControl(NumberOfPages, Localization.GetString("Last", LocalResourceFile), "last"))
                End If

                div_PagingControl.Controls.Add(strong_PagingControl)
                Me.Controls.Add(div_PagingControl)
            Else
                ' With one page there is nothing to navigate, so the stored page is reset to 1 and
                ' no markup is added.
                CurrentPage = 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the clickable target for pagenum, showing text with CSS class css. Its kind depends
    ''' on Mode.
    ''' </summary>
    Private Function getLinkControl(ByVal pagenum As Integer, ByVal text As String, ByVal css As String) As System.Web.UI.Control

        If Mode = PagingType.Ajax Or Mode = PagingType.Other Then
            'For Ajax Functionality
            Dim lb As New LinkButton
            lb.Text = text
            lb.CommandArgument = pagenum.ToString
            lb.CssClass = css
            AddHandler lb.Command, AddressOf lb_Command
            ' The ID is built from the label's ASCII letters and digits plus the page number. For
            ' example, "First" to page 1 gives lbPagingControl_First_1. It is the same on every
            ' rebuild for the same label and page.
            text = Regex.Replace(text, "[^a-zA-Z0-9]", "")
            lb.ID = "lbPagingControl_" & text & "_" & pagenum.ToString
            Return lb
        Else
            'Text Links
            Dim lb As New HyperLink
            lb.Text = text
            lb.CssClass = css
            If Not String.IsNullOrEmpty(PageLink) Then
                If PageLink.Contains("?") Then
                    ' Links to page 1 omit the page parameter, so the first page's URL is the bare
                    ' link.
                    If pagenum = 1 Then
                        lb.NavigateUrl = PageLink
                    Else
                        ' For example, PageLink "list.aspx?cat=2" with parameter "pg" and page 3
                        ' gives "list.aspx?cat=2&pg=3".
                        lb.NavigateUrl = PageLink & "&" & PagingQueryParameterName & "=" & pagenum
                    End If

                Else
                    If pagenum = 1 Then
                        lb.NavigateUrl = PageLink
                    Else
                        lb.NavigateUrl = PageLink & "?" & PagingQueryParameterName & "=" & pagenum
                    End If
                End If
            Else
                ' Without PageLink, the URL comes from DNN's NavigateURL for the current tab. It
                ' passes QuerystringParams and the page parameter as additional parameters.
                If Not (QuerystringParams = "") Then
                    If pagenum = 1 Then
                        lb.NavigateUrl = NavigateURL(Me.TabId, "", QuerystringParams)
                    Else
                        lb.NavigateUrl = NavigateURL(Me.TabId, "", QuerystringParams, PagingQueryParameterName & "=" & pagenum)
                    End If
                Else
                    If pagenum = 1 Then
                        lb.NavigateUrl = NavigateURL(Me.TabId, "", "")
                    Else
                        lb.NavigateUrl = NavigateURL(Me.TabId, "", PagingQueryParameterName & "=" & pagenum)
                    End If
                End If
            End If

            Return lb
        End If

    End Function

    ''' <summary>
    ''' The text is assigned as InnerHtml, so it is not encoded. The class attribute is added only
    ''' when css is non-empty; the ellipsis passes Nothing.
    ''' </summary>
    Private Function getSpanControl(ByVal text As String, ByVal css As String) As System.Web.UI.Control
        Dim cnt As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        cnt.InnerHtml = text
        If Not String.IsNullOrEmpty(css) Then
            cnt.Attributes.Add("class", css)
        End If
        Return cnt
    End Function

    ''' <summary>
    ''' The order matters. The page is stored first, so PagingEvent handlers read it from
    ''' CurrentPage. The rebuild runs last, so it reflects both the new page and any counts the
    ''' handlers changed.
    ''' </summary>
    Private Sub lb_Command(ByVal sender As Object, ByVal e As CommandEventArgs)
        CurrentPage = Integer.Parse(e.CommandArgument.ToString)
        Dim args As New PagingEventArgs(Integer.Parse(e.CommandArgument.ToString))
        OnPaging(args)
        BindPages()
    End Sub

End Class

''' <summary>
''' An inclusive range of page numbers to render, with a flag for an ellipsis after it. A start of 0
''' marks an unused window that BindPages skips.
''' </summary>
Friend Class PagingInterval
    Public Sub New(ByVal StartIndex As Integer, ByVal EndIndex As Integer, ByVal include_elypsis As Boolean)
        _startIndex = StartIndex
        _endIndex = EndIndex
        _include_elypsis = include_elypsis
    End Sub

    Private _startIndex As Integer
    Public Property startIndex() As Integer
        Get
            Return _startIndex
        End Get
        Set(ByVal value As Integer)
            _startIndex = value
        End Set
    End Property

    Private _endIndex As Integer
    Public Property endIndex() As Integer
        Get
            Return _endIndex
        End Get
        Set(ByVal value As Integer)
            _endIndex = value
        End Set
    End Property

    Private _include_elypsis As Boolean
    Public Property include_elypsis() As Boolean
        Get
            Return _include_elypsis
        End Get
        Set(ByVal value As Boolean)
            _include_elypsis = value
        End Set
    End Property
End Class

''' <summary>
''' Carries the page number chosen in lb_Command to PagingEvent handlers.
''' </summary>
Public Class PagingEventArgs
    Inherits EventArgs

    Public Sub New(ByVal currentpage As Integer)
        _currentpage = currentpage
    End Sub

    Private _currentpage As Integer = 1
    Public ReadOnly Property CurrentPage() As Integer
        Get
            Return _currentpage
        End Get
    End Property
End Class
