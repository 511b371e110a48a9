/*
 * Checks the library's access and storage rules against the running site. Each test makes its own
 * uniquely named folders or categories through Library and uploads as admin. It then judges the
 * outcome from download responses, files on disk or rows in the database. The two tests that
 * switch a module setting restore it in a finally block, so a failing assertion does not leave the
 * setting on for the tests that follow.
 */
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using DnnSite.Tests;
using Xunit;

namespace DalveTo.MiveVio.Tests
{
    /// <summary>The rules the jobs rest on: rights, stored file names, the extension list and the disk synchronization.</summary>
    public class RuleTests
    {
        /// <summary>
        /// Reuses one real download link for any document by replacing its xsdid value with the
        /// given id, so a link taken from one folder can probe documents in other folders.
        /// </summary>
        private static bool Downloads(SiteClient c, string link, int documentId, string name)
        {
            c.Get(Regex.Replace(link, "xsdid=\\d+", "xsdid=" + documentId));
            // Only a Content-Disposition header naming the file counts as a download, so a refusal
            // page or a redirect to login gives false.
            return c.Headers["Content-Disposition"] == "attachment; filename=\"" + name + "\"";
        }

        [Fact]
        public void FolderRights_ComeFromRolesOrTheUserOnTheNearestFolderThatDoesNotInherit()
        {
            SiteClient admin = new SiteClient().Login("admin", "admin"), member = new SiteClient().Login("user", "user");
            int closed = Library.NewFolder(Library.Unique("Closed"), "Administrators" + Library.AllRights);
            // Null rights make Inner inherit, so its rights come from Closed, which only grants
            // Administrators.
            int inner = Library.NewFolder(Library.Unique("Inner"), null, closed);
            int personal = Library.NewFolder(Library.Unique("Personal"), "Administrators" + Library.AllRights);
            int user = Library.UserId("user");
            SiteClient.Sql("CALL MiveVio_InsertFolderDNNUserAssoc(@p0, @p1, 'user')", personal, user);
            // The value is the user id followed by the rights in NewFolder's order, so the single
            // 1 grants View and nothing else.
            SiteClient.Sql("CALL MiveVio_UpdateFolderDNNUserAssoc(@p0, @p1)", personal, user + "|1|0|0|0|0|0|0|0|0|0");
            foreach (int folder in new[] { closed, inner, personal }) Library.Upload(admin, folder, "doc.txt", Library.Bytes("x"));
            string link = Library.DownloadUrl(admin, closed, "doc.txt");

            Assert.True(Downloads(admin, link, Library.DocumentId(closed, "doc.txt"), "doc.txt"));
            // The member is not an administrator, so Closed refuses them.
            Assert.False(Downloads(member, link, Library.DocumentId(closed, "doc.txt"), "doc.txt"));
            // Inner is refused as well because it takes Closed's rights rather than defaulting to
            // open.
            Assert.False(Downloads(member, link, Library.DocumentId(inner, "doc.txt"), "doc.txt"));
            // Personal grants the member View through the user association alone, with no role.
            Assert.True(Downloads(member, link, Library.DocumentId(personal, "doc.txt"), "doc.txt"));
            // A client that is not logged in holds neither the role nor the user right.
            Assert.False(Downloads(new SiteClient(), link, Library.DocumentId(personal, "doc.txt"), "doc.txt"));
        }

        [Fact]
        public void CategoryRights_ComeFromTheCategorysRoles()
        {
            SiteClient admin = new SiteClient().Login("admin", "admin"), member = new SiteClient().Login("user", "user");
            // A parent of -1 makes a top-level category; the new id comes back from the call.
            int registered = Library.Int("CALL MiveVio_InsertCategory(-1, @p0, 0, 0, '', 0)", Library.Unique("Registered"));
            SiteClient.Sql("CALL MiveVio_UpdateCategoryDNNRoleAssoc(@p0, 'Registered Users|1|0|0|0|0|0')", registered);
            int admins = Library.Int("CALL MiveVio_InsertCategory(-1, @p0, 0, 0, '', 0)", Library.Unique("Admins"));
            SiteClient.Sql("CALL MiveVio_UpdateCategoryDNNRoleAssoc(@p0, 'Administrators|1|1|1|1|1|1')", admins);
            // Sub gets no rights of its own and sits under Admins, so the member being refused and
            // the admin being allowed on it shows that it takes Admins' roles.
            int sub = Library.Int("CALL MiveVio_InsertCategory(@p0, @p1, 1, 0, '', 0)", admins, Library.Unique("Sub"));
            int folder = Library.NewFolder(Library.Unique("Categorized"));
            Library.Upload(admin, folder, "cat.txt", Library.Bytes("c"));
            int document = Library.DocumentId(folder, "cat.txt");
            // Without &xsift=true, each assertion appends an xscid category id and fetches the
            // same document. Only the category changes between the five checks.
            string link = Library.DownloadUrl(admin, folder, "cat.txt").Replace("&xsift=true", "");

            Assert.True(Downloads(member, link + "&xscid=" + registered, document, "cat.txt"));
            Assert.False(Downloads(new SiteClient(), link + "&xscid=" + registered, document, "cat.txt"));
            Assert.False(Downloads(member, link + "&xscid=" + admins, document, "cat.txt"));
            Assert.False(Downloads(member, link + "&xscid=" + sub, document, "cat.txt"));
            Assert.True(Downloads(admin, link + "&xscid=" + sub, document, "cat.txt"));
        }

