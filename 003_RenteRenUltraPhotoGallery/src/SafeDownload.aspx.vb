Imports RenteRen.UltraPhotoGallery.Components

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Text
Imports System.Web

''' <summary>
''' Download landing page. It shows a link to the resource, and when a DownloadId is given it also
''' shows the stored file's name, content type, size and download count.
''' </summary>
Public Class SafeDownload
    Inherits AspxPageBase


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents lnkDownload As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblDownloadName As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblContentType As System.Web.UI.WebControls.Label
    Protected WithEvents lblFileSize As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents lblDownloadTimes As System.Web.UI.WebControls.Label


    ''' <summary>
    ''' Src takes precedence over DownloadId. Either value is URL-encoded into a relative link to
    ''' Save.aspx or Download.aspx, and Alias is passed along. With neither value present, the link
    ''' target is empty.
    ''' </summary>
    Public ReadOnly Property ResourceUrl() As String
        Get
            Dim [Alias] As String = Request.QueryString("Alias")
            Dim Src As String = Request.QueryString("Src")
            Dim DownloadId As String = Request.QueryString("DownloadId")

            If Src <> "" Then
                Return "Save.aspx?alias=" & HttpUtility.UrlEncode([Alias]) & "&Src=" & HttpUtility.UrlEncode(Src)
            ElseIf DownloadId <> "" Then
                Return "Download.aspx?alias=" & HttpUtility.UrlEncode([Alias]) & "&DownloadId=" & HttpUtility.UrlEncode(DownloadId)
            Else
                Return ""
            End If
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lnkDownload.Text = "<img border=0 src='" & Me.ResolveUrl("~/images/save.gif") & "'>" & Localization.GetString("ClickToDownload", LocalResourceFile)

        ' The link is set before any lookup, so a request carrying only Src still gets a working
        ' link while the file details stay blank.
        Me.lnkDownload.NavigateUrl = Me.ResourceUrl()

        ' The detail labels are filled only when DownloadId parses to a positive id and
        ' PhotoController returns a record for it. Otherwise the page shows just the link.
        Dim downloadId As Integer = Utility.SafeParse(Request.QueryString("DownloadId"))
        If downloadId <= 0 Then
            Exit Sub
        End If
        Dim objArtifact As PhotoInfo = PhotoController.Get(downloadId)
        If objArtifact Is Nothing Then
            Exit Sub
        End If
        Me.lblContentType.Text = objArtifact.ResContentType
        ' The original file name is HTML-encoded before display. The content type and download
        ' count are assigned as they come from the record.
        Me.lblDownloadName.Text = HttpUtility.HtmlEncode(objArtifact.ResOriginalName)
        Me.lblFileSize.Text = FormatFileSize(objArtifact.ResSize)
        Me.lblDownloadTimes.Text = objArtifact.ResDownloads.ToString

    End Sub

    ''' <summary>
    ''' Converts the stored byte size for display by passing it to Utility.ConvertToKB.
    ''' </summary>
    Public Function FormatFileSize(ByVal intSize As Integer) As String
        Return Utility.ConvertToKB(intSize)
    End Function



End Class
