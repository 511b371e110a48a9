// Stand-in for the rest of the vendor's DNN framework (assembly Pelviza.DNN) that part 002 calls: objects
// kept XML-serialized in DNN's module, portal or host settings (SettingsController), the trial check
// (TrialController), the module and user-control bases, form helpers, the content metadata, the
// template processor contract and a drop-down property editor.
using System;
using System.Collections;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml.Serialization;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;

namespace Pelviza.DNN.Settings
{
    public enum SettingsScope { ModuleSettings, PortalSettings, HostSettings }

    /// <summary>
    /// Keeps an object as XML in one DNN setting: a module's (id: module id), a portal's (id: portal id)
    /// or the host's (id not used). The setting is named by the key parts given, else by the type.
    /// A missing or unreadable setting gives a new object.
    /// </summary>
    public static class SettingsController
    {
        private static string SettingName(Type type, string[] keys)
        {
            if (keys != null && keys.Length > 0) return string.Join(".", keys);
            if (!type.IsGenericType) return type.Name;
            string name = type.Name.Substring(0, type.Name.IndexOf('`'));
            foreach (Type argument in type.GetGenericArguments()) name += "." + argument.Name;
            return name;
        }

        public static T GetModuleSettings<T>(SettingsScope scope, int id) where T : new()
        {
            return GetModuleSettings<T>(scope, id, null, false);
        }

        /// <summary>The object; for module settings the settings already read (moduleSettings) are used when they hold it.</summary>
        public static T GetModuleSettings<T>(SettingsScope scope, int id, Hashtable moduleSettings, bool useCache, params string[] keys) where T : new()
        {
            string name = SettingName(typeof(T), keys);
            string xml = null;
            switch (scope)
            {
                case SettingsScope.ModuleSettings:
                    if (moduleSettings != null && moduleSettings.ContainsKey(name)) xml = Convert.ToString(moduleSettings[name]);
                    else xml = Convert.ToString(new ModuleController().GetModuleSettings(id)[name]);
                    break;
                case SettingsScope.PortalSettings:
                    System.Collections.Generic.Dictionary<string, string> portal = PortalController.GetPortalSettingsDictionary(id);
                    if (portal.ContainsKey(name)) xml = portal[name];
                    break;
                default:
                    xml = DotNetNuke.Entities.Host.HostSettings.GetHostSetting(name);
                    break;
            }
            if (string.IsNullOrEmpty(xml)) return new T();
            try
            {
                using (StringReader reader = new StringReader(xml)) return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
            catch (Exception ex)
            {
                DotNetNuke.Services.Exceptions.Exceptions.LogException(new InvalidOperationException("The setting " + name + " could not be read", ex));
                return new T();
            }
        }

        public static void SetModuleSettings<T>(SettingsScope scope, int id, T value)
        {
            SetModuleSettings<T>(scope, id, value, false);
        }

        public static void SetModuleSettings<T>(SettingsScope scope, int id, T value, bool updateCache, params string[] keys)
        {
            string name = SettingName(typeof(T), keys);
            StringWriter xml = new StringWriter();
            new XmlSerializer(typeof(T)).Serialize(xml, value);
            switch (scope)
            {
                case SettingsScope.ModuleSettings: new ModuleController().UpdateModuleSetting(id, name, xml.ToString()); break;
                case SettingsScope.PortalSettings: PortalController.UpdatePortalSetting(id, name, xml.ToString()); break;
                default: new DotNetNuke.Entities.Host.HostSettingsController().UpdateHostSetting(name, xml.ToString()); break;
            }
        }
    }
}

namespace Pelviza.DNN.Security.Trial
{
    public enum TrialLimitation { Functionalities }

    /// <summary>What a module's trial is: whether it is one, the module's name, what it limits once over, and its days.</summary>
    public class TrialConfigInfo
    {
        public TrialConfigInfo(bool isTrial, string moduleName, TrialLimitation limitation, string encryptionKey, int duration)
        {
            IsTrial = isTrial; ModuleName = moduleName; Limitation = limitation; EncryptionKey = encryptionKey; Duration = duration;
        }

