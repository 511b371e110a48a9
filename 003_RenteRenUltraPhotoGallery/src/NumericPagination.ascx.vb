''' <summary>
''' Page links of a list: the host sets Pages after binding; a click posts back, sets CurrentPage
''' (0-based) and raises PageChanged. At most Constant.DEFAULT_MAXPAGES page numbers are shown around
''' the current one.
''' </summary>
Public Class NumericPagination
    Inherits System.Web.UI.UserControl
    Implements System.Web.UI.IPostBackEventHandler

    ''' <summary>
    ''' Raised after CurrentPage already holds the clicked index, so handlers may read either the
    ''' argument or the property.
    ''' </summary>
    Public Event PageChanged(ByVal page As Integer)

    Public Property CurrentPage() As Integer
        Get
            ' With nothing in ViewState yet, the control reports page 0, the first page.
            Return If(ViewState("CurrentPage") Is Nothing, 0, CInt(ViewState("CurrentPage")))
        End Get
        Set(ByVal value As Integer)
            ViewState("CurrentPage") = value
        End Set
    End Property

    Public Property Pages() As Integer
        Get
            Return If(ViewState("Pages") Is Nothing, 0, CInt(ViewState("Pages")))
        End Get
        Set(ByVal value As Integer)
            ViewState("Pages") = value
            ' When a rebind leaves fewer pages than the current index, the control goes back to
            ' page 0 instead of pointing past the end.
            If CurrentPage >= value Then CurrentPage = 0
        End Set
    End Property

    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
        ' The argument is the index string that WriteLink put into the link, so it is 0-based like
        ' CurrentPage.
        CurrentPage = Utility.SafeParse(eventArgument)
        RaiseEvent PageChanged(CurrentPage)
    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' With one page or none, nothing is written, not even the wrapping div.
        If Pages <= 1 Then Return
        ' The window is centred on the current page and pulled back near the end. With a window of
        ' 5 and 20 pages: current 9 gives first = max(0, min(7, 15)) = 7, last 11; current 18
        ' gives min(16, 15) = 15, last 19.
        Dim first As Integer = Math.Max(0, Math.Min(CurrentPage - Constant.DEFAULT_MAXPAGES \ 2, Pages - Constant.DEFAULT_MAXPAGES))
        Dim last As Integer = Math.Min(Pages - 1, first + Constant.DEFAULT_MAXPAGES - 1)
        writer.Write("<div class=""UMGPagination"" id=""" & ClientID & """>")
        ' The jump links to the first and last page appear only when the window does not already
        ' show those pages.
        If first > 0 Then WriteLink(writer, 0, "&laquo;")
        For index As Integer = first To last
            If index = CurrentPage Then
                ' The current page is plain text, not a link, so it cannot post back; the numbers
                ' shown are 1-based.
                writer.Write("<span class=""UMGCurrentPage"">" & (index + 1).ToString() & "</span> ")
            Else
                WriteLink(writer, index, (index + 1).ToString())
            End If
        Next
        If last < Pages - 1 Then WriteLink(writer, Pages - 1, "&raquo;")
        writer.Write("</div>")
    End Sub

    Private Sub WriteLink(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal index As Integer, ByVal text As String)
        ' The href is a script call that posts back to this control, which is how
        ' RaisePostBackEvent receives the index.
        writer.Write("<a href=""" & Page.ClientScript.GetPostBackClientHyperlink(Me, index.ToString()) & """>" & text & "</a> ")
    End Sub

End Class
