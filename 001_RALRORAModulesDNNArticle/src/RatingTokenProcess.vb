' A control-token provider written against IControlToken, called with the same arguments the
' control-token processor gives every provider.
Imports DotNetNuke.Entities.Modules
Public Class RatingTokenProcess
    Implements IControlToken
    Public Function ProcessToken(ByVal objDNNArticle As DNNArticleInfo, ByVal Settings As System.Collections.Hashtable, ByVal HomeDirectory As String, ByVal ctlModule As DotNetNuke.Entities.Modules.PortalModuleBase, ByVal TabID As Integer, ByVal para As String) As System.Web.UI.Control Implements IControlToken.ProcessToken


    End Function
End Class
