// Stand-in for a DNN blog module: each user of a portal may keep one blog; a blog holds entries (title,
// HTML text, published or not), readers' comments go on an entry, and the portal has a list of categories.
// Its views: the blogs and categories (Blog List), the entries and one entry with its comments (View Blog),
// and an entry's edit control (key Edit_Entry, query EntryID), which only the blog's owner may use.
using System;
using System.Collections.Generic;
using System.Text;
using System.Web;
using System.Web.UI.WebControls;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Data;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;

namespace DotNetNuke.Modules.Blog
{
    /// <summary>
    /// Holds the blog's row classes, one data controller per table and three views. Each controller
    /// sends SQL with ? placeholders through Db. CBO then copies each returned column onto the info
    /// property of the same name, so selected column names must match property names. An id of -1
    /// marks a row not yet saved. The views load everything in Page_Load, and each button handler
    /// ends by redirecting to the page. EditEntry's Page_Load fills the entry and blog fields that
    /// cmdUpdate_Click later reads, and it hides the panel when the user does not own the entry's
    /// blog.
    /// </summary>
    public class BlogInfo
    {
        public BlogInfo() { BlogID = -1; UserID = -1; Title = ""; }
        public int BlogID { get; set; }
        public int PortalID { get; set; }
        public int UserID { get; set; }
        public string Title { get; set; }
    }

    public class EntryInfo
    {
        public EntryInfo() { EntryID = -1; BlogID = -1; Title = ""; Entry = ""; AddedDate = DateTime.Now; }
        public int EntryID { get; set; }
        public int BlogID { get; set; }
        public string Title { get; set; }
        public string Entry { get; set; }
        public bool Published { get; set; }
        public DateTime AddedDate { get; set; }
    }

    public class CommentInfo
    {
        public CommentInfo() { CommentID = -1; UserID = -1; Author = ""; Comment = ""; AddedDate = DateTime.Now; }
        public int CommentID { get; set; }
        public int EntryID { get; set; }
        public int UserID { get; set; }
        public string Author { get; set; }
        public string Comment { get; set; }
        public DateTime AddedDate { get; set; }
    }

    public class CategoryInfo
    {
        public int CatID { get; set; }
        public int PortalID { get; set; }
        public string Category { get; set; }
    }

    public class BlogController
    {
        private const string Select = "SELECT BlogID, PortalID, UserID, Title FROM {q}Blog_Blogs ";

        public List<BlogInfo> GetBlogs(int portalId)
        {
            return CBO.FillCollection<BlogInfo>(Db.Reader(Select + "WHERE PortalID = ? ORDER BY BlogID", portalId));
        }

        public BlogInfo GetBlog(int blogId)
        {
            return CBO.FillObject<BlogInfo>(Db.Reader(Select + "WHERE BlogID = ?", blogId));
        }

        /// <summary>The user's blog in the portal, or null.</summary>
        public BlogInfo GetBlogByUser(int portalId, int userId)
        {
            return CBO.FillObject<BlogInfo>(Db.Reader(Select + "WHERE PortalID = ? AND UserID = ?", portalId, userId));
        }

        public int AddBlog(BlogInfo blog)
        {
            return Db.Insert("INSERT INTO {q}Blog_Blogs (PortalID, UserID, Title) VALUES (?, ?, ?)", blog.PortalID, blog.UserID, blog.Title);
        }
    }

    public class EntryController
    {
        private const string Select = "SELECT e.EntryID, e.BlogID, e.Title, e.Entry, e.Published, e.AddedDate FROM {q}Blog_Entries e JOIN {q}Blog_Blogs b ON b.BlogID = e.BlogID ";

        /// <summary>The entries of the portal's blogs, newest first.</summary>
        public List<EntryInfo> GetEntries(int portalId)
        {
            return CBO.FillCollection<EntryInfo>(Db.Reader(Select + "WHERE b.PortalID = ? ORDER BY e.EntryID DESC", portalId));
        }

        public EntryInfo GetEntry(int entryId)
        {
            return CBO.FillObject<EntryInfo>(Db.Reader(Select + "WHERE e.EntryID = ?", entryId));
        }

