Imports System
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.UI.UserControls
Imports System.Web.UI
Partial Public Class ctlPages
    Inherits EditConotrolBase

#Region " Private Members "
    ''' <summary>
    ''' Resource file name handed to Localization.GetResourceFile, so every caption and the menu
    ''' labels are looked up in this control's own resource file.
    ''' </summary>
    Private Myfilename As String = "ctlPages.ascx"

#End Region

#Region " Private Properties "

    ''' <summary>
    ''' Kept in ViewState so it survives postbacks; reads as False until LoadContent has set it for
    ''' the first time.
    ''' </summary>
    Private Property ContentLoaded() As Boolean
        Get
            If ViewState("ContentLoaded") Is Nothing Then
                Return False
            Else
                Return CType(ViewState("ContentLoaded"), Boolean)
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ContentLoaded") = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the ItemId of the page record being edited, not its page number, and persists it in
    ''' ViewState so that save, menu-click and delete handlers on later postbacks act on the same
    ''' record; Null.NullInteger means no page is selected.
    ''' </summary>
    Private Property CurrentPage() As Integer
        Get
            If ViewState("CurrentPage") Is Nothing Then
                Return Null.NullInteger
            Else
                Return CType(ViewState("CurrentPage"), Integer)
            End If
        End Get

        Set(ByVal Value As Integer)
            ViewState("CurrentPage") = Value
        End Set
    End Property

#End Region

#Region " Private Methods "


    ''' <summary>
    ''' Writes the editor fields back to the record named by CurrentPage; if that record cannot be
    ''' found, nothing is saved.
    ''' </summary>
    Private Sub SaveContent()

        Dim objDNNArticlePageController As New DNNArticlePageController
        Dim objDNNArticlePage As DNNArticlePageInfo = objDNNArticlePageController.GetDNNArticlePage(CurrentPage)

        If Not (objDNNArticlePage Is Nothing) Then
            objDNNArticlePage.Content = txtPage.Text
            objDNNArticlePage.Title = txtPageTitle.Text
            objDNNArticlePageController.UpdateDNNArticlePage(objDNNArticlePage)

            ' The order is only applied when the box holds a valid integer: "3" sets Page to 3,
            ' while "" or "abc" leave the stored order as it was, and the title and content are
            ' still saved by the earlier update.
            Dim pageOrder As Integer
            If txtPageOrder.Text <> "" AndAlso Integer.TryParse(txtPageOrder.Text, pageOrder) Then
                objDNNArticlePage.Page = pageOrder
            End If

            objDNNArticlePageController.UpdateDNNArticlePage(objDNNArticlePage)
        End If

    End Sub

    ''' <summary>
    ''' Expects CurrentPage to name an existing page record; LoadContent and the menu handler only
    ''' call it after CurrentPage has been set from the page list.
    ''' </summary>
    Private Sub LoadCurrentContent()
        Dim objDNNArticlePageController As New DNNArticlePageController
        Dim objDNNArticlePage As DNNArticlePageInfo = objDNNArticlePageController.GetDNNArticlePage(CurrentPage)

        txtPage.Text = objDNNArticlePage.Content
        txtPageTitle.Text = objDNNArticlePage.Title
        txtPageOrder.Text = objDNNArticlePage.Page.ToString

    End Sub


#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Rebuilds the page menu from every page of the article in ItemID, then shows the editor with
    ''' the selected page or, when there are no pages, the no-page panel.
    ''' </summary>
    Public Sub LoadContent()
        mnPage.Items.Clear()

        Dim objDNNArticlePageController As New DNNArticlePageController
        Dim objDNNArticlePages As List(Of DNNArticlePageInfo) = objDNNArticlePageController.GetDNNArticlePageByArticle(ItemID)
        Dim objmenuItem As MenuItem
        Dim iCount As Integer = 1

        For Each objDNNArticlePage As DNNArticlePageInfo In objDNNArticlePages
            objmenuItem = New MenuItem
            ' The number in the label is the item's position in the list, not its Page field:
            ' pages with ItemIds 40, 41 and 45 become "Page1", "Page2" and "Page3", with values
            ' "40", "41" and "45".
            objmenuItem.Text = Localization.GetString("Page", Localization.GetResourceFile(Me, Myfilename)) + iCount.ToString()
            objmenuItem.Value = objDNNArticlePage.ItemId.ToString()

            If objmenuItem.Value = CurrentPage.ToString() Then
                objmenuItem.Selected = True
            End If

            mnPage.Items.Add(objmenuItem)
            iCount += 1
        Next

        If objDNNArticlePages.Count = 0 Then
            SetPageEditorVisible(False)
        Else
            ' When nothing is selected yet, as on first load or after a delete, the first page in
            ' the list is picked and its menu item is marked selected.
            If Null.IsNull(CurrentPage) Then
                CurrentPage = objDNNArticlePages(0).ItemId
                mnPage.Items(0).Selected = True
            End If

            SetPageEditorVisible(True)
            ContentLoaded = True

            LoadCurrentContent()
        End If
    End Sub

    ''' <summary>
    ''' Saves before switching, and the order matters: SaveContent must still see the old
    ''' CurrentPage so that edits to the page being left are kept before the new page is loaded.
    ''' </summary>
    Private Sub mnPage_MenuItemClick(ByVal sender As Object, ByVal e As MenuEventArgs) Handles mnPage.MenuItemClick

        SaveContent()

        CurrentPage = Integer.Parse(mnPage.SelectedValue)

        LoadCurrentContent()

    End Sub

    ''' <summary>
    ''' Shows either the editor controls or the no-page panel, never both.
    ''' </summary>
    Private Sub SetPageEditorVisible(ByVal b As Boolean)
        cmdDeletePage.Visible = b
        cmdSavePage.Visible = b

        tbPage.Visible = b
        txtPage.Visible = b

        panelNoPage.Visible = Not (b)

    End Sub
