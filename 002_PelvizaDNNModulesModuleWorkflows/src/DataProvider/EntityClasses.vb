Imports SD.LLBLGen.Pro.ORMSupportClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.HelperClasses

' The generated entity layer of the module's tables (LLBLGen Pro, adapter model): one entity class per
' table, its field classes for predicates, the collections and the entity type list. The table and
' column of each field are in DatabaseSpecific.DataAccessAdapter.

Namespace DataProvider

    ''' <summary>
    ''' Members take the implicit values 0 to 6 in the order written, so adding a member anywhere
    ''' but the end renumbers every member after it. Each name is the same string that the entity
    ''' class of that name passes to its base constructor.
    ''' </summary>
    Public Enum EntityType
        MwModuleHistoryEntity
        MwTabHistoryEntity
        MwAdditionalTabAttributesEntity
        MwTabCategoryEntity
        MwLinkTabsEntity
        MwAdditionalModuleAttributesEntity
        MwLinkModulesEntity
    End Enum

End Namespace

Namespace DataProvider.EntityClasses

    ''' <summary>A status a wrapped module went through: who set it and when.</summary>
    Public Class MwModuleHistoryEntity
        Inherits EntityBase2

        ''' <summary>
        ''' Registers the five fields by name and type, and every property below reads and writes
        ''' through these exact strings. A field renamed here must also be renamed in its getter, in
        ''' its setter and in MwModuleHistoryFields. Only HistoryId gets True as the third argument,
        ''' and it is the same field that MwModuleHistoryFields.Field flags.
        ''' </summary>
        Public Sub New()
            MyBase.New("MwModuleHistoryEntity")
            AddField("HistoryId", GetType(Integer), True)
            AddField("ModuleID", GetType(Integer), False)
            AddField("StatusID", GetType(Integer), False)
            AddField("UpdatedByUser", GetType(Integer), False)
            AddField("UpdatedDate", GetType(DateTime), False)
        End Sub

        ''' <summary>
        ''' Each getter returns whatever GetCurrentFieldValue holds, passed through CInt. A stored
        ''' Nothing reads as 0, while a DBNull or non-numeric value throws InvalidCastException.
        ''' </summary>
        Public Property HistoryId() As Integer
            Get
                Return CInt(GetCurrentFieldValue("HistoryId"))
            End Get
            Set(ByVal value As Integer)
                ' SetNewFieldValue takes the field name as a plain string, so it has to be spelled
                ' as in the AddField call of the constructor.
                SetNewFieldValue("HistoryId", value)
            End Set
        End Property

        ''' <summary>
        ''' Spelled ModuleID here, while MwAdditionalModuleAttributesEntity spells its field
        ''' ModuleId. Each string has to stay as its own AddField call writes it.
        ''' </summary>
        Public Property ModuleID() As Integer
            Get
                Return CInt(GetCurrentFieldValue("ModuleID"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("ModuleID", value)
            End Set
        End Property

        ''' <summary>
        ''' The status is a bare Integer, and this class does not check its range.
        ''' </summary>
        Public Property StatusID() As Integer
            Get
                Return CInt(GetCurrentFieldValue("StatusID"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("StatusID", value)
            End Set
        End Property

        Public Property UpdatedByUser() As Integer
            Get
                Return CInt(GetCurrentFieldValue("UpdatedByUser"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("UpdatedByUser", value)
            End Set
        End Property

        ''' <summary>
        ''' CDate turns a stored Nothing into DateTime.MinValue rather than failing, so an unset
        ''' date reads as that value and not as an error.
        ''' </summary>
        Public Property UpdatedDate() As DateTime
            Get
                Return CDate(GetCurrentFieldValue("UpdatedDate"))
            End Get
            Set(ByVal value As DateTime)
                SetNewFieldValue("UpdatedDate", value)
            End Set
        End Property
    End Class

    ''' <summary>A status a page went through in the page workflow.</summary>
    Public Class MwTabHistoryEntity
        Inherits EntityBase2

        ''' <summary>
        ''' Same layout as MwModuleHistoryEntity, with TabID in place of ModuleID. HistoryId is
        ''' again the only field flagged True, matching MwTabHistoryFields.
        ''' </summary>
        Public Sub New()
            MyBase.New("MwTabHistoryEntity")
            AddField("HistoryId", GetType(Integer), True)
            AddField("TabID", GetType(Integer), False)
            AddField("StatusID", GetType(Integer), False)
            AddField("UpdatedByUser", GetType(Integer), False)
            AddField("UpdatedDate", GetType(DateTime), False)
        End Sub

        Public Property HistoryId() As Integer
            Get
                Return CInt(GetCurrentFieldValue("HistoryId"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("HistoryId", value)
            End Set
        End Property

        ''' <summary>
        ''' This is the field that MwAdditionalTabAttributesEntity.PrefetchPathMwTabHistory joins on
        ''' under the name TabID, so renaming it here breaks that path.
        ''' </summary>
        Public Property TabID() As Integer
            Get
                Return CInt(GetCurrentFieldValue("TabID"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("TabID", value)
            End Set
        End Property

        Public Property StatusID() As Integer
            Get
                Return CInt(GetCurrentFieldValue("StatusID"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("StatusID", value)
            End Set
        End Property

        Public Property UpdatedByUser() As Integer
            Get
                Return CInt(GetCurrentFieldValue("UpdatedByUser"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("UpdatedByUser", value)
            End Set
        End Property

        Public Property UpdatedDate() As DateTime
            Get
                Return CDate(GetCurrentFieldValue("UpdatedDate"))
            End Get
            Set(ByVal value As DateTime)
                SetNewFieldValue("UpdatedDate", value)
            End Set
        End Property
    End Class

    ''' <summary>A page under the page workflow, with its draft link and its history.</summary>
    Public Class MwAdditionalTabAttributesEntity
        Inherits EntityBase2

        ''' <summary>
        ''' Created once with the entity and never replaced. The same instances are handed to
        ''' AddRelatedCollection and returned by the MwLinkTabs and MwTabHistory properties, so
        ''' items added through either property are the ones the base class holds.
        ''' </summary>
        Private ReadOnly _MwLinkTabs As New EntityCollection(Of MwLinkTabsEntity)
        Private ReadOnly _MwTabHistory As New EntityCollection(Of MwTabHistoryEntity)

        ''' <summary>
        ''' The related-collection names registered here, MwLinkTabs and MwTabHistory, are the same
        ''' strings that the two prefetch path properties use as element names.
        ''' </summary>
        Public Sub New()
            MyBase.New("MwAdditionalTabAttributesEntity")
            AddField("TabId", GetType(Integer), True)
            AddRelatedCollection("MwLinkTabs", _MwLinkTabs)
            AddRelatedCollection("MwTabHistory", _MwTabHistory)
        End Sub

        ''' <summary>
        ''' Chains to the parameterless constructor first, so TabId is registered before it is set.
        ''' VB names ignore case, so the parameter tabId hides the TabId property here, and Me. is
        ''' what makes the assignment reach the property.
        ''' </summary>
        Public Sub New(ByVal tabId As Integer)
            Me.New()
            Me.TabId = tabId
        End Sub

        ''' <summary>
        ''' Pairs this entity's TabId with MwLinkTabsEntity.TabIdcopy, not with TabIdorigin, so the
        ''' fetched links are those in which this page is the copy side. Each access builds a new
        ''' element with its own collection factory.
        ''' </summary>
        Public Shared ReadOnly Property PrefetchPathMwLinkTabs() As IPrefetchPathElement2
            Get
                Return New PrefetchPathElement2("MwLinkTabs", Function() New EntityCollection(Of MwLinkTabsEntity), "TabId", "TabIdcopy")
            End Get
        End Property

        ''' <summary>
        ''' Joins this entity's TabId to the history entity's TabID. The two spellings differ
        ''' because each entity names its own field that way.
        ''' </summary>
        Public Shared ReadOnly Property PrefetchPathMwTabHistory() As IPrefetchPathElement2
            Get
                Return New PrefetchPathElement2("MwTabHistory", Function() New EntityCollection(Of MwTabHistoryEntity), "TabId", "TabID")
            End Get
        End Property

        Public Property TabId() As Integer
            Get
                Return CInt(GetCurrentFieldValue("TabId"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("TabId", value)
            End Set
        End Property

        ''' <summary>
        ''' Returns the held collection itself, so callers fill or edit it in place.
        ''' </summary>
        Public ReadOnly Property MwLinkTabs() As EntityCollection(Of MwLinkTabsEntity)
            Get
                Return _MwLinkTabs
            End Get
        End Property

        Public ReadOnly Property MwTabHistory() As EntityCollection(Of MwTabHistoryEntity)
            Get
                Return _MwTabHistory
            End Get
        End Property
    End Class

    ''' <summary>A category of a page.</summary>
    Public Class MwTabCategoryEntity
        Inherits EntityBase2

        ''' <summary>
        ''' Both TabID and CategoryID are flagged True, as in MwTabCategoryFields, while
        ''' ModuleIDCategory is not flagged.
        ''' </summary>
        Public Sub New()
            MyBase.New("MwTabCategoryEntity")
            AddField("TabID", GetType(Integer), True)
            AddField("CategoryID", GetType(Integer), True)
            AddField("ModuleIDCategory", GetType(Integer), False)
        End Sub

        Public Property TabID() As Integer
            Get
                Return CInt(GetCurrentFieldValue("TabID"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("TabID", value)
            End Set
        End Property

        Public Property CategoryID() As Integer
            Get
                Return CInt(GetCurrentFieldValue("CategoryID"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("CategoryID", value)
            End Set
        End Property

        Public Property ModuleIDCategory() As Integer
            Get
                Return CInt(GetCurrentFieldValue("ModuleIDCategory"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("ModuleIDCategory", value)
            End Set
        End Property
    End Class

    ''' <summary>A draft page (the copy) and the page it was copied from (the origin).</summary>
    Public Class MwLinkTabsEntity
        Inherits EntityBase2

        ''' <summary>
        ''' Only TabIdcopy is flagged True, here and in MwLinkTabsFields, while TabIdorigin is a
        ''' plain value. The copy side is also the field the page prefetch path joins on.
        ''' </summary>
        Public Sub New()
            MyBase.New("MwLinkTabsEntity")
            AddField("TabIdcopy", GetType(Integer), True)
            AddField("TabIdorigin", GetType(Integer), False)
        End Sub

        ''' <summary>
        ''' Follows the same order as the page constructor: fields are registered first, then
        ''' TabIdcopy is set. Me. again separates the property from the like-named parameter.
        ''' </summary>
        Public Sub New(ByVal tabIdcopy As Integer)
            Me.New()
            Me.TabIdcopy = tabIdcopy
        End Sub

        Public Property TabIdcopy() As Integer
            Get
                Return CInt(GetCurrentFieldValue("TabIdcopy"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("TabIdcopy", value)
            End Set
        End Property

        Public Property TabIdorigin() As Integer
            Get
                Return CInt(GetCurrentFieldValue("TabIdorigin"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("TabIdorigin", value)
            End Set
        End Property
    End Class

    ''' <summary>A module under the workflow and the page it belongs to.</summary>
    Public Class MwAdditionalModuleAttributesEntity
        Inherits EntityBase2

        ''' <summary>
        ''' ModuleId is the flagged field and TabId a plain value, matching the flags in
        ''' MwAdditionalModuleAttributesFields.
        ''' </summary>
        Public Sub New()
            MyBase.New("MwAdditionalModuleAttributesEntity")
            AddField("ModuleId", GetType(Integer), True)
            AddField("TabId", GetType(Integer), False)
        End Sub

        ''' <summary>
        ''' Chains first so ModuleId exists before it is set. Because the parameter moduleId hides
        ''' the property, Me. is needed for the assignment.
        ''' </summary>
        Public Sub New(ByVal moduleId As Integer)
            Me.New()
            Me.ModuleId = moduleId
        End Sub

        Public Property ModuleId() As Integer
            Get
                Return CInt(GetCurrentFieldValue("ModuleId"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("ModuleId", value)
            End Set
        End Property

        Public Property TabId() As Integer
            Get
                Return CInt(GetCurrentFieldValue("TabId"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("TabId", value)
            End Set
        End Property
    End Class

    ''' <summary>A copy of a module (draft or translation) and the module it was made from, with the kind of link.</summary>
    Public Class MwLinkModulesEntity
        Inherits EntityBase2

        ''' <summary>
        ''' ModuleIDCopy is the flagged field, while ModuleIDOrigin and LinkTypeID are plain values,
        ''' as MwLinkModulesFields flags them.
        ''' </summary>
        Public Sub New()
            MyBase.New("MwLinkModulesEntity")
            AddField("ModuleIDCopy", GetType(Integer), True)
            AddField("ModuleIDOrigin", GetType(Integer), False)
            AddField("LinkTypeID", GetType(Integer), False)
        End Sub

        ''' <summary>
        ''' Same pattern as the other keyed constructors: register the fields, then set ModuleIDCopy
        ''' through Me. past the like-named parameter.
        ''' </summary>
        Public Sub New(ByVal moduleIDCopy As Integer)
            Me.New()
            Me.ModuleIDCopy = moduleIDCopy
        End Sub

        Public Property ModuleIDCopy() As Integer
            Get
                Return CInt(GetCurrentFieldValue("ModuleIDCopy"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("ModuleIDCopy", value)
            End Set
        End Property

        Public Property ModuleIDOrigin() As Integer
            Get
                Return CInt(GetCurrentFieldValue("ModuleIDOrigin"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("ModuleIDOrigin", value)
            End Set
        End Property

        ''' <summary>
        ''' The kind of link is stored as a bare Integer, and this class does not check its range.
        ''' </summary>
        Public Property LinkTypeID() As Integer
            Get
                Return CInt(GetCurrentFieldValue("LinkTypeID"))
            End Get
            Set(ByVal value As Integer)
                SetNewFieldValue("LinkTypeID", value)
            End Set
        End Property
    End Class

End Namespace

Namespace DataProvider.HelperClasses

    ''' <summary>
    ''' The New constraint allows generic code to create TEntity instances. This is the collection
    ''' type of the related collections and of the prefetch factories above, and it adds nothing to
    ''' EntityCollectionBase2.
    ''' </summary>
    Public Class EntityCollection(Of TEntity As {EntityBase2, New})
        Inherits EntityCollectionBase2(Of TEntity)
    End Class

    ''' <summary>The fields of the entities, for predicates and sort clauses.</summary>
    Public Class MwModuleHistoryFields
        ''' <summary>
        ''' Builds a new EntityField2 on every call, so each property access returns its own
        ''' instance. The last argument is the comparison name = "HistoryId", which is True for that
        ''' field alone. Under VB's default binary string comparison, a differently cased name would
        ''' give False.
        ''' </summary>
        Private Shared Function Field(ByVal name As String, ByVal type As Type) As EntityField2
            Return New EntityField2(name, type, "MwModuleHistoryEntity", name = "HistoryId")
        End Function
        Public Shared ReadOnly Property HistoryId() As EntityField2
            Get
                Return Field("HistoryId", GetType(Integer))
            End Get
        End Property
        Public Shared ReadOnly Property ModuleID() As EntityField2
            Get
                Return Field("ModuleID", GetType(Integer))
            End Get
        End Property
        Public Shared ReadOnly Property StatusID() As EntityField2
            Get
                Return Field("StatusID", GetType(Integer))
            End Get
        End Property
        Public Shared ReadOnly Property UpdatedDate() As EntityField2
            Get
                Return Field("UpdatedDate", GetType(DateTime))
            End Get
        End Property
    End Class

    Public Class MwTabHistoryFields
        ''' <summary>
        ''' Same helper as in MwModuleHistoryFields but with the entity name MwTabHistoryEntity.
        ''' That string has to match the name the entity passes to its base constructor.
        ''' </summary>
        Private Shared Function Field(ByVal name As String, ByVal type As Type) As EntityField2
            Return New EntityField2(name, type, "MwTabHistoryEntity", name = "HistoryId")
        End Function
        Public Shared ReadOnly Property HistoryId() As EntityField2
            Get
                Return Field("HistoryId", GetType(Integer))
            End Get
        End Property
        Public Shared ReadOnly Property TabID() As EntityField2
            Get
                Return Field("TabID", GetType(Integer))
            End Get
        End Property
        Public Shared ReadOnly Property StatusID() As EntityField2
            Get
                Return Field("StatusID", GetType(Integer))
            End Get
        End Property
        Public Shared ReadOnly Property UpdatedDate() As EntityField2
            Get
                Return Field("UpdatedDate", GetType(DateTime))
            End Get
        End Property
    End Class

    Public Class MwTabCategoryFields
        ''' <summary>
        ''' Both properties pass True, matching the two flagged fields of MwTabCategoryEntity. Each
        ''' access creates a new EntityField2.
        ''' </summary>
        Public Shared ReadOnly Property TabID() As EntityField2
            Get
                Return New EntityField2("TabID", GetType(Integer), "MwTabCategoryEntity", True)
            End Get
        End Property
        Public Shared ReadOnly Property CategoryID() As EntityField2
            Get
                Return New EntityField2("CategoryID", GetType(Integer), "MwTabCategoryEntity", True)
            End Get
        End Property
    End Class

    Public Class MwLinkTabsFields
        ''' <summary>
        ''' TabIdcopy is passed True and TabIdorigin False, mirroring the AddField flags of
        ''' MwLinkTabsEntity.
        ''' </summary>
        Public Shared ReadOnly Property TabIdcopy() As EntityField2
            Get
                Return New EntityField2("TabIdcopy", GetType(Integer), "MwLinkTabsEntity", True)
            End Get
        End Property
        Public Shared ReadOnly Property TabIdorigin() As EntityField2
            Get
                Return New EntityField2("TabIdorigin", GetType(Integer), "MwLinkTabsEntity", False)
            End Get
        End Property
    End Class

    Public Class MwAdditionalModuleAttributesFields
        ''' <summary>
        ''' ModuleId is flagged and TabId is not, as in the entity's constructor.
        ''' </summary>
        Public Shared ReadOnly Property ModuleId() As EntityField2
            Get
                Return New EntityField2("ModuleId", GetType(Integer), "MwAdditionalModuleAttributesEntity", True)
            End Get
        End Property
        Public Shared ReadOnly Property TabId() As EntityField2
            Get
                Return New EntityField2("TabId", GetType(Integer), "MwAdditionalModuleAttributesEntity", False)
            End Get
        End Property
    End Class

    Public Class MwLinkModulesFields
        ''' <summary>
        ''' Only ModuleIDCopy is flagged, matching MwLinkModulesEntity. The entity name string must
        ''' stay equal to the one that entity passes to its base constructor.
        ''' </summary>
        Public Shared ReadOnly Property ModuleIDCopy() As EntityField2
            Get
                Return New EntityField2("ModuleIDCopy", GetType(Integer), "MwLinkModulesEntity", True)
            End Get
        End Property
        Public Shared ReadOnly Property ModuleIDOrigin() As EntityField2
            Get
                Return New EntityField2("ModuleIDOrigin", GetType(Integer), "MwLinkModulesEntity", False)
            End Get
        End Property
        Public Shared ReadOnly Property LinkTypeID() As EntityField2
            Get
                Return New EntityField2("LinkTypeID", GetType(Integer), "MwLinkModulesEntity", False)
            End Get
        End Property
    End Class

End Namespace
