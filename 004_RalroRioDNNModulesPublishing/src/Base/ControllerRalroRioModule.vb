Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke.Common.Utilities
Imports RalroRio.DNN.Modules.Publishing.DAL

Namespace Base
    ''' <summary>
    ''' The portal's publishing module records, kept in their own table (RalroRio_Module). Install
    ''' writes them under the names of the modules' packages (RalroRioPublish, RalroRioEvents, ...); the
    ''' lists look them up under the short names of RalroRioModuleNames (Publish, Event, ...). Both
    ''' names find the same record, and the lists of modules carry each record under both names.
    ''' </summary>
    Public Class ControllerRalroRioModule

        Public Enum RalroRioModuleNames
            ArticleList
            [Event]
            FlashRotatorFLASH
            FlashRotatorHTML
            Gallery
            GalleryList
            Location
            PackArticle
            PackMedia
            PackWhatsHot
            Publish
            RalroRioContact
            RalroRioGallery
            RalroRioPublishArticles
            RalroRioVideo
            StoryList
            Universal
            VideoList
            YouTube
        End Enum

        ''' <summary>The short name of each record name written at install.</summary>
        Private Shared ReadOnly ShortNames As New Dictionary(Of String, String) From {
            {"RalroRioPublish", RalroRioModuleNames.Publish.ToString}, {"RalroRioEvents", RalroRioModuleNames.Event.ToString},
            {"RalroRioLocations", RalroRioModuleNames.Location.ToString}, {"RalroRioGallery", RalroRioModuleNames.Gallery.ToString},
            {"RalroRioContacts", RalroRioModuleNames.RalroRioContact.ToString}, {"RalroRioUniversalVideo", RalroRioModuleNames.Universal.ToString}}

        Private Shared Function Proc(ByVal name As String) As String
            Return DataProvider.Instance().GetFullyQualifiedName(name)
        End Function

        Private Shared ReadOnly Property ConnectionString As String
            Get
                Return DataProvider.Instance().ConnectionString
            End Get
        End Property

        Private Function Stored(ByVal portalId As Integer) As List(Of InfoRalroRioModule)
            Return CBO.FillCollection(Of InfoRalroRioModule)(SqlHelper.ExecuteReader(ConnectionString, Proc("RalroRio_Module_SelectByPortal"), portalId))
        End Function

        Public Function GetRalroRioModules(ByVal portalId As Integer) As List(Of InfoRalroRioModule)
            Dim result As New List(Of InfoRalroRioModule)
            For Each m As InfoRalroRioModule In Stored(portalId)
                result.Add(m)
                If ShortNames.ContainsKey(m.RalroRioModuleName) Then
                    result.Add(New InfoRalroRioModule With {.RalroRioModuleID = m.RalroRioModuleID, .RalroRioModuleName = ShortNames(m.RalroRioModuleName), .PortalID = m.PortalID, .IsInstalled = m.IsInstalled, .IsLicensed = m.IsLicensed})
                End If
            Next
            Return result
        End Function

        ''' <summary>The record of that name (either name), or Nothing.</summary>
        Public Function GetRalroRioModuleByName(ByVal name As String, ByVal portalId As Integer) As InfoRalroRioModule
            For Each m As InfoRalroRioModule In GetRalroRioModules(portalId)
                If m.RalroRioModuleName = name Then Return m
            Next
            Return Nothing
        End Function

        ''' <summary>Adds the record, or finds the portal's record of that name; returns its ID.</summary>
        Public Function AddRalroRioModule(ByVal info As InfoRalroRioModule) As Integer
            Return CInt(SqlHelper.ExecuteScalar(ConnectionString, Proc("RalroRio_Module_Insert"), info.RalroRioModuleName, info.PortalID, info.IsInstalled, info.IsLicensed))
        End Function

        Public Sub UpdateRalroRioModule(ByVal info As InfoRalroRioModule)
            SqlHelper.ExecuteNonQuery(ConnectionString, Proc("RalroRio_Module_Update"), info.RalroRioModuleID, info.RalroRioModuleName, info.PortalID, info.IsInstalled, info.IsLicensed)
        End Sub

        ''' <summary>
        ''' The IDs (of the given comma separated list, or of all the portal's modules when it is empty)
        ''' whose module is licensed. When none is, "0", which no module has, so a list filtered by it is empty.
        ''' context names one module record to narrow the list to.
        ''' </summary>
        Public Function GetLicensedRalroRioModuleIDs(ByVal portalId As Integer, ByVal ids As String, ByVal context As String) As String
            Dim wanted As New List(Of String)(If(ids, "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
            Dim licensed As New List(Of String)
            For Each m As InfoRalroRioModule In Stored(portalId)
                Dim id As String = m.RalroRioModuleID.ToString
                If Not m.IsLicensed OrElse licensed.Contains(id) Then Continue For
                If wanted.Count > 0 AndAlso Not wanted.Contains(id) Then Continue For
                If Not String.IsNullOrEmpty(context) AndAlso m.RalroRioModuleName <> context AndAlso Not (ShortNames.ContainsKey(m.RalroRioModuleName) AndAlso ShortNames(m.RalroRioModuleName) = context) Then Continue For
                licensed.Add(id)
            Next
            Return If(licensed.Count = 0, "0", String.Join(",", licensed.ToArray()))
        End Function
    End Class
End Namespace
