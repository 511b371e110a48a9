/*
 * Defines the serializable pieces stored inside LiveTabs settings. Tab holds one tab's name,
 * header, content, search fields, display flags, role permissions and its iModule entries.
 * SkinOptions holds the layout options kept for each theme and skin pair. Each type has a public
 * parameterless constructor and public read/write properties, which XmlSerializer needs to store
 * and rebuild it. Tab also checks permissions against the user's roles and makes deep copies by an
 * XML round trip.
 */
using System;
using System.IO;
using System.Xml.Schema;
using System.Xml.Serialization;

using DotNetNuke;
using DotNetNuke.Entities.Users;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Security.Roles;


using System.Collections;
using System.Collections.Generic;


namespace Tormelio.DNN.Modules.LiveTabs
{
    [Serializable]
    public class Tab
    {

        private int _TabId;
        private string _TabName;
        private string _TabHeader;
        private string _Content;
        private string _SearchSummary;
        private bool _Searchable;
        private bool _WrapModules;
        /// <summary>
        /// Holds role ids as strings, because HasPermission matches them with ArrayList.Contains.
        /// An int entry such as 5 would not match the string "5".
        /// </summary>
        private ArrayList _Permissions;
        private List<iModule> _iModules;

        /// <summary>
        /// The default "all" stays unless the three-argument constructor supplies another locale.
        /// </summary>
        private string _Locale = "all";
        private string _Breakline = "<hr noshade size=\"1\"/>";
        private bool _Visible = true;
        private bool _LoadOnDemand = false;

        /// <summary>
        /// Parameterless constructor used by XmlSerializer. Both collections start empty, and an
        /// empty permission list lets every user through HasPermission.
        /// </summary>
        public Tab()
        {
            _iModules = new List<iModule>();
            _Permissions = new ArrayList();
        }

        /// <summary>
        /// Sets id, name and locale; every other field keeps its declared default, so the tab
        /// starts visible and not loaded on demand.
        /// </summary>
        public Tab(int TabId, string TabName, string Locale)
        {
            _iModules = new List<iModule>();
             _Permissions = new ArrayList();
            _TabId = TabId;
            _TabName = TabName;
            _Locale = Locale;
        }

