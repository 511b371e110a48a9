''' -----------------------------------------------------------------------------
''' Project	 : RenteRen.UltraPhotoGallery
''' Class	 : PhotoCalendarInfo
''' -----------------------------------------------------------------------------
''' <summary>
''' photo type in calendar.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class PhotoCalendarInfo
    Inherits PhotoInfo


    ''' <summary>
    ''' Plain stored value with no checks, declared here on top of the members inherited from
    ''' PhotoInfo.
    ''' </summary>
    Private _moduleId As Integer
    Public Property ModuleId() As Integer
        Get
            Return _moduleId
        End Get
        Set(ByVal Value As Integer)
            _moduleId = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, like ModuleId.
    ''' </summary>
    Private _portalId As Integer
    Public Property PortalId() As Integer
        Get
            Return _portalId
        End Get
        Set(ByVal Value As Integer)
            _portalId = Value
        End Set
    End Property
End Class
