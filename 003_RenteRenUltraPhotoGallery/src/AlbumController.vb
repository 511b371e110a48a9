' Manages photo-gallery albums: it loads and caches album records, creates, updates and deletes
' them along with their photos and folders, and checks role-based permissions. It also feeds the
' portal search index and imports photos from a folder on disk or from an RSS media feed. Cached
' entries are keyed by cacheKey plus a scope letter and an id ("A" for one album, "M" for a
' module's albums, "P" for a portal's albums). Every write path goes through AlbumChanged so that
' these three entries are dropped and the next read reloads them from the data provider.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Web.HttpContext
Imports System.ComponentModel

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Search
Imports System.Security 
Imports System.Xml

Public Class AlbumController
    Inherits ControllerBase
    Implements ISearchable

#Region "Private Access"


    ''' <summary>
    ''' Prefix shared by every album cache key; for example, album 42 is cached as "UMG_ALBUMSA42"
    ''' and module 7's list as "UMG_ALBUMSM7".
    ''' </summary>
    Private Shared cacheKey As String = "UMG_ALBUMS"

#End Region

#Region "ISearchable"

    ''' <summary>
    ''' Builds one search item per album and one per photo in each album of the module, taking the
    ''' date from the later of CreatedDate and LastModifiedDate.
    ''' </summary>
    Function GetSearchItems(ByVal ModInfo As ModuleInfo) As SearchItemInfoCollection Implements ISearchable.GetSearchItems
        Dim SearchItemCollection As New SearchItemInfoCollection
        Dim mDate As DateTime
        Dim objAlbum As AlbumInfo

        Dim arr As ArrayList = List(ModInfo.ModuleID)
        Dim i As Integer
        Dim j As Integer
        For i = 0 To arr.Count - 1
            objAlbum = CType(arr(i), AlbumInfo)
            ' Albums whose title and description are both empty are left out of the index, but
            ' their photos are still scanned below.
            If objAlbum.Title + objAlbum.Description <> "" Then

                mDate = objAlbum.CreatedDate
                If objAlbum.LastModifiedDate > mDate Then mDate = objAlbum.LastModifiedDate

                ' The album item's key is "AlbumId=N", and the same text is passed as its last
                ' query string.
                Dim SearchItem As SearchItemInfo = New SearchItemInfo(objAlbum.Title, _
                    objAlbum.Description, objAlbum.CreatedByUser, _
                    mDate, ModInfo.ModuleID, _
                    "AlbumId=" & objAlbum.ItemId.ToString, objAlbum.Title & " " & objAlbum.Description, "AlbumId=" & objAlbum.ItemId.ToString, Null.NullInteger)
                SearchItemCollection.Add(SearchItem)
            End If

            'retrieve photos
            Dim alPhotos As ArrayList = PhotoController.List(objAlbum.ItemId, True)
            For j = 0 To alPhotos.Count - 1
                Dim objPhoto As PhotoInfo = CType(alPhotos(j), PhotoInfo)
                If objPhoto.Title + objPhoto.Description <> "" Then
                    mDate = objPhoto.CreatedDate
                    If objPhoto.LastModifiedDate > mDate Then mDate = objPhoto.LastModifiedDate

                    ' A photo item uses DisplayDescription as its description and the raw
                    ' Description in its content; its key is "PhotoId=N" and its last query string
                    ' carries both ids, e.g. "AlbumId=3&PhotoId=15".
                    Dim SearchItem As SearchItemInfo = New SearchItemInfo(objPhoto.Title, _
                        objPhoto.DisplayDescription, objPhoto.CreatedByUser, _
                        mDate, ModInfo.ModuleID, _
                        "PhotoId=" & objPhoto.ItemId.ToString, objPhoto.Title & " " & objPhoto.Description, "AlbumId=" & objAlbum.ItemId.ToString & "&PhotoId=" & objPhoto.ItemId.ToString, Null.NullInteger)
                    SearchItemCollection.Add(SearchItem)
                End If
            Next
        Next

        Return SearchItemCollection
    End Function

#End Region

