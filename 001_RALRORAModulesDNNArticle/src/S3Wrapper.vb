' Wraps an S3 client configured from one article module's settings, for storing, publishing and
' deleting uploaded files. The constructor creates two clients from the access and secret keys in
' the settings. If either key is blank, or creating a client throws, both clients stay Nothing, so
' each operation checks for that first. Uploads go to the bucket named in the settings and are
' then made publicly readable, and deletes take the bucket and key back out of a stored S3 URL.
Imports System.Web
Imports Affirma.ThreeSharp
Imports Affirma.ThreeSharp.Wrapper
Imports Affirma.ThreeSharp.Query
Imports Affirma.ThreeSharp.Configuration

Public Class S3Wrapper
    Public Sub New(ByVal ArtilceModuleID As Integer)
        _ArtilceModuleID = ArtilceModuleID
        Dim objModuleController As New DotNetNuke.Entities.Modules.ModuleController
        Settings = objModuleController.GetModuleSettings(_ArtilceModuleID)

        Dim skey As String = CType(Settings("S3AccessKey"), String)
        Dim Sse As String = CType(Settings("S3SecurityKey"), String)

        ' Both keys must be non-blank. Otherwise no client is created and every later call does
        ' nothing.
        If skey <> "" And Sse <> "" Then
            Try
                _Wrapper = New ThreeSharpWrapper(skey, Sse)

                Dim config As New ThreeSharpConfig()
                config.AwsAccessKeyID = skey
                config.AwsSecretAccessKey = Sse
                ' Allows up to 50 parallel connections for the query client.
                config.ConnectionLimit = 50

                svc = New ThreeSharpQuery(config)

            Catch ex As Exception
                'Invalid Account Keys
            End Try
        End If
    End Sub
    Private _ArtilceModuleID As Integer
    Private Settings As Collections.Hashtable
    Sub AddBucket()
        If Bucket <> "" Then
            If Not _Wrapper Is Nothing Then
                _Wrapper.AddBucket(Bucket)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The bucket name comes from the "S3Bluk" setting, and "DNNArticle" is used when that setting
    ''' is absent.
    ''' </summary>
    ReadOnly Property Bucket() As String
        Get
            If Not Settings("S3Bluk") Is Nothing Then
                Return CType(Settings("S3Bluk"), String)
            End If
            Return "DNNArticle"
        End Get
    End Property
    ReadOnly Property EnableS3() As Boolean
        Get
            If Not Settings("EnableS3") Is Nothing Then
                Return CType(Settings("EnableS3"), Boolean)
            End If
            Return False
        End Get
    End Property
    Private _Wrapper As ThreeSharpWrapper
    Private svc As IThreeSharp
    Function GetURL(ByVal path As String) As String
        ' A store that web.config's S3Url names gives the path form under it.
        Dim store As String = System.Configuration.ConfigurationManager.AppSettings("S3Url")
        ' A missing or empty setting leaves the path unchanged, because Nothing compares equal to
        ' "" here.
        If store <> "" Then Return path.Replace("http://s3.amazonaws.com/", store)
        Return path
    End Function
    ''' <summary>
    ''' Uploads only when S3 is enabled and the client exists. It then sets the object's ACL to
    ''' public-read through the "?acl" subresource of the new key.
    ''' </summary>
    Sub SaveFile(ByVal filename As String, ByVal newname As String)
        If EnableS3 And Not _Wrapper Is Nothing Then
            _Wrapper.AddFileObject(Bucket, newname, filename)
            Dim req As New Affirma.ThreeSharp.Model.ACLChangeRequest(Bucket, newname & "?acl", "public-read")
            Dim resp As Affirma.ThreeSharp.Model.ACLChangeResponse = svc.ACLChange(req)
        End If
    End Sub
    Sub DeleteFile(ByVal path As String)
        ' Requires a scheme before "://s3.amazonaws.com/". The text after that is split on "/",
        ' where the first segment is the bucket and the rest form the key.
        If path.IndexOf("://s3.amazonaws.com/") > 0 Then
            If Not _Wrapper Is Nothing Then
                Dim filename As String = path.Substring(path.IndexOf("://s3.amazonaws.com/") + "://s3.amazonaws.com/".Length)
                Dim keys As String() = filename.Split("/".ToCharArray)
                Dim key As String = ""
                ' The first and last key segments are URL-encoded and the middle ones are kept as
                ' they are. For example, "bkt/a b/mid/c d.jpg" deletes key "a+b/mid/c+d.jpg" from
                ' bucket "bkt". With a single key segment, only the first branch runs.
                For i As Integer = 1 To keys.Length - 1
                    If i = 1 Then
                        key = key + Web.HttpContext.Current.Server.UrlEncode(keys(i))

                    ElseIf i = keys.Length - 1 Then
                        key = key + "/" + Web.HttpContext.Current.Server.UrlEncode(keys(i))

                    Else
                        key = key + "/" + keys(i)

                    End If
                Next
                _Wrapper.DeleteObject(keys(0), key)
            End If

        End If
    End Sub
End Class
