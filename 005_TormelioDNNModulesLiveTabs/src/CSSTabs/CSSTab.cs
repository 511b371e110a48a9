/*
 * Describes one tab of a CSS Tabs module: its caption, what it shows (inline HTML, another module,
 * existing content or an external link), iframe and container options, the role names allowed to
 * see it, and the ids tying it to a module and page. It also renders its own list-item markup.
 * GenerateCode builds an anchor that points at an in-page content block. GenerateAjaxCode builds
 * an anchor whose URL asks the base page for the tab's content, and it first hides the tab from
 * users outside its roles. The Code and AjaxCode properties rebuild that markup on every read.
 */
using System;
using System.Collections;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Security;
using Microsoft.ApplicationBlocks.Data;

namespace Tormelio.DNN.Modules.LiveTabs.CSSTabs
{
    [Serializable()]
    public class CSSTab
    {
        private int _TabID;
        private int _TabModuleID;
        private int _PortalID;
        private int _PageID;
        private int _ModuleID;
        private int _ExistModuleID;
        private String _TabName;
        private String _Link;
        private String _ExistContentLink;
        private String _HTML;
        private String _ExistModHTML;
        private String _ExistContentHTML;
        private String _ExistModIFRMHTML;
        private String _BasePageLink;
        private String _ContainerSkin;
        private String _ContainerSrc;
        private bool _Selected;
        private bool _LinkExtResource;
        private bool _ShowExistMod;
        private bool _ShowExistContent;
        private bool _ShowTextHtml;
        private bool _OpenNewWindow;
        private bool _ShowContainer;
        private bool _UseIFRM;

        /// <summary>
        /// Role names that may see the tab; GenerateAjaxCode joins them into a semicolon-delimited
        /// list, and an empty list means no role check.
        /// </summary>
        private ArrayList _Permissions;

        /// <summary>
        /// Kept as strings so that values such as 100% can be stored exactly as given.
        /// </summary>
        private String _IFRMHeight = "100%";
        private String _IFRMWidth = "100%";
        private String _IFRMScroll = "Auto";

        private String _SearchSummary = null;

        public CSSTab()
        {
            _Permissions = new ArrayList();
        }

        /// <summary>
        /// Sets only the content-type flags, the caption, the base page link and the owning module
        /// id. Unlike the parameterless constructor, it does not create the Permissions list, and
        /// GenerateAjaxCode reads Permissions.Count, so assign a list before reading AjaxCode.
        /// </summary>
        public CSSTab(String TabName, bool ShowTextHtml, bool ShowExistingModule, bool ShowExistingContent, bool ShowExternalLink, String BasePageURL, int ModuleID)
        {
            _TabName = TabName;
            _ShowTextHtml = ShowTextHtml;
            _ShowExistMod = ShowExistingModule;
            _ShowExistContent = ShowExistingContent;
            _LinkExtResource = ShowExternalLink;
            _BasePageLink = BasePageURL;
            _ModuleID = ModuleID;
        }

        public String SearchSummary
        {
            get
            {
                return _SearchSummary;
            }
            set
            {
                _SearchSummary = value;
            }
        }

        public String ContainerSrc
        {
            get
            {
                return _ContainerSrc;
            }
            set
            {
                _ContainerSrc = value;
            }
        }
        public ArrayList Permissions
        {
            get
            {
                return _Permissions;
            }
            set
            {
                _Permissions = value;
            }
        }
        public String ContainerSkin
        {
            get
            {
                return _ContainerSkin;
            }
            set
            {
                _ContainerSkin = value;
            }
        }
        public bool UseIFRM
        {
            get
            {
                return _UseIFRM;
            }
            set
            {
                _UseIFRM = value;
            }
        }
        public String IFRMHeight
        {
            get
            {
                return _IFRMHeight;
            }
            set
            {
                _IFRMHeight = value;
            }
        }
        public String IFRMWidth
        {
            get
            {
                return _IFRMWidth;
            }
            set
            {
                _IFRMWidth = value;
            }
        }
        public String IFRMScroll
        {
            get
            {
                return _IFRMScroll;
            }
            set
            {
                _IFRMScroll = value;
            }
        }
        public bool Selected
        {
            get
            {
                return _Selected;
            }
            set
            {
                _Selected = value;
            }
        }
        public bool ShowContainer
        {
            get
            {
                return _ShowContainer;
            }
            set
            {
                _ShowContainer = value;
            }
        }
        public bool OpenNewWindow
        {
            get
            {
                return _OpenNewWindow;
            }
            set
            {
                _OpenNewWindow = value;
            }
        }
        public int TabModuleID
        {
            get
            {
                return _TabModuleID;
            }
            set
            {
                _TabModuleID = value;
            }
        }
        public int ModuleID
        {
            get
            {
                return _ModuleID;
            }
            set
            {
                _ModuleID = value;
            }
        }
        public int ExistModuleID
        {
            get
            {
                return _ExistModuleID;
            }
            set
            {
                _ExistModuleID = value;
            }
        }
        public int PortalID
        {
            get
            {
                return _PortalID;
            }
            set
            {
                _PortalID = value;
            }
        }
        public int PageID
        {
            get
            {
                return _PageID;
            }
            set
            {
                _PageID = value;
            }
        }
        public bool LinkExtResource
        {
            get
            {
                return _LinkExtResource;
            }
            set
            {
                _LinkExtResource = value;
            }
        }
        public bool ShowExistMod
        {
            get
            {
                return _ShowExistMod;
            }
            set
            {
                _ShowExistMod = value;
            }
        }
        public bool ShowExistContent
        {
            get
            {
                return _ShowExistContent;
            }
            set
            {
                _ShowExistContent = value;
            }
        }
        public bool ShowTextHtml
        {
            get
            {
                return _ShowTextHtml;
            }
            set
            {
                _ShowTextHtml = value;
            }
        }
        public String TabName
        {
            get
            {
                return _TabName;
            }
            set
            {
                _TabName = value;
            }
        }
        public String Link
        {
            get
            {
                return _Link;
            }
            set
            {
                _Link = value;
            }
        }
        public String ExistContentLink
        {
            get
            {
                return _ExistContentLink;
            }
            set
            {
                _ExistContentLink = value;
            }
        }
        public String BasePageLink
        {
            get
            {
                return _BasePageLink;
            }
            set
            {
                _BasePageLink = value;
            }
        }
        public int TabID
        {
            get
            {
                return _TabID;
            }
            set
            {
                _TabID = value;
            }
        }


