' Lists the DNNArticle module instances in a portal so one can be picked by ID and title.
' GetModules walks the tabs returned by GetPortalTabs, reads each tab's modules, and keeps those
' that are not deleted and whose control source matches the DNNArticle control path, ignoring
' case.
Imports DotNetNuke
Public Class ModuleNameID
    Public Property ModuleID() As Integer
    Public Property ModuleTitle() As String
End Class

Public Class ModuleSelectorController
    Public Function GetModules(ByVal portalid As Integer) As ArrayList

        Dim ctrlsrc As String = "DesktopModules/DNNArticle/DNNArticle.ascx"

        Dim tabs As ArrayList
        tabs = DotNetNuke.Common.Globals.GetPortalTabs(portalid, False, True, False, False, True)
        Dim arrmodules As New ArrayList
        Dim bSetAtList As Boolean
        bSetAtList = True
        For Each tab As DotNetNuke.Entities.Tabs.TabInfo In tabs
            Dim mdlCtrl As New DotNetNuke.Entities.Modules.ModuleController
            ' No deduplication is done, so a module listed under several tabs is added once per
            ' tab.
            Dim ddnhd As Generic.Dictionary(Of Integer, DotNetNuke.Entities.Modules.ModuleInfo) = mdlCtrl.GetTabModules(tab.TabID)
            For Each module_info As DotNetNuke.Entities.Modules.ModuleInfo In ddnhd.Values
                If module_info.ControlSrc.ToUpper = ctrlsrc.ToUpper And module_info.IsDeleted = False Then
                    Dim m As New ModuleNameID
                    m.ModuleTitle = module_info.ModuleTitle
                    m.ModuleID = module_info.ModuleID
                    arrmodules.Add(m)
                End If
            Next
        Next
        Return arrmodules
    End Function
End Class
