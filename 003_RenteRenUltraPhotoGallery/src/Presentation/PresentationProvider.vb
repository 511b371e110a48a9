' Base class for presentation styles. Each style subclass overrides only the capabilities that
' differ from these defaults: RSS on, nested albums, no background music, no full screen,
' SupportedMedia 1 and a photo size equal to the gallery size.
Imports System
Imports DotNetNuke

Namespace Presentation

Public MustInherit Class PresentationProvider

    Public Shared Function Instance(ByVal type As String) As PresentationProvider
        ' Builds the provider from its type name through the DotNetNuke reflection helper, using
        ' the same string as the cache key. The cast fails if the named type does not derive from
        ' PresentationProvider.
        Dim result As PresentationProvider = CType(DotNetNuke.Framework.Reflection.CreateObject(type, type), PresentationProvider)
        Return result
    End Function

    Public Overridable ReadOnly Property SupportRssSubscription() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Nested
        End Get
    End Property

    Public Overridable ReadOnly Property SupportBackgroundMusic() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property SupportFullScreen() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable Function GetMaxPhotoSize(ByVal gallerySize As Drawing.Size, ByVal invokingControl As UPGControlBase) As Drawing.Size
        Return New Drawing.Size() With {.Width = gallerySize.Width, .Height = gallerySize.Height}
    End Function

    Public Overridable ReadOnly Property SupportedMedia() As Integer
        Get
            Return 1
        End Get
    End Property

End Class

End Namespace
