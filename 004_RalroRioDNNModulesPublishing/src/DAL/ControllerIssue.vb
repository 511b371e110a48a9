' Maps issue rows from the DataProvider singleton into InfoIssue objects, and sends InfoIssue
' fields back to the provider as separate arguments for inserts and updates. Lookups filter by
' portal, deleted flag and locale, and some also take a module ID list given as text. SelectData
' picks between the full list and the approved list by admin status. The two overrides let
' ControllerBase read and write the Se fields of an issue. No state is held, so calls can come in
' any order.
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Namespace DAL
Public Class ControllerIssue
    Inherits ControllerBase
    Implements IImportable, ISelectData

#Region " Methods "

    ''' <summary>
    ''' RalroRioModuleIDs is a string list of module IDs, so a single ID is passed as its text form.
    ''' </summary>
    Public Function GetIssues(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As List(Of InfoIssue)
        Return CBO.FillCollection(Of InfoIssue)(DataProvider.Instance().GetIssue_s(Deleted, PortalID, RalroRioModuleIDs, Locale))
    End Function

    Public Function GetIssuesByIDList(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal IssueIDs As String, ByVal Locale As String) As List(Of InfoIssue)
        Return CBO.FillCollection(Of InfoIssue)(DataProvider.Instance().GetIssue_sByIDList(Deleted, PortalID, IssueIDs, Locale))
    End Function

    ''' <summary>
    ''' Returns Nothing when no row matches, because CBO.FillObject produces no object from an empty
    ''' reader. GetSeInfoById returns this result as it is.
    ''' </summary>
    Public Function GetIssue(ByVal IssueID As Integer, ByVal Deleted As Boolean, ByVal PortalID As Integer) As InfoIssue
        Return CBO.FillObject(DataProvider.Instance().GetIssue_(IssueID, Deleted, PortalID), GetType(InfoIssue))
    End Function
    ''' <summary>
    ''' CurrentIssueOnly and PostedBeforeDate go straight to the provider. For non-admin users,
    ''' SelectData calls this with CurrentIssueOnly False and PostedBeforeDate set to Date.Now.
    ''' </summary>
    Public Function GetApprovedIssues(ByVal PortalID As Integer, ByVal CurrentIssueOnly As Boolean, ByVal PostedBeforeDate As Date, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As List(Of InfoIssue)
        Return CBO.FillCollection(Of InfoIssue)(DataProvider.Instance().GetCurrentIssue_(PortalID, CurrentIssueOnly, PostedBeforeDate, RalroRioModuleIDs, Locale))
    End Function
    Public Function GetIssuesForNavigation(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal Locale As String) As List(Of InfoIssue)
        Return CBO.FillCollection(Of InfoIssue)(DataProvider.Instance().GetIssuesForNavigation(Deleted, PortalID, Locale))
    End Function
    ''' <summary>
    ''' Uses the AddIssue overload that takes no locale strings, so an imported issue carries only
    ''' the Locale and SiblingID already set on it. An item that is not an InfoIssue throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
        Return AddIssue(CType(item, InfoIssue))
    End Function

    ''' <summary>
    ''' IssueID is not sent, and the caller gets the provider's integer result. Every other field,
    ''' including RalroRioModuleID, Locale and SiblingID, is read from the object.
    ''' </summary>
    Public Function AddIssue(ByVal objIssue_ As InfoIssue) As Integer
        Return DataProvider.Instance.AddIssue_(objIssue_.PortalID, objIssue_.IssueName, objIssue_.IssueDate, objIssue_.Approved, objIssue_.Description, objIssue_.ThumbnailImage, objIssue_.FullSizeImage, objIssue_.IsCurrentIssue, objIssue_.CreatedByUserID, objIssue_.CurrentOwnerUserID, objIssue_.Deleted, objIssue_.Keywords, objIssue_.HomepageTabID, objIssue_.RalroRioModuleID, objIssue_.Locale, objIssue_.SiblingID, objIssue_.DisplayOrder)
    End Function

    Public Function AddIssue(ByVal objIssue_ As InfoIssue, ByVal AllLocales As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer
        Return DataProvider.Instance.AddIssue_(objIssue_.PortalID, objIssue_.IssueName, objIssue_.IssueDate, objIssue_.Approved, objIssue_.Description, objIssue_.ThumbnailImage, objIssue_.FullSizeImage, objIssue_.IsCurrentIssue, objIssue_.CreatedByUserID, objIssue_.CurrentOwnerUserID, objIssue_.Deleted, objIssue_.Keywords, objIssue_.HomepageTabID, objIssue_.RalroRioModuleID, objIssue_.Locale, objIssue_.SiblingID, objIssue_.DisplayOrder, AllLocales, DefaultLocale, CurrentLocale)
    End Function

    Public Sub UpdateIssue(ByVal objIssue_ As InfoIssue)
        ' RalroRioModuleID is not passed, so a changed module ID on the object is not saved here;
        ' use AddIssue for that field.
        DataProvider.Instance().UpdateIssue_(objIssue_.IssueID, objIssue_.PortalID, objIssue_.IssueName, objIssue_.IssueDate, objIssue_.Approved, objIssue_.Description, objIssue_.ThumbnailImage, objIssue_.FullSizeImage, objIssue_.IsCurrentIssue, objIssue_.CreatedByUserID, objIssue_.CurrentOwnerUserID, objIssue_.Deleted, objIssue_.Keywords, objIssue_.HomepageTabID, objIssue_.Locale, objIssue_.SiblingID, objIssue_.DisplayOrder)
    End Sub

    ''' <summary>
    ''' Only IssueID, PortalID, RalroRioModuleID and Locale are sent. The other fields on the
    ''' object, IsCurrentIssue included, have no effect on this call.
    ''' </summary>
    Public Sub UpdateIssueCurrent(ByVal objIssue_ As InfoIssue)
        DataProvider.Instance().UpdateIssue_Current(objIssue_.IssueID, objIssue_.PortalID, objIssue_.RalroRioModuleID, objIssue_.Locale)
    End Sub

    Public Sub UpdateIssueCoverStory(ByVal IssueID As Integer, ByVal CoverStoryArticleID As Integer)
        DataProvider.Instance().UpdateIssue_CoverStory(IssueID, CoverStoryArticleID)
    End Sub

    Public Sub DeleteIssue(ByVal IssueID As Integer, ByVal PortalID As Integer)
        DataProvider.Instance().DeleteIssue_(IssueID, PortalID)
    End Sub

    Public Sub AddIssuesForNewLocales(ByVal PortalId As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
        DataProvider.Instance.AddIssuesForNewLocales_(PortalId, NewLocaleString, DefaultLocale)
    End Sub

#End Region
    ''' <summary>
    ''' Module ID 12 becomes the text "12", matching the string module list both getters expect.
    ''' Admins get the non-deleted issues from GetIssues, and other users get the GetApprovedIssues
    ''' result.
    ''' </summary>
    Public Function SelectData(ByVal PortalId As Integer, ByVal isadmin As Boolean, ByVal RalroRioModuleID As Integer, ByVal Locale As String) As Object Implements ISelectData.SelectData
        If isadmin Then
            Return GetIssues(False, PortalId, RalroRioModuleID.ToString, Locale)
        Else
            Return GetApprovedIssues(PortalId, False, Date.Now, RalroRioModuleID.ToString, Locale)
        End If
    End Function
    ''' <summary>
    ''' EntityID, not a field of infoObject, identifies the issue. The nine values all come from
    ''' base-class fields, so any InfoObjectBase subtype can be passed in.
    ''' </summary>
    Public Overrides Sub UpdateSeInfo(ByVal EntityID As Integer, ByVal infoObject As InfoObjectBase)
        DataProvider.Instance.UpdateIssueSeInfo(EntityID, infoObject.SeDescription, infoObject.SeKeywords, infoObject.SeUrlTitle, infoObject.SeTitle, infoObject.HomepageTabID, infoObject.HeaderTemplate, infoObject.ListTemplate, infoObject.DetailTabID, infoObject.DetailTemplate)
    End Sub
    ''' <summary>
    ''' Asks only for non-deleted issues, so a deleted or unknown ID gives Nothing. The InfoIssue is
    ''' returned typed as InfoObjectBase to match the override.
    ''' </summary>
    Public Overrides Function GetSeInfoById(ByVal EntityID As Integer, ByVal PortalId As Integer) As InfoObjectBase
        Dim objIss As InfoIssue = GetIssue(EntityID, False, PortalId)
        Return objIss

    End Function
End Class
End Namespace
