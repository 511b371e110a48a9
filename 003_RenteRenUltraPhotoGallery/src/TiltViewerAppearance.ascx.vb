' Settings form for the tilt viewer. On first load it copies the saved Rows, Columns, BackColor,
' UseReloadButton and LinkLabel settings into its controls, and Save writes them back as strings
' before returning through SimpleReturn. These are the keys TiltViewer reads to build its flash
' variables. An Amazon S3 row appears only for editors when the host settings hold an access key,
' a secret and a bucket. Its link uploads the module's crossdomain.xml to that bucket with a
' public-read-write ACL, first probing the bucket with a HEAD request so a temporary redirect can
' be followed.
Imports RenteRen.UltraPhotoGallery.Presentation
Imports DotNetNuke
Imports Affirma.ThreeSharp
Imports Affirma.ThreeSharp.Model
Imports Affirma.ThreeSharp.Query


Public MustInherit Class TiltViewerAppearance
    Inherits UPGControlBase

    Protected cboRows As Global.System.Web.UI.WebControls.DropDownList
    Protected cboColumns As Global.System.Web.UI.WebControls.DropDownList
    Protected backColor As ucColorPicker
    Protected chkUseReloadButton As Global.System.Web.UI.WebControls.CheckBox
    Protected txtLinkLabel As Global.System.Web.UI.WebControls.TextBox
    Protected trAmazonS3 As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents lnkUpload As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        If Not Page.IsPostBack Then

            GlbControlBase.MakeSelection(cboRows, Me("Rows"))
            GlbControlBase.MakeSelection(cboColumns, Me("Columns"))

            Dim strBackColor As String = Me("BackColor")
            If strBackColor <> "" Then
                backColor.Color = strBackColor
            End If

            ' The box is checked unless the saved value is exactly "False", so a setting that was
            ' never saved shows as checked. Save writes Boolean.ToString, which gives "True" or
            ' "False".
            chkUseReloadButton.Checked = Me("UseReloadButton") <> "False"

            txtLinkLabel.Text = Me("LinkLabel")

            ' All three host settings must be non-empty. Because this uses And rather than
            ' AndAlso, every lookup runs even when IsEditable is false.
            If IsEditable And HostSettingsController.GetHostSettings("AWS_AccessKeyId_UMG") <> "" And HostSettingsController.GetHostSettings("AWS_SecretAccessKey_UMG") <> "" And HostSettingsController.GetHostSettings("AWS_Bucket_UMG") <> "" Then
                trAmazonS3.Visible = True
            End If

        End If
    End Sub


    ''' <summary>
    ''' Every value is stored as a string. An empty colour is saved as "" and TiltViewer then omits
    ''' backColor.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me("Rows") = cboRows.SelectedValue
        Me("Columns") = cboColumns.SelectedValue
        Me("BackColor") = backColor.Color
        Me("UseReloadButton") = chkUseReloadButton.Checked.ToString()
        Me("LinkLabel") = txtLinkLabel.Text

        Me.SimpleReturn()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.SimpleReturn()
    End Sub


    Private Sub lnkUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpload.Click
        Dim objects As ObjectAddRequest = Nothing
        Dim responseObject As ObjectAddResponse = Nothing
        Try

            Dim bucketName As String = HostSettingsController.GetHostSettings("AWS_Bucket_UMG")
            Dim RedirectUrl As String = Nothing

            Dim checkBucket As New BucketListRequest(bucketName)
            ' A HEAD request on the bucket listing returns only a status and headers, which is
            ' enough to detect a regional redirect before uploading.
            checkBucket.Method = "HEAD"

            ' The S3 connection uses HTTPS with subdomain-style addressing (the bucket name is
            ' part of the host) and allows up to 20 connections.
            Dim config As New ThreeSharpConfig()
            config.AwsSecretAccessKey = HostSettingsController.GetHostSettings("AWS_SecretAccessKey_UMG")
            config.AwsAccessKeyID = HostSettingsController.GetHostSettings("AWS_AccessKeyId_UMG")
            config.ConnectionLimit = 20
            config.IsSecure = True
            config.Format = CallingFormat.SUBDOMAIN
            Dim query As New ThreeSharpQuery(config)

            ' Fetch the bucket, return the headers. 
            Dim returnValue As BucketListResponse = query.BucketList(checkBucket)
            ' The stream is closed at once, because only the status code and headers are used.
            returnValue.DataStream.Close()

            ' On a 307 response, the Location header with "crossdomain.xml" appended becomes the
            ' upload target instead of the default bucket address.
            If (returnValue.StatusCode = System.Net.HttpStatusCode.TemporaryRedirect) Then

                ' Received a temporary redirect, so the bucket is likely in the EU. 
                RedirectUrl = returnValue.Headers("Location").ToString() + "crossdomain.xml"

            End If


            ' Create the object, setting the ACL to public-read-write. 
            objects = New ObjectAddRequest(bucketName, "crossdomain.xml")
            ' The ACL is sent as a request header so the uploaded object is publicly readable and
            ' writable.
            objects.Headers.Add("x-amz-acl", "public-read-write")
            objects.LoadStreamWithFile(Me.Server.MapPath("~/DesktopModules/UltraMediaGallery/crossdomain.xml"))


            ' If the bucket is in the EU, it will be necessary to redirect to it. 
            If (Not RedirectUrl Is Nothing) Then
                objects.RedirectUrl = RedirectUrl
            End If

            ' Add the object to the bucket. 
            responseObject = query.ObjectAdd(objects)
            responseObject.DataStream.Close()

            Dim uris As String = "http://" & bucketName & ".s3.amazonaws.com/crossdomain.xml"

            ' RegisterClientError is used to show both the success message and the failure
            ' message.
            RegisterClientError(Localize("FileUploaded"))

        Catch ex As Exception
            ' Any exception ends in a generic localized failure message, and the exception detail
            ' is not shown. If the add request already returned a response, its stream is closed
            ' here.
            If Not responseObject Is Nothing AndAlso Not responseObject.DataStream Is Nothing Then
                responseObject.DataStream.Close()
            End If
            RegisterClientError(Localize("FailedToUpload"))
        End Try
    End Sub


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


End Class
