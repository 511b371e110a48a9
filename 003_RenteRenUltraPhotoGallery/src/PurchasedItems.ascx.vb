Imports DotNetNuke
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security
Imports DotNetNuke.Modules.UltraMediaCart

Public MustInherit Class PurchasedItems
    Inherits GlbControlBase
    Implements Entities.Modules.IActionable

#Region " Private Members "
    ''' <summary>
    ''' Footer text is built by BindData and read by lstPurchasedItems_ItemCreated. As a plain field
    ''' it lasts only for the current request.
    ''' </summary>
    Public Footer As String
    Private _strInvoicePrefix As String = ""
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Visitors with a UserId of zero or less get an empty list, so the grid has no rows and the
    ''' footer reports 0 items. Footer must be filled before DataBind because the footer row's
    ''' ItemCreated copies it during binding.
    ''' </summary>
    Private Sub BindData()
        Dim items As ArrayList
        If UserId <= 0 Then
            items = New ArrayList
        Else
            items = PhotoController.ListPurchasedItems(UserId)
        End If
        lstPurchasedItems.DataSource = items
        Footer = Localization.GetString("Footer", LocalResourceFile)
        ' The localized template may hold [ITEMCOUNT] and [TOTAL]. Each token is replaced only
        ' when present, so the total is summed only if the template asks for it.
        If Footer.IndexOf("[ITEMCOUNT]") >= 0 Then
            Footer = Footer.Replace("[ITEMCOUNT]", items.Count.ToString)
        End If
        If Footer.IndexOf("[TOTAL]") >= 0 Then
            ' Sums ActualPrice over all items, not just the shown page; for example, 2.50 and 4.00
            ' give 6.50. The sum is then formatted with the portal's Currency host setting.
            Dim dblActualPrice As Decimal = 0
            For i As Integer = 0 To items.Count - 1
                dblActualPrice += CType(items(i), PurchasedItemInfo).ActualPrice
            Next
            Footer = Footer.Replace("[TOTAL]", Utility.FormatMoney(dblActualPrice, HostSettingsController.GetHostSettings(PortalId, "Currency"), False))
        End If
        lstPurchasedItems.DataBind()
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property InvoicePrefix() As String
        Get
            ' The setting is read on first use and kept in the field. If the setting is empty,
            ' this check stays true and the setting is read again on every call.
            If _strInvoicePrefix = "" Then
                _strInvoicePrefix = ModuleSetting("InvoicePrefix")
            End If
            Return _strInvoicePrefix
        End Get
    End Property
#End Region

#Region " Public Methods"
    Public Function FormatFileSize(ByVal intSize As Integer) As String
        Return Utility.ConvertToKB(intSize)
    End Function
#End Region

#Region "Base Method Implementations"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then
                ' A positive PageSize enables paging with that size. Any result of zero or less
                ' turns paging off, so all items show on one page.
                Dim intPageSize As Integer = Utility.SafeParse(ModuleSetting("PageSize"))
                If intPageSize > 0 Then
                    lstPurchasedItems.PageSize = intPageSize
                Else
                    lstPurchasedItems.AllowPaging = False
                End If
                LocalizeDataGrid(lstPurchasedItems)
                BindData()
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub lstPurchasedItems_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles lstPurchasedItems.ItemCreated
        If e.Item.ItemType = ListItemType.Footer Then
            e.Item.Cells(0).Text = Footer
            e.Item.Cells(0).CssClass = "CartItem_Footer"
            e.Item.Cells(0).HorizontalAlign = HorizontalAlign.Right
            ' Collapses the footer into one cell spanning every column. The span is taken from the
            ' original cell count, then cells are removed from the last down to index 1 so no
            ' removal shifts one still to go. With 5 columns, the span is 5 and cells 4, 3, 2 and
            ' 1 are removed.
            e.Item.Cells(0).ColumnSpan = e.Item.Cells.Count
            For j As Integer = e.Item.Cells.Count - 1 To 1 Step -1
                e.Item.Cells.RemoveAt(j)
            Next
        End If
    End Sub

    Private Sub lstPurchasedItems_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles lstPurchasedItems.PageIndexChanged
        ' Rebinding shows the new page and also recomputes Footer, which is not kept between
        ' requests.
        lstPurchasedItems.CurrentPageIndex = e.NewPageIndex
        BindData()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lstPurchasedItems As System.Web.UI.WebControls.DataGrid

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
#End Region

#Region " Optional Interfaces "

    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            ' Adds the single Settings action, which points at the ModuleSettings edit control and
            ' is limited to users with Edit access.
            Actions.Add(GetNextActionID, Localize(Entities.Modules.Actions.ModuleActionType.ModuleSettings), Entities.Modules.Actions.ModuleActionType.ModuleSettings, "", "", EditUrl("ModuleSettings"), False, Security.SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property

#End Region

End Class
