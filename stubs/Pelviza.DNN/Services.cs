// Stand-in for the vendor's DNN services (assembly Pelviza.DNN, namespace Pelviza.DNN.Services): shortcuts
// to DNN's portal, modules and data configuration (NukeHelper), the token replacement of objects'
// properties in texts (AdvancedTokenReplace; the application's template processors fill a module's own tokens
// first), the page context (DnnContext) and the post-back filters
// (Filtering) that escape posted values.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.UI;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Definitions;
using DotNetNuke.Entities.Portals;

namespace Pelviza.DNN.Services
{
    public static class NukeHelper
    {
        public static PortalSettings PortalSettings { get { return PortalController.GetCurrentPortalSettings(); } }
        public static int PortalId { get { return PortalSettings.PortalId; } }
        public static string DnnConnectionString { get { return DotNetNuke.Common.Utilities.Config.GetConnectionString(); } }
        public static string DnnDatabaseOwner { get { return DotNetNuke.Common.Utilities.Config.GetDataBaseOwner(); } }
        public static string DnnObjectQualifier { get { return DotNetNuke.Common.Utilities.Config.GetObjectQualifer(); } }
        public static ModuleController ModuleController { get { return new ModuleController(); } }
        public static ModuleDefinitionController ModuleDefinitionController { get { return new ModuleDefinitionController(); } }

        /// <summary>The folder (on disk) of the desktop module a definition belongs to.</summary>
        public static string GetModuleDirectoryMapPath(int moduleDefId)
        {
            ModuleDefinitionInfo definition = ModuleDefinitionController.GetModuleDefinition(moduleDefId);
            DesktopModuleInfo desktopModule = definition == null ? null : new DesktopModuleController().GetDesktopModule(definition.DesktopModuleID);
            if (desktopModule == null) throw new ArgumentException("No desktop module for the definition " + moduleDefId);
            return Path.Combine(DotNetNuke.Common.Globals.ApplicationMapPath, "DesktopModules", desktopModule.FolderName);
        }

        /// <summary>The page a module is on (its first instance), or -1.</summary>
        public static int GetTabIdByModuleId(int moduleId)
        {
            ModuleInfo module = ModuleController.GetModule(moduleId, -1);
            return module == null ? -1 : module.TabID;
        }

        /// <summary>A server time shifted into the portal's time zone.</summary>
        public static DateTime GetAdjustedServerTime(DateTime time)
        {
            return time.AddMinutes(PortalSettings.TimeZoneOffset);
        }
    }

    /// <summary>
    /// Replaces [Object:Property] (and [Object:Property|format]) tokens: objects set by name with
    /// SetObjectReplace (a dictionary's keys count as properties), [Resx:Key] from the resource file,
    /// then DNN's own tokens (Portal, Tab, User, Module, DateTime).
    /// </summary>
    public class AdvancedTokenReplace
    {
        private static readonly Regex Token = new Regex(@"\[(\w+):(\w+)(?:\|([^\]]*))?\]");
        private readonly Dictionary<string, object> objects = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private string resourceFile;
        private ModuleInfo module;

        public AdvancedTokenReplace() { }

        public AdvancedTokenReplace(string resourceFile) { this.resourceFile = resourceFile; }

        public AdvancedTokenReplace(string resourceFile, object obj, string prefix) : this(resourceFile)
        {
            SetObjectReplace(obj, prefix);
        }

        public AdvancedTokenReplace(ModuleInfo module, string resourceFile) : this(resourceFile)
        {
            SetModule(module);
        }

        public void SetObjectReplace(object obj, string name)
        {
            objects[name] = obj;
        }

        public void SetModule(ModuleInfo module)
        {
            this.module = module;
        }

