' Gives edit user controls one link to the hosting editor module and derives their context from
' it. The host assigns ParentModule, and each protected property then reads article settings and
' the portal, tab, module and item IDs through that reference. When no parent has been set,
' Settings yields a fresh empty Hashtable and the ID properties yield DNN's null integer, so
' derived controls can read them before wiring without a null reference failure.
Imports DotNetNuke.Common.Utilities

Public MustInherit Class EditConotrolBase
    Inherits DotNetNuke.Framework.UserControlBase

    Protected _ParentModule As BaseEditor
    Public Property ParentModule As BaseEditor
        Get
            Return _ParentModule
        End Get
        Set(value As BaseEditor)
            _ParentModule = value
        End Set
    End Property

    Protected ReadOnly Property Settings() As Hashtable
        Get
            ' A new table is built on each call, so values written into it are not kept.
            If _ParentModule Is Nothing Then Return New Hashtable
            Return _ParentModule.ArticleSettings
        End Get
    End Property

    Protected ReadOnly Property PortalID() As Integer
        Get
            If _ParentModule Is Nothing Then
                Return Null.NullInteger
            Else
                Return _ParentModule.PortalId
            End If
        End Get
    End Property


    Protected ReadOnly Property TabID() As Integer
        Get
            If _ParentModule Is Nothing Then
                Return Null.NullInteger
            Else
                Return _ParentModule.TabId
            End If
        End Get
    End Property

    Protected ReadOnly Property ModuleID() As Integer
        Get
            If _ParentModule Is Nothing Then
                Return Null.NullInteger
            Else
                Return _ParentModule.MyModuleID
            End If
        End Get
    End Property

    Protected ReadOnly Property ItemID() As Integer
        Get
            If _ParentModule Is Nothing Then
                Return Null.NullInteger
            Else
                Return _ParentModule.ItemID
            End If
        End Get
    End Property

End Class
