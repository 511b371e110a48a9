// Stand-in for DalveTo.Anthem, a small AJAX callback library: a page calls a [Method] of a registered
// control from script (Anthem_InvokeControlMethod); the server runs the page as a postback, calls the
// method after Load, and answers with the new HTML of the panels marked for update and the scripts
// the method asked to run, which the script puts in place.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Web;
using System.Web.Script.Serialization;
using System.Web.UI;

namespace DalveTo.Anthem
{
    /// <summary>Marks a method of a control that script may call back.</summary>
    [AttributeUsage(AttributeTargets.Method)]
    public class MethodAttribute : Attribute { }

    /// <summary>A panel whose HTML is sent back after a callback when UpdateAfterCallBack is set.</summary>
    public class Panel : System.Web.UI.WebControls.Panel
    {
        public bool UpdateAfterCallBack { get; set; }

        protected override void OnLoad(EventArgs e)
        {
            Manager.Track(this);
            base.OnLoad(e);
        }

        /// <summary>Always writes a wrapper, so a hidden panel can be shown by a callback.</summary>
        public override void RenderControl(HtmlTextWriter writer)
        {
            writer.Write("<div id=\"" + Manager.WrapperId(this) + "\">");
            if (Visible) base.RenderControl(writer);
            writer.Write("</div>");
        }
    }

    /// <summary>A place holder whose HTML is sent back after every callback when AutoUpdateAfterCallBack is set.</summary>
    public class PlaceHolder : System.Web.UI.WebControls.PlaceHolder
    {
        public bool UpdateAfterCallBack { get; set; }
        public bool AutoUpdateAfterCallBack { get; set; }

        protected override void OnLoad(EventArgs e)
        {
            Manager.Track(this);
            base.OnLoad(e);
        }

        public override void RenderControl(HtmlTextWriter writer)
        {
            writer.Write("<span id=\"" + Manager.WrapperId(this) + "\">");
            if (Visible) base.RenderControl(writer);
            writer.Write("</span>");
        }
    }

    public class Manager
    {
        private const string Script =
            "function Anthem_InvokeControlMethod(id, method, args, callBack) {" +
            " var f = document.forms[0], d = [];" +
            " for (var i = 0; i < f.elements.length; i++) { var e = f.elements[i];" +
            "  if (!e.name || e.type == 'file' || e.type == 'submit' || e.type == 'button' || ((e.type == 'checkbox' || e.type == 'radio') && !e.checked)) continue;" +
            "  d.push(encodeURIComponent(e.name) + '=' + encodeURIComponent(e.value)); }" +
            " d.push('Anthem_CallBack=true', 'Anthem_CallBackID=' + encodeURIComponent(id), 'Anthem_CallBackMethod=' + encodeURIComponent(method));" +
            " for (var j = 0; j < args.length; j++) d.push('Anthem_CallBackArgument' + j + '=' + encodeURIComponent(args[j]));" +
            " var x = new XMLHttpRequest(); x.open('POST', f.action, true);" +
            " x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');" +
            " x.onreadystatechange = function () { if (x.readyState != 4) return; var r = JSON.parse(x.responseText);" +
            "  for (var c in r.controls) { var el = document.getElementById(c); if (el) el.outerHTML = r.controls[c]; }" +
            "  for (var s = 0; s < r.script.length; s++) eval(r.script[s]);" +
            "  if (callBack) callBack(r); };" +
            " x.send(d.join('&')); }";

        private static IDictionary Items { get { return HttpContext.Current.Items; } }

        /// <summary>True while the page runs for a callback.</summary>
        public static bool IsCallBack
        {
            get { return HttpContext.Current != null && HttpContext.Current.Request.Form["Anthem_CallBack"] == "true"; }
        }

        internal static string WrapperId(Control control)
        {
            return "Anthem_" + control.ClientID + "__";
        }

        internal static void Track(Control control)
        {
            List<Control> list = (List<Control>)Items["Anthem.Controls"];
            if (list == null) Items["Anthem.Controls"] = list = new List<Control>();
            list.Add(control);
        }

        /// <summary>Script the browser runs when the callback's answer arrives.</summary>
        public static void AddScriptForClientSideEval(string script)
        {
            List<string> list = (List<string>)Items["Anthem.Scripts"];
            if (list == null) Items["Anthem.Scripts"] = list = new List<string>();
            list.Add(script);
        }

        /// <summary>Makes the control's [Method]s callable: adds the script, or on its callback runs the method.</summary>
        public static void Register(Control control)
        {
            Page page = control.Page;
            if (!IsCallBack)
            {
                page.ClientScript.RegisterClientScriptBlock(typeof(Manager), "Anthem", Script, true);
                return;
            }
            if (page.Request.Form["Anthem_CallBackID"] != control.ClientID || Items["Anthem.Target"] != null) return;
            Items["Anthem.Target"] = control;
            page.LoadComplete += delegate { Invoke(control); };
            page.SetRenderMethodDelegate(RenderCallBack);
        }

        private static void Invoke(Control control)
        {
            HttpRequest request = HttpContext.Current.Request;
            try
            {
                MethodInfo method = control.GetType().GetMethod(request.Form["Anthem_CallBackMethod"], BindingFlags.Public | BindingFlags.Instance);
                if (method == null || method.GetCustomAttributes(typeof(MethodAttribute), true).Length == 0)
                    throw new MissingMethodException(control.GetType().Name, request.Form["Anthem_CallBackMethod"]);
                ParameterInfo[] parameters = method.GetParameters();
                object[] args = new object[parameters.Length];
                for (int i = 0; i < args.Length; i++)
                    args[i] = Convert.ChangeType(request.Form["Anthem_CallBackArgument" + i], parameters[i].ParameterType);
                Items["Anthem.Value"] = method.Invoke(control, args);
            }
            catch (Exception ex)
            {
                Items["Anthem.Error"] = (ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex).Message;
            }
        }

        /// <summary>Writes the answer in place of the page: the method's value or error, the updated HTML and the scripts.</summary>
        private static void RenderCallBack(HtmlTextWriter output, Control page)
        {
            Dictionary<string, string> controls = new Dictionary<string, string>();
            foreach (Control c in (List<Control>)Items["Anthem.Controls"] ?? new List<Control>())
            {
                Panel panel = c as Panel;
                PlaceHolder holder = c as PlaceHolder;
                if (!(panel != null && panel.UpdateAfterCallBack) && !(holder != null && (holder.UpdateAfterCallBack || holder.AutoUpdateAfterCallBack))) continue;
                StringWriter html = new StringWriter();
                c.RenderControl(new HtmlTextWriter(html));
                controls[WrapperId(c)] = html.ToString();
            }
            Dictionary<string, object> answer = new Dictionary<string, object>();
            answer["value"] = Items["Anthem.Value"];
            answer["error"] = Items["Anthem.Error"];
            answer["controls"] = controls;
            answer["script"] = (List<string>)Items["Anthem.Scripts"] ?? new List<string>();
            HttpContext.Current.Response.ContentType = "application/json";
            output.Write(new JavaScriptSerializer().Serialize(answer));
        }
    }
}