        /// <summary>
        /// Read-only and recomputed from the current field values on each access, so changing
        /// TabName or Selected changes the next result.
        /// </summary>
        public String Code
        {
            get
            {
                return GenerateCode();
            }
        }
        public String AjaxCode
        {
            get
            {
                return GenerateAjaxCode();
            }
        }
        public String HTML
        {
            get
            {
                return _HTML;
            }
            set
            {
                _HTML = value;
            }
        }
        public String ExistModHTML
        {
            get
            {
                return _ExistModHTML;
            }
            set
            {
                _ExistModHTML = value;
            }
        }
        public String ExistModIFRMHTML
        {
            get
            {
                return _ExistModIFRMHTML;
            }
            set
            {
                _ExistModIFRMHTML = value;
            }
        }
        public String ExistContentHTML
        {
            get
            {
                return _ExistContentHTML;
            }
            set
            {
                _ExistContentHTML = value;
            }
        }

        /// <summary>
        /// External-link tabs get an anchor to Link, with target _blank when OpenNewWindow is set.
        /// Every other tab gets href # plus a rel naming its in-page content block. The li id is
        /// CSSTabID followed by the tab id, e.g. CSSTabID3, and a selected tab also gets class
        /// selected.
        /// </summary>
        public String GenerateCode()
        {
            string strReturn = "<li id=\"CSSTabID" + _TabID.ToString() + "\"";
            if (_Selected) strReturn += " class=\"selected\">";
            else strReturn += ">";

            if (_LinkExtResource)
            {
                if (_OpenNewWindow) strReturn += "<a href=\"" + _Link + "\"target=\"_blank\">";
                else strReturn += "<a href=\"" + _Link + "\">";
            }
            else
            {
                // The rel value is tcontent followed by the module id and then the tab id with no
                // separator, e.g. module 12 and tab 3 give tcontent123.
                strReturn += "<a href=\"#\" rel=\"tcontent"+ ModuleID.ToString() + TabID.ToString() + "\">";
            }

            strReturn += "<span>" + _TabName + "</span></a></li>\n";
            return strReturn;
        }
        /// <summary>
        /// Returns an empty string, so the tab is not rendered, when Permissions is non-empty and
        /// the current user is in none of those roles. With no permissions, the role check is
        /// skipped entirely.
        /// </summary>
        private String GenerateAjaxCode()
        {
            if (Permissions.Count > 0)
            {
                // Builds a list with a leading and a trailing semicolon, e.g. roles Editors and
                // Members give ;Editors;Members; for PortalSecurity.IsInRoles.
                string newPermissions = ";";
                for (int i = 0; i < Permissions.Count; i++)
                {
                    newPermissions = newPermissions + Permissions[i].ToString() + ";";
                }
                if (!PortalSecurity.IsInRoles(newPermissions))
                    return "";
            }

            string strReturn = "<li id=\"CSSTabID" + _TabID.ToString() + "\"";
            // The selected tab links to #default and targets the shared content area,
            // CSSTabContentArea plus the module id, e.g. CSSTabContentArea12. It ignores Link and
            // OpenNewWindow even when the tab is external.
            if (_Selected)
                strReturn +=" class=\"selected\"><a href=\"#default\" rel=\"CSSTabContentArea" + ModuleID.ToString() + "\"><span>" + _TabName + "</span></a></li>\n";
            else
            {
                strReturn += ">";
                if (_LinkExtResource)
                {
                    if (_OpenNewWindow) strReturn += "<a href=\"" + _Link + "\"target=\"_blank\">";
                    else strReturn += "<a href=\"" + _Link + "\">";
                }
                else
                {
                    // Unselected internal tabs link back to the base page with the module and tab
                    // ids as query values, e.g. base /Home.aspx, module 12 and tab 3 give
                    // /Home.aspx?CSSModuleID=12&CSSTabID=3. The ? is appended directly, so
                    // BasePageLink must carry no query string of its own.
                    strReturn += "<a href=\"" + _BasePageLink + "?CSSModuleID=" + _ModuleID.ToString() + "&CSSTabID=" + _TabID.ToString() + "\" rel=\"CSSTabContentArea" + ModuleID.ToString() + "\">";
                }
                strReturn += "<span>" + _TabName + "</span></a></li>\n";
            }

            return strReturn;
        }

    }
}
