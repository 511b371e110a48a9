' Records a search by sending the lower-cased keyword, so "News" is stored as "news", along with
' the other tracking fields. A Nothing keyword throws before the provider is called.
Imports DotNetNuke
Imports Microsoft.ApplicationBlocks.Data
Imports System.collections.Generic
Namespace DAL
Public Class ControllerSearchResultsTracking
    Public Sub AddTrackingRecord(ByVal objresults As InfoSearchResultsTracking)
        DataProvider.Instance.AddTrackingRecord(objresults.Keyword.ToLower(), objresults.CategoryIDs, objresults.IPAddress, objresults.ModuleID, objresults.PortalID, objresults.ResultsCount)
    End Sub
End Class
End Namespace