        public int AddEntry(EntryInfo entry)
        {
            return Db.Insert("INSERT INTO {q}Blog_Entries (BlogID, Title, Entry, Published, AddedDate) VALUES (?, ?, ?, ?, ?)", entry.BlogID, entry.Title, entry.Entry, entry.Published, entry.AddedDate);
        }

        public void UpdateEntry(EntryInfo entry)
        {
            Db.Execute("UPDATE {q}Blog_Entries SET Title = ?, Entry = ?, Published = ? WHERE EntryID = ?", entry.Title, entry.Entry, entry.Published, entry.EntryID);
        }

        public void DeleteEntry(int entryId)
        {
            Db.Execute("DELETE FROM {q}Blog_Comments WHERE EntryID = ?", entryId);
            Db.Execute("DELETE FROM {q}Blog_Entries WHERE EntryID = ?", entryId);
        }
    }

    public class CommentController
    {
        public List<CommentInfo> GetComments(int entryId)
        {
            return CBO.FillCollection<CommentInfo>(Db.Reader("SELECT CommentID, EntryID, UserID, Author, Comment, AddedDate FROM {q}Blog_Comments WHERE EntryID = ? ORDER BY CommentID", entryId));
        }

        public int AddComment(CommentInfo comment)
        {
            return Db.Insert("INSERT INTO {q}Blog_Comments (EntryID, UserID, Author, Comment, AddedDate) VALUES (?, ?, ?, ?, ?)", comment.EntryID, comment.UserID, comment.Author, comment.Comment, comment.AddedDate);
        }
    }

    public class CategoryController
    {
        public List<CategoryInfo> GetCategories(int portalId)
        {
            return CBO.FillCollection<CategoryInfo>(Db.Reader("SELECT CatID, PortalID, Category FROM {q}Blog_Categories WHERE PortalID = ? ORDER BY Category", portalId));
        }

        public int AddCategory(CategoryInfo category)
        {
            return Db.Insert("INSERT INTO {q}Blog_Categories (PortalID, Category) VALUES (?, ?)", category.PortalID, category.Category);
        }
    }

    /// <summary>The blogs of the portal; a signed-in user without one creates his; editors add categories.</summary>
    public class BlogList : PortalModuleBase
    {
        protected Literal litBlogs;
        protected Panel pnlNewBlog;
        protected TextBox txtTitle;
        protected LinkButton cmdCreate;
        protected Panel pnlCategories;
        protected Literal litCategories;
        protected TextBox txtCategory;
        protected LinkButton cmdAddCategory;

        protected void Page_Load(object sender, EventArgs e)
        {
            StringBuilder html = new StringBuilder("<ul class=\"blogList\">");
            foreach (BlogInfo blog in new BlogController().GetBlogs(PortalId))
            {
                DotNetNuke.Entities.Users.UserInfo owner = DotNetNuke.Entities.Users.UserController.GetUser(PortalId, blog.UserID, false);
                html.Append("<li>" + HttpUtility.HtmlEncode(blog.Title) + " (" + HttpUtility.HtmlEncode(owner == null ? "" : owner.Username) + ")</li>");
            }
            litBlogs.Text = html.Append(html.Length == "<ul class=\"blogList\">".Length ? "<li>No blog yet.</li></ul>" : "</ul>").ToString();
            pnlNewBlog.Visible = UserId >= 0 && new BlogController().GetBlogByUser(PortalId, UserId) == null;
            pnlCategories.Visible = IsEditable;
            StringBuilder categories = new StringBuilder("<ul class=\"blogCategories\">");
            foreach (CategoryInfo category in new CategoryController().GetCategories(PortalId)) categories.Append("<li>" + HttpUtility.HtmlEncode(category.Category) + "</li>");
            litCategories.Text = categories.Append("</ul>").ToString();
        }

