Imports CookComputing.XmlRpc

Namespace Components
    ''' <summary>
    ''' The MetaWeblog API that BlogPost serves (http://www.xmlrpc.com/metaWeblogApi): each method
    ''' carries the name a blog client calls it by.
    ''' </summary>
    Public Interface IMetaWeblog
        <XmlRpcMethod("metaWeblog.getPost")>
        Function getPost(ByVal postid As String, ByVal username As String, ByVal password As String) As Post

        <XmlRpcMethod("metaWeblog.getRecentPosts")>
        Function getRecentPosts(ByVal blogid As String, ByVal username As String, ByVal password As String, ByVal numberOfPosts As Integer) As Post()

        <XmlRpcMethod("metaWeblog.newPost")>
        Function newPost(ByVal blogId As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As String

        <XmlRpcMethod("metaWeblog.editPost")>
        Function editPost(ByVal postid As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As Boolean

        <XmlRpcMethod("metaWeblog.deletePost")>
        Function deletePost(ByVal appKey As String, ByVal postid As String, ByVal username As String, ByVal password As String, ByVal publish As Boolean) As Boolean

        <XmlRpcMethod("metaWeblog.newMediaObject")>
        Function newMediaObject(ByVal blogid As Object, ByVal username As String, ByVal password As String, ByVal mediaobject As mediaObject) As mediaObjectInfo
    End Interface

    ''' <summary>The part of the Blogger API that blog clients use beside MetaWeblog: the user's blogs, categories and deletion.</summary>
    Public Interface IBlogger
        <XmlRpcMethod("blogger.getUsersBlogs")>
        Function getUsersBlogs(ByVal appKey As String, ByVal username As String, ByVal password As String) As BlogInfoStruct()

        Function newPost(ByVal blogId As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As String

        <XmlRpcMethod("blogger.deletePost")>
        Function deletePost(ByVal appKey As String, ByVal postid As String, ByVal username As String, ByVal password As String, ByVal publish As Boolean) As Boolean

        <XmlRpcMethod("metaWeblog.getCategories")>
        Function getCategories(ByVal blogid As String, ByVal username As String, ByVal password As String) As MetaWebLogCategoryInfo()
    End Interface

    ''' <summary>A blog of the user: here an article module.</summary>
    Public Structure BlogInfoStruct
        Public blogid As String
        Public blogName As String
        Public url As String
    End Structure

    ''' <summary>A post: here an article. Members a client leaves out keep their empty values.</summary>
    Public Structure Post
        Public title As String
        Public description As String
        Public dateCreated As Date
        Public pubDate As Date
        Public postid As String
        Public publish As Boolean
        Public categories As String()
        Public mt_excerpt As String
        Public mt_text_more As String
    End Structure

    Public Structure MetaWebLogCategoryInfo
        Public description As String
        Public htmlUrl As String
        Public rssUrl As String
    End Structure

    ''' <summary>A file a client uploads with a post (an image pasted into it).</summary>
    Public Structure mediaObject
        Public name As String
        Public type As String
        Public bits As Byte()
    End Structure

    Public Structure mediaObjectInfo
        Public url As String
    End Structure
End Namespace