#Region "Retrieval"

    ''' <summary>
    ''' Returns one album from the "A" cache entry or from the data provider. Only a found album is
    ''' cached, so a missing id queries the database on every call and returns Nothing.
    ''' </summary>
    Public Shared Function [Get](ByVal itemId As Integer) As AlbumInfo
        Dim cacheKey As String = AlbumController.cacheKey & "A" & itemId.ToString
        Dim obj As Object = CType(DataCache.GetCache(cacheKey), AlbumInfo)
        If obj Is Nothing Then
            Dim objAlbum As AlbumInfo
            objAlbum = CType(CBO.FillObject(DataProvider.Instance().GetAlbum(itemId), GetType(AlbumInfo)), AlbumInfo)
            If objAlbum Is Nothing Then
                Return Nothing
            Else
                DataCache.SetCache(cacheKey, objAlbum)
                Return objAlbum
            End If
        Else
            Return CType(obj, AlbumInfo)
        End If
    End Function

    Public Shared Function GetFirst(ByVal moduleId As Integer) As AlbumInfo
        'No Caching can go here.
        Return CType(CBO.FillObject(DataProvider.Instance().GetFirstAlbum(moduleId), GetType(AlbumInfo)), AlbumInfo)
    End Function

    ''' <summary>
    ''' Returns every album of a module, cached under the "M" key; AlbumChanged clears this entry
    ''' whenever any album of the module changes.
    ''' </summary>
    Public Shared Function List(ByVal moduleId As Integer) As ArrayList
        Dim cacheKey As String = AlbumController.cacheKey & "M" & moduleId.ToString
        Dim obj As Object = CType(DataCache.GetCache(cacheKey), ArrayList)
        If obj Is Nothing Then
            Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().ListAlbum(moduleId, -1), GetType(AlbumInfo))
            DataCache.SetCache(cacheKey, arr)
            Return arr
        Else
            Return CType(obj, ArrayList)
        End If
    End Function

    ''' <summary>
    ''' Reads albums under one parent straight from the database without caching, so callers such as
    ''' ListComposable can remove items from the returned list.
    ''' </summary>
    Public Shared Function List(ByVal moduleId As Integer, ByVal parentId As Integer) As ArrayList
        'don't cache db retrieval with categories yet
        Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().ListAlbum(moduleId, parentId), GetType(AlbumInfo))
        Return arr
    End Function

    Public Shared Function List(ByVal moduleId As Integer, ByVal max As Integer, ByVal sortBy As String) As ArrayList
        'don't cache db retrieval for top albums list yet
        Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().ListAlbum(moduleId, max, sortBy), GetType(AlbumInfo))
        Return arr
    End Function

    Public Shared Function ListByUser(ByVal moduleId As Integer, ByVal parentId As Integer, ByVal userId As Integer) As ArrayList
        Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().ListAlbumByUser(moduleId, parentId, userId), GetType(AlbumInfo))
        Return arr
    End Function

    Public Shared Function ListByUserWork(ByVal moduleId As Integer, ByVal userId As Integer) As ArrayList
        Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().ListAlbumByUserWork(moduleId, userId), GetType(AlbumInfo))
        Return arr
    End Function

    ''' <summary>
    ''' Portal-wide album list cached under the "P" key, which AlbumChanged clears using the album's
    ''' PortalId.
    ''' </summary>
    Public Shared Function ListByPortal(ByVal portalId As Integer) As ArrayList
        Dim cacheKey As String = AlbumController.cacheKey & "P" & portalId.ToString
        Dim obj As Object = CType(DataCache.GetCache(cacheKey), ArrayList)
        If obj Is Nothing Then
            Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().ListAlbumByPortal(portalId), GetType(AlbumInfo))
            DataCache.SetCache(cacheKey, arr)
            Return arr
        Else
            Return CType(obj, ArrayList)
        End If
    End Function

    Public Shared Function ListTransferableAlbum(ByVal maxItems As Integer) As ArrayList
        'don't cache db retrieval for transfer yet
        Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().ListTransferableAlbum(maxItems), GetType(AlbumInfo))
        Return arr
    End Function


    ''' <summary>
    ''' Albums under parentId that the user may compose into: RSS albums are dropped, and so are
    ''' albums that fail the Composing permission check.
    ''' </summary>
    Public Shared Function ListComposable(ByVal moduleId As Integer, ByVal userInfo As UserInfo, ByVal parentId As Integer) As ArrayList
        Dim arr As ArrayList = List(moduleId, parentId)
        Dim i As Integer

        ' Walks backwards so that RemoveAt never shifts an index that has not been visited yet.
        For i = arr.Count - 1 To 0 Step -1
            Dim objAlbum As AlbumInfo = CType(arr(i), AlbumInfo)
            If objAlbum.IsRss Then
                arr.RemoveAt(i)
            ElseIf Not HasPermission(CType(arr(i), AlbumInfo), userInfo, PermissionType.Composing) Then
                arr.RemoveAt(i)
            End If
        Next
        Return arr
    End Function