        protected void cmdCreate_Click(object sender, EventArgs e)
        {
            if (UserId >= 0 && txtTitle.Text.Trim() != "" && new BlogController().GetBlogByUser(PortalId, UserId) == null)
                new BlogController().AddBlog(new BlogInfo { PortalID = PortalId, UserID = UserId, Title = txtTitle.Text.Trim() });
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId), true);
        }

        protected void cmdAddCategory_Click(object sender, EventArgs e)
        {
            if (IsEditable && txtCategory.Text.Trim() != "") new CategoryController().AddCategory(new CategoryInfo { PortalID = PortalId, Category = txtCategory.Text.Trim() });
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId), true);
        }
    }

    /// <summary>The published entries (and the owner's own), or the one asked for (EntryID) with its comments.</summary>
    public class ViewBlog : PortalModuleBase
    {
        protected Literal litContent;
        protected HyperLink lnkEdit;
        protected HyperLink lnkNew;

        protected void Page_Load(object sender, EventArgs e)
        {
            BlogInfo mine = UserId < 0 ? null : new BlogController().GetBlogByUser(PortalId, UserId);
            int entryId;
            EntryInfo entry = int.TryParse(Request.QueryString["EntryID"], out entryId) ? new EntryController().GetEntry(entryId) : null;
            StringBuilder html = new StringBuilder();
            if (entry != null && (entry.Published || (mine != null && mine.BlogID == entry.BlogID)))
            {
                html.Append("<h2 class=\"blogTitle\">" + HttpUtility.HtmlEncode(entry.Title) + "</h2><div class=\"blogEntry\">" + entry.Entry + "</div><ul class=\"blogComments\">");
                foreach (CommentInfo comment in new CommentController().GetComments(entry.EntryID))
                    html.Append("<li>" + HttpUtility.HtmlEncode(comment.Author) + ": " + comment.Comment + "</li>");
                html.Append("</ul>");
                lnkEdit.Visible = mine != null && mine.BlogID == entry.BlogID;
                lnkEdit.NavigateUrl = EditUrl("EntryID", entry.EntryID.ToString(), "Edit_Entry");
            }
            else
            {
                html.Append("<ul class=\"blogEntries\">");
                foreach (EntryInfo e2 in new EntryController().GetEntries(PortalId))
                    if (e2.Published || (mine != null && mine.BlogID == e2.BlogID))
                        html.Append("<li><a href=\"" + HttpUtility.HtmlAttributeEncode(DotNetNuke.Common.Globals.NavigateURL(TabId, "", "EntryID=" + e2.EntryID)) + "\">" + HttpUtility.HtmlEncode(e2.Title) + "</a></li>");
                html.Append(html.ToString().EndsWith("<ul class=\"blogEntries\">") ? "<li>No entry yet.</li></ul>" : "</ul>");
                lnkEdit.Visible = false;
            }
            litContent.Text = html.ToString();
            lnkNew.Visible = mine != null;
            lnkNew.NavigateUrl = EditUrl("Edit_Entry");
        }
    }

    /// <summary>Writes or changes an entry of the current user's blog.</summary>
    public class EditEntry : PortalModuleBase
    {
        protected Panel pnlEntry;
        protected Label lblMessage;
        protected TextBox txtTitle;
        protected TextBox txtEntry;
        protected CheckBox chkPublished;
        protected LinkButton cmdUpdate;
        protected LinkButton cmdCancel;

        private EntryInfo entry;
        private BlogInfo blog;

        protected void Page_Load(object sender, EventArgs e)
        {
            blog = UserId < 0 ? null : new BlogController().GetBlogByUser(PortalId, UserId);
            int entryId;
            entry = int.TryParse(Request.QueryString["EntryID"], out entryId) ? new EntryController().GetEntry(entryId) : new EntryInfo();
            if (blog == null || entry == null || (entry.EntryID >= 0 && entry.BlogID != blog.BlogID))
            {
                pnlEntry.Visible = false;
                lblMessage.Text = "Only the owner of the blog may write its entries.";
                return;
            }
            if (IsPostBack) return;
            txtTitle.Text = entry.Title;
            txtEntry.Text = entry.Entry;
            chkPublished.Checked = entry.Published;
        }

        protected void cmdUpdate_Click(object sender, EventArgs e)
        {
            if (!pnlEntry.Visible) return;
            entry.Title = txtTitle.Text;
            entry.Entry = txtEntry.Text;
            entry.Published = chkPublished.Checked;
            if (entry.EntryID < 0)
            {
                entry.BlogID = blog.BlogID;
                entry.EntryID = new EntryController().AddEntry(entry);
            }
            else new EntryController().UpdateEntry(entry);
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId, "", "EntryID=" + entry.EntryID), true);
        }

        protected void cmdCancel_Click(object sender, EventArgs e)
        {
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId), true);
        }
    }
}
