Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities

Namespace DAL
    ''' <summary>
    ''' Reads related-article links and splits them by module: the article, WhatsHot and media pack
    ''' modules on one side, everything else on the other.
    ''' </summary>
    Public Class ControllerArticleRelatedArticle
        Implements IImportable


#Region "User Defined Functions"
        ''' <summary>
        ''' Returns only the related articles whose module is none of the three pack modules.
        ''' Filtering runs in memory after every link of this type is loaded.
        ''' </summary>
        Public Function GetArticleRelatedArticlesByArticleID(ByVal ArticleID As Integer, ByVal RelationshipType As Common.RelatedArticleTypes, ByVal PortalID As Integer) As List(Of InfoArticleRelatedArticle)
            ' Loads every link of the given relationship type for the article, and
            ' CBO.FillCollection maps each returned row to an InfoArticleRelatedArticle. PortalID
            ' is not sent to the provider; it is used only for the module lookups below.
            Dim objArticleRelatedArticles As List(Of InfoArticleRelatedArticle) = CBO.FillCollection(Of InfoArticleRelatedArticle)(DataProvider.Instance.GetArticle_RelatedArticle_sByArticleID(ArticleID, RelationshipType))

            Dim objList As New List(Of InfoArticleRelatedArticle)

            Dim ctlRalroRioModule As New Base.ControllerRalroRioModule
            ' Each pack module is looked up by name within the portal. CType converts to the same
            ' enum type, so ToString yields the member name. A lookup that returns Nothing is
            ' skipped by the checks below, which leaves that module out of the ID list.
            Dim objPack_Article As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackArticle, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim objPack_WhatsHot As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackWhatsHot, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim objPack_Video As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackMedia, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            ' Builds a list such as ",3,12". Adding a trailing comma and searching for ",id,"
            ' matches whole IDs only: ",3,12," contains ",12," but not ",1,". If no pack module
            ' exists the list is empty and nothing is filtered out.
            Dim ModuleIDs As String = ""
            ' The order of the appends does not affect the result, because the membership test
            ' below only looks for a delimited ID anywhere in the string.
            If Not objPack_Article Is Nothing Then
                ModuleIDs += "," + objPack_Article.RalroRioModuleID.ToString
            End If
            If Not objPack_WhatsHot Is Nothing Then
                ModuleIDs += "," + objPack_WhatsHot.RalroRioModuleID.ToString
            End If
            If Not objPack_Video Is Nothing Then
                ModuleIDs += "," + objPack_Video.RalroRioModuleID.ToString
            End If

            For Each objArticleRelatedArticle As InfoArticleRelatedArticle In objArticleRelatedArticles
                ' Worked example: with pack modules 3 and 12, the search string is ",3,12,". A
                ' link in module 12 forms ",12,", which is found, so the link is skipped. A link
                ' in module 1 forms ",1,", which is not found, so it is kept. With an empty list
                ' the search string is just ",", so every link is kept.
                If Not (ModuleIDs + ",").Contains("," + objArticleRelatedArticle.RalroRioModuleID.ToString + ",") Then
                    objList.Add(objArticleRelatedArticle)
                End If
            Next
            Return objList

        End Function

        ''' <summary>
        ''' Any module filtering is left to the provider call, which receives the module ID
        ''' directly. PortalID is accepted but not used in this method.
        ''' </summary>
        Public Function GetArticleRelatedArticlesByArticleIDForRalroRioModule(ByVal ArticleID As Integer, ByVal RelationshipType As Common.RelatedArticleTypes, ByVal PortalID As Integer, ByVal RalroRioModuleID As Integer) As List(Of InfoArticleRelatedArticle)
            Return CBO.FillCollection(Of InfoArticleRelatedArticle)(DataProvider.Instance.GetArticle_RelatedArticle_sByArticleIDForRalroRioModule(ArticleID, RelationshipType, RalroRioModuleID))

        End Function
        ''' <summary>
        ''' ArticleIDs is passed to the provider unchanged, and its format is whatever the provider
        ''' expects. PortalID is accepted but not used here.
        ''' </summary>
        Public Function GetArticleRelatedArticlesByArticleIDsForRalroRioModule(ByVal ArticleIDs As String, ByVal RelationshipType As Common.RelatedArticleTypes, ByVal PortalID As Integer, ByVal RalroRioModuleID As Integer) As List(Of InfoArticleRelatedArticle)
            Return CBO.FillCollection(Of InfoArticleRelatedArticle)(DataProvider.Instance.GetArticle_RelatedArticle_sByArticleIDsForRalroRioModule(ArticleIDs, RelationshipType, RalroRioModuleID))

        End Function
        ''' <summary>
        ''' The reverse of the filter above: it keeps only the related articles that belong to a
        ''' pack module. If none of the packs exist, the result is empty.
        ''' </summary>
        Public Function GetArticleRelatedArticleFilesByArticleID(ByVal ArticleID As Integer, ByVal RelationshipType As Common.RelatedArticleTypes, ByVal PortalID As Integer) As List(Of InfoArticleRelatedArticle)
            ' The load is the same as in GetArticleRelatedArticlesByArticleID. The two methods
            ' differ only in the test inside the loop, which is not negated here.
            Dim objArticleRelatedArticles As List(Of InfoArticleRelatedArticle) = CBO.FillCollection(Of InfoArticleRelatedArticle)(DataProvider.Instance.GetArticle_RelatedArticle_sByArticleID(ArticleID, RelationshipType))

            Dim objList As New List(Of InfoArticleRelatedArticle)

            Dim ctlRalroRioModule As New Base.ControllerRalroRioModule
            Dim objPack_Article As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackArticle, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim objPack_WhatsHot As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackWhatsHot, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim objPack_Video As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackMedia, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            ' The list is built the same way as in the non-pack variant: one ",id" for each pack
            ' module that was found.
            Dim ModuleIDs As String = ""
            If Not objPack_Article Is Nothing Then
                ModuleIDs += "," + objPack_Article.RalroRioModuleID.ToString
            End If
            If Not objPack_WhatsHot Is Nothing Then
                ModuleIDs += "," + objPack_WhatsHot.RalroRioModuleID.ToString
            End If
            If Not objPack_Video Is Nothing Then
                ModuleIDs += "," + objPack_Video.RalroRioModuleID.ToString
            End If

            For Each objArticleRelatedArticle As InfoArticleRelatedArticle In objArticleRelatedArticles
                ' Worked example: with ",3,12," a link in module 3 is kept and a link in module 7
                ' is dropped. Together with GetArticleRelatedArticlesByArticleID, the two results
                ' split the provider's links for the same article and type with no overlap.
                If (ModuleIDs + ",").Contains("," + objArticleRelatedArticle.RalroRioModuleID.ToString + ",") Then
                    objList.Add(objArticleRelatedArticle)
                End If
            Next
            Return objList

        End Function
        ''' <summary>
        ''' No module filtering, so this returns links in pack and non-pack modules alike.
        ''' </summary>
        Public Function GetAllArticleRelatedArticlesByArticleID(ByVal ArticleID As Integer, ByVal RelationshipType As Common.RelatedArticleTypes) As List(Of InfoArticleRelatedArticle)
            ' Because no module lookup is needed, this overload takes no PortalID.
            Return CBO.FillCollection(Of InfoArticleRelatedArticle)(DataProvider.Instance.GetArticle_RelatedArticle_sByArticleID(ArticleID, RelationshipType))
        End Function

        ''' <summary>
        ''' Applies the same pack-module exclusion across several articles. ArticleIDs is passed to
        ''' the provider unchanged.
        ''' </summary>
        Public Function GetArticleRelatedArticlesByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As List(Of InfoArticleRelatedArticle)
            ' Unlike the single-article load, this provider call receives no relationship type.
            ' Only the article ID string is passed.
            Dim objArticleRelatedArticles As List(Of InfoArticleRelatedArticle) = CBO.FillCollection(Of InfoArticleRelatedArticle)(DataProvider.Instance.GetArticle_RelatedArticle_sByArticleIDs(ArticleIDs))
            Dim objList As New List(Of InfoArticleRelatedArticle)

            ' The three module lookups run once per call, after the load, however many articles
            ' ArticleIDs names. The same ID string is then applied to every returned link.
            Dim ctlRalroRioModule As New Base.ControllerRalroRioModule
            Dim objPack_Article As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackArticle, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim objPack_WhatsHot As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackWhatsHot, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim objPack_Video As Base.InfoRalroRioModule = ctlRalroRioModule.GetRalroRioModuleByName(CType(Base.ControllerRalroRioModule.RalroRioModuleNames.PackMedia, Base.ControllerRalroRioModule.RalroRioModuleNames).ToString, PortalID)
            Dim ModuleIDs As String = ""
            If Not objPack_Article Is Nothing Then
                ModuleIDs += "," + objPack_Article.RalroRioModuleID.ToString
            End If
            If Not objPack_WhatsHot Is Nothing Then
                ModuleIDs += "," + objPack_WhatsHot.RalroRioModuleID.ToString
            End If
            If Not objPack_Video Is Nothing Then
                ModuleIDs += "," + objPack_Video.RalroRioModuleID.ToString
            End If

            For Each objArticleRelatedArticle As InfoArticleRelatedArticle In objArticleRelatedArticles
                ' This uses the same whole-ID test as in GetArticleRelatedArticlesByArticleID. A
                ' link is kept only when its module ID is not one of the pack module IDs.
                If Not (ModuleIDs + ",").Contains("," + objArticleRelatedArticle.RalroRioModuleID.ToString + ",") Then
                    objList.Add(objArticleRelatedArticle)
                End If
            Next
            Return objList
        End Function
        ''' <summary>
        ''' Lets an importer add one link through the IImportable interface. An item that is not an
        ''' InfoArticleRelatedArticle makes CType throw InvalidCastException before anything reaches
        ''' the provider.
        ''' </summary>
        Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
            Return AddArticleRelatedArticle(CType(item, DAL.InfoArticleRelatedArticle))
        End Function
        ''' <summary>
        ''' Within this class only Import calls it. The provider's return value is passed back
        ''' unchanged.
        ''' </summary>
        Private Function AddArticleRelatedArticle(ByVal objArticle_Related_ As DAL.InfoArticleRelatedArticle) As Integer
            ' Only ArticleID, RelatedArticleID and RelationshipType are sent to the provider. The
            ' RalroRioModuleID carried on the object is not passed, so this call does not set a
            ' module.
            Return DataProvider.Instance.AddArticle_RelatedArticle(objArticle_Related_.ArticleID, objArticle_Related_.RelatedArticleID, objArticle_Related_.RelationshipType)
        End Function

#End Region
    End Class
End Namespace