        [Fact]
        public void SecureFiles_StoreFilesUnderTheSecureNameForUploadsAndTheSynchronization()
        {
            SiteClient admin = new SiteClient().Login("admin", "admin");
            int folder = Library.NewFolder(Library.Unique("Secure"));
            string path = Library.FolderPath(folder);
            Library.Setting("xsdl_SecureFiles", "True");
            try
            {
                Library.Upload(admin, folder, "plan.txt", Library.Bytes("plan"));
                // With the setting on, the upload lands on disk with .resources appended and the
                // plain name is absent.
                Assert.True(File.Exists(path + "/plan.txt.resources"));
                Assert.False(File.Exists(path + "/plan.txt"));
                // DocumentNameInternal keeps the disk name, while DocumentName stays plan.txt for
                // lookups and the download header.
                Assert.Equal("plan.txt.resources", SiteClient.Sql("SELECT DocumentNameInternal FROM MiveVioDocument WHERE DocumentId = @p0", Library.DocumentId(folder, "plan.txt")));
                admin.Get(Library.DownloadUrl(admin, folder, "plan.txt"));
                // The download still serves the original bytes and the original file name despite
                // the stored suffix.
                Assert.Equal("plan", Encoding.UTF8.GetString(admin.Body));
                Assert.Equal("attachment; filename=\"plan.txt\"", admin.Headers["Content-Disposition"]);

                // The file is written straight to disk, bypassing the upload screen, so only the
                // scheduled synchronization can register and rename it.
                File.WriteAllText(path + "/Copied.txt", "copied");
                Library.RunSync();
                Assert.True(File.Exists(path + "/Copied.txt.resources"));
                Assert.False(File.Exists(path + "/Copied.txt"));
                Assert.Equal("Copied.txt.resources", SiteClient.Sql("SELECT DocumentNameInternal FROM MiveVioDocument WHERE DocumentId = @p0", Library.DocumentId(folder, "Copied.txt")));
                // The already-renamed plan.txt must survive the synchronization and is not dropped
                // for lacking a disk file of that exact name.
                Assert.True(Library.DocumentId(folder, "plan.txt") > 0);
            }
            finally { Library.Setting("xsdl_SecureFiles", "False"); }
        }

        [Fact]
        public void AllowedExtensions_AreWholeEntriesOfAnyCase()
        {
            SiteClient admin = new SiteClient().Login("admin", "admin");
            int folder = Library.NewFolder(Library.Unique("Extensions"));
            // The space after the comma and the upper-case PDF test that entries are trimmed and
            // compared without case.
            Library.Setting("xsdl_AllowedExtensions", "txt, PDF");
            try
            {
                Library.Upload(admin, folder, "paper.pdf", Library.Bytes("%PDF"));
                Library.Upload(admin, folder, "notes.TXT", Library.Bytes("n"));
                // "xt" is the tail of the entry "txt" and "p" the start of "PDF"; rejecting both
                // shows a partial match is not enough.
                Assert.Contains("Files of this type may not be uploaded.", Library.Upload(admin, folder, "part.xt", Library.Bytes("x")));
                Assert.Contains("Files of this type may not be uploaded.", Library.Upload(admin, folder, "page.p", Library.Bytes("x")));
            }
            finally { Library.Setting("xsdl_AllowedExtensions", ""); }
            // These checks run after the finally block, so the setting is already reset even if
            // one fails. DocumentId gives 0 when no row matches, which is what the rejected names
            // expect.
            Assert.True(Library.DocumentId(folder, "paper.pdf") > 0);
            Assert.True(Library.DocumentId(folder, "notes.TXT") > 0);
            Assert.Equal(0, Library.DocumentId(folder, "part.xt"));
            Assert.Equal(0, Library.DocumentId(folder, "page.p"));
        }
    }
}
