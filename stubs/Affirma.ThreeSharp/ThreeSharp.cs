// Stand-in for the ThreeSharp Amazon S3 client that parts 001 and 003 call. Amazon S3 can't be had here:
// a bucket is a folder under the site (web.config appSettings "S3Folder", default ~/s3), an object a
// file in it, so the site serves each object at <site>/s3/<bucket>/<key>. Requests are signed in with
// the key pair that web.config names (appSettings "S3AccessKeyId", "S3SecretAccessKey"); other keys
// are refused. Listings are answered in S3's XML shape.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;
using System.Web;
using System.Xml;
using Affirma.ThreeSharp.Model;

namespace Affirma.ThreeSharp
{
    public enum CallingFormat { OrdinaryCalling, SUBDOMAIN, VANITY }

    public class ThreeSharpConfig
    {
        public string AwsAccessKeyID { get; set; }
        public string AwsSecretAccessKey { get; set; }
        public int ConnectionLimit { get; set; }
        public bool IsSecure { get; set; }
        public CallingFormat Format { get; set; }
    }

    public class ThreeSharpException : Exception
    {
        public HttpStatusCode StatusCode { get; private set; }
        public ThreeSharpException(HttpStatusCode status, string message) : base(message) { StatusCode = status; }
    }

    public interface IThreeSharp
    {
        BucketAddResponse BucketAdd(BucketAddRequest request);
        BucketListResponse BucketList(BucketListRequest request);
        BucketDeleteResponse BucketDelete(BucketDeleteRequest request);
        ObjectAddResponse ObjectAdd(ObjectAddRequest request);
        ObjectDeleteResponse ObjectDelete(ObjectDeleteRequest request);
        ACLChangeResponse ACLChange(ACLChangeRequest request);
    }

    /// <summary>The folder that holds the buckets, and the key pair this store accepts.</summary>
    internal static class Store
    {
        public static string Root
        {
            get
            {
                string folder = ConfigurationManager.AppSettings["S3Folder"] ?? "~/s3";
                string root = folder.StartsWith("~/") ? Path.Combine(HttpRuntime.AppDomainAppPath ?? AppDomain.CurrentDomain.BaseDirectory, folder.Substring(2)) : folder;
                Directory.CreateDirectory(root);
                return root;
            }
        }

        public static void SignIn(ThreeSharpConfig config)
        {
            string id = ConfigurationManager.AppSettings["S3AccessKeyId"], secret = ConfigurationManager.AppSettings["S3SecretAccessKey"];
            // Amazon S3 verifies an HMAC signature made with the secret key on each request. This
            // stub never signs or checks a signature; it only compares the configured key pair
            // with web.config's values as plain strings.
            if (string.IsNullOrEmpty(id) || config.AwsAccessKeyID != id || config.AwsSecretAccessKey != secret)
                throw new ThreeSharpException(HttpStatusCode.Forbidden, "Access denied: the access key ID or the secret access key is not this store's.");
        }

        public static string Bucket(string name, bool mustExist)
        {
            // S3 requires bucket names of 3 to 63 lowercase letters, digits, dots and hyphens.
            // This stub refuses only empty names, slashes and a leading dot, so names S3 rejects
            // are accepted here.
            if (string.IsNullOrEmpty(name) || name.IndexOfAny(new[] { '/', '\\' }) >= 0 || name.StartsWith("."))
                throw new ThreeSharpException(HttpStatusCode.BadRequest, "The bucket name is not valid.");
            string path = Path.Combine(Root, name);
            if (mustExist && !Directory.Exists(path)) throw new ThreeSharpException(HttpStatusCode.NotFound, "The bucket " + name + " does not exist.");
            return path;
        }

        public static string Object(string bucket, string key)
        {
            string path = Path.GetFullPath(Path.Combine(Bucket(bucket, true), HttpUtility.UrlDecode(key ?? "").Replace('\\', '/').TrimStart('/')));
            if (!path.StartsWith(Path.GetFullPath(Bucket(bucket, true)) + Path.DirectorySeparatorChar))
                throw new ThreeSharpException(HttpStatusCode.BadRequest, "The key is not valid.");
            return path;
        }

