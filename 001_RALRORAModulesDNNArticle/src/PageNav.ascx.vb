Imports DotNetNuke.Services.Localization

''' <summary>
''' Page navigator of the article and comment lists: first, previous, the page numbers, next and
''' last. CurrentPage is 0-based. With Navtype 2 the links carry ?CurrentPage= (1-based) in the
''' address; otherwise they post back, and the new page is raised as PageIndexChanged with the
''' index of its first item and its number of items.
''' </summary>
Partial Public Class PageNav
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' BeginItem is the 0-based index of the page's first item, and Number is how many items that
    ''' page holds.
    ''' </summary>
    Public Event PageIndexChanged(ByVal BeginItem As Integer, ByVal Number As Integer)

    Public Property CurrentPage() As Integer
        Get
            ' ViewState keeps these values across postbacks; an unset value falls back to the
            ' default after If.
            Return CInt(If(ViewState("CurrentPage"), 0))
        End Get
        Set(ByVal value As Integer)
            ViewState("CurrentPage") = value
        End Set
    End Property

    Public Property PageSize() As Integer
        Get
            Return CInt(If(ViewState("PageSize"), 10))
        End Get
        Set(ByVal value As Integer)
            ViewState("PageSize") = value
        End Set
    End Property

    Public Property TotalNumber() As Integer
        Get
            Return CInt(If(ViewState("TotalNumber"), 0))
        End Get
        Set(ByVal value As Integer)
            ViewState("TotalNumber") = value
        End Set
    End Property

    Public Property TabID() As Integer
        Get
            Return CInt(If(ViewState("TabID"), -1))
        End Get
        Set(ByVal value As Integer)
            ViewState("TabID") = value
        End Set
    End Property

    Public Property Navtype() As Integer
        Get
            Return CInt(If(ViewState("Navtype"), 0))
        End Get
        Set(ByVal value As Integer)
            ViewState("Navtype") = value
        End Set
    End Property

    Public ReadOnly Property PageCount() As Integer
        Get
            ' A PageSize of zero or less counts as one page, which keeps the division below from
            ' dividing by zero.
            If PageSize <= 0 Then Return 1
            ' 25 items at 10 per page give Ceiling(2.5) = 3 pages; 0 items still give 1 page.
            Return Math.Max(1, CInt(Math.Ceiling(TotalNumber / PageSize)))
        End Get
    End Property

    ''' <summary>Shows the page and raises PageIndexChanged, so the list binds its items.</summary>
    Public Sub RefreshPage(ByVal page As Integer)
        RefreshPageWithoutEvent(page)
        Dim beginItem As Integer = CurrentPage * PageSize
        ' For page index 2 with 25 items at 10 per page, beginItem is 20 and Number is Min(10, 5)
        ' = 5; Max keeps Number from going below 0.
        RaiseEvent PageIndexChanged(beginItem, Math.Max(0, Math.Min(PageSize, TotalNumber - beginItem)))
    End Sub

    ''' <summary>Shows the page; the list binds its items itself.</summary>
    Public Sub RefreshPageWithoutEvent(ByVal page As Integer)
        ' Clamps the page into range: asking for page 7 of 3 gives index 2, and -1 gives 0.
        CurrentPage = Math.Max(0, Math.Min(page, PageCount - 1))
        BindLinks()
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Rebuilds the links on every request, postbacks included, so each dynamic LinkButton
        ' exists again with the same ID and its Click can be raised after Load.
        BindLinks()
    End Sub

    Private Sub BindLinks()
        ' Clears the old links first, because BindLinks runs again after a page change in the same
        ' request.
        plPages.Controls.Clear()
        Dim resx As String = Localization.GetResourceFile(Me, "PageNav.ascx")
        ' First and Previous are disabled on page 0, the current page number is plain text, and
        ' Next and Last are disabled on the last page.
        AddLink("lnkFirst", Localization.GetString("First", resx), 0, CurrentPage > 0)
        AddLink("lnkPrevious", Localization.GetString("Previous", resx), CurrentPage - 1, CurrentPage > 0)
        For i As Integer = 0 To PageCount - 1
            AddLink("lnkPage" & (i + 1).ToString, (i + 1).ToString, i, i <> CurrentPage)
        Next
        AddLink("lnkNext", Localization.GetString("Next", resx), CurrentPage + 1, CurrentPage < PageCount - 1)
        AddLink("lnkLast", Localization.GetString("Last", resx), PageCount - 1, CurrentPage < PageCount - 1)
    End Sub

    Private Sub AddLink(ByVal id As String, ByVal text As String, ByVal page As Integer, ByVal enabled As Boolean)
        If Not enabled Then
            ' A disabled entry is encoded text with no link, so it cannot be clicked.
            plPages.Controls.Add(New LiteralControl("<span class=""NormalDisabled"">" & HttpUtility.HtmlEncode(text) & "</span> "))
        ElseIf Navtype = 2 Then
            Dim link As New HyperLink()
            link.ID = id
            link.Text = text
            link.CssClass = "CommandButton"
            link.NavigateUrl = PageUrl(page)
            plPages.Controls.Add(link)
            plPages.Controls.Add(New LiteralControl(" "))
        Else
            Dim link As New LinkButton()
            link.ID = id
            link.Text = text
            link.CssClass = "CommandButton"
            ' The 0-based page index travels in CommandArgument and is read back in Link_Click.
            link.CommandArgument = page.ToString
            AddHandler link.Click, AddressOf Link_Click
            plPages.Controls.Add(link)
            plPages.Controls.Add(New LiteralControl(" "))
        End If
    End Sub

    ''' <summary>The current address with CurrentPage set to the page (1-based).</summary>
    Private Function PageUrl(ByVal page As Integer) As String
        Dim url As String = Request.RawUrl
        ' Drops an existing CurrentPage pair but keeps its leading ? or &;
        ' "/a.aspx?CurrentPage=2&x=1" becomes "/a.aspx?x=1", and "/a.aspx?CurrentPage=2" becomes
        ' "/a.aspx".
        url = System.Text.RegularExpressions.Regex.Replace(url, "([?&])CurrentPage=[^&]*&?", "$1").TrimEnd("&"c, "?"c)
        ' Adds 1 to the page index, so index 2 gives "CurrentPage=3".
        Return url & If(url.Contains("?"), "&", "?") & "CurrentPage=" & (page + 1).ToString
    End Function

    Private Sub Link_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Clamps the clicked page, redraws the links and raises PageIndexChanged so the list binds
        ' that page's items.
        RefreshPage(Integer.Parse(CType(sender, LinkButton).CommandArgument))
    End Sub
End Class
