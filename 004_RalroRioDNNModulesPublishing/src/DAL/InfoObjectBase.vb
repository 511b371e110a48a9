' Serves as the abstract, serializable base for the data objects, giving each a common set of
' overridable search-engine, tab and template properties plus an ID and display text. The base
' getters return fixed values (-1 for IDs, empty strings for templates, False for SeModified, a
' fixed message string for the text search-engine properties) and the setters discard their input,
' so a property only stores data when a subclass overrides it, as InfoIssue does. The shared
' converter functions upcast typed objects so lists of different entity types can be handled as
' lists of InfoObjectBase.
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports System.ComponentModel

Namespace DAL
<Serializable()> _
Public MustInherit Class InfoObjectBase

#Region " SearchEngineOptimization properties to be implemented "
    ''' <summary>
    ''' Setting this on a subclass that does not override it has no effect; the getter keeps
    ''' returning the same fixed string.
    ''' </summary>
    <NotExportable()> _
    Public Overridable Property SeDescription() As String
        Get
            Return "ERROR THIS PROPERTY IS NOT IMPLEMENTED."
        End Get
        Set(value As String)

        End Set
    End Property
    <NotExportable()> _
    Public Overridable Property SeKeywords() As String
        Get
            Return "ERROR THIS PROPERTY IS NOT IMPLEMENTED."
        End Get
        Set(value As String)

        End Set
    End Property
    <NotExportable()> _
    Public Overridable Property SeModified() As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Read-only and -1 here; a subclass needs an override to report any other parent.
    ''' </summary>
    <NotExportable()> _
    Public Overridable ReadOnly Property SeParentId() As Integer
        Get
            Return -1
        End Get
    End Property
    <NotExportable()> _
    Public Overridable Property SeTitle() As String
        Get
            Return "ERROR THIS PROPERTY IS NOT IMPLEMENTED."
        End Get
        Set(value As String)

        End Set
    End Property

    <NotExportable()> _
    Public Overridable Property SeUrlTitle() As String
        Get
            Return "ERROR THIS PROPERTY IS NOT IMPLEMENTED."
        End Get
        Set(value As String)

        End Set
    End Property
#End Region

    <NotExportable()> _
    Public Overridable Property HomepageTabID() As Integer
        Get
            Return -1
        End Get
        Set(value As Integer)

        End Set
    End Property
    <NotExportable()> _
    Public Overridable Property HeaderTemplate() As String
        Get
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property
    <NotExportable()> _
    Public Overridable Property ListTemplate() As String
        Get
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property
    <NotExportable()> _
    Public Overridable Property DetailTabID() As Integer
        Get
            Return -1
        End Get
        Set(value As Integer)

        End Set
    End Property
    ''' <summary>
    ''' Neither InfoIssue nor InfoTag overrides this, so both always report -1.
    ''' </summary>
    <NotExportable()> _
    Public Overridable Property VideoModuleID() As Integer
        Get
            Return -1
        End Get
        Set(value As Integer)

        End Set
    End Property
    <NotExportable()> _
    Public Overridable Property DetailTemplate() As String
        Get
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property

#Region "IItemable Interface implementation"

    ''' <summary>
    ''' Each concrete subclass must supply IID and IText; InfoIssue and InfoTag return their ID as a
    ''' string and their name.
    ''' </summary>
    <NotExportable()> _
    Public MustOverride ReadOnly Property IID() As String
    <NotExportable()> _
    Public MustOverride ReadOnly Property IText() As String

#End Region

#Region "Converter helper functions for Observable Collection"

    ''' <summary>
    ''' Each converter matches the Converter(Of T, InfoObjectBase) delegate shape, so
    ''' List.ConvertAll can turn a typed list into a base-typed one; the same instance comes back,
    ''' and Nothing maps to Nothing.
    ''' </summary>
    Shared Function converterCont(ByVal ic As InfoContentType) As InfoObjectBase
        Return ic
    End Function

    Shared Function converterCat(ByVal ic As InfoCategory) As InfoObjectBase
        Return ic
    End Function
    Shared Function converterIss(ByVal ii As InfoIssue) As InfoObjectBase
        Return ii
    End Function
    Shared Function converterAut(ByVal ia As InfoAuthor) As InfoObjectBase
        Return ia
    End Function
    Shared Function converterArt(ByVal ia As InfoArticle) As InfoObjectBase
        Return ia
    End Function

#End Region

End Class
End Namespace
