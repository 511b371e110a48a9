' Base for the gallery display controls that decides which albums and photos a module shows, based
' on the module's gallery mode. A personal gallery lists the user's own albums in this module.
' Profile integration reads from another module, named by the DataSource setting, whose own
' gallery mode is looked up from that module's settings. Any other mode lists the module's albums,
' filtered by permission when that setting is on.
#Region " Namespaces "

Imports RenteRen.Core.UserComponent
Imports RenteRen.UltraPhotoGallery.Core
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI

#End Region

Public MustInherit Class DisplayCtlBase
    Inherits UPGControlBase

    ' the module will be showing which pool of data?
    Public Function ListAlbums(ByVal intparentId As Integer) As ArrayList

        If Me.GalleryMode = RunMode.PersonalGallery Then
            Return AlbumController.ListByUser(Me.ModuleId, intparentId, Me.UserKeyId)
        ElseIf Me.GalleryMode = RunMode.ProfileIntegration Then
            ' When the source module is itself a personal gallery, the user's albums are listed
            ' from its root (parent 0), and the intparentId passed in is ignored.
            If DataSourceMode = RunMode.PersonalGallery Then
                Return AlbumController.ListByUser(DataSource, 0, Me.UserKeyId)
            Else
                Return AlbumController.ListByUserWork(DataSource, Me.UserKeyId)
            End If
        Else
            Dim al As ArrayList = AlbumController.List(Me.ModuleId, intparentId)
            ' Permission filtering applies only in this branch; the personal and profile lists
            ' above are returned unfiltered.
            If Me(UPGSettingKey_Boolean.ViewPermission) Then

                ' filter album by permission
                AlbumController.RemoveAlbumsWithNoPermission(al, Me.UserInfo, Me.PortalId, Me.ModuleId, Me(UPGSettingKey_Boolean.SetPermissionByUser))

            End If

            Return al
        End If

    End Function
    ''' <summary>
    ''' Only approved photos are listed; profile integration further limits them to the current
    ''' user's photos.
    ''' </summary>
    Public Function ListPhotos(ByVal albumId As Integer, ByVal mType As Integer, ByVal directFileOnly As Boolean) As ArrayList

        If Me.GalleryMode = RunMode.ProfileIntegration Then
            Return PhotoController.ListByUserId(albumId, Me.UserKeyId, PhotoStatus.Approved, mType, directFileOnly)
        Else
            Return PhotoController.List(albumId, PhotoStatus.Approved, mType, directFileOnly)
        End If

    End Function

    Private _dataSource As Integer = 0
    Public ReadOnly Property DataSource() As Integer
        Get
            ' Zero doubles as "not loaded", so a module whose setting is 0 re-reads it on every
            ' access.
            If _dataSource = 0 Then
                _dataSource = Me(UPGSettingKey_Int.DataSource)
            End If
            Return _dataSource
        End Get
    End Property

    Private _dataSourceMode As RunMode = RunMode.Normal
    Public ReadOnly Property DataSourceMode() As RunMode
        Get
            ' Normal doubles as "not loaded", so when the source module has no gallery mode, or is
            ' Normal, its settings are fetched again on each access.
            If _dataSourceMode = RunMode.Normal Then
                Dim mid As Integer = Me.DataSource
                Dim h As Hashtable = ModuleController.GetModuleSettings(mid)
                If h.Contains(UPGSettingKey_Int.GalleryMode.ToString) Then
                    _dataSourceMode = CType(h(UPGSettingKey_Int.GalleryMode.ToString), RunMode)
                Else
                    _dataSourceMode = RunMode.Normal
                End If
            End If
            Return _dataSourceMode
        End Get
    End Property

End Class
