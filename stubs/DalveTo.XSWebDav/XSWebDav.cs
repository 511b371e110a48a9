// Stand-in for DalveTo.XSWebDav, the WebDAV helpers of the document library: a Windows shortcut
// (.lnk, Shell Link binary format) that points at a file by its web folder path, and the mapping of a
// physical path of the site to its absolute web address.
using System;
using System.IO;
using System.Text;
using System.Web;

namespace DalveTo.XSWebDav
{
    /// <summary>A Windows shortcut (.lnk) to a file on a web folder.</summary>
    public class Win32Link
    {
        // Shell Link header: size 0x4C and the class id 00021401-0000-0000-C000-000000000046.
        private static readonly Guid LinkClsid = new Guid("00021401-0000-0000-C000-000000000046");
        private const int HasName = 0x4, HasRelativePath = 0x8, HasWorkingDir = 0x10, IsUnicode = 0x80;

        private string _sTitle = "";
        private string _sTarget = "";
        private string _sWorkingDir = "";

        /// <summary>The shortcut's description, the file it opens and the folder it starts in.</summary>
        public void setWebfile(string sTitle, string sFullPath, string sFolderPath)
        {
            _sTitle = sTitle ?? "";
            _sTarget = sFullPath ?? "";
            _sWorkingDir = sFolderPath ?? "";
        }

        /// <summary>The shortcut file: the header, then the name, target and working folder strings (UTF-16).</summary>
        public byte[] getBytes()
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(0x4C);
            w.Write(LinkClsid.ToByteArray());
            w.Write(HasName | HasRelativePath | HasWorkingDir | IsUnicode);
            w.Write(0x80);                      // file attributes: normal
            w.Write(DateTime.UtcNow.ToFileTimeUtc());
            w.Write(DateTime.UtcNow.ToFileTimeUtc());
            w.Write(DateTime.UtcNow.ToFileTimeUtc());
            w.Write(0);                         // file size
            w.Write(0);                         // icon index
            w.Write(1);                         // show command: normal window
            w.Write((short)0);                  // hot key
            w.Write(new byte[10]);              // reserved
            WriteString(w, _sTitle);
            WriteString(w, _sTarget);
            WriteString(w, _sWorkingDir);
            w.Write(0);                         // terminal block
            w.Flush();
            return ms.ToArray();
        }

        private static void WriteString(BinaryWriter w, string s)
        {
            w.Write((ushort)s.Length);
            w.Write(Encoding.Unicode.GetBytes(s));
        }
    }

    public class XSPathHelper
    {
        /// <summary>The absolute web address of a physical path inside the site (the path itself when outside it).</summary>
        public static string PhysicalToAbsolute(string sPhysicalPath)
        {
            string sRoot = HttpRuntime.AppDomainAppPath.Replace('\\', '/').TrimEnd('/');
            string sPath = (sPhysicalPath ?? "").Replace('\\', '/');
            if (!sPath.StartsWith(sRoot + "/", StringComparison.OrdinalIgnoreCase) && !sPath.Equals(sRoot, StringComparison.OrdinalIgnoreCase))
                return sPhysicalPath;
            HttpRequest oRequest = HttpContext.Current.Request;
            string sApp = oRequest.ApplicationPath.TrimEnd('/');
            return oRequest.Url.GetLeftPart(UriPartial.Authority) + sApp + sPath.Substring(sRoot.Length);
        }
    }
}
