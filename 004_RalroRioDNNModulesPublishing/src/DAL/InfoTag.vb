' Holds a tag with its portal, name, integer type and locale, and derives from InfoObjectBase so
' tags can sit in base-typed lists. IID and IText expose the tag ID as text and the name; the
' base's template, tab and search-engine properties are not overridden, so they keep returning the
' base defaults.
Imports System
Imports System.Web

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports System.ComponentModel


Namespace DAL

    Public Class InfoTag
        Inherits InfoObjectBase

        Private _TagID As Integer
        Private _PortalID As Integer
        Private _Name As String
        Private _Type As Integer
        Private _Locale As String
        ''' <summary>
        ''' Starts at -1 while the other integer fields start at 0.
        ''' </summary>
        Private _SiblingID As Integer = -1

#Region "Properties"

        Public Property TagID() As Integer
            Get
                Return _TagID
            End Get
            Set(value As Integer)
                _TagID = value
            End Set
        End Property
        Public Property PortalID() As Integer
            Get
                Return _PortalID
            End Get
            Set(value As Integer)
                _PortalID = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property
        Public Property Type() As Integer
            Get
                Return _Type
            End Get
            Set(value As Integer)
                _Type = value
            End Set
        End Property
        Public Property Locale() As String
            Get
                Return _Locale
            End Get
            Set(value As String)
                _Locale = value
            End Set
        End Property

        Public Property SiblingID() As Integer
            Get
                Return _SiblingID
            End Get
            Set(value As Integer)
                _SiblingID = value
            End Set
        End Property

        ''' <summary>
        ''' Returns TagID as text, e.g. TagID 7 gives "7"; IText below returns the name as stored,
        ''' which is Nothing until Name is set.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return _TagID.ToString()
            End Get
        End Property
        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _Name
            End Get
        End Property

#End Region

    End Class
End Namespace
