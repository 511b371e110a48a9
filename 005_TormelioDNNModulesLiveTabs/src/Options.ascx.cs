/*
 * Edits the stored LiveTabs settings for this module through checkboxes, text boxes and theme and
 * skin lists laid out in jQuery UI tabs. Each request reloads the settings through DataAccess,
 * binds them into the controls only on the first load, then registers the scripts and stylesheet.
 * Change handlers show or hide dependent fields and call SetTabIndex so the tab the user was
 * working in reopens after the postback. Themes come from the subfolders of the module's Themes
 * folder and skins from the .css files in the chosen theme. A skin's optional .xml file is
 * deserialized into SkinOptions and stored with the settings before bUpdate_Click validates,
 * writes and redirects.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web;
using System.Xml;
using System.Xml.Serialization;
using DotNetNuke;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Framework;
using DotNetNuke.UI.Skins;
using DotNetNuke.UI.Skins.Controls;
using DotNetNuke.UI.UserControls;

namespace Tormelio.DNN.Modules.LiveTabs
{
	public class Options : PortalModuleBase
	{		   
		#region"Controls"
		
		protected Label lTabLayout;
		protected Label lTabBehavior;
		protected Label lTabEffects;
		protected Label lTabTheming;
		protected Label lTabAnalytics;
		protected LabelControl lWidth;
		protected CheckBox cbSpecifyWidth;
		protected TextBox tbWidth;
		protected Label lWidthPixels;
		protected LabelControl lHeight;
		protected CheckBox cbSpecifyHeight;
		protected TextBox tbHeight;
		protected Label lHeightPixels;
		protected LabelControl lSortable;
		protected CheckBox cbSortable;
		protected LabelControl lSelectOnMouseover;
		protected CheckBox cbSelectOnMouseover;
		protected LabelControl lTabsPersistence;
		protected CheckBox cbTabsPersistence;
		protected LabelControl lRotateTabs;
		protected CheckBox cbRotateTabs;
		protected LabelControl lRotateTime;
		protected TextBox tbRotateTime;
		protected Label lRotateMilliseconds;
		protected LabelControl lHideTabs;
		protected CheckBox cbHideTabs;
		protected LabelControl lHideSingleTab;
		protected CheckBox cbHideSingleTab;
		protected LabelControl lFxFade;
		protected CheckBox cbFxFade;
		protected LabelControl lFxSlide;
		protected CheckBox cbFxSlide;
		protected LabelControl lFxCustom;
		protected CheckBox cbFxCustom;
		protected LabelControl lThemes;
		protected DropDownList ddlThemes;
		protected LabelControl lSkins;
		protected DropDownList ddlSkins;
		protected Image imgSkin;
		protected LabelControl lTrackClicks;
		protected CheckBox cbTrackClicks;
		protected LabelControl lEventCategory;
		protected TextBox tbTrackCategory;
		protected LabelControl lEventAction;
		protected TextBox tbTrackAction;
		protected LabelControl lEventLabel;
		protected TextBox tbTrackLabel;
		protected RadioButton rbTrackingCodeExists;
		protected RadioButton rbInsertTrackingCode;
		protected LabelControl lTrackingCode;
		protected TextBox tbTrackingCode;
		protected ImageButton ibUpdate;
		protected LinkButton bUpdate;
		protected ImageButton ibCanel;
		protected LinkButton cmdCancel;		

		#endregion"Controls"

		#region"Private Members"

		/// <summary>
		/// Settings loaded in Page_Load on every request. Handlers read it, and
		/// ddlSkins_SelectedIndexChanged changes its skin options in memory only; saving uses a
		/// fresh copy.
		/// </summary>
		private LiveTabs livetabs;
		/// <summary>
		/// Folder under DesktopModules from which theme paths, preview images and the stylesheet
		/// URL are built.
		/// </summary>
		private string DesktopModuleFolderName = "LiveTabs";
 
		#endregion "Private Members"

		#region ControlMethods
		/// <summary>
		/// Registers jQuery core only when the platform does not supply it. The version has its
		/// dots removed and is compared as a number: "1.4.2" gives 142, so the platform copy is
		/// requested, while "1.3.2" gives 132 and the embedded copy is used. A hosted script also
		/// skips the embedded copy. If parsing or the request throws, the flag stays true and the
		/// embedded file is registered.
		/// </summary>
		private void LinkJSCSS()
		{
			bool IncludejQueryCore = true;
			string jQueryVersion = jQuery.Version;
			try
			{
				if (jQuery.UseHostedScript)
				{
					IncludejQueryCore = false;
				}
				else if (Convert.ToInt32(jQueryVersion.Replace(".", "")) >= 142)
				{
					jQuery.RequestRegistration();
					IncludejQueryCore = false;
				}
			}
			catch { }

			if (IncludejQueryCore)
			{
				ScriptManager.RegisterClientScriptBlock(
							this,
							this.GetType(),
							"JQueryCore",
							"<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS." + "jquery.min.js") + "\" type=\"text/javascript\"></script>",
							false);
			}

			// UI core, effects and tabs are registered after jQuery core and in dependency order,
			// each loaded from a resource embedded in the LiveTabs assembly under a fixed key.
			ScriptManager.RegisterClientScriptBlock(
					this,
					this.GetType(),
					"JQueryUICore",
					"<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS." + "ui.core.min.js") + "\" type=\"text/javascript\"></script>",
					false);

			ScriptManager.RegisterClientScriptBlock(
					this,
					this.GetType(),
					"JQueryEffectsCore",
					"<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS." + "effects.core.min.js") + "\" type=\"text/javascript\"></script>",
					false);

			ScriptManager.RegisterClientScriptBlock(
					this,
					this.GetType(),
					"JQueryUITabs",
					"<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS." + "ui.tabs.min.js") + "\" type=\"text/javascript\"></script>",
					false);

			// Always links the Default theme's Default.css, whatever theme is selected.
			Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "LiveTabsTheme", "<link rel=\"stylesheet\" href=\"" + Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/Themes/Default/Default.css") + "\" type=\"text/css\" />");
		}
		#endregion

		#region"ControlEvents"
		/// <summary>
		/// Load runs before postback change and click events, so every handler sees freshly loaded
		/// settings. Binding happens only on the first request so values the user posted are not
		/// overwritten. Scripts are registered on every request because registrations do not carry
		/// over between postbacks.
		/// </summary>
		protected void Page_Load(System.Object sender, System.EventArgs e)
		{
			livetabs = GetModule();
			if (!IsPostBack)
				Bind();

			LinkJSCSS();
			InitializeJS();
		}

		#region"Private"
		/// <summary>
		/// After each checkbox is set, its change handler is called directly so the dependent
		/// fields' visibility matches the stored values. The tracking radio buttons are set after
		/// cbTrackClicks_CheckedChanged and checked again at the end, so their final state follows
		/// the stored TrackingCode.
		/// </summary>
		private void Bind()
		{				
			cbSortable.Checked = livetabs.Sortable;
			cbSelectOnMouseover.Checked = livetabs.SelectOnMouseover;
			cbTabsPersistence.Checked = livetabs.Persistence;
			cbRotateTabs.Checked = livetabs.Rotate;
			cbRotateTabs_CheckedChanged(this, null);
			cbHideTabs.Checked = livetabs.HideTabs;
			cbHideTabs_CheckedChanged(this, null);
			cbHideSingleTab.Checked = livetabs.HideSingleTab;
			tbRotateTime.Text = livetabs.RotateTime.ToString();
			cbFxSlide.Checked = livetabs.FxSlide;
			cbFxFade.Checked = livetabs.FxFade;
			cbFxCustom.Checked = livetabs.FxCustom;
			cbTrackClicks.Checked = livetabs.TrackClicks;
			cbTrackClicks_CheckedChanged(this, null);
			tbTrackCategory.Text = livetabs.TrackCategory;
			tbTrackAction.Text = livetabs.TrackAction;
			tbTrackLabel.Text = livetabs.TrackLabel;
			tbTrackingCode.Text = livetabs.TrackingCode;
			if (!string.IsNullOrEmpty(livetabs.TrackingCode))
				rbInsertTrackingCode.Checked = true;
			else
				rbTrackingCodeExists.Checked = true;
			rbInsertTrackingCode_CheckedChanged(this, null);

			// -1 means no fixed size; any other value, including 0, ticks the box and shows the
			// value.
			if (livetabs.Height > -1)
			{
				cbSpecifyHeight.Checked = true;
				cbSpecifyHeight_CheckedChanged(this, null);
				tbHeight.Text = livetabs.Height.ToString();
			}
			else
				cbSpecifyHeight.Checked = false;
			
			if (livetabs.Width > -1)
			{
				cbSpecifyWidth.Checked = true;
				cbSpecifyWidth_CheckedChanged(this, null);
				tbWidth.Text = livetabs.Width.ToString();
			}
			else
				cbSpecifyWidth.Checked = false;

			// Themes are bound first because the skin list is read from the selected theme's
			// folder path held in its Value.
			BindThemes(livetabs.Theme);
			BindSkins(ddlThemes.SelectedItem.Value, livetabs.Skin);
		}

		/// <summary>
		/// Each theme subfolder becomes an item whose text is its full path with the Themes folder
		/// path removed and whose value is the full path.
		/// </summary>
		private void BindThemes()
		{
			string ThemeFolderPath = Request.MapPath(Page.ResolveUrl("DesktopModules/" + DesktopModuleFolderName + "/Themes/"));
			string[] Themes = Directory.GetDirectories(ThemeFolderPath);
			ddlThemes.Items.Clear();
			foreach (string Theme in Themes)
			{
				ddlThemes.Items.Add(new ListItem(Theme.Replace(ThemeFolderPath, ""), Theme));
			}
		}
		/// <summary>
		/// Fills the list only when it is empty. If no item's text matches the stored theme, the
		/// current selection is left unchanged.
		/// </summary>
		private void BindThemes(string Theme)
		{
			if (ddlThemes.Items.Count == 0)
				BindThemes();
			if (ddlThemes.Items.FindByText(Theme) != null)
			{
				ddlThemes.ClearSelection();
				ddlThemes.Items.FindByText(Theme).Selected = true;
			}
		}
		/// <summary>
		/// Each .css file becomes an item whose value is its full path and whose text is the file
		/// name with the folder and ".css" removed, so "...\Themes\Default\Blue.css" shows as
		/// "Blue". The change handler is then called to refresh the preview and skin info for the
		/// first item.
		/// </summary>
		private void BindSkins(string ThemePath)
		{
			ddlSkins.Items.Clear();
			string[] Skins = Directory.GetFiles(ThemePath, "*.css");
			foreach (string skin in Skins)
			{
				ddlSkins.Items.Add(new ListItem(skin.Replace(ThemePath + Path.DirectorySeparatorChar, "").Replace(".css", ""), skin));
			}
			ddlSkins_SelectedIndexChanged(this, null);
		}
		/// <summary>
		/// Keeps an already filled list. When the stored skin is found it is selected and the
		/// preview refreshed; otherwise the selection from BindSkins stays.
		/// </summary>
		private void BindSkins(string ThemePath, string Skin)
		{
			if (ddlSkins.Items.Count == 0)
				BindSkins(ThemePath);
			if (ddlSkins.Items.FindByText(Skin) != null)
			{
				ddlSkins.ClearSelection();
				ddlSkins.Items.FindByText(Skin).Selected = true;
				ddlSkins_SelectedIndexChanged(this, null);
			}
		}
		/// <summary>
		/// Shows the skin's message, if it has one, as a yellow warning above the module.
		/// </summary>
		private void BindSkinInfo()
		{
			if (!string.IsNullOrEmpty(livetabs.SkinInfo.Message))
			{
				Skin.AddModuleMessage(this, livetabs.SkinInfo.Message, ModuleMessage.ModuleMessageType.YellowWarning);
			}
		}

		#endregion"Private"

		#endregion"ControlEvents"

		#region"Events"
		/// <summary>
		/// Checks run in order and stop at the first failure, showing an error and, for rotate time
		/// and tracking fields, reopening the tab that holds the field. int.Parse throws for text
		/// that is not a number and for values outside the int range, and both are caught. Width
		/// and height are checked only when their boxes are ticked.
		/// </summary>
		protected void bUpdate_Click(System.Object sender, System.EventArgs e)
		{
			try
			{
				int.Parse(tbRotateTime.Text.Trim());
			}
			catch
			{
				Skin.AddModuleMessage(this, "Rotate Time must be a valid number. Note: Time is in milliseconds.", ModuleMessage.ModuleMessageType.RedError);
				SetTabIndex(1);
				return;
			}
			try
			{
				if (cbSpecifyWidth.Checked)
					int.Parse(tbWidth.Text.Trim());
			}
			catch
			{
				Skin.AddModuleMessage(this, "Width must be a valid number.", ModuleMessage.ModuleMessageType.RedError);
				return;
			}
			try
			{
				if (cbSpecifyHeight.Checked)
					int.Parse(tbHeight.Text);
			}
			catch
			{
				Skin.AddModuleMessage(this, "Height must be a valid number.", ModuleMessage.ModuleMessageType.RedError);
				return;
			}
			if (rbInsertTrackingCode.Checked && tbTrackingCode.Text == "")
			{
				Skin.AddModuleMessage(this, "Please provide Google Tracking Code...", ModuleMessage.ModuleMessageType.RedError);
				SetTabIndex(4);
				return;
			}
			else if (cbTrackClicks.Checked && tbTrackCategory.Text == "")
			{
				Skin.AddModuleMessage(this, "Event Tracking Category is required...", ModuleMessage.ModuleMessageType.RedError);
				SetTabIndex(4);
				return;
			}
			else if (cbTrackClicks.Checked && tbTrackAction.Text == "")
			{
				Skin.AddModuleMessage(this, "Event Tracking Action is required...", ModuleMessage.ModuleMessageType.RedError);
				SetTabIndex(4);
				return;
			}
			else if (cbTrackClicks.Checked && tbTrackLabel.Text == "")
			{
				Skin.AddModuleMessage(this, "Event Tracking Label is required...", ModuleMessage.ModuleMessageType.RedError);
				SetTabIndex(4);
				return;
			}


			{
				// Settings are reloaded from the store rather than taken from the livetabs field,
				// then every field is overwritten from the controls. Rotate time is saved even
				// when rotation is off.
				LiveTabs ModuleSettings = GetModule();
				ModuleSettings.Sortable = cbSortable.Checked;
				ModuleSettings.SelectOnMouseover = cbSelectOnMouseover.Checked;
				ModuleSettings.Persistence = cbTabsPersistence.Checked;
				ModuleSettings.Rotate = cbRotateTabs.Checked;
				ModuleSettings.HideTabs = cbHideTabs.Checked;
				ModuleSettings.HideSingleTab = cbHideSingleTab.Checked;
				ModuleSettings.RotateTime = int.Parse(tbRotateTime.Text.Trim());
				ModuleSettings.FxSlide = cbFxSlide.Checked;
				ModuleSettings.FxFade = cbFxFade.Checked;
				ModuleSettings.FxCustom = cbFxCustom.Checked;
				ModuleSettings.Theme = ddlThemes.SelectedItem.Text;
				ModuleSettings.Skin = ddlSkins.SelectedItem.Text;
				ModuleSettings.TrackClicks = cbTrackClicks.Checked;
				ModuleSettings.TrackCategory = tbTrackCategory.Text.Trim();
				ModuleSettings.TrackAction = tbTrackAction.Text.Trim();
				ModuleSettings.TrackLabel = tbTrackLabel.Text.Trim();
				// Null means the page already has its own tracking code, so none is inserted.
				if (rbInsertTrackingCode.Checked)
					ModuleSettings.TrackingCode = tbTrackingCode.Text.Trim();
				else
					ModuleSettings.TrackingCode = null;
				if (cbSpecifyWidth.Checked)
					ModuleSettings.Width = int.Parse(tbWidth.Text.Trim());
				else
					ModuleSettings.Width = -1;
				if (cbSpecifyHeight.Checked)
					ModuleSettings.Height = int.Parse(tbHeight.Text.Trim());
				else
					ModuleSettings.Height = -1;
				// Attaches the selected skin's options from its .xml file before the settings are
				// written.
				UpdateSkinInfo(ref ModuleSettings);
				WriteModule(ModuleSettings);
				// Passing false lets the request finish without ending the response at once.
				Response.Redirect(Globals.NavigateURL(TabId), false);
			}

		}

		/// <summary>
		/// Looks for &lt;Themes&gt;/&lt;Theme&gt;/&lt;Skin&gt;.xml next to the skin's stylesheet.
		/// If found, it is deserialized into SkinOptions and stored under this theme and skin; if
		/// not, options for that pair are removed. Any error while reading or deserializing is
		/// swallowed, leaving the options unchanged.
		/// </summary>
		private void UpdateSkinInfo(ref LiveTabs livetabs)
		{
			livetabs.Theme = ddlThemes.SelectedItem.Text;
			livetabs.Skin = ddlSkins.SelectedItem.Text;
			try
			{
				string SkinFilePath = Request.MapPath(Page.ResolveUrl("DesktopModules/" + DesktopModuleFolderName + "/Themes/" + livetabs.Theme + "/" + livetabs.Skin));
				if (File.Exists(SkinFilePath + ".xml"))
				{
					string Xml = null;
					using (StreamReader SRXml = File.OpenText(SkinFilePath + ".xml"))
					{
						Xml = SRXml.ReadToEnd();
					}
					XmlSerializer s = new XmlSerializer(new SkinOptions().GetType());
					StringReader reader = new StringReader(Xml);

					object DeserializedSkinOptions = s.Deserialize(reader);
					livetabs.SetSkinOptions(livetabs.Theme, livetabs.Skin, (SkinOptions)DeserializedSkinOptions);
				}
				else
				{
					livetabs.RemoveSkinOptions(livetabs.Theme, livetabs.Skin);
				}
			}
			catch { }
		}
		/// <summary>
		/// Each call creates a new DataAccess and reads the settings stored for this ModuleId.
		/// </summary>
		private LiveTabs GetModule()
		{			
			DataAccess da = new DataAccess();
			return da.GetModule(ModuleId);
		}
		private void WriteModule(LiveTabs livetabs)
		{
			DataAccess da = new DataAccess();
			da.WriteModule(ModuleId, livetabs);			
		}
		/// <summary>
		/// Turns #LiveTabsAdminWrapper into jQuery UI tabs once the DOM is ready; the key includes
		/// ModuleId.
		/// </summary>
		private void InitializeJS()
		{
			ScriptManager.RegisterStartupScript(
							this,
							this.GetType(),
							"LiveTabsInit" + ModuleId.ToString(),
							"<script> jQuery(document).ready(function() {jQuery('#LiveTabsAdminWrapper').tabs()});</script>",
							false);
		}
		/// <summary>
		/// Index is the zero-based tab passed to jQuery UI's 'select'. Callers use 1 for rotation
		/// and hiding options, 3 for theme and skin, and 4 for tracking.
		/// </summary>
		private void SetTabIndex(int Index)
		{
			ScriptManager.RegisterStartupScript(
							this,
							this.GetType(),
							"LiveTabsSelect",
							"<script> jQuery('#LiveTabsAdminWrapper').tabs('select'," + Index + "); </script>",
							false);
		}

		/// <summary>
		/// Returns to the current page without saving anything.
		/// </summary>
		protected void cmdCancel_Click(System.Object sender, System.EventArgs e)
		{
			Response.Redirect(Globals.NavigateURL(), true);
		}
		/// <summary>
		/// Both image buttons reuse the link buttons' handlers.
		/// </summary>
		protected void ibCanel_Click(object sender, ImageClickEventArgs e)
		{
			cmdCancel_Click(this, null);
		}
		protected void ibUpdate_Click(object sender, ImageClickEventArgs e)
		{
			bUpdate_Click(this, null);
		}
		/// <summary>
		/// A preview image is a .jpg with the same name as the skin stylesheet. Its existence is
		/// checked on disk through the mapped path, but it is shown through the resolved URL. Skin
		/// info is then refreshed on the in-memory settings, so the warning matches the chosen skin
		/// before anything is saved.
		/// </summary>
		protected void ddlSkins_SelectedIndexChanged(object sender, EventArgs e)
		{
			string SkinPreview = Request.MapPath(Page.ResolveUrl("DesktopModules/" + DesktopModuleFolderName + "/Themes/" + ddlThemes.SelectedItem.Text + "/" + ddlSkins.SelectedItem.Text));
			if (File.Exists(SkinPreview + ".jpg"))
			{
				imgSkin.ImageUrl = Page.ResolveUrl("DesktopModules/" + DesktopModuleFolderName + "/Themes/" + ddlThemes.SelectedItem.Text + "/" + ddlSkins.SelectedItem.Text + ".jpg");
				imgSkin.Visible = true;
			}
			else
			{
				imgSkin.Visible = false;
			}
			UpdateSkinInfo(ref livetabs);
			BindSkinInfo();
			SetTabIndex(3);
		}
		protected void cbTrackClicks_CheckedChanged(object sender, EventArgs e)
		{
			AllowTracking(cbTrackClicks.Checked);
			SetTabIndex(4);
		}

		/// <summary>
		/// On enabling, the radio choice is reset from the stored tracking code, so an unsaved
		/// choice is discarded, and the code box visibility is recomputed. Disabling hides every
		/// tracking field, including the code box.
		/// </summary>
		private void AllowTracking(bool Allow)
		{
			if (Allow)
			{
				lEventCategory.Visible = true;
				lEventAction.Visible = true;
				lEventLabel.Visible = true;
				tbTrackCategory.Visible = true;
				tbTrackAction.Visible = true;
				tbTrackLabel.Visible = true;
				rbTrackingCodeExists.Visible = true;
				rbInsertTrackingCode.Visible = true;
				if (string.IsNullOrEmpty(livetabs.TrackingCode))
					rbInsertTrackingCode.Checked = false;
				else
					rbInsertTrackingCode.Checked = true;
				rbInsertTrackingCode_CheckedChanged(this, null);
			}
			else
			{
				lEventCategory.Visible = false;
				lEventAction.Visible = false;
				lEventLabel.Visible = false;
				tbTrackCategory.Visible = false;
				tbTrackAction.Visible = false;
				tbTrackLabel.Visible = false;
				rbTrackingCodeExists.Visible = false;
				rbInsertTrackingCode.Visible = false;
				lTrackingCode.Visible = false;
				tbTrackingCode.Visible = false;
			}
		}
		protected void rbTrackingCodeExists_CheckedChanged(object sender, EventArgs e)
		{
			if (rbTrackingCodeExists.Checked)
			{
				lTrackingCode.Visible = false;
				tbTrackingCode.Visible = false;
			}
			else
			{
				lTrackingCode.Visible = true;
				tbTrackingCode.Visible = true;
			}
			SetTabIndex(4);
		}
		/// <summary>
		/// The code box shows only when both this radio button and click tracking are on.
		/// </summary>
		protected void rbInsertTrackingCode_CheckedChanged(object sender, EventArgs e)
		{
			if (rbInsertTrackingCode.Checked && cbTrackClicks.Checked)
			{
				lTrackingCode.Visible = true;
				tbTrackingCode.Visible = true;
			}
			else
			{
				lTrackingCode.Visible = false;
				tbTrackingCode.Visible = false;
			}
			SetTabIndex(4);
		}

		protected void cbRotateTabs_CheckedChanged(object sender, EventArgs e)
		{
			if (cbRotateTabs.Checked)
			{
				lRotateTime.Visible = true;
				tbRotateTime.Visible = true;
				lRotateMilliseconds.Visible = true;
			}
			else
			{
				lRotateTime.Visible = false;
				tbRotateTime.Visible = false;
				lRotateMilliseconds.Visible = false;
			}
			SetTabIndex(1);
		}
		/// <summary>
		/// Rebinds skins from the new theme's folder path, which also refreshes the preview and
		/// skin info through BindSkins.
		/// </summary>
		protected void ddlThemes_SelectedIndexChanged(object sender, EventArgs e)
		{
			BindSkins(ddlThemes.SelectedItem.Value);
			SetTabIndex(3);
		}
		/// <summary>
		/// Shows or hides the width box and its pixels label; bUpdate_Click saves -1 while it is
		/// unticked.
		/// </summary>
		protected void cbSpecifyWidth_CheckedChanged(object sender, EventArgs e)
		{
			if (cbSpecifyWidth.Checked)
			{
				tbWidth.Visible = true;
				lWidthPixels.Visible = true;
			}
			else
			{
				tbWidth.Visible = false;
				lWidthPixels.Visible = false;
			}
		}

		protected void cbSpecifyHeight_CheckedChanged(object sender, EventArgs e)
		{
			if (cbSpecifyHeight.Checked)
			{
				tbHeight.Visible = true;
				lHeightPixels.Visible = true;
			}
			else
			{
				tbHeight.Visible = false;
				lHeightPixels.Visible = false;
			}
		}

		/// <summary>
		/// The single-tab option matters only when hiding tabs is on, so it shows only then.
		/// </summary>
		protected void cbHideTabs_CheckedChanged(object sender, EventArgs e)
		{
			if (cbHideTabs.Checked)
			{
				lHideSingleTab.Visible = true;
				cbHideSingleTab.Visible = true;
			}
			else
			{
				lHideSingleTab.Visible = false;
				cbHideSingleTab.Visible = false;
			}
			SetTabIndex(1);
		}
		#endregion"Events"
	}
}
