' Plain auto-property record of one search: the keyword, category IDs packed into one string,
' client IP address, module, portal and number of results.
Imports System
Imports System.Web
Imports DotNetNuke.Common

Namespace DAL

    Public Class InfoSearchResultsTracking

        Public Property TrackingID() As Integer

        Public Property Keyword() As String

        Public Property CategoryIDs() As String

        Public Property IPAddress() As String

        Public Property ModuleID() As Integer

        Public Property PortalID() As Integer

        Public Property ResultsCount() As Integer


    End Class
End Namespace
