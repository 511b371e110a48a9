Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI


Partial Public Class Settings
    Inherits DotNetNuke.Entities.Modules.ModuleSettingsBase

#Region "Page Setting"

#End Region

#Region "S3"
#End Region

#Region "Comment Setting"

#End Region

End Class
