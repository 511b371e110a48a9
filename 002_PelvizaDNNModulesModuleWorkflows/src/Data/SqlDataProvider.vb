' SQL Server implementation of the module's data provider. It reads DNN's "data" provider
' configuration for the connection string, database owner and object qualifier, and runs stored
' procedures through SqlHelper. Procedure names are built as owner plus qualifier plus name, so
' "dbo." and "dnn_" with "MwAddComment" call "dbo.dnn_MwAddComment".
Imports System.Configuration
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke

Namespace Data

    Public Class SqlDataProvider
        Inherits DataProvider

#Region " Private Members "

        Private Const ProviderType As String = "data"

        ''' <summary>
        ''' The field initializer runs before the constructor body, so the configuration is already
        ''' loaded when the provider attributes are read.
        ''' </summary>
        Private _providerConfiguration As DotNetNuke.Framework.Providers.ProviderConfiguration = DotNetNuke.Framework.Providers.ProviderConfiguration.GetProviderConfiguration(ProviderType)
        Private _connectionString As String
        Private _providerPath As String
        Private _objectQualifier As String
        Private _databaseOwner As String

#End Region

#Region " Constructors "

        Public Sub New()

            ' Read the configuration specific information for this provider
            Dim objProvider As DotNetNuke.Framework.Providers.Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), DotNetNuke.Framework.Providers.Provider)

            ' Read the attributes for this provider

            _connectionString = Common.Utilities.Config.GetConnectionString()
            _providerPath = objProvider.Attributes("providerPath")
            _objectQualifier = objProvider.Attributes("objectQualifier")
            ' Ensures that a non-empty qualifier ends in "_" so that it can be prefixed directly:
            ' "dnn" becomes "dnn_", and an empty qualifier stays empty.
            If _objectQualifier <> "" And _objectQualifier.EndsWith("_") = False Then
                _objectQualifier += "_"
            End If
            _databaseOwner = objProvider.Attributes("databaseOwner")
            ' Likewise, "dbo" becomes "dbo." so that owner and procedure name join correctly.
            If _databaseOwner <> "" And _databaseOwner.EndsWith(".") = False Then
                _databaseOwner += "."
            End If

        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
        End Property


        Public ReadOnly Property ProviderPath() As String
            Get
                Return _providerPath
            End Get
        End Property


        Public ReadOnly Property ObjectQualifier() As String
            Get
                Return _objectQualifier
            End Get
        End Property


        Public ReadOnly Property DatabaseOwner() As String
            Get
                Return _databaseOwner
            End Get
        End Property

#End Region

#Region " Public Methods "

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a Null Value for data parameter
        ''' </summary>
        ''' <param name="Field">The field to get a null value for.</param>
        ''' -----------------------------------------------------------------------------
        Private Function GetNull(ByVal Field As Object) As Object
            ' Turns DNN null sentinels such as the null integer into DBNull.Value, so contentId or
            ' userId passed as that sentinel is stored as SQL NULL.
            Return Common.Utilities.Null.GetNull(Field, DBNull.Value)
        End Function

#Region " SwapModuleDefinition "

        Public Overrides Sub SwapModuleDefinition(moduleId As Integer, newDefId As Integer)

            ' SqlHelper discovers the procedure's parameters and assigns these values in order, so
            ' the argument order must match the procedure's parameter order.
            SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner & ObjectQualifier & "SwapModuleDefinition", moduleId, newDefId)

        End Sub

#End Region

#Region " Comments "

        Public Overrides Function AddComment(targetType As Integer, targetId As Integer, contentId As Integer, userId As Integer, comment As String, userName As String, email As String, firstName As String, lastName As String) As Integer
            ' Returns the first column of the first row of the procedure's result, converted to
            ' Integer.
            Return CInt(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner & ObjectQualifier & "MwAddComment", targetType, targetId, GetNull(contentId), GetNull(userId), comment, userName, email, firstName, lastName))
        End Function

        ''' <summary>
        ''' Removes the comments attached to one target, identified by target type and target ID.
        ''' </summary>
        Public Overrides Sub DeleteComments(targetType As Integer, targetId As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner & ObjectQualifier & "MwDeleteComments", targetType, targetId)
        End Sub

#End Region


#End Region


    End Class


End Namespace
