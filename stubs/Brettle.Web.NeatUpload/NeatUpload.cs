// Stand-in for Brettle.Web.NeatUpload: the upload field (InputFile) and its progress bar, as far as the
// parts call them. The file arrives in the ordinary multipart post; InputFile reads it from the request
// and moves it to its place. The progress bar only marks the controls that start an upload.
using System;
using System.Collections.Generic;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Brettle.Web.NeatUpload
{
    public enum MoveToOptions { None = 0, Overwrite = 1 }

    /// <summary>A file field: renders an input of type file and gives the file posted in it.</summary>
    public class InputFile : WebControl
    {
        public InputFile() : base(HtmlTextWriterTag.Input) { }

        private HttpPostedFile PostedFile
        {
            get { return Page == null ? null : Page.Request.Files[UniqueID]; }
        }

        public bool HasFile
        {
            get { return PostedFile != null && PostedFile.FileName != ""; }
        }

        /// <summary>The name the browser gave the file (some browsers send the whole client path).</summary>
        public string FileName
        {
            get { return PostedFile == null ? "" : PostedFile.FileName; }
        }

        public int ContentLength
        {
            get { return PostedFile == null ? 0 : PostedFile.ContentLength; }
        }

        /// <summary>Writes the posted file to the path; an existing file is replaced only with Overwrite.</summary>
        public void MoveTo(string path, MoveToOptions options)
        {
            if (PostedFile == null) throw new InvalidOperationException("No file was posted in " + UniqueID + ".");
            if (File.Exists(path))
            {
                if (options != MoveToOptions.Overwrite) throw new IOException("The file " + path + " already exists.");
                File.Delete(path);
            }
            PostedFile.SaveAs(path);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "file");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            base.AddAttributesToRender(writer);
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (Page != null && Page.Form != null) Page.Form.Enctype = "multipart/form-data";
        }
    }

    /// <summary>The progress display of an upload; the controls added as triggers start one.</summary>
    public class ProgressBar : WebControl
    {
        private readonly List<Control> triggers = new List<Control>();

        public ProgressBar() : base(HtmlTextWriterTag.Div) { }

        public void AddTrigger(Control control)
        {
            triggers.Add(control);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            List<string> ids = new List<string>();
            foreach (Control c in triggers) ids.Add(c.ClientID);
            writer.AddAttribute("data-triggers", string.Join(" ", ids.ToArray()));
            base.AddAttributesToRender(writer);
        }
    }
}
