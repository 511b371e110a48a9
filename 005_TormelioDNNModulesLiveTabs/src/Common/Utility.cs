/*
 * Shows a message in a browser alert by registering a script block: one overload works on a Page,
 * and the other works on any control through ScriptManager, which also registers it during
 * partial-page postbacks.
 */
using System.Web;
using System.Web.UI;

namespace Tormelio.DNN.Modules.LiveTabs.Common
{
    public class Utility
    {
        public static void AlertMsg(Page Page, string msg)
        {
            // JavaScriptStringEncode escapes quotes and line breaks so the message stays inside
            // the string literal.
            string strScript = "<script language=\"Javascript\"> alert (\"" + HttpUtility.JavaScriptStringEncode(msg) + "\") </script>";
            Page.ClientScript.RegisterClientScriptBlock(Page.GetType(), "skinalert", strScript);
        }

        public static void AlertMsg(Control control, string msg)
        {
            string strScript = "<script language=\"Javascript\"> alert (\"" + HttpUtility.JavaScriptStringEncode(msg) + "\") </script>";
            System.Web.UI.ScriptManager.RegisterClientScriptBlock(control,control.GetType(), "skinalert", strScript, false);
        }
    }
}