        public bool IsTrial { get; private set; }
        public string ModuleName { get; private set; }
        public TrialLimitation Limitation { get; private set; }
        public string EncryptionKey { get; private set; }
        public int Duration { get; private set; }
    }

    public interface ITrialProvider
    {
        TrialConfigInfo GetTrialConfigInfo();
    }

    /// <summary>
    /// Applies a module's trial: a trial starts on first use (kept as a host setting) and runs its
    /// days; then views and edit screens show that it has ended and the limited functions are off.
    /// A module that is no trial is not limited. No key unlocks an ended trial.
    /// </summary>
    public class TrialController
    {
        private readonly TrialConfigInfo config;

        private TrialController(TrialConfigInfo config) { this.config = config; }

        public static TrialController Instance(ITrialProvider provider)
        {
            return new TrialController(provider.GetTrialConfigInfo());
        }

        private DateTime TrialStart
        {
            get
            {
                string key = config.ModuleName + ".TrialStart";
                string value = DotNetNuke.Entities.Host.HostSettings.GetHostSetting(key);
                DateTime start;
                if (value != null && DateTime.TryParse(value, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.RoundtripKind, out start)) return start;
                start = DateTime.Now;
                new DotNetNuke.Entities.Host.HostSettingsController().UpdateHostSetting(key, start.ToString("o"));
                return start;
            }
        }

        public bool IsExpired
        {
            get { return config.IsTrial && (DateTime.Now - TrialStart).TotalDays > config.Duration; }
        }

        private void Warn(Control control)
        {
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(control, "The trial of " + config.ModuleName + " has ended.", DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.YellowWarning);
        }

        public void LimitView(Control control)
        {
            if (IsExpired) Warn(control);
        }

        public void LimitEdit(Control control)
        {
            if (IsExpired) Warn(control);
        }

        /// <summary>True when the trial has ended and limits the module's functions: the caller turns them off.</summary>
        public bool LimitModule(Control control)
        {
            return IsExpired && config.Limitation == TrialLimitation.Functionalities;
        }
    }
}

namespace Pelviza.DNN.UI
{
    public static class FormHelper
    {
        /// <summary>Fills a list with an enum's values: value the name, text from the resource file (Enum.Name), one item per value.</summary>
        public static void BindEnumListControl<TEnum>(ListControl list, string resourceFile)
        {
            list.Items.Clear();
            System.Collections.Generic.List<object> seen = new System.Collections.Generic.List<object>();
            foreach (string name in Enum.GetNames(typeof(TEnum)))
            {
                object value = Enum.Parse(typeof(TEnum), name);
                if (seen.Contains(value)) continue;
                seen.Add(value);
                string text = DotNetNuke.Services.Localization.Localization.GetString(typeof(TEnum).Name + "." + name, resourceFile);
                list.Items.Add(new ListItem(text == "" ? name : text, name));
            }
        }

        /// <summary>The module control a control is part of.</summary>
        public static PortalModuleBase GetParentModuleBase(Control control)
        {
            Control c = control == null ? null : control.Parent;
            while (c != null && !(c is PortalModuleBase)) c = c.Parent;
            return (PortalModuleBase)c;
        }

        /// <summary>The shared resources of the module folder a control's markup is in.</summary>
        internal static string SharedResourceFile(TemplateControl control)
        {
            string dir = control.TemplateSourceDirectory ?? "";
            int i = dir.IndexOf("/DesktopModules/", StringComparison.OrdinalIgnoreCase);
            if (i >= 0)
            {
                int end = dir.IndexOf('/', i + "/DesktopModules/".Length);
                if (end > 0) dir = dir.Substring(0, end);
            }
            return dir + "/App_LocalResources/SharedResources.resx";
        }
    }
}

namespace Pelviza.DNN.UI.Controls
{
    /// <summary>Base of the vendor's module controls: install check, admin and permission tests, shared resources.</summary>
    public class PelvizaPortalModuleBase : PortalModuleBase
    {
        private string myFileName;

