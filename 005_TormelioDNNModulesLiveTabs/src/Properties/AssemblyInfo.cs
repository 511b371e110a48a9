using System.Reflection;
using System.Web.UI;

[assembly: AssemblyTitle("Tormelio.DNN.Modules.LiveTabs")]
[assembly: AssemblyVersion("3.0.0.0")]

[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.JS.jquery.min.js", "text/javascript")]
[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.JS.ui.core.min.js", "text/javascript")]
[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.JS.ui.sortable.min.js", "text/javascript")]
[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.JS.effects.core.min.js", "text/javascript")]
[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.JS.effects.all.min.js", "text/javascript")]
[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.JS.ui.tabs.min.js", "text/javascript")]
[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.JS.cookie.min.js", "text/javascript")]
[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.JS.scrollto.min.js", "text/javascript")]
[assembly: WebResource("Tormelio.DNN.Modules.LiveTabs.Resources.Images.TormelioLogo.gif", "image/gif")]
