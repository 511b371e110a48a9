/*
 * A module control that hosts an upload iframe inside a client-side detail pane and is driven by
 * Anthem callbacks. On an ordinary request, Page_Load registers the control with Anthem and keeps
 * its panel hidden and out of ViewState. It also builds a startup script, emitted in PreRender,
 * that gives client script this control's id and puts its div in slot 4 of g_oDetailPanes. The
 * client then calls BindData, which reads the folder's moderation flag and makes the panel
 * visible. BindData also points the iframe at the uploader page, with tab, module, portal,
 * document, folder, culture and user context in the query string. Settings such as PortalId,
 * IsFlatView and BigUploads live in ViewState, so they survive across callbacks.
 */
namespace DalveTo.MiveVio
{
	using System;
	using System.Data;
	using System.Threading;
    using System.Text;
    using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
	using Microsoft.ApplicationBlocks.Data;
	using DotNetNuke.Services.Exceptions;
	using DotNetNuke.Services.Localization;
	using DalveTo.Anthem;

    public abstract class XSUploadDocument : DotNetNuke.Entities.Modules.PortalModuleBase
    {
        #region Controls declaration
        protected HtmlGenericControl divXSUploadDocument;
        protected HtmlGenericControl ifFileUpload;

        protected Anthem.PlaceHolder plhIFrame;
        protected Anthem.Panel pnlXS;
        protected System.Web.UI.WebControls.Label lblTitleFileUpload;
        protected System.Web.UI.WebControls.Label lblTitleModerate;
        #endregion

        #region Properties
        protected bool IsFirstCallback
        {
            get
            {
                // A missing ViewState entry counts as true, so the first callback sees true, and
                // SetupIsCallback then stores false.
                return (this.ViewState["IsFC"] == null || (bool)this.ViewState["IsFC"]);
            }
            set
            {
                this.ViewState["IsFC"] = value;
            }
        }
        private string LocalResourceFile
        {
            get
            {
                // Reads the resource file from the grandparent control, which must be a
                // PortalModuleBase, or the cast throws. BindData relies on the same grandparent.
                return ((DotNetNuke.Entities.Modules.PortalModuleBase)(this.Parent.Parent)).LocalResourceFile;
            }
        }
        #endregion

        #region ViewState Properties

        public string StatusID
        {
            get
            {
                // Returns null when unset. Concatenating null into BindData's URL leaves xssbid
                // empty.
                if (this.ViewState["statusID"] != null)
                    return (string)this.ViewState["statusID"];
                else
                    return null;
            }
            set
            {
                this.ViewState["statusID"] = value;
            }
        }
        StringBuilder _oJavaScript;
        protected StringBuilder JavaScript
        {
            get
            {
                return _oJavaScript;
            }
            set
            {
                _oJavaScript = value;
            }
        }
        protected int DocumentID
        {
            get
            {
                // Returns -1 until BindData stores the id passed from the client.
                if (this.ViewState["DId"] != null)
                    return (int)this.ViewState["DId"];
                else
                    return -1;
            }
            set
            {
                this.ViewState["DId"] = value;
            }
        }
        public int PortalId
        {
            get
            {
                // Defaults to 0 when unset. BindData passes this value as it stands to
                // SelectFolderModerate.
                if (this.ViewState["PId"] != null)
                    return (int)this.ViewState["PId"];
                else
                    return 0;
            }
            set
            {
                this.ViewState["PId"] = value;
            }
        }
        public bool IsFlatView
        {
            get
            {
                // This flag and the two below read false whenever they were never set.
                return (this.ViewState["IFV"] != null && (bool)this.ViewState["IFV"]);
            }
            set
            {
                this.ViewState["IFV"] = value;
            }
        }
        public bool IsFolderModerated
        {
            get
            {
                return (this.ViewState["IFM"] != null && (bool)this.ViewState["IFM"]);
            }
            set
            {
                this.ViewState["IFM"] = value;
            }
        }
        public bool BigUploads
        {
            get
            {
                return (this.ViewState["BU"] != null && (bool)this.ViewState["BU"]);
            }
            set
            {
                this.ViewState["BU"] = value;
            }
        }
        #endregion

        #region Event handlers
        protected override void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }
        
        ///<summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        ///</summary
        private void InitializeComponent()
        {
            this.Load += new EventHandler(Page_Load);
            this.PreRender += new EventHandler(Page_PreRender);
        }
        
        private void Page_PreRender(Object sender, EventArgs e)
        {
            // No startup script is registered during Anthem callbacks. JavaScript is only built on
            // non-callback loads in any case.
            if (!Manager.IsCallBack)
            {
                if (this.JavaScript != null)
                    this.Page.ClientScript.RegisterStartupScript(this.GetType(), "XSUploadDocument", this.JavaScript.ToString());
            }	
        }
        