        public string ReplaceAllTokens(string source)
        {
            if (string.IsNullOrEmpty(source)) return source;
            if (module != null)
                foreach (Pelviza.DNN.Layout.ITemplateProcessor processor in TemplateProcessors) source = processor.ProcessTemplate(source, module.ModuleID);
            string result = Token.Replace(source, m =>
            {
                string name = m.Groups[1].Value, property = m.Groups[2].Value, format = m.Groups[3].Value;
                if (name.Equals("Resx", StringComparison.OrdinalIgnoreCase))
                {
                    string text = DotNetNuke.Services.Localization.Localization.GetString(property, resourceFile);
                    return text == "" ? m.Value : text;
                }
                object source2;
                if (!objects.TryGetValue(name, out source2) || source2 == null) return m.Value;
                object value;
                if (!TryGetValue(source2, property, out value)) return m.Value;
                IFormattable formattable = value as IFormattable;
                return formattable != null && format != "" ? formattable.ToString(format, CultureInfo.CurrentCulture) : Convert.ToString(value, CultureInfo.CurrentCulture);
            });
            DotNetNuke.Services.Tokens.TokenReplace dnn = new DotNetNuke.Services.Tokens.TokenReplace(DotNetNuke.Services.Tokens.Scope.DefaultSettings,
                CultureInfo.CurrentCulture.Name, PortalController.GetCurrentPortalSettings(), DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo(), module == null ? -1 : module.ModuleID);
            return dnn.ReplaceEnvironmentTokens(result);
        }

        private static List<Pelviza.DNN.Layout.ITemplateProcessor> templateProcessors;

        /// <summary>The template processors of the application (its classes that implement ITemplateProcessor), which fill a module's own tokens first.</summary>
        private static List<Pelviza.DNN.Layout.ITemplateProcessor> TemplateProcessors
        {
            get
            {
                if (templateProcessors != null) return templateProcessors;
                List<Pelviza.DNN.Layout.ITemplateProcessor> found = new List<Pelviza.DNN.Layout.ITemplateProcessor>();
                foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
                {
                    Type[] types;
                    try { types = a.GetTypes(); } catch (ReflectionTypeLoadException ex) { types = ex.Types; }
                    foreach (Type t in types)
                        if (t != null && t.IsClass && !t.IsAbstract && typeof(Pelviza.DNN.Layout.ITemplateProcessor).IsAssignableFrom(t) && t.GetConstructor(Type.EmptyTypes) != null)
                            found.Add((Pelviza.DNN.Layout.ITemplateProcessor)Activator.CreateInstance(t));
                }
                return templateProcessors = found;
            }
        }

        private static bool TryGetValue(object source, string property, out object value)
        {
            value = null;
            IDictionary dictionary = source as IDictionary;
            if (dictionary != null)
            {
                foreach (DictionaryEntry e in dictionary)
                    if (string.Equals(Convert.ToString(e.Key), property, StringComparison.OrdinalIgnoreCase)) { value = e.Value; return true; }
                return false;
            }
            PropertyInfo p = source.GetType().GetProperty(property, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (p == null || p.GetIndexParameters().Length > 0) return false;
            value = p.GetValue(source, null);
            return true;
        }

        /// <summary>Adds, for those who may edit the module, the list of the tokens the text may hold.</summary>
        public void InsertTokenHelp(Control control)
        {
            if (module == null || !ModuleController.CanEdit(module, DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo())) return;
            StringBuilder help = new StringBuilder("<div class=\"mwTokenHelp\">Tokens: ");
            List<string> names = new List<string>(objects.Keys);
            names.AddRange(new[] { "Portal", "Tab", "User", "Module", "DateTime" });
            foreach (string name in names) help.Append("&#91;" + HttpUtility.HtmlEncode(name) + ":Property&#93; ");
            control.Controls.Add(new LiteralControl(help.Append("</div>").ToString()));
        }
    }

    /// <summary>What the skin shows about the current page, for this request.</summary>
    public class DnnContext
    {
        private readonly PageMetaData metaData = new PageMetaData();

        public static DnnContext Current
        {
            get
            {
                HttpContext ctx = HttpContext.Current;
                DnnContext current = (DnnContext)ctx.Items[typeof(DnnContext).FullName];
                if (current == null) ctx.Items[typeof(DnnContext).FullName] = current = new DnnContext();
                return current;
            }
        }

        public PageMetaData MetaData { get { return metaData; } }
    }