#End Region

#Region "Operation"

    ''' <summary>
    ''' Deletes an album in this order: clear its cache entries, delete each photo through
    ''' PhotoController, remove the folder through the file-system controller when CanDelete is set,
    ''' and finally delete the database row.
    ''' </summary>
    Public Shared Sub Delete(ByVal fsc As FileSystemController, ByVal itemId As Integer)
        Dim objAlbum As AlbumInfo = [Get](itemId)
        AlbumChanged(objAlbum)

        Dim i As Integer

        ' The Photos count on the album decides whether the photo list is fetched at all; with 0,
        ' no photos are loaded or deleted.
        If objAlbum.Photos > 0 Then
            Dim arr As ArrayList = PhotoController.List(itemId, False)
            For i = 0 To arr.Count - 1
                PhotoController.Delete(fsc, CType(arr(i), PhotoInfo).ItemId)
            Next
        End If
        If objAlbum.CanDelete Then
            fsc.DeleteAlbum(objAlbum)
        End If
        DataProvider.Instance().DeleteAlbum(itemId)
    End Sub

    ''' <summary>
    ''' Inserts the album, stores the new id on it and, when a file-system controller is given,
    ''' creates its folder; with Nothing, only the database row is created.
    ''' </summary>
    Public Shared Function Add(ByVal objFileSystemController As FileSystemController, ByVal objAlbum As AlbumInfo) As Integer
        ' An Owner of 0 means no owner has been set, so the creator becomes the owner.
        If objAlbum.Owner = 0 Then objAlbum.Owner = objAlbum.CreatedByUser
        ' ItemId is still unset here, so only the module and portal list entries are cleared, not
        ' an "A" entry.
        AlbumChanged(objAlbum)
        Dim itemId As Integer = DataProvider.Instance().AddAlbum( _
            objAlbum)
        objAlbum.ItemId = itemId

        If objFileSystemController Is Nothing Then
            Return itemId
        End If

        ' The folder path can only contain the real id after the insert; for example,
        ' "Albums/(Album ID)/" with new id 17 becomes "Albums/17/".
        If objAlbum.ServerPath.IndexOf("(Album ID)") > 0 Then
            objAlbum.ServerPath = objAlbum.ServerPath.Replace("(Album ID)", objAlbum.ItemId.ToString())
        End If

        objFileSystemController.AddAlbum(objAlbum)

        Return itemId
    End Function

    ''' <summary>
    ''' Compares the stored album (read directly from the database, not from the cache) with the
    ''' edited one before saving it.
    ''' </summary>
    Public Shared Sub Update(ByVal objFileSystemController As FileSystemController, ByVal objAlbum As AlbumInfo)
        Dim objOldAlbum As AlbumInfo = CType(CBO.FillObject(DataProvider.Instance().GetAlbum(objAlbum.ItemId()), GetType(AlbumInfo)), AlbumInfo)
        ' Changing either thumbnail dimension rebuilds the thumbnails of every photo that
        ' qualifies in RegenerateThumbnails.
        If objOldAlbum.TnWidth <> objAlbum.TnWidth Or objOldAlbum.TnHeight <> objAlbum.TnHeight Then
            RegenerateThumbnails(objFileSystemController, objAlbum)
        End If

        ' A different feed URL deletes all existing photos of the album before the new values are
        ' saved.
        If objOldAlbum.RssUrl <> objAlbum.RssUrl Then
            Dim arr As ArrayList = PhotoController.List(objAlbum.ItemId, False)
            Dim i As Integer
            For i = 0 To arr.Count - 1
                Dim objPhoto As PhotoInfo = CType(arr(i), PhotoInfo)
                PhotoController.Delete(objFileSystemController, objPhoto)
            Next
            objAlbum.LastModifiedDate = DateTime.MinValue
        End If

        QuickUpdate(objAlbum)
        objFileSystemController.NofityChange()
    End Sub

    ''' <summary>
    ''' Rebuilds thumbnails only for photos with an empty AWS_PhotoKey, and saves each one after
    ''' regenerating it; the others are left unchanged.
    ''' </summary>
    Private Shared Sub RegenerateThumbnails(ByVal objFileSystemController As FileSystemController, ByVal objAlbum As AlbumInfo)
        Dim arr As ArrayList = PhotoController.List(objAlbum.ItemId, False)
        Dim i As Integer
        For i = 0 To arr.Count - 1
            Dim objPhoto As PhotoInfo = CType(arr(i), PhotoInfo)
            If objPhoto.AWS_PhotoKey = "" Then
                objFileSystemController.RegenerateThumnails(objPhoto, objAlbum)
                PhotoController.Update(objFileSystemController, objPhoto)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the album and then clears its cache entries, so the next Get or List reloads what was
    ''' just written.
    ''' </summary>
    Public Shared Sub QuickUpdate(ByVal objAlbum As RenteRen.UltraPhotoGallery.AlbumInfo)
        DataProvider.Instance().UpdateAlbum(objAlbum)
        AlbumChanged(objAlbum)
    End Sub

#End Region

#Region "Supporting Methods"

    ''' <summary>
    ''' Grants access when the user is the album's owner, when a role or the username appears in the
    ''' album's role list for this permission type, or when the user is a super user. Users with an
    ''' id of 0 or less are refused unless they own the album.
    ''' </summary>
    Public Shared Function HasPermission(ByVal objAlbum As AlbumInfo, ByVal userInfo As UserInfo, ByVal type As PermissionType) As Boolean
        Dim userId As Integer = userInfo.UserID
        Dim roles As String()

        If objAlbum Is Nothing Then
            Return False
        End If

        ' The Owner > 0 test stops an unset owner of 0 from matching a user id of 0.
        If objAlbum.Owner > 0 And objAlbum.Owner = userId Then
            Return True
        End If

        If userId <= 0 Then
            Return False
        Else
            roles = userInfo.Roles
            If roles Is Nothing Then
                ' Falls back to the role controller only when the UserInfo has no roles loaded.
                roles = New RoleController().GetRolesByUser(userInfo.UserID, userInfo.PortalID)
            End If
            ' Grows the array by one slot and puts the username there, so permission lists can
            ' name individual users as well as roles.
            ReDim Preserve roles(roles.Length)
            roles(roles.Length - 1) = userInfo.Username


            If HasPermission(objAlbum, roles, type) Then
                Return True
            End If
            Return userInfo.IsSuperUser
        End If
    End Function

    ''' <summary>
    ''' Chooses the role list for the permission type and wraps it in commas, so each entry matches
    ''' as a whole token. For example, ",Editors,Members," matches "Members" but not "Member", and
    ''' the match ignores case. An unknown type leaves the string as ",,", which matches no role.
    ''' </summary>
    Private Shared Function HasPermission(ByVal objAlbum As AlbumInfo, ByVal roles() As String, ByVal type As PermissionType) As Boolean
        Dim permissionString As String
        Dim i As Integer

        If objAlbum Is Nothing Then
            Return False
        End If
        permissionString = ","

        If type = PermissionType.Approval Then
            permissionString = permissionString & objAlbum.ApprovalRoles
        ElseIf type = PermissionType.Composing Then
            permissionString = permissionString & objAlbum.ComposeRoles
        ElseIf type = PermissionType.Manage Then
            permissionString = permissionString & objAlbum.ModerationRoles
        End If

        permissionString = permissionString & ","

        If permissionString.IndexOf(",All Users,") >= 0 Then
            Return True
        End If

        ' "Unauthenticated Users" grants access only to a caller with an empty role array.
        If permissionString.IndexOf(",Unauthenticated Users,") >= 0 Then
            If roles.Length = 0 Then Return True
        End If

        If roles Is Nothing Then
            Return False
        End If
        If roles.Length = 0 Then
            Return False
        End If

        For i = 0 To roles.Length - 1
            If permissionString.IndexOf("," & roles(i) & ",", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Clears the single-album entry (only when the album already has an id) and the module and
    ''' portal list entries that could contain this album.
    ''' </summary>
    Public Shared Sub AlbumChanged(ByVal objAlbum As AlbumInfo)
        If objAlbum.ItemId > 0 Then
            DataCache.RemoveCache(cacheKey & "A" & objAlbum.ItemId.ToString)
        End If
        DataCache.RemoveCache(cacheKey & "M" & objAlbum.ModuleId.ToString)
        DataCache.RemoveCache(cacheKey & "P" & objAlbum.PortalId.ToString)
    End Sub

    Public Shared Function IsAlbumOwner(ByVal moduleId As Integer, ByVal userId As Integer) As Boolean
        Return DataProvider.Instance().IsAlbumOwner(moduleId, userId)
    End Function

#End Region

#Region "Permission Processing"

    ''' <summary>
    ''' Removes from the list, in place, every album the roles do not allow to be viewed; it walks
    ''' backwards so that removals do not skip items.
    ''' </summary>
    Public Shared Sub RemoveAlbumsWithNoPermission(ByRef lstAlbums As ArrayList, ByVal roles() As String, ByVal userId As Integer)
        Dim i As Integer
        For i = lstAlbums.Count - 1 To 0 Step -1
            Dim objAlbum As AlbumInfo = CType(lstAlbums.Item(i), AlbumInfo)
            Dim hasPerm As Boolean = False

            ' An empty ViewRoles hides the album from everyone, including its owner, because this
            ' test comes before the owner test.
            If objAlbum.ViewRoles = "" Then
                hasPerm = False
            ElseIf objAlbum.Owner > 0 And objAlbum.Owner = userId Then
                hasPerm = True
            Else
                Dim strViewRoles As String = "," & objAlbum.ViewRoles & ","
                Dim j As Integer
                If strViewRoles.IndexOf(",All Users,") >= 0 Then
                    hasPerm = True
                Else
                    For j = 0 To roles.Length - 1
                        ' This match is case-sensitive, unlike the Composing/Approval/Manage
                        ' check, and any role named "SuperUser" sees every album that has view
                        ' roles set.
                        If strViewRoles.IndexOf("," & roles(j) & ",") >= 0 Or roles(j) = "SuperUser" Then
                            hasPerm = True
                            Exit For
                        End If
                    Next
                End If
            End If
            If Not hasPerm Then
                lstAlbums.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the role array through Utility.GetUserRoleArray, optionally including the username,
    ''' then filters by roles and owner id.
    ''' </summary>
    Public Shared Sub RemoveAlbumsWithNoPermission(ByRef lstAlbums As ArrayList, ByVal userInfo As UserInfo, ByVal portalId As Integer, ByVal moduleId As Integer, ByVal includeUserName As Boolean)
        Dim roles() As String
        Utility.GetUserRoleArray(userInfo, portalId, moduleId, includeUserName, roles)
        RemoveAlbumsWithNoPermission(lstAlbums, roles, userInfo.UserID)
    End Sub

#End Region

#Region "Synchronization"

    ''' <summary>
    ''' Imports files from the album's folder under the portal home directory. Files are sorted with
    ''' MyQuickSort and then added starting at the index GetNewFilesIndex returns for the album's
    ''' LastModifiedDate.
    ''' </summary>
    Public Shared Sub Synchronize(ByVal objAlbumInfo As AlbumInfo, ByVal portalSettings As PortalSettings, ByVal stopBefore As DateTime, ByVal objFSC As FileSystemController, ByVal albumCreator As UserInfo)
        Dim albumDir As New System.IO.DirectoryInfo(portalSettings.HomeDirectoryMapPath & objAlbumInfo.ServerPath)
        If albumDir.Exists Then
            Dim files As FileInfo() = albumDir.GetFiles()
            Dim newStartIndex As Integer
            Dim i As Integer

            If files.Length > 0 Then
                MyQuickSort.QuickSort(files, 0, files.Length - 1)
                newStartIndex = MyQuickSort.GetNewFilesIndex(files, objAlbumInfo.LastModifiedDate)
                For i = newStartIndex To files.Length - 1
                    ' stopBefore is a time limit: once the current time passes it, the method
                    ' returns and leaves the remaining files for a later call.
                    If stopBefore < DateTime.Now Then
                        Return
                    ElseIf PhotoController.Add(objFSC, objAlbumInfo, files(i), albumCreator) > 0 Then
                        'Success
                    ElseIf PhotoController.CanAddNew = False Then
                        ' Stops completely when PhotoController reports that no more photos can be
                        ' added; any other failed add is skipped and the loop continues.
                        Return
                    Else
                        'Added fail.  We keep trying adding other photos.
                    End If
                Next
            End If
        End If
    End Sub

