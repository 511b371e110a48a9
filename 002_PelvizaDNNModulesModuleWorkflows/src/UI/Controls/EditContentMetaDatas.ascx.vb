' Edits the metadata of one content item of this module, the item being named by the MWItemId
' request value. Content loads the item through ContentController once per request and caches it
' in _content, so the binding in Page_Load and the update in cmdSave_Click work on the same
' instance. Saving writes it back as a settings update and returns to the page; cancelling just
' returns.
Namespace UI.Controls
    Public Class EditContentMetaDatas
        Inherits DotNetNuke.Entities.Modules.PortalModuleBase

#Region " Event Handlers "

        ''' <summary>
        ''' The Page_Load server event handler on this page is used to populate the title and the metadata editor
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' </remarks>
        Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            If Not Page.IsPostBack Then
                ' The localized Title string is used as a format pattern with the item's title as
                ' its argument; it is set only on the first request because the label keeps its
                ' text through view state.
                lblTitle.Text = String.Format(DotNetNuke.Services.Localization.Localization.GetString("Title", LocalResourceFile), Content.Title)
            End If


            ' Bound on every request, including the save postback.
            peMetaDatas.DataSource = Content.MetaData
            peMetaDatas.DataBind()

        End Sub

#End Region

#Region " Private Members "


        Private _content As Business.ContentInfo

#End Region

#Region " Working Methods "

        Public ReadOnly Property ItemId() As String
            Get
                ' The default Request indexer looks in the query string, form, cookies and server
                ' variables, and gives Nothing when the key is absent.
                Return Request("MWItemId")
            End Get
        End Property

        Public ReadOnly Property Content() As  Business.ContentInfo
            Get
                If _content Is Nothing Then
                    Dim contentController As New Business.ContentController
                    _content = contentController.GetContent(Me.ModuleId, Me.ItemId)
                End If
                Return _content
            End Get
        End Property

#End Region

#Region " Control Event Handlers "

        Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
            Dim controller As New Business.ContentController
            controller.UpdateContent(Me.ModuleId, Content, Business.ContentController.UpdateType.Settings)
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL)
        End Sub

        Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL)
        End Sub

#End Region

    End Class

End Namespace
