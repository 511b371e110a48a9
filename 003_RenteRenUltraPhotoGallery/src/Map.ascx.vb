Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.UI.Utilities

Partial Public MustInherit Class Map
    Inherits GlbControlBase
    Implements DotNetNuke.Entities.Modules.IActionable
    Implements IClientAPICallbackEventHandler

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' onLoad.js and the DNN client namespaces are registered only for DHTML browsers. Event.js and
    ''' the Google Maps script are registered on every request, the latter with the GoogleMapsAPIKey
    ''' host setting for this portal appended as its key.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) Then
            RegisterScriptLibrary("onLoad.js")
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn)
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
        End If

        RegisterScriptLibrary("Event.js")
        RegisterScriptLibrary("GoogleMapsAPI", "http://maps.google.com/maps?file=api&v=2&key=" & HostSettingsController.GetHostSettings(PortalId, "GoogleMapsAPIKey"))

    End Sub

#Region " Module Actions "

    ''' <summary>
    ''' Exposes one action, visible to admins only, that opens the ModuleSettings edit control.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As DotNetNuke.Entities.Modules.Actions.ModuleActionCollection Implements DotNetNuke.Entities.Modules.IActionable.ModuleActions
        Get

            Dim Actions As New DotNetNuke.Entities.Modules.Actions.ModuleActionCollection

            Actions.Add(GetNextActionID(), Localize("ModuleSettings.Action"), "ModuleSettings.Action", "", "", EditUrl("ModuleSettings"), False, Security.SecurityAccessLevel.Admin, True, False)

            Return Actions
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The argument is "mode|photoId|latitude|longitude". args(1) is read for every mode, so each
    ''' call must carry a photo ID. A "mark" call on an editable module saves the new coordinates
    ''' before the reply is built. Any other call only reads the photo's current position.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent

        Dim args() As String = eventArgument.Split("|"c)
        Dim mode As String = args(0)
        Dim photoId As Integer = Utility.SafeParse(args(1))
        Dim photo As PhotoInfo = PhotoController.Get(photoId)

        If mode = "mark" AndAlso IsEditable Then
            Dim lati As Decimal = Utility.SafeToDecimal(args(2))
            Dim longi As Decimal = Utility.SafeToDecimal(args(3))
            photo.GPSLatitude = lati
            photo.GPSLongitude = longi
            PhotoController.UpdateGPS(photo)
        End If

        Dim strPhotoPath As String = ""
        Dim strTnPath As String = ""
        Dim strDimPath As String = ""
        FormatedFilePaths(photo, strPhotoPath, strTnPath, strDimPath)

        ' The reply is pipe-separated: latitude, longitude, thumbnail path, then an HTML fragment
        ' with the encoded title, the owner's user name, and the taken date and time in short
        ' formats.
        Dim ret As String = photo.GPSLatitude.ToString & "|" & photo.GPSLongitude.ToString & "|" & strTnPath & "|" _
            & "<p class='SubSubHead'>" & HttpUtility.HtmlEncode(photo.Title) & "<p class='Normal'>" & Utility.GetUserName(photo.CreatedByUser, PortalId) _
            & "<br>" & photo.TakenDate.ToShortDateString & " " & photo.TakenDate.ToShortTimeString

        Return ret

    End Function

End Class