        protected virtual void CheckInstall() { }

        public bool IsAdmin
        {
            get { UserInfo user = UserInfo; return user.IsSuperUser || user.IsInRole(PortalSettings.AdministratorRoleName ?? "Administrators"); }
        }

        public bool HasModulePermission(string permissionKey)
        {
            return DotNetNuke.Security.Permissions.ModulePermissionController.HasModulePermission(ModuleConfiguration.ModulePermissions, permissionKey);
        }

        public string SharedResourceFile { get { return Pelviza.DNN.UI.FormHelper.SharedResourceFile(this); } }

        /// <summary>The file name the control's own resources are named after.</summary>
        public string MyFileName
        {
            get { return myFileName ?? Path.GetFileName(AppRelativeVirtualPath ?? ""); }
            set { myFileName = value; LocalResourceFile = TemplateSourceDirectory + "/App_LocalResources/" + value; }
        }
    }

    /// <summary>Base of the vendor's child controls: the module they are in, their resources, portal and user.</summary>
    public class PelvizaUserControlBase : UserControl
    {
        private string myFileName;

        public PortalModuleBase ParentModuleBase { get { return Pelviza.DNN.UI.FormHelper.GetParentModuleBase(this); } }
        public int ModuleId { get { return ParentModuleBase == null ? -1 : ParentModuleBase.ModuleId; } }
        public PortalSettings PortalSettings { get { return PortalController.GetCurrentPortalSettings(); } }
        public UserInfo UserInfo { get { return UserController.GetCurrentUserInfo(); } }
        public int UserId { get { return UserInfo.UserID; } }
        public string SharedResourceFile { get { return Pelviza.DNN.UI.FormHelper.SharedResourceFile(this); } }

        public string MyFileName
        {
            get { return myFileName ?? Path.GetFileName(AppRelativeVirtualPath ?? ""); }
            set { myFileName = value; }
        }

        public string LocalResourceFile { get { return TemplateSourceDirectory + "/App_LocalResources/" + MyFileName; } }

        public string HtmlDecode(string text) { return HttpUtility.HtmlDecode(text); }
    }
}

namespace Pelviza.DNN.Entities
{
    /// <summary>What a content says about itself to the page: title, description and keywords.</summary>
    [Serializable]
    public class MetaDataInfo
    {
        public MetaDataInfo() { Title = ""; Description = ""; KeyWords = ""; }

        public string Title { get; set; }
        public string Description { get; set; }
        public string KeyWords { get; set; }
    }
}

namespace Pelviza.DNN.Layout
{
    /// <summary>Fills the tokens of a module's template (input) for the module mid.</summary>
    public interface ITemplateProcessor
    {
        string ProcessTemplate(string input, int mid);
    }
}

namespace Pelviza.DNN.UI.WebControls.Editors.DNNControls
{
    /// <summary>A property editor shown as a drop-down list; subclasses fill or adjust its items.</summary>
    public class CommentedDropDownEditControl : DotNetNuke.UI.WebControls.EditControl
    {
        private readonly ListItemCollection items = new ListItemCollection();

        public CommentedDropDownEditControl() { }

        public CommentedDropDownEditControl(int commandId) { CommandId = commandId; }

        public int CommandId { get; private set; }
        public ListItemCollection Items { get { return items; } }

        protected virtual void FillListItems(ListItemCollection lstItems) { }

        protected override void Render(HtmlTextWriter writer)
        {
            FillListItems(items);
            writer.Write("<select name=\"" + UniqueID + "\" id=\"" + ClientID + "\">");
            foreach (ListItem item in items)
                writer.Write("<option value=\"" + HttpUtility.HtmlAttributeEncode(item.Value) + "\"" + (item.Value == StringValue ? " selected=\"selected\"" : "") + ">" + HttpUtility.HtmlEncode(item.Text) + "</option>");
            writer.Write("</select>");
        }
    }
}
