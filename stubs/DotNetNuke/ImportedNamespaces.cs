// Stand-in for DNN namespaces that part 006 imports without using a type from them
// (DotNetNuke.UI.Utilities, DotNetNuke.UI.Modules, DotNetNuke.UI.WebControls,
// DotNetNuke.Security.Permissions): one small DNN type each, so the imports resolve.
namespace DotNetNuke.UI.Utilities
{
    public class DNNClientAPI
    {
        public enum MinMaxPersistanceType { None, Page, Cookie, Personalization }
    }
}

namespace DotNetNuke.UI.Modules
{
    /// <summary>A control of a module: the host gives it its module.</summary>
    public interface IModuleControl
    {
        string LocalResourceFile { get; set; }
    }
}

namespace DotNetNuke.UI.WebControls
{
    public enum EditorDisplayMode { Div, Table }
}

namespace DotNetNuke.Security.Permissions
{
    public enum PermissionType { View, Edit }
}