#End Region

#Region " Event Handlers "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lbSaveArticle.Text = Localization.GetString("lbSaveArticle.Text", Localization.GetResourceFile(Me, Myfilename))
        cmdAddPage.Text = Localization.GetString("cmdAddPage.Text", Localization.GetResourceFile(Me, Myfilename))
        cmdDeletePage.Text = Localization.GetString("cmdDeletePage.Text", Localization.GetResourceFile(Me, Myfilename))
        cmdSavePage.Text = Localization.GetString("cmdSavePage.Text", Localization.GetResourceFile(Me, Myfilename))
        lbNoPage.Text = Localization.GetString("NoPage.Text", Localization.GetResourceFile(Me, Myfilename))

        lbPageOrder.Text = Localization.GetString("lbPageOrder.Text", Localization.GetResourceFile(Me, Myfilename))
        lbPageOrder.HelpText = Localization.GetString("lbPageOrder.Help", Localization.GetResourceFile(Me, Myfilename))
        lbPageTitle.Text = Localization.GetString("lbPageTitle.Text", Localization.GetResourceFile(Me, Myfilename))

        lbPageTitle.HelpText = Localization.GetString("lbPageTitle.Help", Localization.GetResourceFile(Me, Myfilename))

        ' The confirm dialog returns false when the user cancels, which stops the delete postback.
        cmdDeletePage.Attributes.Add("onClick", "javascript:return confirm('" + Localization.GetString("DeleteItem") + "');")

        ' With no ItemID the article has not been saved, so pages have nowhere to attach and a
        ' hint is shown instead of the page table.
        If Null.IsNull(ItemID) Then
            tablepages.Visible = False
            lbSaveArticle.Visible = True
        Else
            tablepages.Visible = True
            lbSaveArticle.Visible = False
        End If
    End Sub

    Private Sub cmdAddPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddPage.Click

        ' Saves the page being edited first so that switching to the new page does not lose those
        ' edits.
        If Not Null.IsNull(CurrentPage) Then
            SaveContent()
        End If

        Dim objDNNArticlePageController As New DNNArticlePageController
        Dim objDNNArticlePage As New DNNArticlePageInfo

        ' Numbering follows the article's highest page: if the last page number is 3, the new page
        ' gets Page 4 and the title "Page 4".
        objDNNArticlePage.Page = objDNNArticlePageController.GetLastPageNumber(ItemID) + 1
        objDNNArticlePage.Content = "Add Content of Page " + objDNNArticlePage.Page.ToString
        objDNNArticlePage.ArticleID = ItemID
        objDNNArticlePage.Title = "Page " + objDNNArticlePage.Page.ToString()

        ' The value returned by the add call becomes CurrentPage, so LoadContent selects the new
        ' record in the menu and loads it into the editor.
        CurrentPage = objDNNArticlePageController.AddDNNArticlePage(objDNNArticlePage)

        LoadContent()

    End Sub

    Private Sub cmdDeletePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeletePage.Click
        Dim objDNNArticlePageController As New DNNArticlePageController

        objDNNArticlePageController.DeleteDNNArticlePage(CurrentPage)

        ' Clearing the selection lets LoadContent fall back to the first remaining page, or show
        ' the no-page panel when none are left.
        CurrentPage = Null.NullInteger
        LoadContent()

    End Sub
    Private Sub cmdSavePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSavePage.Click

        SaveContent()

    End Sub
#End Region

End Class
