' LLBLGen Pro adapter subclass that points the generated data access at the DNN database. The
' constructor uses DNN's connection string, clears catalog names and maps the generated "dbo"
' schema to DNN's database owner. Every table or view name in the field persistence info, and
' every stored procedure name, is prefixed with DNN's object qualifier. When the qualifier is
' empty, names pass through unchanged.
Imports Pelviza.DNN.Services
Imports Pelviza.Services
Imports SD.LLBLGen.Pro.ORMSupportClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.DatabaseSpecific
Imports System.Data.SqlClient
Imports System.Data


Namespace DataProvider


    ''' <summary>
    ''' Wrapper of the Generated DataAccessAdapter which uses the DNN connection string
    ''' </summary>
    Public Class ModuleWorkflowsAdapter
        Inherits DataAccessAdapter

        Public Sub New()
            ' True keeps the connection open across calls on this adapter instance. The shared
            ' overrides are built on first use.
            MyBase.New(NukeHelper.DnnConnectionString, True, CatalogOverrides, SchemaOverrides)

        End Sub

        Private Shared _SchemaOverrides As SchemaNameOverwriteHashtable

        Public Shared ReadOnly Property SchemaOverrides() As SchemaNameOverwriteHashtable
            Get
                If _SchemaOverrides Is Nothing Then
                    _SchemaOverrides = New SchemaNameOverwriteHashtable(SchemaNameUsage.Default)
                    ' Example: a DNN owner of "dbo." is trimmed to "dbo", and "myowner." to
                    ' "myowner". Generated references to "dbo" then resolve to the configured
                    ' owner.
                    _SchemaOverrides.Add("dbo", NukeHelper.DnnDatabaseOwner.TrimEnd(CChar(".")))
                End If
                Return _SchemaOverrides
            End Get
        End Property


        Private Shared _CatalogOverrides As CatalogNameOverwriteHashtable

        Public Shared ReadOnly Property CatalogOverrides() As CatalogNameOverwriteHashtable
            Get
                If _CatalogOverrides Is Nothing Then
                    ' Clearing catalog names makes queries run against whatever database the
                    ' connection string selects.
                    _CatalogOverrides = New CatalogNameOverwriteHashtable(CatalogNameUsage.Clear)
                End If
                Return _CatalogOverrides
            End Get
        End Property

        ''' <summary>
        ''' Example: with qualifier "dnn_" and source object "Comments", a copy naming
        ''' "dnn_Comments" is returned, with all other persistence details copied unchanged.
        ''' </summary>
        Protected Overrides Function GetFieldPersistenceInfo(ByVal field As IEntityField2) As IFieldPersistenceInfo
            Dim fpi As IFieldPersistenceInfo = MyBase.GetFieldPersistenceInfo(field)
            If Not NukeHelper.DnnObjectQualifier = "" Then
                Return New FieldPersistenceInfo(fpi.SourceSchemaName, NukeHelper.DnnObjectQualifier & fpi.SourceObjectName, fpi.SourceColumnName, fpi.SourceColumnIsNullable, fpi.SourceColumnDbType, fpi.SourceColumnMaxLength, fpi.SourceColumnScale, fpi.SourceColumnPrecision, fpi.IsIdentity, fpi.IdentityValueSequenceName, fpi.TypeConverterToUse, fpi.ActualDotNetType)
            End If
            Return fpi
        End Function

        Protected Overrides Function GetFieldPersistenceInfos(entity As IEntity2) As IFieldPersistenceInfo()
            Return UpdateFieldPersistenceInfoArray(MyBase.GetFieldPersistenceInfos(entity))
        End Function

        Protected Overrides Function GetFieldPersistenceInfos(entityName As String) As IFieldPersistenceInfo()
            Return UpdateFieldPersistenceInfoArray(MyBase.GetFieldPersistenceInfos(entityName))
        End Function

        ''' <summary>
        ''' Builds a new array with each element's object name prefixed the same way as above,
        ''' leaving the base array as it was.
        ''' </summary>
        Private Function UpdateFieldPersistenceInfoArray(tempResult As IFieldPersistenceInfo()) As IFieldPersistenceInfo()
            Dim result As IFieldPersistenceInfo()
            If Not NukeHelper.DnnObjectQualifier = "" Then
                result = New IFieldPersistenceInfo(tempResult.Length - 1) {}
                For i As Integer = 0 To tempResult.Length - 1
                    result(i) = New FieldPersistenceInfo(tempResult(i).SourceSchemaName, NukeHelper.DnnObjectQualifier & tempResult(i).SourceObjectName, tempResult(i).SourceColumnName, tempResult(i).SourceColumnIsNullable, tempResult(i).SourceColumnDbType, tempResult(i).SourceColumnMaxLength, tempResult(i).SourceColumnScale, tempResult(i).SourceColumnPrecision, tempResult(i).IsIdentity, tempResult(i).IdentityValueSequenceName, tempResult(i).TypeConverterToUse, tempResult(i).ActualDotNetType)
                Next
            Else
                result = tempResult
            End If
            Return result
        End Function


        Public Overrides Function CallRetrievalStoredProcedure(ByVal storedProcedureToCall As String, ByVal parameters() As SqlParameter, ByVal dataSetToFill As DataSet) As Boolean
            ' The qualifier is prefixed to the procedure name, for example "dnn_" with "GetItems"
            ' calls "dnn_GetItems". The schema is not added here.
            Return MyBase.CallRetrievalStoredProcedure(NukeHelper.DnnObjectQualifier & storedProcedureToCall, parameters, dataSetToFill)
        End Function

        Public Overrides Function CallRetrievalStoredProcedure(ByVal storedProcedureToCall As String, ByVal parameters() As SqlParameter, ByVal tableToFill As DataTable) As Boolean
            Return MyBase.CallRetrievalStoredProcedure(NukeHelper.DnnObjectQualifier & storedProcedureToCall, parameters, tableToFill)
        End Function


        Public Overrides Function CallActionStoredProcedure(ByVal storedProcedureToCall As String, ByVal parameters() As SqlParameter) As Integer
            Return MyBase.CallActionStoredProcedure(NukeHelper.DnnObjectQualifier & storedProcedureToCall, parameters)
        End Function

    End Class


End Namespace