        public static T Answer<T>(T response, string xml) where T : Response
        {
            response.StatusCode = HttpStatusCode.OK;
            response.DataStream = new MemoryStream(Encoding.UTF8.GetBytes(xml ?? ""));
            return response;
        }
    }
}

namespace Affirma.ThreeSharp.Model
{
    public abstract class Request
    {
        protected Request(string bucketName, string key) { BucketName = bucketName; Key = key; Method = "GET"; Headers = new WebHeaderCollection(); }
        public string BucketName { get; set; }
        public string Key { get; set; }
        public string Method { get; set; }
        public string RedirectUrl { get; set; }
        public WebHeaderCollection Headers { get; private set; }
        public Stream DataStream { get; set; }

        public void LoadStreamWithFile(string path)
        {
            DataStream = new MemoryStream(File.ReadAllBytes(path));
        }

        public void LoadStreamWithString(string data)
        {
            DataStream = new MemoryStream(Encoding.UTF8.GetBytes(data));
        }
    }

    public abstract class Response
    {
        protected Response() { Headers = new WebHeaderCollection(); }
        public HttpStatusCode StatusCode { get; set; }
        public WebHeaderCollection Headers { get; private set; }
        public Stream DataStream { get; set; }

        public string StreamResponseToString()
        {
            using (StreamReader r = new StreamReader(DataStream)) return r.ReadToEnd();
        }

        public XmlDocument StreamResponseToXmlDocument()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(StreamResponseToString());
            return doc;
        }
    }

    public class BucketAddRequest : Request { public BucketAddRequest(string bucketName) : base(bucketName, null) { Method = "PUT"; } }
    public class BucketListRequest : Request { public BucketListRequest(string bucketName) : base(bucketName, null) { } }
    public class BucketDeleteRequest : Request { public BucketDeleteRequest(string bucketName) : base(bucketName, null) { Method = "DELETE"; } }
    public class ObjectAddRequest : Request { public ObjectAddRequest(string bucketName, string key) : base(bucketName, key) { Method = "PUT"; } }
    public class ObjectDeleteRequest : Request { public ObjectDeleteRequest(string bucketName, string key) : base(bucketName, key) { Method = "DELETE"; } }

    public class ACLChangeRequest : Request
    {
        public ACLChangeRequest(string bucketName, string key, string acl) : base(bucketName, key) { Method = "PUT"; Headers.Add("x-amz-acl", acl); }
    }

    public class BucketAddResponse : Response { }
    public class BucketListResponse : Response { }
    public class BucketDeleteResponse : Response { }
    public class ObjectAddResponse : Response { }
    public class ObjectDeleteResponse : Response { }
    public class ACLChangeResponse : Response { }
}

namespace Affirma.ThreeSharp.Query
{
    /// <summary>Carries out each request on the folder store.</summary>
    public class ThreeSharpQuery : IThreeSharp
    {
        private readonly ThreeSharpConfig config;

        public ThreeSharpQuery(ThreeSharpConfig config) { this.config = config; }

        public BucketAddResponse BucketAdd(BucketAddRequest request)
        {
            Store.SignIn(config);
            Directory.CreateDirectory(Store.Bucket(request.BucketName, false));
            return Store.Answer(new BucketAddResponse(), "");
        }

