using System;
using System.Web.UI.HtmlControls;

namespace DalveTo.MiveVio
{
	/// <summary>
	/// A help icon beside a field: a click shows or hides its help text (xsToggleHelp in
	/// JavaScripts/xshelp.js).
	/// </summary>
	public class XSHelp : System.Web.UI.UserControl
	{
		protected HtmlImage imgHelp;
		protected HtmlGenericControl spnHelp;

		private string _sHelpText = "";
		private string _sImagePath = "";

		public string HelpText
		{
			get { return _sHelpText; }
			set { _sHelpText = value; }
		}

		public string ImagePath
		{
			get { return _sImagePath; }
			set { _sImagePath = value; }
		}

		protected override void OnPreRender(EventArgs e)
		{
			imgHelp.Src = ImagePath;
			imgHelp.Alt = "?";
			imgHelp.Attributes["onclick"] = "xsToggleHelp('" + spnHelp.ClientID + "');";
			spnHelp.InnerText = HelpText;
			base.OnPreRender(e);
		}
	}
}
