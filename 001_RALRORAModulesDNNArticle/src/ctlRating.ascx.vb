Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Framework
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web.UI
Imports System.Text
Imports System.Web
Partial Public Class ctlRating
    Inherits UserControlBase

#Region " Private Members "
    ''' <summary>
    ''' Used for the AddRate action text; Page_Load passes the same file name as a literal.
    ''' </summary>
    Private Myfilename As String = "ctlRating.ascx"
    ''' <summary>
    ''' A plain field, not stored in ViewState, so it is True again on every request unless the host
    ''' sets it each time.
    ''' </summary>
    Private _EnableRating As Boolean = True
#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Article being rated, kept in ViewState; Null.NullInteger until the host sets it, and the
    ''' submit handler does nothing while it is unset.
    ''' </summary>
    Public Property ItemID() As Integer
        Get
            If ViewState("ItemID") IsNot Nothing Then
                Return CInt(ViewState("ItemID"))
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("ItemID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Rater's user id; when it is Null.NullInteger, votes still change the article totals, but
    ''' Page_Load and the submit handler create no per-user rating record for it.
    ''' </summary>
    Public Property UserID() As Integer
        Get
            If ViewState("UserID") IsNot Nothing Then
                Return CInt(ViewState("UserID"))
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("UserID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False; it decides whether a browser that already holds the rating cookie may
    ''' rate again.
    ''' </summary>
    Public Property AllowMultiRating() As Boolean
        Get
            If ViewState("AllowMultiRating") IsNot Nothing Then
                Return CBool(ViewState("AllowMultiRating"))
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("AllowMultiRating") = Value
        End Set
    End Property

    Public Property ModuleID() As Integer
        Get
            If ViewState("ModuleID") IsNot Nothing Then
                Return CInt(ViewState("ModuleID"))
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("ModuleID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Combined with the cookie and role check when RefreshRating decides whether the rating button
    ''' is enabled.
    ''' </summary>
    Public Property EnableRating() As Boolean
        Get
            Return _EnableRating
        End Get
        Set(ByVal value As Boolean)
            _EnableRating = value
        End Set
    End Property
#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmdCancel.Text = Localization.GetString("cmdCancel.Text", Localization.GetResourceFile(Me, "ctlRating.ascx"))
        cmdSubmit.Text = Localization.GetString("cmdSubmit.Text", Localization.GetResourceFile(Me, "ctlRating.ascx"))

        ' Only on the first load does it preselect the user's earlier rating, and only if a list
        ' item has that exact value; on postbacks the list keeps its posted selection.
        If Not (Page.IsPostBack) Then
            If Not Null.IsNull(UserID) Then
                Dim objArticleUserRatingController As New ArticleUserRatingController
                Dim objArticleUserRating As ArticleUserRatingInfo = objArticleUserRatingController.GetArticleUserRating(ItemID, UserID)
                If Not (objArticleUserRating Is Nothing) Then
                    If Ratings.Items.FindByValue(objArticleUserRating.Rating.ToString()) IsNot Nothing Then
                        Ratings.Items.FindByValue(objArticleUserRating.Rating.ToString()).Selected = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the selected rating against the article's running total and vote count, then stores
    ''' or updates the user's own rating record.
    ''' </summary>
    Private Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        If Ratings.SelectedValue <> "" Then
            If Not Null.IsNull(ItemID) Then
                Dim objDNNArticleController As New DNNArticleController
                Dim objToken As New TokenProcessor
                Dim objDNNArticleInfor As DNNArticleInfo = objDNNArticleController.GetDNNArticle(ModuleID, ItemID)
                If Not (objDNNArticleInfor Is Nothing) Then
                    ' Negative stored counters are treated as zero before any arithmetic, so one
                    ' new vote on a corrupted count starts from 0 rather than from a negative
                    ' number.
                    If objDNNArticleInfor.VoteNumber < 0 Then
                        objDNNArticleInfor.VoteNumber = 0
                    End If

                    If objDNNArticleInfor.VoteTotal < 0 Then
                        objDNNArticleInfor.VoteTotal = 0
                    End If

                    Dim objArticleUserRatingController As New ArticleUserRatingController
                    Dim objArticleUserRating As ArticleUserRatingInfo = objArticleUserRatingController.GetArticleUserRating(ItemID, UserID)

                    If Not (objArticleUserRating Is Nothing) Then
                        ' A re-rating changes only the total, by the difference, and leaves the
                        ' count alone: with a total of 20, an old rating of 2 and a new rating of
                        ' 5, the total becomes 23.
                        objDNNArticleInfor.VoteTotal += Integer.Parse(Ratings.SelectedValue) - objArticleUserRating.Rating
                        objArticleUserRating.Rating = Integer.Parse(Ratings.SelectedValue)
                        objArticleUserRatingController.UpdateDNNArticleFile(objArticleUserRating)
                    Else
                        ' A first vote adds the rating to the total and raises the count by one.
                        objDNNArticleInfor.VoteTotal += Integer.Parse(Ratings.SelectedValue)
                        objDNNArticleInfor.VoteNumber += 1

                        If Not Null.IsNull(UserID) Then
                            objArticleUserRating = New ArticleUserRatingInfo
                            objArticleUserRating.ArticleID = ItemID
                            objArticleUserRating.UserID = UserID
                            objArticleUserRating.Rating = Integer.Parse(Ratings.SelectedValue)

                            objArticleUserRatingController.AddDNNArticleFile(objArticleUserRating)
                        End If
                    End If
                    ' The article totals are saved before the display is refreshed from the same
                    ' object.
                    objDNNArticleController.UpdateDNNArticle(objDNNArticleInfor)
                    ' When STUP is installed, an activity entry is also logged whose text combines
                    ' the article's author name with a link built from a token template.
                    If pubModule.STUPInstalled() Then
                        Dim strHTMLText As String
                        Dim hstModuleSetting As Hashtable = New Entities.Modules.ModuleController().GetModuleSettings(objDNNArticleInfor.ModuleId)

                        strHTMLText = objToken.ProcessTokens(objDNNArticleInfor, "<a href=[VIEWURL]>[TITLE:50]</a>", pubModule.GetViewTabByModuleID(objDNNArticleInfor.ModuleId), hstModuleSetting, Me.PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")
                        Dim strAction As String = String.Format(Localization.GetString("AddRate.Text", Localization.GetResourceFile(Me, Myfilename)), objDNNArticleInfor.CreatedByUserName, strHTMLText)
                        RALRORA.Modules.DNNArticle.STUPAction.modSTUPActions.AddAction(RALRORA.Modules.DNNArticle.STUPAction.modSTUPActions.STUP_Actions.ZLDNNDNNArticleRateAdd, ModuleID, strAction, UserID)
                    End If
                    RefreshRating(objDNNArticleInfor)
                    ' Marks this browser as having rated this item, so later cookie checks apply
                    ' the AllowMultiRating rule.
                    AddCookie("DNNArticle_Rating")
                    cmdRating.Enabled = CanMakeComment_Cookie("DNNArticle_Rating")

                End If
            End If
        End If

        ' The panel closes whether or not a rating was saved.
        plRating.Visible = False
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        plRating.Visible = False
    End Sub
#End Region

#Region " Private Mehtods "
    ''' <summary>
    ''' Public entry point for the host: needs both ItemID and ModuleID, reloads the article to
    ''' redraw the rating image, and reselects the user's stored rating.
    ''' </summary>
    Public Sub RefreshRating()
        If Not Null.IsNull(ItemID) And Not Null.IsNull(ModuleID) Then
            Dim objDNNArticleController As New DNNArticleController
            Dim objDNNArticleInfor As DNNArticleInfo = objDNNArticleController.GetDNNArticle(ModuleID, ItemID)
            RefreshRating(objDNNArticleInfor)

            If Not Null.IsNull(UserID) Then
                Dim objArticleUserRatingController As New ArticleUserRatingController
                Dim objArticleUserRating As ArticleUserRatingInfo = objArticleUserRatingController.GetArticleUserRating(ItemID, UserID)
                If Not (objArticleUserRating Is Nothing) Then
                    If Ratings.Items.FindByValue(objArticleUserRating.Rating.ToString()) IsNot Nothing Then
                        Ratings.Items.FindByValue(objArticleUserRating.Rating.ToString()).Selected = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the average rating as an image and sets whether the rating button can be clicked.
    ''' </summary>
    Private Sub RefreshRating(ByVal objinfo As DNNArticleInfo)
        Dim strRating As String
        Dim dblRating As Double
        Dim iVoteNumber As Integer = objinfo.VoteNumber
        Dim iVoteTotal As Integer = objinfo.VoteTotal

        If (iVoteNumber < 0) Then
            iVoteNumber = 0
        End If

        dblRating = 0
        If (iVoteNumber > 0) Then
            ' VB's / operator divides as floating point: a total of 17 over 4 votes gives 4.25
            ' rather than a truncated integer.
            dblRating = iVoteTotal / iVoteNumber 'gets the average rating
        End If

        ' The "#" format rounds to a whole number, so 4.25 becomes "4" and the image images/4.gif
        ' is used.
        strRating = dblRating.ToString("#")

        ' A zero average formats as an empty string under "#", so it is mapped to "0" to produce
        ' images/0.gif.
        If strRating = "" Then
            strRating = "0"
        End If
        cmdRating.Text = "<img src=""" + TemplateSourceDirectory + "/images/" + strRating + ".gif"" border=""0"" alt=""rating"" />"
        ' Enabled only when the cookie and role rule allows it and EnableRating is True.
        cmdRating.Enabled = CanMakeComment_Cookie("DNNArticle_Rating") And _EnableRating
    End Sub

    Protected Sub cmdRating_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRating.Click

        plRating.Visible = True
    End Sub
    ''' <summary>
    ''' The cookie name joins user, module, item and key, for example
    ''' "User_5ModuleID_12ItemID_7DNNArticle_Rating", so each user and article pair is tracked
    ''' separately in each browser.
    ''' </summary>
    Private Function CanMakeComment_Cookie(ByVal strkey As String) As Boolean
        Dim objCookie As HttpCookie

        objCookie = Request.Cookies("User_" & UserID.ToString() & "ModuleID_" & ModuleID.ToString() & "ItemID_" & ItemID.ToString() & strkey)
        If (objCookie IsNot Nothing) Then
            ' A browser that has already rated may rate again only if AllowMultiRating is True and
            ' it also passes the role check.
            Return AllowMultiRating And (PortalSecurity.IsInRoles(CommentRoles) Or (CommentRoles = ""))
        Else
            ' An empty CommentRoles lets everyone rate; otherwise the current user must be in one
            ' of the listed roles.
            Return PortalSecurity.IsInRoles(CommentRoles) Or (CommentRoles = "")
        End If
    End Function

    Private Sub AddCookie(ByVal strkey As String)
        Dim objCookie As New HttpCookie("User_" & UserID.ToString() & "ModuleID_" & ModuleID.ToString() & "ItemID_" & ItemID.ToString() & strkey)
        objCookie.Value = "True"
        ' Date.MaxValue as the expiry makes the cookie persistent, so it survives closing the
        ' browser.
        objCookie.Expires = Date.MaxValue
        Response.AppendCookie(objCookie)
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Role list passed to PortalSecurity.IsInRoles; it is empty when never set, and an empty value
    ''' allows everyone.
    ''' </summary>
    Public Property CommentRoles() As String
        Get
            If ViewState("CommentRoles") IsNot Nothing Then
                Return CStr(ViewState("CommentRoles"))
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("CommentRoles") = Value
        End Set
    End Property
#End Region

End Class