#End Region

#Region "RSS"

    ''' <summary>
    ''' Checks that a feed is RSS 2.0 and that its first item has both a media:content url and a
    ''' thumbnail url. The URL is passed ByRef because Flickr API URLs get "&amp;format=rss_200"
    ''' appended, and the caller receives the changed text. Errors while loading the feed are not
    ''' caught here and reach the caller.
    ''' </summary>
    Public Shared Function ValidateRss(ByRef strRssFeed As String) As Boolean
        If strRssFeed = "" Then Return False
        If strRssFeed.ToLower().IndexOf("api.flickr.com") > 0 And Not strRssFeed.ToLower().EndsWith("&format=rss_200") Then
            strRssFeed &= "&format=rss_200"
        End If
        Dim xmlRssFeed As New XmlDocument()
        ' With no resolver and DTDs ignored, loading the feed does not fetch external entities or
        ' DTDs.
        xmlRssFeed.XmlResolver = Nothing
        Dim readerSettings As New XmlReaderSettings()
        readerSettings.DtdProcessing = DtdProcessing.Ignore
        Using reader As XmlReader = XmlReader.Create(strRssFeed, readerSettings)
            xmlRssFeed.Load(reader)
        End Using
        Dim strType As String = xmlRssFeed.DocumentElement.Name
        Dim ci As New System.Globalization.CultureInfo("en-US")

        Dim iVersion As Int32
        Try
            ' Reads the version with the en-US culture so "2.0" parses as 2 whatever the server
            ' culture is; a missing or unparsable version leaves iVersion at 0, and the feed is
            ' rejected.
            iVersion = Convert.ToInt32(Decimal.Parse(xmlRssFeed.DocumentElement.Attributes("version").Value, ci))
        Catch ex As Exception

        End Try
        If strType.ToLower() <> "rss" Or iVersion <> 2 Then
            Return False
        End If
        Try
            Dim xnsm As New System.Xml.XmlNamespaceManager(xmlRssFeed.NameTable)
            ' A feed without an xmlns:media attribute fails here with an exception, which the
            ' Catch turns into False.
            xnsm.AddNamespace("media", xmlRssFeed.DocumentElement.Attributes("xmlns:media").Value)
            If (xmlRssFeed.DocumentElement.Attributes("xmlns:dc") IsNot Nothing) Then
                xnsm.AddNamespace("dc", xmlRssFeed.DocumentElement.Attributes("xmlns:dc").Value)
            End If

            Dim xnlPhotos As XmlNodeList = xmlRssFeed.DocumentElement.SelectNodes("//channel/item")
            If xnlPhotos.Count <= 0 Then
                Return False
            End If
            ' Only the first item is inspected; when it wraps its media in a media:group, the
            ' lookups below run against that group.
            Dim xmlItem As XmlElement = xnlPhotos(0)
            If xmlItem.SelectSingleNode("media:group", xnsm) IsNot Nothing Then
                xmlItem = xmlItem.SelectSingleNode("media:group", xnsm)
            End If

            Dim strSrc As String = GetNodeAttributeValue(xmlItem, "media:content", "url", xnsm)
            Dim strTnSrc As String = GetNodeAttributeValue(xmlItem, "media:thumbnail", "url", xnsm)
            If strTnSrc = "" Then
                ' Some feeds put the thumbnail inside media:content instead of next to it, so that
                ' location is tried second.
                strTnSrc = GetNodeAttributeValue(xmlItem.SelectSingleNode("media:content", xnsm), "media:thumbnail", "url", xnsm)
            End If
            If strSrc = "" Or strTnSrc = "" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the inner text of the matching node, or "" when the node is missing or any lookup
    ''' fails.
    ''' </summary>
    Private Shared Function GetNodeValue(ByVal parentNode As XmlElement, ByVal nodeName As String, ByVal nsmgr As XmlNamespaceManager) As String
        Try
            Return parentNode.SelectSingleNode(nodeName, nsmgr).InnerText
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Returns the named attribute of the matching node, or "" when the parent, node or attribute
    ''' is missing, since each of these throws inside the Try.
    ''' </summary>
    Private Shared Function GetNodeAttributeValue(ByVal parentNode As XmlElement, ByVal nodeName As String, ByVal attributeName As String, ByVal nsmgr As XmlNamespaceManager) As String
        Try
            Return parentNode.SelectSingleNode(nodeName, nsmgr).Attributes(attributeName).Value
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Parses a feed date, retries once after removing a space before a minus sign (e.g. "10:00:00
    ''' -08:00" becomes "10:00:00-08:00"), and returns DateTime.MinValue if both attempts fail.
    ''' </summary>
    Private Shared Function ParseRssDateTime(ByVal strDatetime As String) As DateTime
        Try
            Return DateTime.Parse(strDatetime)
        Catch ex As Exception
            strDatetime = strDatetime.Replace(" -", "-")
            'clean up some erronous datetime
            Try
                Return DateTime.Parse(strDatetime)
            Catch ex2 As Exception
                Return DateTime.MinValue
            End Try
        End Try
    End Function


    ''' <summary>
    ''' Downloads the album's feed and turns each item into an approved picture PhotoInfo that is
    ''' not yet saved. It also returns the channel image title and logo through ByRef parameters.
    ''' When the album has no title, it fills in the album's title, description, logo and the
    ''' largest thumbnail width and height seen.
    ''' </summary>
    Private Shared Function RetrievePhotosFromRss(ByRef objAlbum As AlbumInfo, ByRef strTitle As String, ByRef strLogo As String) As ArrayList
        Dim maxTnWidth As Integer = 0
        Dim maxTnHeight As Integer = 0
        Dim alResults As New ArrayList()
        Dim i As Integer
        If objAlbum.RssUrl <> "" Then
            Dim xmlRssFeed As New XmlDocument()
            xmlRssFeed.XmlResolver = Nothing
            Dim readerSettings As New XmlReaderSettings()
            readerSettings.DtdProcessing = DtdProcessing.Ignore
            Using reader As XmlReader = XmlReader.Create(objAlbum.RssUrl, readerSettings)
                xmlRssFeed.Load(reader)
            End Using
            Try
                ' A missing image node makes CType return Nothing and InnerText throw; the Catch
                ' leaves the remaining out values unchanged.
                strTitle = CType(xmlRssFeed.DocumentElement.SelectSingleNode("//channel/image/title"), XmlElement).InnerText
                strLogo = CType(xmlRssFeed.DocumentElement.SelectSingleNode("//channel/image/url"), XmlElement).InnerText
            Catch ex As Exception
                'logo and title are not required here
            End Try

            Dim xnsm As New System.Xml.XmlNamespaceManager(xmlRssFeed.NameTable)
            Dim ns As XmlAttributeCollection = xmlRssFeed.DocumentElement.Attributes
            ' Registers every root attribute as a namespace under the text after its colon, e.g.
            ' "xmlns:media" becomes the prefix "media". A name without a colon gives IndexOf -1,
            ' so the whole name is used.
            For i = 0 To ns.Count - 1
                Dim xatn As XmlAttribute = CType(ns(i), XmlAttribute)
                Dim strName As String = xatn.Name
                Dim strPrefix As String = strName.Substring(strName.IndexOf(":") + 1)
                xnsm.AddNamespace(strPrefix, xatn.Value)
            Next
            Dim xnlPhotos As XmlNodeList = xmlRssFeed.DocumentElement.SelectNodes("//channel/item")
            For i = 0 To xnlPhotos.Count - 1
                Dim xmlItem As XmlElement = xnlPhotos(i)
                Dim objPhoto As New PhotoInfo()
                objPhoto.AlbumId = objAlbum.ItemId
                objPhoto.Title = GetNodeValue(xmlItem, "title", xnsm)
                objPhoto.Link = GetNodeValue(xmlItem, "link", xnsm)

                objPhoto.TakenDate = ParseRssDateTime(GetNodeValue(xmlItem, "dc:date.Taken", xnsm))
                objPhoto.Approved = True
                objPhoto.CreatedByUser = objAlbum.CreatedByUser
                objPhoto.CreatedDate = DateTime.Now

                If xmlItem.SelectSingleNode("media:group", xnsm) IsNot Nothing Then
                    xmlItem = xmlItem.SelectSingleNode("media:group", xnsm)
                End If
                objPhoto.Src = GetNodeAttributeValue(xmlItem, "media:content", "url", xnsm)
                Dim strTnSrc As String = GetNodeAttributeValue(xmlItem, "media:thumbnail", "url", xnsm)
                If strTnSrc = "" Then
                    strTnSrc = GetNodeAttributeValue(xmlItem.SelectSingleNode("media:content", xnsm), "media:thumbnail", "url", xnsm)
                End If
                objPhoto.TnSrc = strTnSrc
                objPhoto.TnWidth = Utility.SafeParse(GetNodeAttributeValue(xmlItem, "media:thumbnail", "width", xnsm))
                objPhoto.TnHeight = Utility.SafeParse(GetNodeAttributeValue(xmlItem, "media:thumbnail", "height", xnsm))
                ' For feed URLs containing "picasaweb", "?imgmax=800" is appended to both the
                ' image and the thumbnail URL.
                If objAlbum.RssUrl.IndexOf("picasaweb") > 0 Then
                    objPhoto.Src &= "?imgmax=800"
                    objPhoto.TnSrc &= "?imgmax=800"
                End If
                'last, determine the media type
                objPhoto.MediaType = MediaTypes.Picture

                alResults.Add(objPhoto)
                If objPhoto.TnWidth > maxTnWidth Then maxTnWidth = objPhoto.TnWidth
                If objPhoto.TnHeight > maxTnHeight Then maxTnHeight = objPhoto.TnHeight
            Next

            If objAlbum.Title = "" Then
                ' These XPaths are absolute and have no prefixes, so no namespace manager is
                ' needed.
                objAlbum.Title = GetNodeValue(xmlRssFeed.DocumentElement, "//channel/title", Nothing)
                If objAlbum.Description = "" Then
                    objAlbum.Description = GetNodeValue(xmlRssFeed.DocumentElement, "//channel/description", Nothing)
                End If
                objAlbum.Logo = GetNodeValue(xmlRssFeed.DocumentElement, "//channel/image/url", Nothing)
                objAlbum.TnWidth = maxTnWidth
                objAlbum.TnHeight = maxTnHeight
            End If
        End If
        Return alResults
    End Function

    ''' <summary>
    ''' Reloads the album's feed and inserts each item directly through DataProvider.AddPhoto, with
    ''' no file-system work, and returns how many inserts produced an id. Any error while retrieving
    ''' returns 0 without touching the album. An empty feed also returns 0 and leaves the album
    ''' unsaved.
    ''' </summary>
    Public Shared Function RefreshRss(ByVal objFileSystemController As FileSystemController, ByRef objAlbum As AlbumInfo) As Integer
        Dim strTitle As String = ""
        Dim strLogo As String = ""
        Dim alPhotos As ArrayList
        Try
            alPhotos = RetrievePhotosFromRss(objAlbum, strTitle, strLogo)
        Catch ex As Exception
            Return 0
        End Try
        Dim addCount As Integer = 0
        If alPhotos.Count > 0 Then
            Dim i As Integer
            For i = 0 To alPhotos.Count - 1
                Dim objPhoto As PhotoInfo = CType(alPhotos(i), PhotoInfo)
                Dim photoID As Integer = DataProvider.Instance().AddPhoto(objPhoto)
                If photoID > 0 Then
                    addCount += 1
                End If
            Next
            ' The title is replaced only when the feed supplied one, but the logo is always
            ' overwritten and becomes "" when the feed has no image url.
            If strTitle <> "" Then objAlbum.Title = strTitle
            objAlbum.Logo = strLogo
            QuickUpdate(objAlbum)
            objFileSystemController.NofityChange()
            Return addCount
        Else
            Return 0
        End If
    End Function

#End Region

    ''' <summary>
    ''' Loads UserInfo records of the portal that the data provider matches against the prefix,
    ''' without caching.
    ''' </summary>
    Public Shared Function SearchUsers(ByVal portalId As Integer, ByVal prefix As String) As ArrayList
        Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().SearchUsers(portalId, prefix), GetType(UserInfo))
        Return arr
    End Function

End Class
