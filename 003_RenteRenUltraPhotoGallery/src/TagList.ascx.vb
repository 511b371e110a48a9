' Renders a tag cloud whose links lead into a chosen gallery module. Page_Load reads its settings
' with defaults and asks TagController for the target module's tags. It orders them by photo count
' so GetLevel can grade each tag by rank, wraps each one in a TagExInfo that carries that grade,
' then re-sorts alphabetically and binds the repeater. rptTags_ItemDataBound hands each row to
' BindBody, which fills the body template's tokens and adds the markup as a Literal. The fields
' set in Page_Load carry the template, current tag and navigation targets into BindBody, so
' binding must come after them.
Imports System.Collections.Generic
Imports DotNetNuke
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public MustInherit Class TagList
    Inherits GlbControlBase
    Implements Entities.Modules.IActionable

    Dim intTagId As Int32
    Dim strBodyTemplate As String
    Dim intNavigationTab As Int32
    Dim intNavigationModule As Int32

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' this module will have a tagId parameter in the querystring that will be used to hightlight which tag is the current one
            intTagId = Utility.SafeParse(Me.Request.QueryString("TagId"))
            ' A negative MaxResults falls back to 50; zero and positive values pass through
            ' unchanged.
            Dim intMaxResults As Int32 = Utility.SafeParse(Me("MaxResults"))
            If intMaxResults < 0 Then
                intMaxResults = 50
            End If
            Dim strSortingField As String = Me("SortingField")
            If strSortingField = "" Then
                strSortingField = "Photos"
            End If
            ' body template contains tokens such as [TAG], [PHOTOS] and [LINK]
            strBodyTemplate = Me("BodyTemplate")
            If strBodyTemplate = "" Then
                strBodyTemplate = "<a href='[LINK]'><font class='[CLOUDCSSCLASS]'>[TAG]</font></a>"
            End If
            ' A negative TabId setting makes the links point at the current page's tab.
            intNavigationTab = Utility.SafeParse(Me("TabId"))
            If intNavigationTab < 0 Then
                intNavigationTab = Me.TabId
            End If
            intNavigationModule = Utility.SafeParse(Me("ModuleId"))
            ' Without a target module there is nothing to list, so a localized NotConfigured
            ' message replaces the cloud and binding is skipped.
            If intNavigationModule <= 0 Then
                Dim objLiteral As New Literal
                objLiteral.Text = Localize("NotConfigured")
                Me.Controls.Add(objLiteral)
                Exit Sub
            End If

            Dim objArray As ArrayList = TagController.List(intNavigationModule, intMaxResults, strSortingField)

            ' sort items by photo number
            objArray.Sort(New TagPopularityComparer)
            ' assign cloud css classes
            Dim intTotalItems As Int32 = objArray.Count
            ' The popularity order matters here: position i+1 is the tag's rank, so the
            ' most-photographed tag gets rank 1. Each TagInfo is replaced in place by a TagExInfo,
            ' which the alphabetical sort and BindBody's cast then rely on.
            For i As Int32 = 0 To intTotalItems - 1
                Dim objTagInfo As TagInfo = objArray(i)
                Dim objTagExInfo As New TagExInfo(objTagInfo)
                objTagExInfo.Level = GetLevel(4, i + 1, intTotalItems)
                objArray(i) = objTagExInfo
            Next
            ' sort strings
            objArray.Sort(New TagAlphabeticalComparer)

            rptTags.DataSource = objArray
            rptTags.DataBind()

        Catch exc As Exception    'Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub rptTags_ItemDataBound(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptTags.ItemDataBound
        ' Header, footer and separator rows carry no tag, so only item rows are bound.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            BindBody(e.Item.Controls, CType(e.Item.DataItem, TagExInfo))
        End If
    End Sub

    ''' <summary>
    ''' Shrinks a threshold, starting from total, by two thirds per step from the top level down,
    ''' and returns the first level whose threshold the rank reaches. Each product is rounded back
    ''' to Int32. With levels 4 and total 10 the thresholds are 7, 5, 3 and 2: rank 10 gives 4, rank
    ''' 5 gives 3, and rank 1 passes them all and returns 1. So the most popular tags get the lowest
    ''' level.
    ''' </summary>
    Function GetLevel(ByVal levels As Int32, ByVal index As Int32, ByVal total As Int32) As Int32
        Dim intTotal As Int32 = total
        Dim intLevel As Int32 = levels
        While intLevel >= 1
            intTotal = intTotal * (2 / 3)
            If Not (index < intTotal) Then
                Return intLevel
            End If
            intLevel -= 1
        End While
        Return 1
    End Function

    ''' <summary>
    ''' Tokens are replaced in turn: [TAGID], then [TAG] with the HTML-encoded name, then [PHOTOS],
    ''' [LINK] and [CLOUDCSSCLASS] when present. The link opens the target module's search control
    ''' filtered by this tag on intNavigationTab. The CSS class is TagCloudLevel plus the level from
    ''' GetLevel, for example TagCloudLevel4.
    ''' </summary>
    Private Sub BindBody(ByRef controls As ControlCollection, ByVal objTagInfo As TagExInfo)
        Dim strBody As String = strBodyTemplate
        Dim objLiteral As New Literal
        strBody = strBody.Replace("[TAGID]", objTagInfo.ItemId.ToString)
        Dim strTag As String = System.Web.HttpUtility.HtmlEncode(objTagInfo.Tag)
        If objTagInfo.ItemId = intTagId Then
            strBody = strBody.Replace("[TAG]", "<span class='CurrentItem'>" & strTag & "</span>")
        Else
            strBody = strBody.Replace("[TAG]", strTag)
        End If
        If strBody.IndexOf("[PHOTOS]") >= 0 Then
            strBody = strBody.Replace("[PHOTOS]", objTagInfo.Photos.ToString)
        End If
        If strBody.IndexOf("[LINK]") >= 0 Then
            strBody = strBody.Replace("[LINK]", NavigateURL(intNavigationTab, "", "mid=" + intNavigationModule.ToString + "&ctl=search&tagId=" + objTagInfo.ItemId.ToString))
        End If
        If strBody.IndexOf("[CLOUDCSSCLASS]") >= 0 Then
            strBody = strBody.Replace("[CLOUDCSSCLASS]", "TagCloudLevel" + objTagInfo.Level.ToString)
        End If
        objLiteral.Text = strBody
        controls.Add(objLiteral)
    End Sub

    Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New ModuleActionCollection
            ' Offers a single settings action, shown at Edit access, pointing at the
            ' ModuleSettings control.
            Actions.Add(GetNextActionID, Localize("ModuleSettings.Action"), "ModuleSettings.Action", "", "icon_hostsettings_16px.gif", EditUrl("ModuleSettings"), False, DotNetNuke.Security.SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class

Public Class TagAlphabeticalComparer
    Implements IComparer

    ''' <summary>
    ''' Orders by tag text with String.CompareTo, a culture-sensitive comparison. It casts to
    ''' TagInfo, so it accepts TagExInfo items too.
    ''' </summary>
    Public Function Compare(ByVal a As Object, ByVal b As Object) As Int32 _
    Implements IComparer.Compare
        Dim Photo1 As TagInfo = CType(a, TagInfo)
        Dim Photo2 As TagInfo = CType(b, TagInfo)

        Return Photo1.Tag.CompareTo(Photo2.Tag)
    End Function

End Class

Public Class TagPopularityComparer
    Implements IComparer

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Int32 _
    Implements IComparer.Compare
        Dim Photo1 As TagInfo = CType(a, TagInfo)
        Dim Photo2 As TagInfo = CType(b, TagInfo)

        ' The arguments are swapped so larger photo counts sort first.
        Return Photo2.Photos.CompareTo(Photo1.Photos)
    End Function

End Class

Public Class TagExInfo
    Inherits TagInfo

    Private _level As Int32
    Public Property Level() As Int32
        Get
            Return _level
        End Get
        Set(ByVal Value As Int32)
            _level = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the base fields from an existing TagInfo; Level stays zero until Page_Load sets it.
    ''' </summary>
    Sub New(ByVal _tagInfo As TagInfo)
        Me.ItemId = _tagInfo.ItemId
        Me.Photos = _tagInfo.Photos
        Me.CreatedByUser = _tagInfo.CreatedByUser
        Me.CreatedByDate = _tagInfo.CreatedByDate
        Me.Tag = _tagInfo.Tag
    End Sub

End Class