        public bool Visible
        {
            get
            {
                return _Visible;
            }
            set
            {
                _Visible = value;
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

        public List<iModule> iModules
        {
            get
            {
                return _iModules;
            }
            set
            {
                _iModules = value;
            }
        }

        public int TabId
        {
            get
            {
                return _TabId;
            }
            set
            {
                _TabId = value;
            }
        }

        public string Locale
        {
            get
            {
                return _Locale;
            }
            set
            {
                _Locale = value;
            }
        }

        public string Breakline
        {
            get
            {
                return _Breakline;
            }
            set
            {
                _Breakline = value;
            }
        }

        public string TabName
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

        public string TabHeader
        {
            get
            {
                return _TabHeader;
            }
            set
            {
                _TabHeader = value;
            }
        }

        public string Content
        {
            get
            {
                return _Content;
            }
            set
            {
                _Content = value;
            }
        }

        public string SearchSummary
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

        public bool Searchable
        {
            get
            {
                return _Searchable;
            }
            set
            {
                _Searchable = value;
            }
        }

        public bool WrapModules
        {
            get
            {
                return _WrapModules;
            }
            set
            {
                _WrapModules = value;
            }
        }

        public bool LoadOnDemand
        {
            get
            {
                return _LoadOnDemand;
            }
            set
            {
                _LoadOnDemand = value;
            }
        }


        /// <summary>
        /// Grants access when the list is empty or contains "-2". An anonymous user (UserId -1)
        /// passes only if "-1" is listed. A signed-in user passes when any of their role ids in
        /// this portal is listed: Permissions {"3"} with roles 1 and 3 returns true. Any other
        /// negative user id is refused.
        /// </summary>
        public bool HasPermission(int PortalId, int UserId)
        {
            if (_Permissions.Count == 0 || _Permissions.Contains("-2"))
                return true;
            else if (UserId == -1 && _Permissions.Contains(UserId.ToString()))
                return true;
            else if (UserId > -1)
            {
                RoleController roleController = new RoleController();
                // Each RoleInfo returned has its RoleID turned into text before the list is
                // searched.
                ArrayList arRoles = roleController.GetUserRoles(PortalId, UserId, true);
                foreach (RoleInfo role in arRoles)
                {
                    if (_Permissions.Contains(role.RoleID.ToString()))
                        return true;
                }
                return false;
            }
            else
                return false;
        }

        /// <summary>
        /// Makes a deep copy by an XML round trip, so the lists and iModule entries in the copy are
        /// new instances. Only what XmlSerializer writes survives. Because the copy is a different
        /// object, LiveTabs.RemoveTab(Tab) will not remove the original when given the copy.
        /// </summary>
        public Tab Clone()
        {
            MemoryStream stream = new MemoryStream();
            XmlSerializer serializer = new XmlSerializer(typeof(Tab));

            // Serialize this tab to the memory stream and deserialize it back into a new instance.
            serializer.Serialize(stream, this);
            // The stream must be rewound after writing, or Deserialize starts at the end and
            // fails.
            stream.Seek(0, SeekOrigin.Begin);
            Tab TabCopy = (Tab)serializer.Deserialize(stream);
            stream.Close();
            return TabCopy;
        }
    }


    /// <summary>
    /// Serializable entry in Tab.iModules holding a module id, a tab id, a title and a tag name
    /// exactly as given.
    /// </summary>
    [Serializable]
    public class iModule
    {
        private int _ModuleId;
        private int _TabId;
        private string _TagName;
        private string _ModuleTitle;

        /// <summary>
        /// Required by XmlSerializer to rebuild entries from stored XML.
        /// </summary>
        public iModule()	{		}

        public iModule(int ModuleId, int TabId, string ModuleTitle)
        {
            _ModuleId = ModuleId;
            _TabId = TabId;
            _ModuleTitle = ModuleTitle;
        }

        public string TagName
        {
            get
            {
                return _TagName;
            }
            set
            {
                _TagName = value;
            }
        }

        public string ModuleTitle
        {
            get
            {
                return _ModuleTitle;
            }
            set
            {
                _ModuleTitle = value;
            }
        }

        public int ModuleId
        {
            get
            {
                return _ModuleId;
            }
            set
            {
                _ModuleId = value;
            }
        }

        public int TabId
        {
            get
            {
                return _TabId;
            }
            set
            {
                _TabId = value;
            }
        }
    }

    /// <summary>
    /// Layout settings for one theme and skin pair. LiveTabs.SetSkinOptions fills Theme and Skin,
    /// and LiveTabs.SkinInfo looks entries up by them.
    /// </summary>
    [Serializable]
    public class SkinOptions
    {

        private string _Theme;
        private string _Skin;

        /// <summary>
        /// These defaults apply whenever LiveTabs.SkinInfo finds no stored entry for the current
        /// pair.
        /// </summary>
        private bool _UseOptions = false;
        private string _Template = "[TABS][CONTENT]";
        private string _Height = "Default";
        private string _HeightElement = "Content";

        private string _Message = null;

        public SkinOptions()
        {

        }

        public string Height
        {
            get
            {
                return _Height;
            }
            set
            {
                _Height = value;
            }
        }

        public string HeightElement
        {
            get
            {
                return _HeightElement;
            }
            set
            {
                _HeightElement = value;
            }
        }

        public string Theme
        {
            get
            {
                return _Theme;
            }
            set
            {
                _Theme = value;
            }
        }

        public string Skin
        {
            get
            {
                return _Skin;
            }
            set
            {
                _Skin = value;
            }
        }

        public bool UseOptions
        {
            get
            {
                return _UseOptions;
            }
            set
            {
                _UseOptions = value;
            }
        }

        public string Template
        {
            get
            {
                return _Template;
            }
            set
            {
                _Template = value;
            }
        }

        public string Message
        {
            get
            {
                return _Message;
            }
            set
            {
                _Message = value;
            }
        }


    }


}