        private void Page_Load(Object sender, EventArgs e)
        {
            try
            {
                // The control is registered with Manager on every load, callbacks included, so
                // that its [Anthem.Method] members such as BindData can be invoked.
                Manager.Register(this);
                // Hides the panel on every load. Only SetupIsCallback, run from BindData, turns it
                // back on for that callback.
                this.SetupUIFirstLoad(false);
                if (!Manager.IsCallBack)
                {
                    this.SetupUIJavascript();
                }
            }
            catch (Exception exc)
            {
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }
        #endregion

        #region helper functions
        /// <summary>
        /// Refreshes the User Interface Anthem style
        /// </summary>
        private void SetupIsCallback()
        {
            // The panel is switched on first, then the iframe placeholder is set to refresh after
            // the callback, and then the labels are localized.
            this.SetupUIFirstLoad(true);
            this.SetupUICallbacks();
            this.SetupUI();
            if (IsFirstCallback)
            {
                IsFirstCallback = false;
            }
        }
        /// <summary>
        /// Initialize the User Interface for the first Load of the page
        /// </summary>
        private void SetupUIFirstLoad(bool bStatus)
        {
            // Visible, ViewState and UpdateAfterCallBack are switched together, so a hidden panel
            // neither renders nor carries state.
            this.pnlXS.Visible = bStatus;
            this.pnlXS.EnableViewState = bStatus;
            this.pnlXS.UpdateAfterCallBack = bStatus;
        }
        private void SetupUIJavascript()
        {
            StringBuilder oJavaString;
            oJavaString = new StringBuilder();
            oJavaString.Append("<script language=\"javascript\">");
            // Gives client script this control's id and records its pane div at index 4 of
            // g_oDetailPanes.
            oJavaString.Append("var g_sXSUploadDocumentClientId = '" + this.ClientID + "';");
            oJavaString.Append("g_oDetailPanes[4]='" + divXSUploadDocument.ClientID + "';");
            oJavaString.Append("</script>");
            this.JavaScript = oJavaString;
        }
        /// <summary>
        /// Setup the UI for the Callbacks (anthem style)
        /// </summary>
        private void SetupUICallbacks()
        {
            this.plhIFrame.AutoUpdateAfterCallBack = true;
        }
        
        /// <summary>
        /// Setup the UI ( for callbacks also )
        /// </summary>
        private void SetupUI()
        {
            lblTitleFileUpload.Text = Localization.GetString("lblTitleFileUpload", LocalResourceFile);
            //Firstly, we hide it
            lblTitleModerate.Visible = false;
            // The moderation title is hidden first and shown only for a moderated folder, so a
            // callback for an unmoderated folder clears it again.
            if (IsFolderModerated)
            {
                lblTitleModerate.Visible = true;
                lblTitleModerate.Text = Localization.GetString("lblTitleModerate", LocalResourceFile);
            }
        }
        #endregion

        #region AnthemMethods
        [Anthem.Method]
        public void BindData(int iDocumentId, int iFolderId)
        {
            MiveVioController oController = new MiveVioController();
            // The flag is fetched before SetupIsCallback so that SetupUI, called inside it, can
            // decide whether to show the moderation title.
            this.IsFolderModerated = oController.SelectFolderModerate(iFolderId, this.PortalId);

            SetupIsCallback();
            if (DocumentID != iDocumentId)
            {
                DocumentID = iDocumentId;
            }
            // The current thread culture name is passed on to the iframe page as xscl.
            string sCurrentCulture = Thread.CurrentThread.CurrentCulture.ToString();

            // The module id, module path, user full name and portal root folder are URL-encoded.
            // The root folder is first turned into UTF-8 bytes and then Base64, so its path
            // characters travel as plain text. Both TabId-based parameters carry the grandparent's
            // tab id.
            ifFileUpload.Attributes.Add("src", ResolveUrl("Components\\FileUploader\\XSFileUploaderPage.aspx?tabid=")
                                              + ((DotNetNuke.Entities.Modules.PortalModuleBase)(this.Parent.Parent)).TabId.ToString()
                                              + "&xstid=" + ((DotNetNuke.Entities.Modules.PortalModuleBase)(this.Parent.Parent)).TabId.ToString()
                                              + "&xsmid=" + Server.UrlEncode(((DotNetNuke.Entities.Modules.PortalModuleBase)(this.Parent.Parent)).ModuleId.ToString())
                                              + "&xsmcs=" + Server.UrlEncode(((DotNetNuke.Entities.Modules.PortalModuleBase)(this.Parent.Parent)).ModulePath)
                                              + "&xspid=" + ((DotNetNuke.Entities.Modules.PortalModuleBase)(this.Parent.Parent)).PortalId.ToString()
                                              + "&xsifv=" + this.IsFlatView.ToString()
                                              + "&xsdid=" + iDocumentId
                                              + "&xsfid=" + iFolderId
                                              + "&xscl=" + sCurrentCulture
                                              + "&xssbid=" + this.StatusID
                                              + "&xshfp=" + Server.UrlEncode(Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(XSSecurity.PortalRootFolder)))
                                              + "&xsadd=" + XSSecurity.SecureFiles.ToString()
                                              + "&xsuid=" + XSSecurity.UserId
                                              + "&xsun=" + XSSecurity.UserName
                                              + "&xsufn=" + Server.UrlEncode(XSSecurity.UserFullName)
                                              + "&xsbu=" + this.BigUploads.ToString()
                                             );
            // Sent for the client to evaluate after the callback, naming the iframe to manage and
            // the element used for its width.
            Manager.AddScriptForClientSideEval("g_sIFrameId='" + this.ifFileUpload.ClientID + "';g_sWidthElementId='tbFileUplaod';");
        }

        private void HideDetailPane()
        {
            Manager.AddScriptForClientSideEval("displayDetailPanes(-1);");
        }
        #endregion
    }
}