    public class PageMetaData
    {
        public string Category { get; set; }
    }
}

namespace Pelviza.DNN.Services.Filtering
{
    /// <summary>A post-back filter: the transformations of its expression, applied to the posted values of the listed modules' controls.</summary>
    [Serializable]
    public class FilterInfo
    {
        public FilterInfo() { Name = ""; Expression = new FilterExpression(); Modules = new List<FilterModuleInfo>(); }

        public string Name { get; set; }
        [System.ComponentModel.Editor("Pelviza.DNN.UI.WebControls.EditControls.PropertyEditorEditControl, Pelviza.DNN", typeof(DotNetNuke.UI.WebControls.EditControl))]
        public FilterExpression Expression { get; set; }
        [System.ComponentModel.Editor("Pelviza.DNN.UI.WebControls.EditControls.ListEditControl, Pelviza.DNN", typeof(DotNetNuke.UI.WebControls.EditControl))]
        public List<FilterModuleInfo> Modules { get; set; }
    }

    /// <summary>Transformations applied in their order.</summary>
    [Serializable]
    public class FilterExpression
    {
        public FilterExpression() { TransformList = new List<TransformInfo>(); }
        [System.ComponentModel.Editor("Pelviza.DNN.UI.WebControls.EditControls.ListEditControl, Pelviza.DNN", typeof(DotNetNuke.UI.WebControls.EditControl))]
        public List<TransformInfo> TransformList { get; set; }
    }

    /// <summary>Replaces what matches a regular expression (Pattern) with Replacement.</summary>
    [Serializable]
    public class TransformInfo
    {
        public TransformInfo() { Pattern = ""; Replacement = ""; }
        public string Pattern { get; set; }
        public string Replacement { get; set; }
    }

    public class StringEscaper
    {
        private readonly FilterExpression expression;

        public StringEscaper(FilterExpression expression) { this.expression = expression; }

        public string EscapeString(string value)
        {
            foreach (TransformInfo transform in expression.TransformList)
                if (!string.IsNullOrEmpty(transform.Pattern)) value = Regex.Replace(value ?? "", transform.Pattern, transform.Replacement ?? "");
            return value;
        }
    }

    /// <summary>The module definition (by friendly name) a filter applies to, and its control keys.</summary>
    [Serializable]
    public class FilterModuleInfo
    {
        public FilterModuleInfo() { FriendlyName = ""; Keys = new List<FilterKeyInfo>(); }
        public string FriendlyName { get; set; }
        [System.ComponentModel.Editor("Pelviza.DNN.UI.WebControls.EditControls.ListEditControl, Pelviza.DNN", typeof(DotNetNuke.UI.WebControls.EditControl))]
        public List<FilterKeyInfo> Keys { get; set; }
    }

    /// <summary>A control key ("" for the view) and the controls whose posted values are filtered there.</summary>
    [Serializable]
    public class FilterKeyInfo
    {
        public FilterKeyInfo() { Key = ""; WebControls = new List<FilterControlInfo>(); }
        public string Key { get; set; }
        [System.ComponentModel.Editor("Pelviza.DNN.UI.WebControls.EditControls.ListEditControl, Pelviza.DNN", typeof(DotNetNuke.UI.WebControls.EditControl))]
        public List<FilterControlInfo> WebControls { get; set; }
    }

    /// <summary>A control of the page (by its id as FindControl takes it) and the property holding the posted value.</summary>
    [Serializable]
    public class FilterControlInfo
    {
        public FilterControlInfo() { ControlId = ""; PropertyName = "Text"; }
        public string ControlId { get; set; }
        public string PropertyName { get; set; }
    }

    /// <summary>Tokens of one's own, [Custom:Name], set into a token replacement.</summary>
    [Serializable]
    public class TokenSourceInfo
    {
        public TokenSourceInfo() { Tokens = new SerializableDictionary<string, string>(); }

        [System.ComponentModel.Editor("Pelviza.DNN.UI.WebControls.EditControls.DictionaryEditControl, Pelviza.DNN", typeof(DotNetNuke.UI.WebControls.EditControl))]
        public SerializableDictionary<string, string> Tokens { get; set; }

        public void SetTokens(AdvancedTokenReplace tokenReplace)
        {
            tokenReplace.SetObjectReplace(Tokens, "Custom");
        }
    }
}
