/*
 * Holds the full configuration of one LiveTabs module instance: its tabs, layout options per theme
 * and skin, and settings for display, effects, rotation and click tracking. DataAccess writes the
 * whole object to XML and reads it back, so every public read/write property and list is part of
 * the stored format. The XmlInclude attributes let the serializer handle the nested Tab, iModule
 * and SkinOptions types. Tab ids come from a counter stored with the object, and skin options are
 * looked up by the current Theme and Skin pair.
 */
using System;
using System.Xml.Schema;
using System.Xml.Serialization;

using DotNetNuke;
using DotNetNuke.Entities.Users;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Security.Roles;
  

using System.Collections.Generic;


namespace Tormelio.DNN.Modules.LiveTabs
{
    [Serializable]
    [XmlInclude(typeof(Tab))]
    [XmlInclude(typeof(iModule))]
    [XmlInclude(typeof(SkinOptions))]
    public class LiveTabs 
    {

        #region Private members

        private List<Tab> _Tabs;
        private List<SkinOptions> _SkinsInfo;

        /// <summary>
        /// A negative value means no tab id has been issued yet; GetNextTabId changes it to 0 on
        /// first use. The counter is saved with the settings, so ids keep rising across loads and
        /// the id of a removed tab is never issued again.
        /// </summary>
        private int _LastTabId = -100;

        private int _RotateTime = 2000;
        private int _Width = -1;
        private int _Height = -1;
        private bool _Sortable = false;
        private bool _SelectOnMouseover = false;

        private bool _FxFade = false;
        private bool _FxSlide = false;
        private bool _FxCustom = false;

        private bool _Rotate = false;
        private bool _Persistence = false;
        private bool _HideTabs = false;
        private bool _HideSingleTab = false;

        private bool _TrackClicks;
        private string _TrackingCode;

        private string _Theme = "Default";
        private string _Skin = "Default";


        private string _TrackCategory = "LiveTabs";
        private string _TrackAction ="[Tab:tabname] - [Tab:tabid]";
        private string _TrackLabel = "[LiveTabs:tabname] - [Module:moduleid]-[LiveTabs:tabid]";
                
        

        #endregion

        /// <summary>
        /// Both lists start empty, so a new object can be used without null checks. This includes
        /// the fallback returned when nothing is stored.
        /// </summary>
        public LiveTabs()
        {
            _Tabs = new List<Tab>();
            _SkinsInfo = new List<SkinOptions>();
        }


        /// <summary>
        /// Returns the stored entry whose Theme and Skin exactly match the current values. With no
        /// match it returns a new default SkinOptions that is not added to the list, so changes to
        /// it are lost unless passed to SetSkinOptions. Because it is read-only, the XML serializer
        /// does not write it.
        /// </summary>
        public SkinOptions SkinInfo
        {
            get
            {
                foreach (SkinOptions si in _SkinsInfo)
                {
                    if (si.Theme == _Theme && si.Skin == _Skin)
                        return si;
                }
                return new SkinOptions();
            }
        }
        

        public List<SkinOptions> SkinsInfoList
        {
            get
            {
                return _SkinsInfo;
            }
            set
            {
                _SkinsInfo = value;
            }
        }

       
        public List<Tab> Tabs
        {
            get
            {
                return _Tabs;
            }
            set
            {
                _Tabs = value;
            }
        }

        public int LastTabId
        {
            get
            {
                return _LastTabId;
            }
            set
            {
                _LastTabId = value;
            }
        }

        
        public int RotateTime
        {
            get
            {
                return _RotateTime;
            }
            set
            {
                _RotateTime = value;
            }
        }

        
        public int Width
        {
            get { return _Width; }
            set { _Width = value; }
        }

        public int Height
        {
            get { return _Height; }
            set { _Height = value; }
        }

        public bool Sortable
        {
            get
            {
                return _Sortable;
            }
            set
            {
                _Sortable = value;
            }
        }

        public bool SelectOnMouseover
        {
            get
            {
                return _SelectOnMouseover;
            }
            set
            {
                _SelectOnMouseover = value;
            }
        }

        public bool FxFade
        {
            get
            {
                return _FxFade;
            }
            set
            {
                _FxFade = value;
            }
        }

        public bool FxSlide
        {
            get
            {
                return _FxSlide;
            }
            set
            {
                _FxSlide = value;
            }
        }

        public bool FxCustom
        {
            get
            {
                return _FxCustom;
            }
            set
            {
                _FxCustom = value;
            }
        }

        public bool Rotate
        {
            get
            {
                return _Rotate;
            }
            set
            {
                _Rotate = value;
            }
        }

        public bool Persistence
        {
            get
            {
                return _Persistence;
            }
            set
            {
                _Persistence = value;
            }
        }

