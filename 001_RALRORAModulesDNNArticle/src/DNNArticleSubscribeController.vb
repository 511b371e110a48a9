' Stores and reads per-user subscriptions, each keyed by module, user and category. Each method
' passes the ids straight to the module's DataProvider and maps the returned rows onto
' DNNArticleSubscribeInfo with CBO. The controller keeps no state of its own, so every call stands
' alone against the stored rows. DNNArticleSubscribeInfo is the plain row object used in both
' directions.
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Search
Imports System.Web
Imports DotNetNuke.Framework
Imports DotNetNuke.Services
Imports System.Xml.Serialization

Public Class DNNArticleSubscribeController
    Public Function GetDNNArticleSubscribes(ByVal ModuleId As Integer) As List(Of DNNArticleSubscribeInfo)
        Return CBO.FillCollection(Of DNNArticleSubscribeInfo)(DataProvider.Instance().GetDNNArticleSubscribes(ModuleId))
    End Function

    Public Function GetDNNArticleSubscribesByUser(ByVal ModuleId As Integer, ByVal UserID As Integer) As List(Of DNNArticleSubscribeInfo)
        Return CBO.FillCollection(Of DNNArticleSubscribeInfo)(DataProvider.Instance().GetDNNArticleSubscribeByUser(ModuleId, UserID))
    End Function
    ''' <summary>
    ''' Looks up one subscription by the same three-part key that add and delete use, and maps the
    ''' returned row onto an info object.
    ''' </summary>
    Public Function GetDNNArticleSubscribe(ByVal Moduleid As Integer, ByVal UserID As Integer, ByVal Categoryid As Integer) As DNNArticleSubscribeInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticleSubscribe(Moduleid, UserID, Categoryid), GetType(DNNArticleSubscribeInfo)), DNNArticleSubscribeInfo)
    End Function
    ''' <summary>
    ''' Only ModuleId, UserID and Categoryid are sent, so ItemId on the info object need not be set
    ''' before adding.
    ''' </summary>
    Public Sub AddDNNArticleSubscribe(ByVal objDNNArticleSubscribe As DNNArticleSubscribeInfo)
        DataProvider.Instance().AddDNNArticleSubscribe(objDNNArticleSubscribe.ModuleId, objDNNArticleSubscribe.UserID, objDNNArticleSubscribe.Categoryid)
    End Sub
    Public Sub DeleteDNNArticleSubscribe(ByVal ModuleId As Integer, ByVal UserID As Integer, ByVal CategoryID As Integer)
        DataProvider.Instance().DeleteDNNArticleSubscribe(ModuleId, UserID, CategoryID)
    End Sub
    ''' <summary>
    ''' Removes every subscription of the module at once, whatever the user or category.
    ''' </summary>
    Public Sub DeleteDNNArticleSubscribeByModule(ByVal ModuleId As Integer)
        DataProvider.Instance().DeleteDNNArticleSubscribeByModule(ModuleId)
    End Sub
End Class

''' <summary>
''' Row shape that CBO fills by property name; the controller never reads ItemId, so it only carries
''' what queries return.
''' </summary>
Public Class DNNArticleSubscribeInfo

#Region " Private Members "
    Private _ModuleId As Integer
    Private _ItemId As Integer
    Private _UserID As Integer
    Private _Categoryid As Integer
#End Region
#Region " Public Methods "
    Public Property ModuleId() As Integer
        Get
            Return _ModuleId
        End Get
        Set(ByVal Value As Integer)
            _ModuleId = Value
        End Set
    End Property
    Public Property ItemId() As Integer
        Get
            Return _ItemId
        End Get
        Set(ByVal Value As Integer)
            _ItemId = Value
        End Set
    End Property
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property
    Public Property Categoryid() As Integer
        Get
            Return _Categoryid
        End Get
        Set(ByVal Value As Integer)
            _Categoryid = Value
        End Set
    End Property
#End Region
End Class
