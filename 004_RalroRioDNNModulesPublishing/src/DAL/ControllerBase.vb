' Forces each derived controller to load an entity as InfoObjectBase by ID and portal, and to save
' its SeInfo back.
Imports RalroRio.DNN.Modules.Publishing.Base

Namespace DAL
Public MustInherit Class ControllerBase
    Public MustOverride Sub UpdateSeInfo(ByVal EntityID As Integer, ByVal infoObject As InfoObjectBase)
    Public MustOverride Function GetSeInfoById(ByVal EntityID As Integer, ByVal PortalId As Integer) As InfoObjectBase
End Class
End Namespace