        /// <summary>Without a bucket: the buckets' names; with one: its keys (headers only for HEAD).</summary>
        public BucketListResponse BucketList(BucketListRequest request)
        {
            Store.SignIn(config);
            StringBuilder xml = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");
            if (string.IsNullOrEmpty(request.BucketName))
            {
                xml.Append("<ListAllMyBucketsResult><Buckets>");
                List<string> names = new List<string>(Directory.GetDirectories(Store.Root));
                names.Sort(StringComparer.Ordinal);
                foreach (string dir in names) xml.Append("<Bucket><Name>").Append(SecurityElement(Path.GetFileName(dir))).Append("</Name></Bucket>");
                xml.Append("</Buckets></ListAllMyBucketsResult>");
            }
            else
            {
                string bucket = Store.Bucket(request.BucketName, true);
                if (request.Method == "HEAD") return Store.Answer(new BucketListResponse(), "");
                xml.Append("<ListBucketResult><Name>").Append(SecurityElement(request.BucketName)).Append("</Name>");
                // An S3 listing returns at most 1000 keys per response, flagging the rest with
                // IsTruncated, and each Contents entry also carries LastModified, ETag and
                // StorageClass. Here every file in the bucket comes back in one answer with only
                // Key and Size.
                foreach (string file in Directory.GetFiles(bucket, "*", SearchOption.AllDirectories))
                    xml.Append("<Contents><Key>").Append(SecurityElement(file.Substring(bucket.Length + 1).Replace('\\', '/')))
                       .Append("</Key><Size>").Append(new FileInfo(file).Length).Append("</Size></Contents>");
                xml.Append("</ListBucketResult>");
            }
            return Store.Answer(new BucketListResponse(), xml.ToString());
        }

        public BucketDeleteResponse BucketDelete(BucketDeleteRequest request)
        {
            Store.SignIn(config);
            string bucket = Store.Bucket(request.BucketName, true);
            if (Directory.GetFileSystemEntries(bucket).Length > 0) throw new ThreeSharpException(HttpStatusCode.Conflict, "The bucket you tried to delete is not empty.");
            Directory.Delete(bucket);
            return Store.Answer(new BucketDeleteResponse(), "");
        }

        public ObjectAddResponse ObjectAdd(ObjectAddRequest request)
        {
            Store.SignIn(config);
            string path = Store.Object(request.BucketName, request.Key);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            using (FileStream f = File.Create(path)) if (request.DataStream != null) request.DataStream.CopyTo(f);
            return Store.Answer(new ObjectAddResponse(), "");
        }

        public ObjectDeleteResponse ObjectDelete(ObjectDeleteRequest request)
        {
            Store.SignIn(config);
            string path = Store.Object(request.BucketName, request.Key);
            if (File.Exists(path)) File.Delete(path);
            return Store.Answer(new ObjectDeleteResponse(), "");
        }

        /// <summary>Objects here are all served publicly, so a canned ACL is accepted for any object that exists.</summary>
        public ACLChangeResponse ACLChange(ACLChangeRequest request)
        {
            Store.SignIn(config);
            string key = request.Key ?? "";
            // S3 stores the canned ACL sent in the x-amz-acl header. This stub ignores that header
            // and changes nothing; it only checks that the object exists.
            if (key.EndsWith("?acl")) key = key.Substring(0, key.Length - 4);
            if (!File.Exists(Store.Object(request.BucketName, key))) throw new ThreeSharpException(HttpStatusCode.NotFound, "The specified key does not exist.");
            return Store.Answer(new ACLChangeResponse(), "");
        }

        private static string SecurityElement(string s) { return System.Security.SecurityElement.Escape(s); }
    }
}

namespace Affirma.ThreeSharp.Wrapper
{
    /// <summary>The simple calls over ThreeSharpQuery.</summary>
    public class ThreeSharpWrapper
    {
        private readonly Query.ThreeSharpQuery query;

        public ThreeSharpWrapper(string awsAccessKeyId, string awsSecretAccessKey)
        {
            query = new Query.ThreeSharpQuery(new ThreeSharpConfig { AwsAccessKeyID = awsAccessKeyId, AwsSecretAccessKey = awsSecretAccessKey });
        }

        public void AddBucket(string bucketName) { query.BucketAdd(new BucketAddRequest(bucketName)); }

        public void AddFileObject(string bucketName, string keyName, string localfile)
        {
            ObjectAddRequest request = new ObjectAddRequest(bucketName, keyName);
            request.LoadStreamWithFile(localfile);
            query.ObjectAdd(request);
        }

        public void DeleteObject(string bucketName, string keyName) { query.ObjectDelete(new ObjectDeleteRequest(bucketName, keyName)); }
    }
}
