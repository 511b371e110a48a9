' Runs a step-by-step wizard that lets a host superuser set up Amazon S3 storage: credentials, a
' bucket, a batch quantity with a short-URL option, and finally a scheduled task. Four panels are
' shown one at a time; btnNextStep moves forward depending on which panel is currently visible,
' and Title reports the step number from the same visibility checks. Values are saved as host
' settings through the AWS_ properties. Listing, adding and removing buckets go through ThreeSharp
' queries built from whatever is currently in the credential textboxes, not from the saved
' settings.
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports DotNetNuke.Services.Scheduling

Imports Affirma.ThreeSharp
Imports Affirma.ThreeSharp.Query
Imports Affirma.ThreeSharp.Model
Imports RenteRen.UltraPhotoGallery.Utilities
Imports System.Xml
Partial Class AmazonS3
    Inherits UPGControlBase

#Region "Fields"
    ''' <summary>
    ''' Assembly-qualified type name used as the key when looking up the scheduler item and when
    ''' creating it, both on the last wizard step and in btnFinish.
    ''' </summary>
    Private _typeName As String = "RenteRen.UltraPhotoGallery.Scheduling.AWSOperationScheduler, RenteRen.UltraPhotoGallery"
#End Region

#Region "Properties"

    ''' <summary>
    ''' The first visible panel decides the result, so the order of the checks matters. When none of
    ''' the first three panels is visible, the wizard is on the operation-time step and "4" is
    ''' returned.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            If pnlAccessKey.Visible Then
                Return "1"
            ElseIf pnlBucket.Visible Then
                Return "2"
            ElseIf pnlBatchQuantity.Visible Then
                Return "3"
            Else
                Return "4"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Host settings apply to the whole installation rather than to one portal, and each key
    ''' carries the _UMG suffix.
    ''' </summary>
    Public Property AWS_AccessKeyId() As String
        Get
            Return HostSettingsController.GetHostSettings("AWS_AccessKeyId_UMG")
        End Get
        Set(ByVal Value As String)
            HostSettingsController.SetHostSettings("AWS_AccessKeyId_UMG", Value)
        End Set
    End Property
    Public Property AWS_SecretAccessKey() As String
        Get
            Return HostSettingsController.GetHostSettings("AWS_SecretAccessKey_UMG")
        End Get
        Set(ByVal Value As String)
            HostSettingsController.SetHostSettings("AWS_SecretAccessKey_UMG", Value)
        End Set
    End Property
    Public Property AWS_Bucket() As String
        Get
            Return HostSettingsController.GetHostSettings("AWS_Bucket_UMG")
        End Get
        Set(ByVal Value As String)
            HostSettingsController.SetHostSettings("AWS_Bucket_UMG", Value)
        End Set
    End Property
    ''' <summary>
    ''' An unset setting falls back to 10: the empty string becomes "10", and SafeToInt turns it
    ''' into 10. Any other stored text goes straight to SafeToInt.
    ''' </summary>
    Public Property AWS_BatchQuantity() As Integer
        Get
            Dim batch As String = HostSettingsController.GetHostSettings("AWS_BatchQuantity_UMG")
            If batch = "" Then
                batch = CInt(10).ToString
            End If
            Return SafeToInt(batch)
        End Get
        Set(ByVal Value As Integer)
            HostSettingsController.SetHostSettings("AWS_BatchQuantity_UMG", Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The setter stores Value.ToString, so the setting holds "True" or "False", which
    ''' SafeToBoolean reads back.
    ''' </summary>
    Public Property AWS_ShortUrl() As Boolean
        Get
            Return SafeToBoolean(HostSettingsController.GetHostSettings("AWS_ShortUrl_UMG"))
        End Get
        Set(ByVal Value As Boolean)
            HostSettingsController.SetHostSettings("AWS_ShortUrl_UMG", Value.ToString)
        End Set
    End Property

#End Region

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            ' Non-superusers leave the textboxes empty. The secret is filled in only when a key id
            ' has already been saved.
            If Not UserInfo.IsSuperUser Then
                Exit Sub
            End If
            Dim keyid As String = AWS_AccessKeyId
            Dim secret As String = AWS_SecretAccessKey
            If keyid <> "" Then
                txtAccessKeyId.Text = keyid
                txtSecretAccessKey.Text = secret
            End If
        End If
    End Sub
    Private Sub btnNextStep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextStep.Click
        If pnlAccessKey.Visible Then
            ' Both textboxes must be non-empty before any call to S3 is attempted.
            If txtAccessKeyId.Text = "" Or txtSecretAccessKey.Text = "" Then
                lblMessage.Text = Localization.GetString("NeedAccessKey", LocalResourceFile)
                Exit Sub
            End If
            ' Listing the buckets also tests the credentials. If it fails, BindBuckets has already
            ' put the error in lblMessage and the wizard stays on this step, so the credentials
            ' are saved only after a successful listing.
            If BindBuckets() = False Then
                Exit Sub
            End If
            pnlAccessKey.Visible = False
            pnlBucket.Visible = True
            'save Access Key
            AWS_AccessKeyId = txtAccessKeyId.Text
            AWS_SecretAccessKey = txtSecretAccessKey.Text
        ElseIf pnlBucket.Visible Then
            If cboBuckets.SelectedValue = "" Then
                lblMessage.Text = Localization.GetString("NeedBucket", LocalResourceFile)
                Exit Sub
            End If
            ' Bucket names containing a dot are refused. For example, "my.bucket" gives IndexOf 2,
            ' so it is rejected.
            If cboBuckets.SelectedValue.IndexOf(".") > 0 Then
                lblMessage.Text = Localization.GetString("NoDotInBucket", LocalResourceFile)
                Exit Sub
            End If
            'save Bucket Name
            AWS_Bucket = cboBuckets.SelectedValue
            pnlBucket.Visible = False
            pnlBatchQuantity.Visible = True
            txtBatchQuantity.Text = AWS_BatchQuantity.ToString()
            chkShortUrl.Checked = AWS_ShortUrl
        ElseIf pnlBatchQuantity.Visible Then
            ' Text that is not a valid number is handled by SafeToInt rather than throwing here.
            AWS_BatchQuantity = SafeToInt(txtBatchQuantity.Text)
            AWS_ShortUrl = chkShortUrl.Checked
            pnlBatchQuantity.Visible = False
            pnlOperationTime.Visible = True
            Dim sItem As ScheduleItem
            ' Only reports whether the schedule item exists. Creating it is left to btnFinish.
            sItem = SchedulingProvider.Instance().GetSchedule(_typeName, "")
            If sItem Is Nothing Then
                lblScheduler.Text = Localization.GetString("SchedulerNotInstalled", LocalResourceFile)
            Else
                lblScheduler.Text = Localization.GetString("SchedulerInstalled", LocalResourceFile)
            End If
            btnNextStep.Visible = False
            btnFinish.Visible = True
        End If
        ' Reached only when a step completes; the early Exit Sub branches keep their message on
        ' screen.
        lblMessage.Text = ""
    End Sub

    ''' <summary>
    ''' A schedule is added only if none exists for _typeName, and an existing item is left
    ''' unchanged. A new item runs every 1 hour, retries after 5 minutes and keeps 5 history
    ''' entries.
    ''' </summary>
    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        Dim sItem As ScheduleItem
        sItem = SchedulingProvider.Instance().GetSchedule(_typeName, "")
        If sItem Is Nothing Then
            sItem = New ScheduleItem
            sItem.TypeFullName = _typeName
            sItem.TimeLapse = 1
            sItem.TimeLapseMeasurement = "h"
            sItem.RetryTimeLapse = 5
            sItem.RetryTimeLapseMeasurement = "m"
            sItem.RetainHistoryNum = 5
            sItem.Enabled = True
            sItem.ObjectDependencies = "Ultra Media Gallery 6"
            sItem.ScheduleID = SchedulingProvider.Instance().AddSchedule(sItem)
        End If
        SimpleReturn()
    End Sub

    Protected Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnAdd.Click
        Dim req As BucketAddRequest = Nothing
        Dim response As BucketAddResponse = Nothing
        Try

            ' The name is normalised before sending. For example, " My Bucket" becomes
            ' "my_bucket".
            Dim strBucket As String = txtBucket.Text.ToLower().Trim().Replace(" "c, "_"c)
            If strBucket = "" Then
                Exit Sub
            Else
                If strBucket.IndexOf(".") > 0 Then
                    lblMessage.Text = Localization.GetString("NoDotInBucket", LocalResourceFile)
                    Exit Sub
                End If

                'Create the request object
                req = New BucketAddRequest(strBucket)

                'Return response object or throw an exception.
                'Must dispose of response when complete
                response = GetQuery().BucketAdd(req)

                'Dispose of response object
                response.DataStream.Close()

                'Write to output
                Dim listed As Boolean = BindBuckets()
                ' BindBuckets preselects the saved AWS_Bucket, so the new bucket has to be
                ' selected after the rebind to replace that choice.
                GlbControlBase.MakeSelection(cboBuckets, strBucket)
                txtBucket.Text = ""
                ' The message is cleared only when the rebind succeeded, so a listing error stays
                ' visible.
                If listed Then lblMessage.Text = ""
            End If
        Catch ex As Exception
            ' The stream is closed here only if the call returned a response before the failure.
            ' The full exception text is shown, unlike BindBuckets, which shows only Message.
            If response IsNot Nothing AndAlso response.DataStream IsNot Nothing Then
                response.DataStream.Close()
            End If
            lblMessage.Text = ex.ToString()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the bucket selected in the list and then rebinds the list. An empty selection does
    ''' nothing.
    ''' </summary>
    Protected Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnRemove.Click
        Dim req As BucketDeleteRequest = Nothing
        Dim response As BucketDeleteResponse = Nothing
        Try
            If cboBuckets.SelectedValue = "" Then
                Exit Sub
            Else
                'Create the request object
                req = New BucketDeleteRequest(cboBuckets.SelectedValue)

                'Return response object or throw an exception.
                'Must dispose of response when complete
                response = GetQuery().BucketDelete(req)

                'Dispose of response object
                response.DataStream.Close()

                'Write to output
                If BindBuckets() Then lblMessage.Text = ""
            End If
        Catch ex As Exception
            If response IsNot Nothing AndAlso response.DataStream IsNot Nothing Then
                response.DataStream.Close()
            End If
            lblMessage.Text = ex.ToString()
        End Try
    End Sub


#End Region

#Region "Private Methods"
    ''' <summary>
    ''' A new query object is built on every call from the current textbox values, over HTTPS, with
    ''' a connection limit of 20.
    ''' </summary>
    Private Function GetQuery() As ThreeSharpQuery
        'Create the config object 
        'Can be passed a custom NameValueCollection instead
        Dim config As ThreeSharpConfig = New ThreeSharpConfig()
        config.AwsSecretAccessKey = txtSecretAccessKey.Text
        config.AwsAccessKeyID = txtAccessKeyId.Text
        config.ConnectionLimit = 20
        config.IsSecure = True
        'Create the query object
        '  Can be passed an ISubscriptionManager object or use default
        Dim query As ThreeSharpQuery = New ThreeSharpQuery(config)
        Return query
    End Function
    ''' <summary>
    ''' Returns True when the list was loaded and False after showing the error message. The combo
    ''' is cleared only after the list call returns, so a failure during parsing can leave it empty.
    ''' </summary>
    Private Function BindBuckets() As Boolean
        'Create the request object
        Dim req As BucketListRequest = Nothing
        Dim response As BucketListResponse = Nothing

        Try

            req = New BucketListRequest(Nothing)
            response = GetQuery().BucketList(req)
            cboBuckets.Items.Clear()
            'Parse the list of bucket names
            Dim doc As XmlDocument = response.StreamResponseToXmlDocument()
            ' Matching on local-name() ignores the XML namespace of the response and picks up
            ' every element called Name, wherever it appears.
            Dim buckets As XmlNodeList = doc.SelectNodes("//*[local-name()='Name']")
            For Each Bucket As XmlNode In buckets
                cboBuckets.Items.Add(Bucket.InnerXml)
            Next
            lblMessage.Text = ""
            ' Reselects the bucket saved in host settings when it appears in the new list.
            GlbControlBase.MakeSelection(cboBuckets, AWS_Bucket)
            Return True
        Catch ex As Exception
            If response IsNot Nothing AndAlso response.DataStream IsNot Nothing Then
                response.DataStream.Close()
            End If
            lblMessage.Text = ex.Message
            Return False
        End Try
    End Function
#End Region

#Region " Web Form Designer Generated Code "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

End Class
