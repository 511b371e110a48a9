''' <summary>
''' Returns untyped data for a portal, admin flag, module ID and locale.
''' </summary>
Public Interface ISelectData
    Function SelectData(ByVal PortalId As Integer, ByVal isadmin As Boolean, ByVal RalroRioModuleID As Integer, ByVal Locale As String) As Object
End Interface
