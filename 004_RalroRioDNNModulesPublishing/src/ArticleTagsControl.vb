Imports RalroRio.DNN.Modules.Publishing.DAL

''' <summary>
''' The tags of the page's article (?ArticleID) as a dual list: the portal's tags (ISelectData) on one side,
''' the article's on the other. Add and Remove go through the links' IDualListController, which refuses a
''' user without the edit right.
''' </summary>
Public Class ArticleTagsControl
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    Protected lstAvailable As ListBox
    Protected lstAssigned As ListBox
    Protected lblMessage As Label

    Private ReadOnly Links As IDualListController = New ControllerArticleTag

    ''' <summary>
    ''' The value is 0 when ArticleID is missing or not an integer, because TryParse leaves the
    ''' value at 0 on failure.
    ''' </summary>
    Private ReadOnly Property ArticleID As Integer
        Get
            Dim id As Integer
            Integer.TryParse(Request.QueryString("ArticleID"), id)
            Return id
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Binding only on the first load lets view state carry the lists across postbacks, so the
        ' user's selections are still there when Move reads them.
        If Not IsPostBack Then Bind()
    End Sub

    Private Sub Bind()
        lstAssigned.Items.Clear()
        lstAvailable.Items.Clear()
        ' Assigned tags are filled first, so the next loop can leave out any portal tag whose
        ' TagID already appears there.
        For Each t As InfoArticleTag In (New ControllerArticleTag).GetArticleTagsByArticleID(ArticleID)
            lstAssigned.Items.Add(New ListItem(t.TagName, t.TagID.ToString()))
        Next
        For Each t As InfoTag In CType(CType(New ControllerTag, ISelectData).SelectData(PortalId, False, -1, Common.GetCurrentCulture()), List(Of InfoTag))
            If lstAssigned.Items.FindByValue(t.TagID.ToString()) Is Nothing Then lstAvailable.Items.Add(New ListItem(t.Name, t.TagID.ToString()))
        Next
    End Sub

    Protected Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
        Move(lstAvailable, True)
    End Sub

    Protected Sub cmdRemove_Click(ByVal sender As Object, ByVal e As EventArgs)
        Move(lstAssigned, False)
    End Sub

    Private Sub Move(ByVal list As ListBox, ByVal add As Boolean)
        ' Each selected item goes to the controller on its own. A refused item sets the message
        ' but does not stop the loop, so one refusal still lets the other items through.
        For Each item As ListItem In list.Items
            If Not item.Selected Then Continue For
            Dim done As Boolean = If(add, Links.AddItem(item.Value, item.Text, ArticleID, UserId, PortalId), Links.RemoveItem(item.Value, item.Text, ArticleID, UserId, PortalId))
            If Not done Then lblMessage.Text = DotNetNuke.Services.Localization.Localization.GetString("NotAllowed", LocalResourceFile)
        Next
        ' Rebinding reloads both lists from the store, so they show what was actually saved,
        ' refused items included.
        Bind()
    End Sub
End Class
