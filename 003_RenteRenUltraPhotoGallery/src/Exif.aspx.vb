Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports System.Web.UI.HtmlControls
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Portals

''' <summary>
''' Shows one photo at full size, optionally with its stored title, description, creator and date,
''' and fills a table of labels with metadata read from the image file. Page_Load reads the "Id" and
''' "Src" query values, stops at once when Src is empty, and then fills or hides the basic table,
''' sets the image and reads the metadata, in that order. Localize runs first, so any label text it
''' sets from resources is later overwritten wherever photo data or a matching metadata entry
''' exists. Metadata reaches labels by ID only: each entry's name, stripped of spaces, slashes and
''' hyphens and prefixed with "lblExif", must equal a label ID inside tblExif.
''' </summary>
Public Class [Exif]
    Inherits AspxPageBase

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Its ImageUrl is set to the raw Src query value, so the image is shown even when the metadata
    ''' step below gives up on the path.
    ''' </summary>
    Protected WithEvents imgLarge As System.Web.UI.WebControls.Image
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Button2 As System.Web.UI.WebControls.Button
    Protected WithEvents Button3 As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Hidden when the Id query value does not parse to a positive number; left visible, with
    ''' whatever text it already has, when Id is positive but no photo record is found.
    ''' </summary>
    Protected WithEvents tblBasic As System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Serves as the control that LoadExifInformation calls FindControl on when it looks up value
    ''' labels by their generated IDs.
    ''' </summary>
    Protected WithEvents tblExif As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblCreator As System.Web.UI.WebControls.Label
    Protected WithEvents lblCreatedDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents lblDescription As System.Web.UI.WebControls.Label
    Protected WithEvents lblEquipMake As System.Web.UI.WebControls.Label
    Protected WithEvents lblEquipModel As System.Web.UI.WebControls.Label
    Protected WithEvents lblOrientation As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifOrientation As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifXResolution As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifYResolution As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifExposureTime As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifColorSpace As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifShutterSpeed As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifAperture As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifFlash As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Numbered labels get text in this class only through Localize, from a resourcekey attribute,
    ''' since their IDs never match the "lblExif" pattern.
    ''' </summary>
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents Label15 As System.Web.UI.WebControls.Label
    Protected WithEvents Label16 As System.Web.UI.WebControls.Label
    Protected WithEvents Label17 As System.Web.UI.WebControls.Label
    Protected WithEvents Label18 As System.Web.UI.WebControls.Label
    Protected WithEvents Label19 As System.Web.UI.WebControls.Label
    Protected WithEvents Label20 As System.Web.UI.WebControls.Label
    Protected WithEvents Label21 As System.Web.UI.WebControls.Label
    Protected WithEvents Label22 As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifMake As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifModel As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifResolution As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifYCbCrPositioning As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifExifVersion As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifFNumber As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifDateTimeOriginal As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifResolutionUnit As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifExposureProgram As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifDateTimeDigitized As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifComponentsConfiguration As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifShutterSpeedValue As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifApertureValue As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifExposureBiasValue As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifMaxApertureValue As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifMeteringMode As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifFocalLength As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifFlashPixVersion As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifExifImageWidth As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifExifImageHeight As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifExposureIndex As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifSensingMethod As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifFileSource As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifSceneType As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifCustomRendered As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifExposureMode As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifLightSource As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifDigitalZoomRatio As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Shows the ID rule at work: a metadata name such as "Focal Length in 35mm Film" loses its
    ''' spaces and becomes "lblExifFocalLengthin35mmFilm"; a name with different letter case would
    ''' produce a different ID.
    ''' </summary>
    Protected WithEvents lblExifFocalLengthin35mmFilm As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifSceneCaptureType As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifGainControl As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifContrast As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifSaturation As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifSharpness As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifSubjectDistance As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifCompression As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifThumbnailOffset As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifThumbnailLength As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifThumbnailData As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifInteroperabilityIndex As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifInteroperabilityVersion As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifDataPrecision As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifImageHeight As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifImageWidth As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifNumberofComponents As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifComponent1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifComponent2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblExifComponent3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label23 As System.Web.UI.WebControls.Label
    Protected WithEvents Label24 As System.Web.UI.WebControls.Label
    Protected WithEvents Label25 As System.Web.UI.WebControls.Label
    Protected WithEvents Label26 As System.Web.UI.WebControls.Label
    Protected WithEvents Label27 As System.Web.UI.WebControls.Label
    Protected WithEvents Label28 As System.Web.UI.WebControls.Label
    Protected WithEvents Label29 As System.Web.UI.WebControls.Label
    Protected WithEvents Label30 As System.Web.UI.WebControls.Label
    Protected WithEvents Label31 As System.Web.UI.WebControls.Label
    Protected WithEvents Label32 As System.Web.UI.WebControls.Label
    Protected WithEvents Label33 As System.Web.UI.WebControls.Label
    Protected WithEvents Label34 As System.Web.UI.WebControls.Label
    Protected WithEvents Label35 As System.Web.UI.WebControls.Label
    Protected WithEvents Label36 As System.Web.UI.WebControls.Label
    Protected WithEvents Label37 As System.Web.UI.WebControls.Label
    Protected WithEvents Label38 As System.Web.UI.WebControls.Label
    Protected WithEvents Label39 As System.Web.UI.WebControls.Label
    Protected WithEvents Label40 As System.Web.UI.WebControls.Label
    Protected WithEvents Label41 As System.Web.UI.WebControls.Label
    Protected WithEvents Label42 As System.Web.UI.WebControls.Label
    Protected WithEvents Label43 As System.Web.UI.WebControls.Label
    Protected WithEvents Label44 As System.Web.UI.WebControls.Label
    Protected WithEvents Label45 As System.Web.UI.WebControls.Label
    Protected WithEvents Label46 As System.Web.UI.WebControls.Label
    Protected WithEvents Label47 As System.Web.UI.WebControls.Label
    Protected WithEvents Label48 As System.Web.UI.WebControls.Label
    Protected WithEvents Label49 As System.Web.UI.WebControls.Label
    Protected WithEvents Label50 As System.Web.UI.WebControls.Label
    Protected WithEvents Label51 As System.Web.UI.WebControls.Label
    Protected WithEvents Label52 As System.Web.UI.WebControls.Label
    Protected WithEvents Label53 As System.Web.UI.WebControls.Label
    Protected WithEvents Label54 As System.Web.UI.WebControls.Label
    Protected WithEvents Label55 As System.Web.UI.WebControls.Label
    Protected WithEvents Label56 As System.Web.UI.WebControls.Label
    Protected WithEvents Label57 As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Shared ReadOnly NO_UNKNOWN As String = "noUnknown"
    Private Shared ReadOnly UNKNOWN As String = "Unknown"

    ''' <summary>
    ''' Declared Shared, so a single value is held for the whole application domain and is seen by
    ''' every request and every instance of this page.
    ''' </summary>
    Private Shared noUnknown As Boolean = False

    ''' <summary>
    ''' The designer's InitializeComponent is empty, so this handler does no work beyond that call.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.ID = "Exif"

        ' Runs before any data is loaded so that resource text is applied first; labels with no
        ' matching data or metadata keep this localized text.
        Localize(Me)

        ' Only a positive result leads to a stored photo lookup; any other value hides the basic
        ' table.
        Dim intPhotoId As Integer = Utility.SafeParse(Request.QueryString("Id"))
        Dim strPhotoSrc As String = Utility.SafeToString(Request.QueryString("Src"))
        ' Returning here skips everything after it: no image URL is set, no metadata is read, and
        ' tblBasic stays visible, neither filled nor hidden, even when a valid Id was passed.
        If strPhotoSrc = "" Then
            Exit Sub
        End If

        If intPhotoId > 0 Then
            Me.LoadPhotoBasicInformation(intPhotoId)
        Else
            tblBasic.Visible = False
        End If

        imgLarge.ImageUrl = strPhotoSrc

        ' The metadata step gets the same unmodified Src string and decides on its own how to turn
        ' it into a file path.
        Me.LoadExifInformation(strPhotoSrc)

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Fills the basic labels from the stored record; when the lookup returns Nothing the labels
    ''' keep their localized or markup text. The creator's display name is resolved through
    ''' Utility.GetUserName for the portal of the current request.
    ''' </summary>
    Private Sub LoadPhotoBasicInformation(ByVal intPhotoId As Integer)
        Dim photo As PhotoInfo = PhotoController.Get(intPhotoId)
        If photo Is Nothing Then
            Exit Sub
        End If

        lblTitle.Text = photo.Title
        lblDescription.Text = photo.Description

        lblCreator.Text = Utility.GetUserName(photo.CreatedByUser, PortalController.GetCurrentPortalSettings().PortalId)
        ' Formatted with the parameterless ToString, so the date text follows the culture of the
        ' thread serving the request.
        lblCreatedDate.Text = photo.CreatedDate.ToString
    End Sub

    ''' <summary>
    ''' Picks a file path from Src in one of three ways before any reading happens, then copies each
    ''' metadata value into the label whose ID matches the entry's name. When no path is chosen the
    ''' method returns early and no value labels are touched.
    ''' </summary>
    Private Sub LoadExifInformation(ByVal strPhotoSrc As String)
        Dim reader As New ExifReader

        ' For a URL, the value is read as given only when it equals the Src of the photo named by
        ' the Id query value; otherwise it must be an absolute URI whose host matches the request
        ' host, ignoring case, and then its path is mapped to a file on this server.
        If Utility.IsURL(strPhotoSrc) Then
            Dim photoUri As Uri = Nothing
            ' Id is parsed again from the query string here instead of being passed in, so both
            ' lookups always use the same query value.
            Dim photo As PhotoInfo = PhotoController.Get(Utility.SafeParse(Request.QueryString("Id")))
            If photo IsNot Nothing AndAlso photo.Src = strPhotoSrc Then
                reader.Read(strPhotoSrc)
            ElseIf Uri.TryCreate(strPhotoSrc, UriKind.Absolute, photoUri) AndAlso String.Equals(photoUri.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase) Then
                reader.Read(Server.MapPath(photoUri.LocalPath))
            Else
                Exit Sub
            End If
        Else
            ' Any value that is not a URL is treated as a virtual or relative path and mapped
            ' against the application before it is read.
            Dim physicalImagePath As String = Server.MapPath(strPhotoSrc)
            reader.Read(physicalImagePath)
        End If

        ' Entries are applied in list order, so when two names strip to the same ID the later
        ' value wins; names that match no control, or that match a control that is not a Label,
        ' are skipped without error.
        For i As Integer = 0 To reader.ExifMetadata.Count - 1
            Dim metaData As ExifReader.ExifMetadataInfo = reader.ExifMetadata(i)
            Dim ctlLabel As Control = tblExif.FindControl("lblExif" & metaData.Name.Replace(" ", "").Replace("/", "").Replace("-", ""))
            If Not ctlLabel Is Nothing Then
                If TypeOf (ctlLabel) Is System.Web.UI.WebControls.Label Then
                    Dim lbl As System.Web.UI.WebControls.Label = DirectCast(ctlLabel, System.Web.UI.WebControls.Label)
                    lbl.Text = metaData.Value
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Walks the control tree depth first and sets each Label's text from the local resource file
    ''' using its resourcekey attribute. Recursion goes only into controls that are not Labels and
    ''' that have children, so controls nested inside a Label are never visited.
    ''' </summary>
    Private Sub Localize(ByVal parent As Control)
        For i As Integer = 0 To parent.Controls.Count - 1
            Dim ctlThis As Control = parent.Controls(i)
            If Not ctlThis Is Nothing Then
                If TypeOf (ctlThis) Is System.Web.UI.WebControls.Label Then
                    Dim lbl As System.Web.UI.WebControls.Label = DirectCast(ctlThis, System.Web.UI.WebControls.Label)
                    ' Attributes returns Nothing for a missing key, and Visual Basic compares
                    ' Nothing as equal to "", so labels with no resourcekey or an empty one keep
                    ' their current text.
                    If Not lbl.Attributes("resourcekey") = "" Then
                        lbl.Text = Localization.GetString(lbl.Attributes("resourcekey"), LocalResourceFile)
                    End If
                Else
                    If ctlThis.Controls.Count > 0 Then
                        Localize(ctlThis)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks up a key in the same LocalResourceFile that Localize uses, giving callers the same
    ''' resource text without setting any label.
    ''' </summary>
    Protected Function LocalizeText(ByVal strKey As String) As String
        Return Localization.GetString(strKey, LocalResourceFile)
    End Function

#End Region

End Class
