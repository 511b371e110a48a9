/*
 * Holds the saved configuration of a CSS Tabs module instance, its display options and its list of
 * tabs, and loads it from the database. GetModule reads the XML stored in the Data column of the
 * CSSTabs row for a module id and deserializes it into a CSSModule whose AllTabs list carries
 * CSSTab items. The settings import in Settings.ascx.cs reads AutoTabSelection, TabPersistence and
 * AllTabs from the result. The property setters let XmlSerializer fill the object, and the field
 * initializers supply values for any setting absent from the stored XML.
 */
using System;
using System.Collections;
using System.Data;
using System.Xml.Serialization;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Services.FileSystem;
using Microsoft.ApplicationBlocks.Data;

namespace Tormelio.DNN.Modules.LiveTabs.CSSTabs
{
    /// <summary>
    /// XmlInclude lets XmlSerializer map the tab elements inside the untyped AllTabs ArrayList to
    /// CSSTab, since an ArrayList declares no element type of its own.
    /// </summary>
    [XmlInclude(typeof(Tormelio.DNN.Modules.LiveTabs.CSSTabs.CSSTab))]
    [Serializable()]
    public class CSSModule
    {
        /// <summary>
        /// Created empty by the constructor, so a module with no tabs yields a zero-length list;
        /// the AllTabs setter can replace it.
        /// </summary>
        private ArrayList arrTabs = null;
        /// <summary>
        /// Defaults like these remain for any setting missing from the stored XML, because the
        /// serializer starts from a default-constructed object and sets only the elements it finds.
        /// </summary>
        private string _SelectedDisplayType = "CSS Tabs";
        private bool _UseAjax = false;
        private bool _UseInlineCSS;
        private string _StyleSheet = null;
        private string _RequestMsg = "Requesting Content...";
        private bool _AutoFContent = false;
        private bool _AutoTabSelection = false;
        private bool _PagingTabNames = false;
        private string _FContentDuration = "3000";
        private bool _FContentPersistence = false;
        private bool _TabPersistence = false;

        public CSSModule()
        {
            arrTabs = new ArrayList();
        }

        public ArrayList AllTabs
        {
            get
            {
                return arrTabs;
            }
            set
            {
                arrTabs = value;
            }
        }
        public String StyleSheet
        {
            get
            {
                return _StyleSheet;
            }
            set
            {
                _StyleSheet = value;
            }
        }
        public String RequestMsg
        {
            get
            {
                return _RequestMsg;
            }
            set
            {
                _RequestMsg = value;
            }
        }
        public String SelectedDisplayType
        {
            get
            {
                return _SelectedDisplayType;
            }
            set
            {
                _SelectedDisplayType = value;
            }
        }
        public bool UseAjax
        {
            get
            {
                return _UseAjax;
            }
            set
            {
                _UseAjax = value;
            }
        }
        public bool UseInlineCSS
        {
            get
            {
                return _UseInlineCSS;
            }
            set
            {
                _UseInlineCSS = value;
            }
        }
        public bool AutoFContent
        {
            get
            {
                return _AutoFContent;
            }
            set
            {
                _AutoFContent = value;
            }
        }
        public bool PagingTabNames
        {
            get
            {
                return _PagingTabNames;
            }
            set
            {
                _PagingTabNames = value;
            }
        }
        public String FContentDuration
        {
            get
            {
                return _FContentDuration;
            }
            set
            {
                _FContentDuration = value;
            }
        }
        public bool AutoTabSelection
        {
            get
            {
                return _AutoTabSelection;
            }
            set
            {
                _AutoTabSelection = value;
            }
        }
        public bool TabPersistence
        {
            get
            {
                return _TabPersistence;
            }
            set
            {
                _TabPersistence = value;
            }
        }
        public bool FContentPersistence
        {
            get
            {
                return _FContentPersistence;
            }
            set
            {
                _FContentPersistence = value;
            }
        }

        /// <summary>
        /// The query is built by appending the integer id, e.g. module 42 gives WHERE modID = 42.
        /// Only the first returned row is read; when there is no row for the id, a fresh CSSModule
        /// with default settings and no tabs is returned rather than null.
        /// </summary>
        public static CSSModule GetModule(int ModuleId)
        {
            string sql = "SELECT Data FROM CSSTabs WHERE modID = " + ModuleId.ToString();

            DataTable dtTemp = SqlHelper.ExecuteDataset(Config.GetConnectionString(), CommandType.Text, sql).Tables[0];
            if (dtTemp.Rows.Count > 0)
            {
                if ((dtTemp.Rows[0]["Data"] != null))
                {
                    String strXML = dtTemp.Rows[0]["Data"].ToString();
                    // new CSSModule().GetType() is the same type as typeof(CSSModule); the XML
                    // text is read through a StringReader and the resulting object is cast back.
                    System.Xml.Serialization.XmlSerializer xmlserializer = new System.Xml.Serialization.XmlSerializer(new CSSModule().GetType());
                    System.IO.StringReader objStream = new System.IO.StringReader(strXML);
                    object objCSSModule = xmlserializer.Deserialize(objStream);
                    CSSModule csm = (CSSModule)objCSSModule;
                    return csm;
                }
            }
            return new CSSModule();
        }
    }
}
