' Turns stored related-file records into articles. StartTransfer_RelatedFiles_ToArticles loads all
' related files and calls InsertArticle for each one. InsertArticle builds and saves one article
' per file, then links it as a related article to the article the file belonged to. A file record
' is deleted only once its article exists, so failed files remain for a later run. InsertArticle
' reads the current request and the current user, so it needs an active HttpContext. The other
' members pass single calls through to the DataProvider.
Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Web
Imports DotNetNuke.Common.Utilities

Namespace DAL
    Public Class ControllerArticleFile
        Implements IImportable


#Region "User Defined Functions"
        Public Function GetRelatedArticleFiles() As List(Of InfoArticleFile)
            Return CBO.FillCollection(Of InfoArticleFile)(DataProvider.Instance.GetRelatedArticleFiles)
        End Function
        ''' <summary>
        ''' Returns the new article ID. It returns -1 when the filename is too short, when no
        ''' matching pack module is found, or when saving fails.
        ''' </summary>
        Private Function InsertArticle(ByVal articleFile As InfoArticleFile, ByVal PortalID As Integer, ByVal HomeDirectory As String) As Integer
            Dim ArticleID As Integer = -1

            Dim ctlArticle As New ControllerArticle

            Dim objArticle As New InfoArticle(True)

            Dim objUserInfo As DotNetNuke.Entities.Users.UserInfo = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo

            ' FullFilename must be longer than HomeDirectory plus two characters, because content
            ' types 0 and 1 later strip that many leading characters. With a 10-character home
            ' directory, the filename needs at least 13 characters.
            If Not String.IsNullOrEmpty(articleFile.FullFilename) Then
                If articleFile.FullFilename.Length <= (HomeDirectory.Length + 2) Then
                    Return -1
                End If
            Else
                Return -1
            End If

            objArticle.PortalID = PortalID
            ' The current user becomes both the creator and the owner of the new article.
            objArticle.CreatedByUserID = objUserInfo.UserID
            objArticle.CurrentOwnerUserID = objUserInfo.UserID
            objArticle.CreatedDate = System.DateTime.Now
            objArticle.ModuleID = -1
            objArticle.SEOModified = False
            objArticle.Deleted = False

            objArticle.NumberOfEmails = 0

            objArticle.LastModifiedDate = System.DateTime.Now

            ' The current time is formatted for the current request and parsed back, so
            ' PublishDate keeps only what that localized format preserves.
            objArticle.PublishDate = Common.GetDateFromLocalizedString(Common.GetLocalizedStringFromDate(System.DateTime.Now, True, HttpContext.Current.Request), HttpContext.Current.Request)
            objArticle.Approved = True


            Dim ExpireDate As System.DateTime = System.DateTime.Now
            ' The expiry date is a thousand years ahead, so the article never expires in practice.
            ExpireDate = ExpireDate.AddYears(1000)
            objArticle.ExpireDate = ExpireDate

            Dim ctlRalroRioModule As New Base.ControllerRalroRioModule
            ' Each pack module is looked up by its enum name within the portal, and any of them
            ' can be Nothing if it is not installed there.
            Dim objPack_Article As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackArticle, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim objPack_WhatsHot As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackWhatsHot, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim objPack_Video As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackMedia, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)


            ' This stays -1 unless a matching pack module is found below, and the check before
            ' AddArticle then skips saving.
            objArticle.RalroRioModuleID = -1
            objArticle.Title = articleFile.ContentTitle
            Dim ContentTypeID As Integer = -1
            Dim objContentType As InfoContentType = Nothing
            Dim ctlContentType As New ControllerContentType
            Dim rootPath As String = System.Web.HttpContext.Current.Request.ApplicationPath

            Dim rootPathLength As Integer = 0
            ' A root application path of "/" adds nothing. A path such as "/site" adds 5
            ' characters to the prefix stripped from the filename.
            If rootPath <> "/" Then
                rootPathLength = rootPath.Length
            End If
            ' ContentType 0 and 1 store the path relative to the home directory, plus the file ID.
            ' ContentType 2 keeps the full filename. Any other value leaves RalroRioModuleID at
            ' -1, so no article is made.
            If articleFile.ContentType = 0 Then
                If Not (objPack_Video Is Nothing) Then
                    objArticle.RalroRioModuleID = objPack_Video.RalroRioModuleID

                End If
                objArticle.MediaType = 1
                ' This strips HomeDirectory.Length + 2 + rootPathLength leading characters. With a
                ' 10-character home directory under "/site", the first 17 characters are removed.
                objArticle.NonHtmlContent = articleFile.FullFilename.Remove(0, HomeDirectory.Length + 2 + rootPathLength)
                objArticle.NonHtmlContentOption = articleFile.DNNFileID

            ElseIf articleFile.ContentType = 1 Then
                If Not (objPack_WhatsHot Is Nothing) Then
                    objArticle.RalroRioModuleID = objPack_WhatsHot.RalroRioModuleID

                End If
                objArticle.MediaType = 1
                objArticle.NonHtmlContent = articleFile.FullFilename.Remove(0, HomeDirectory.Length + 2 + rootPathLength)
                objArticle.NonHtmlContentOption = articleFile.DNNFileID

            ElseIf articleFile.ContentType = 2 Then
                If Not (objPack_Article Is Nothing) Then
                    objArticle.RalroRioModuleID = objPack_Article.RalroRioModuleID
                End If

                objArticle.MediaType = 4
                objArticle.NonHtmlContent = articleFile.FullFilename
                objArticle.NonHtmlContentOption = ""

            End If
            ' ContentTypeID is never changed from -1 before it is assigned here.
            objArticle.ContentTypeID = ContentTypeID

            ' A failed save is recorded through Common.RecordException and leaves ArticleID at -1,
            ' so no link is made.
            Try
                If (objArticle.RalroRioModuleID > 0) Then
                    ArticleID = ctlArticle.AddArticle(objArticle)
                End If

            Catch ex As Exception
                Common.RecordException(ex)
            End Try

            If ArticleID > 0 Then
                'add article file link type item
                Dim objControllerArticle_Related As New DAL.ControllerArticleRelatedArticleType1
                ' The new article ID is the value and the file's own ArticleID is the target
                ' article. The Boolean result is not checked, so the new ID is returned even if
                ' linking fails.
                objControllerArticle_Related.AddItem(ArticleID.ToString, articleFile.ContentTitle, articleFile.ArticleID, objUserInfo.UserID, PortalID)
            End If
            Return ArticleID
        End Function
        ''' <summary>
        ''' Processes every related file for the given portal, one article per file.
        ''' </summary>
        Public Sub StartTransfer_RelatedFiles_ToArticles(ByVal portalID As Integer)
            Dim relatedFiles As List(Of InfoArticleFile) = Nothing

            Try
                ' If loading fails, relatedFiles stays Nothing and the method returns without
                ' doing anything.
                relatedFiles = Me.GetRelatedArticleFiles
            Catch ex As Exception
                relatedFiles = Nothing
            End Try
            If Not relatedFiles Is Nothing Then
                If relatedFiles.Count > 0 Then

                    Dim PortalSettings As New DotNetNuke.Entities.Portals.PortalController
                    ' The portal is read once so every file uses the same HomeDirectory.
                    Dim objPortalSettings As DotNetNuke.Entities.Portals.PortalInfo = PortalSettings.GetPortal(portalID)


                    For Each articleFile As InfoArticleFile In relatedFiles
                        Dim intArticleID As Integer = -1
                        ' Each file has its own Try, so one bad file does not stop the rest.
                        ' Errors here are dropped without being recorded.
                        Try
                            'insert item in the article and assign this lnk as link type with the article that has this link
                            intArticleID = InsertArticle(articleFile, portalID, objPortalSettings.HomeDirectory)
                            If intArticleID > 0 Then
                                ' The file record is removed only after a positive article ID, so
                                ' a file that fails is kept for a later run.
                                DeleteArticleFile(articleFile.FileID)
                            End If
                        Catch ex As Exception
                        End Try

                    Next

                End If
            End If
        End Sub

        Public Function GetArticleFilesBYArticleID_NeedtoDelete(ByVal ArticleID As Integer) As List(Of InfoArticleFile)
            Return CBO.FillCollection(Of InfoArticleFile)(DataProvider.Instance.GetArticleFilesByArticleID(ArticleID))
        End Function
        Public Function GetArticleFile_NeedtoDelete(ByVal FileID As Integer) As InfoArticleFile
            Return CBO.FillObject(Of InfoArticleFile)(DataProvider.Instance.GetArticleFile(FileID))
        End Function
        Public Function GetArticleFilesBYArticleIDandType_NeedtoDelete(ByVal ArticleID As Integer, ByVal Type As Integer) As List(Of InfoArticleFile)
            Return CBO.FillCollection(Of InfoArticleFile)(DataProvider.Instance.GetArticleFilesByArticleIDAndType(ArticleID, Type))
        End Function
        Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
        End Function
        Public Function AddArticleFile_NeedtoDelete(ByVal file As InfoArticleFile) As Integer
            ' The provider result is converted to Integer, and CType throws if it cannot be
            ' converted.
            Return CType(DataProvider.Instance.AddArticleFile(file.ArticleID, file.ContentTitle, file.ContentType, file.Path, file.Filename, file.FullFilename, file.DNNFileID), Integer)
        End Function
        Public Sub DeleteArticleFile(ByVal FileID As Integer)
            DataProvider.Instance.DeleteArticleFile(FileID)
        End Sub
#End Region

    End Class
End Namespace