        public bool TrackClicks
        {
            get
            {
                return _TrackClicks;
            }
            set
            {
                _TrackClicks = value;
            }
        }

        public bool HideTabs
        {
            get
            {
                return _HideTabs;
            }
            set
            {
                _HideTabs = value;
            }
        }



        public bool HideSingleTab
        {
            get
            {
                return _HideSingleTab;
            }
            set
            {
                _HideSingleTab = value;
            }
        }

        public string TrackCategory
        {
            get
            {
                return _TrackCategory;
            }
            set
            {
                _TrackCategory = value;
            }
        }

        public string TrackAction
        {
            get
            {
                return _TrackAction;
            }
            set
            {
                _TrackAction = value;
            }
        }

        public string TrackLabel
        {
            get
            {
                return _TrackLabel;
            }
            set
            {
                _TrackLabel = value;
            }
        }

        public string TrackingCode
        {
            get
            {
                return _TrackingCode;
            }
            set
            {
                _TrackingCode = value;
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


  

        /// <summary>
        /// Returns null when no tab has this id.
        /// </summary>
        public Tab GetTab(int TabId)
        {
            return _Tabs.Find(delegate(Tab t) { return t.TabId == TabId; });
        }

        /// <summary>
        /// Gives the position among visible tabs only, which can differ from GetTabIndex. With tabs
        /// 0 (visible), 1 (hidden) and 2 (visible), tab 2 is at visible index 1 but list index 2.
        /// Returns -1 for a hidden or unknown id.
        /// </summary>
        public int GetVisibleTabIndex(int TabId)
        {
            return GetVisibleTabs().FindIndex(delegate(Tab t) { return t.TabId == TabId; });
        }

        public List<Tab> GetVisibleTabs()
        {
            return _Tabs.FindAll(delegate(Tab t) { return t.Visible; });
        }

        public int GetTabIndex(int TabId)
        {
            return _Tabs.FindIndex(delegate(Tab t) { return t.TabId == TabId; });
        }

        /// <summary>
        /// The tab must already be in the list: an unknown id gives index -1, and the indexer then
        /// throws ArgumentOutOfRangeException. The stored entry is replaced by the given instance
        /// itself.
        /// </summary>
        public void UpdateTab(Tab tab)
        {
            _Tabs[GetTabIndex(tab.TabId)] = tab;
        }

        /// <summary>
        /// Tab does not override Equals, so only the very same instance is removed. A copy made by
        /// Tab.Clone is not found, and nothing changes.
        /// </summary>
        public void RemoveTab(Tab tab)
        {
            _Tabs.Remove(tab);
        }

        /// <summary>
        /// For an unknown id, GetTab returns null and nothing is removed.
        /// </summary>
        public void RemoveTab(int TabId)
        {
            _Tabs.Remove(GetTab(TabId));
        }

        /// <summary>
        /// Starting from -100, successive calls return 0, 1, 2; settings loaded with LastTabId 4
        /// return 5 next. The counter changes only in memory and is kept only when the object is
        /// written back.
        /// </summary>
        public int GetNextTabId()
        {
            if (_LastTabId < 0)
            {
                _LastTabId = 0;
                return _LastTabId;
            }
            else
            {
                _LastTabId++;
                return _LastTabId;
            }
        }

        /// <summary>
        /// Writes the given Theme and Skin onto the passed object, which changes the caller's
        /// instance. It then replaces the entry for that pair or appends a new one, so repeated
        /// calls for a pair never add a second entry.
        /// </summary>
        public void SetSkinOptions(string Theme, string Skin, SkinOptions SkinInfo)
        {
            SkinInfo.Theme = Theme;
            SkinInfo.Skin = Skin;

            int index = -1;
            index = _SkinsInfo.FindIndex(delegate(SkinOptions si) { return si.Theme == Theme && si.Skin == Skin; });
            if (index >= 0)
                _SkinsInfo[index] = SkinInfo;
            else
                _SkinsInfo.Add(SkinInfo);
        }

        /// <summary>
        /// Only the first entry for the pair is removed. With no match, the list is left unchanged.
        /// </summary>
        public void RemoveSkinOptions(string Theme, string Skin)
        {
            int index = -1;
            index = _SkinsInfo.FindIndex(delegate(SkinOptions si) { return si.Theme == Theme && si.Skin == Skin; });
            if (index >= 0)
                _SkinsInfo.RemoveAt(index);
        }

        /// <summary>
        /// Loads settings through a new DataAccess. A missing row or a failed load yields default
        /// settings rather than null.
        /// </summary>
        public static LiveTabs GetModule(int ModuleId)
        {
            DataAccess dal = new DataAccess();
            return dal.GetModule(ModuleId);
        }

    }
}
