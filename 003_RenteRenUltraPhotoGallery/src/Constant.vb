''' <summary>
''' Holds compile-time values shared across the gallery. SKU is the product code handed to
''' License.GetActivationStatus. Folder names cover thumbnails, audio, logos, cache and downloads,
''' and there are base addresses for external web services. Several strings are names of
''' module-setting keys for AWS credentials, bucket and batch size, with a default batch size of 10.
''' Counts set paging and tag-cloud levels, and a comma-separated list of video file patterns is
''' appended to the accepted extensions when extended video support is on.
''' </summary>
Public Class Constant
    Public Const SKU As String = "UMG"

    Public Const VERSION As Integer = 4
    Public Const THUMBNAIL_FOLDER As String = "thumbs"
    Public Const MP3_FOLDER As String = "mp3"
    Public Const LOGO_FOLDER As String = "tn"

    Public Const CACHE_FOLDER As String = "Cache"
    Public Const DOWNLOAD_FOLDER As String = "Downloads"
    Public Const LEVEL_IDENTIFIER As String = "--------------------------------------------------------------------------------------------"
    Public Const LEVEL_IDENTIFIER_LENGTH As Integer = 4

    Public Const PARAM_CALENDARCACHEKEY As String = "PhotoCalendar"
    Public Const PAYPAL_CGIBIN As String = "https://www.paypal.com/cgi-bin/webscr?"
    Public Const SNIPSHOT_SERVICE As String = "http://services.snipshot.com/?"
    Public Const PICNIK_SERVICE As String = "http://www.picnik.com/service/?"

    Public Const AWS_AccessKeyId As String = "AWS_AccessKeyId_UMG"
    Public Const AWS_SecretAccessKey As String = "AWS_SecretAccessKey_UMG"
    Public Const AWS_Bucket As String = "AWS_Bucket_UMG"
    Public Const AWS_BatchQuantity As String = "AWS_BatchQuantity_UMG"
    Public Const AWS_DefaultBatchQuantity As Integer = 10
    Public Const AWS_ShortUrl As String = "AWS_ShortUrl_UMG"

    Public Const DEFAULT_MAXPAGES As Integer = 7
    Public Const TAGCLOUDLEVELS As Integer = 4

    Public Const ALLOTHERVIDEOFORMATS As String = "*.3g2, *.3gp, *.asf, *.avi, *.m4v, *.mov, *.mpe, *.mpeg, *.mpg, *.rm, *.rmvb, *.wm, *.wmv, *.vob"
End Class
