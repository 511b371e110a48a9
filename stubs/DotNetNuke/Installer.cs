// Stand-in for DNN's installer: on start it creates the host's tables and seed data, then installs
// every part whose manifest (DesktopModules/*/*.dnn) is not yet registered: runs its SQL scripts,
// registers its desktop module, definitions, controls and permissions, calls IUpgradeable, and adds one page per
// module definition holding an instance of it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Web;
using System.Web.Compilation;
using System.Xml;
using DotNetNuke.Data;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Tabs;

namespace DotNetNuke.Services.Installer
{
    public static class Installer
    {
        private static readonly object Lock = new object();

        public static void InstallAll()
        {
            lock (Lock)
            {
                string root = DotNetNuke.Common.Globals.ApplicationMapPath;
                string errors = DataProvider.Instance().ExecuteScript(File.ReadAllText(Path.Combine(root, "Install/DotNetNuke.sql")));
                if (errors != "") throw new InvalidOperationException("The host's tables could not be made: " + errors);
                if (Db.Scalar("SELECT COUNT(*) FROM {q}Portals").ToString() == "0")
                    DataProvider.Instance().ExecuteScript(File.ReadAllText(Path.Combine(root, "Install/Seed.sql")).Replace("{HostGuid}", Guid.NewGuid().ToString()).Replace("{PortalGuid}", Guid.NewGuid().ToString()));
                string modules = Path.Combine(root, "DesktopModules");
                if (!Directory.Exists(modules)) return;
                List<string> manifests = new List<string>();
                // Only loose .dnn manifests one folder below DesktopModules are read, each time
                // the application starts. DNN's installer takes zipped packages dropped into its
                // install folders.
                foreach (string dir in Directory.GetDirectories(modules)) manifests.AddRange(Directory.GetFiles(dir, "*.dnn"));
                manifests.Sort(StringComparer.Ordinal);
                foreach (string manifest in manifests) Install(manifest);
            }
        }

        private static string Text(XmlNode node, string path)
        {
            XmlNode n = node.SelectSingleNode(path);
            return n == null ? "" : n.InnerText.Trim();
        }

        /// <summary>Installs the modules of one manifest that are not registered yet.</summary>
        public static void Install(string manifestPath)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(manifestPath);
            string root = DotNetNuke.Common.Globals.ApplicationMapPath;
            foreach (XmlElement package in doc.SelectNodes("/dotnetnuke/packages/package"))
            {
                XmlNode desktop = package.SelectSingleNode("components/component[@type='Module']/desktopModule");
                if (desktop == null) continue;
                string moduleName = Text(desktop, "moduleName");
                // A module already registered under this name is skipped whatever its version.
                // DNN's installer would upgrade it when the package carries a newer version.
                if (Db.Scalar("SELECT COUNT(*) FROM {q}DesktopModules WHERE ModuleName = ?", moduleName).ToString() != "0") continue;
                string version = package.GetAttribute("version");

                foreach (XmlElement scripts in package.SelectNodes("components/component[@type='Script']/scripts"))
                {
                    string basePath = Text(scripts, "basePath").Replace('\\', '/');
                    foreach (XmlElement script in scripts.SelectNodes("script[@type='Install']"))
                    {
                        string file = Path.Combine(root, basePath, Text(script, "name"));
                        string errors = DataProvider.Instance().ExecuteScript(File.ReadAllText(file));
                        if (errors != "") Console.Error.WriteLine("Script " + file + ": " + errors);
                    }
                }

                string controller = Text(desktop, "businessControllerClass");
                int desktopModuleId = Db.Insert("INSERT INTO {q}DesktopModules (ModuleName, FolderName, FriendlyName, Description, Version, BusinessControllerClass) VALUES (?, ?, ?, ?, ?, ?)",
                    moduleName, Text(desktop, "foldername"), Text(package, "friendlyName"), Text(package, "description"), version, controller);

                List<KeyValuePair<int, string>> definitions = new List<KeyValuePair<int, string>>();
                foreach (XmlElement definition in desktop.SelectNodes("moduleDefinitions/moduleDefinition"))
                {
                    string friendlyName = Text(definition, "friendlyName");
                    int moduleDefId = Db.Insert("INSERT INTO {q}ModuleDefinitions (DesktopModuleID, FriendlyName) VALUES (?, ?)", desktopModuleId, friendlyName);
                    foreach (XmlElement control in definition.SelectNodes("moduleControls/moduleControl"))
                    {
                        Db.Execute("INSERT INTO {q}ModuleControls (ModuleDefID, ControlKey, ControlTitle, ControlSrc, ControlType, SupportsPartialRendering) VALUES (?, ?, ?, ?, ?, ?)",
                            moduleDefId, Text(control, "controlKey"), Text(control, "controlTitle"), Text(control, "controlSrc"),
                            (int)(DotNetNuke.Security.SecurityAccessLevel)Enum.Parse(typeof(DotNetNuke.Security.SecurityAccessLevel), Text(control, "controlType")),
                            Text(control, "supportsPartialRendering").ToLowerInvariant() == "true");
                    }
                    foreach (XmlElement permission in definition.SelectNodes("permissions/permission"))
                        Db.Execute("INSERT INTO {q}Permission (PermissionCode, ModuleDefID, PermissionKey, PermissionName) VALUES (?, ?, ?, ?)",
                            permission.GetAttribute("code"), moduleDefId, permission.GetAttribute("key"), permission.GetAttribute("name"));
                    definitions.Add(new KeyValuePair<int, string>(moduleDefId, friendlyName));
                }

                if (controller != "")
                {
                    IUpgradeable upgradeable = Activator.CreateInstance(BuildManager.GetType(controller, true, true)) as IUpgradeable;
                    if (upgradeable != null) upgradeable.UpgradeModule(version);
                }

                TabController tabs = new TabController();
                ModuleController mc = new ModuleController();
                // A new page holding one instance is added for each definition. DNN's installer
                // only registers the module and adds no page for it.
                foreach (KeyValuePair<int, string> definition in definitions)
                {
                    int order = Convert.ToInt32(Db.Scalar("SELECT IFNULL(MAX(TabOrder), 0) + 1 FROM {q}Tabs WHERE PortalID = 0"));
                    int tabId = tabs.AddTab(new TabInfo { PortalID = 0, TabName = definition.Value, TabOrder = order });
                    mc.AddModule(new ModuleInfo { PortalID = 0, TabID = tabId, ModuleDefID = definition.Key, ModuleTitle = definition.Value, PaneName = "ContentPane", ModuleOrder = 1 });
                }
            }
        }
    }
}
