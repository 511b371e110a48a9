Imports SD.LLBLGen.Pro.ORMSupportClasses

Namespace DataProvider.DatabaseSpecific

    ''' <summary>
    ''' The generated adapter: where each entity's fields are stored (schema "dbo", the table, its
    ''' columns in the entity's field order, and the identity column).
    ''' </summary>
    Public Class DataAccessAdapter
        Inherits DataAccessAdapterBase

        ''' <summary>
        ''' Maps each entity name to its fields' persistence info, in the entity's field order. It
        ''' is filled once by the shared constructor and only read after that.
        ''' </summary>
        Private Shared ReadOnly _PersistenceInfos As New Dictionary(Of String, IFieldPersistenceInfo())

        ''' <summary>
        ''' Runs once, before the adapter is first used, and registers seven entities. Every column
        ''' is mapped as a non-nullable SQL int.
        ''' </summary>
        Shared Sub New()
            ' The "*" marks HistoryId as the identity. The column order must follow the entity's
            ' field order, since GetFieldPersistenceInfos returns the array as it is.
            Map("MwModuleHistoryEntity", "MwModuleHistory", "HistoryId*", "ModuleID", "StatusID", "UpdatedByUser", "UpdatedDate")
            Map("MwTabHistoryEntity", "MwTabHistory", "HistoryId*", "TabID", "StatusID", "UpdatedByUser", "UpdatedDate")
            Map("MwAdditionalTabAttributesEntity", "MwAdditionalTabAttributes", "TabId")
            Map("MwTabCategoryEntity", "MwTabCategory", "TabID", "CategoryID", "ModuleIDCategory")
            Map("MwLinkTabsEntity", "MwLinkTabs", "TabIdcopy", "TabIdorigin")
            Map("MwAdditionalModuleAttributesEntity", "MwAdditionalModuleAttributes", "ModuleId", "TabId")
            Map("MwLinkModulesEntity", "MwLinkModules", "ModuleIDCopy", "ModuleIDOrigin", "LinkTypeID")
        End Sub

        ''' <summary>A column ending in "*" is the table's identity.</summary>
        Private Shared Sub Map(ByVal entityName As String, ByVal table As String, ByVal ParamArray columns() As String)
            Dim infos(columns.Length - 1) As IFieldPersistenceInfo
            For i As Integer = 0 To columns.Length - 1
                Dim identity As Boolean = columns(i).EndsWith("*")
                ' TrimEnd strips the marker. "HistoryId*" becomes column "HistoryId" with identity
                ' True, while "ModuleID" stays as it is with identity False. Every field gets
                ' schema "dbo", precision 10 and type Integer.
                infos(i) = New FieldPersistenceInfo("dbo", table, columns(i).TrimEnd("*"c), False, CInt(SqlDbType.Int), 0, 0, 10, identity, "", Nothing, GetType(Integer))
            Next
            ' Mapping an entity name a second time replaces its earlier array.
            _PersistenceInfos(entityName) = infos
        End Sub

        Public Sub New(ByVal connectionString As String, ByVal keepConnectionOpen As Boolean, ByVal catalogNameOverwrites As CatalogNameOverwriteHashtable, ByVal schemaNameOverwrites As SchemaNameOverwriteHashtable)
            MyBase.New(connectionString, keepConnectionOpen, catalogNameOverwrites, schemaNameOverwrites)
        End Sub

        Protected Overrides Function GetFieldPersistenceInfo(ByVal field As IEntityField2) As IFieldPersistenceInfo
            ' Searches the entity's columns one by one and compares names case-insensitively, so a
            ' field "TabIDCopy" would match the column "TabIdcopy". An entity name that was never
            ' mapped throws KeyNotFoundException from the dictionary.
            For Each info As IFieldPersistenceInfo In _PersistenceInfos(field.ContainingObjectName)
                If String.Equals(info.SourceColumnName, field.Name, StringComparison.OrdinalIgnoreCase) Then
                    Return info
                End If
            Next
            ' Reached when no column matches the field name.
            Throw New ArgumentException("No column for the field " & field.Name)
        End Function

        Protected Overrides Function GetFieldPersistenceInfos(ByVal entity As IEntity2) As IFieldPersistenceInfo()
            ' Returns the shared array itself, indexed by the entity's field positions.
            Return _PersistenceInfos(entity.LLBLGenProEntityName)
        End Function

        Protected Overrides Function GetFieldPersistenceInfos(ByVal entityName As String) As IFieldPersistenceInfo()
            Return _PersistenceInfos(entityName)
        End Function

    End Class

End Namespace
