// Stand-in for the vendor's property editors (assembly Pelviza.DNN) that part 002's settings name by type
// string: a list of objects (each edited by a nested property editor, with add and remove), one nested
// object, a dictionary (a row per entry and an empty row to add one; key and value editors as the
// property's KeyEditor and ValueEditor attributes name them) and a selector (a drop-down of the entities
// a SelectorControl gives); and the selector of the portal's aliases.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using DotNetNuke.Entities.Portals;
using DotNetNuke.UI.WebControls;
using Pelviza.ComponentModel;

namespace Pelviza.DNN.UI.WebControls.EditControls
{
    /// <summary>An editor made of child controls, which take the posted values themselves.</summary>
    public abstract class CompositeEditControl : EditControl, INamingContainer
    {
        public override bool LoadPostData(string postDataKey, NameValueCollection postCollection) { return false; }

        /// <summary>Builds the children again from the value (after an item is added or removed).</summary>
        protected void Rebuild()
        {
            Controls.Clear();
            ChildControlsCreated = false;
            OnValueChanged(new PropertyEditorEventArgs(Name, Value, Value));
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.Write("<div class=\"pvEditor\" id=\"" + ClientID + "\">");
            RenderChildren(writer);
            writer.Write("</div>");
        }
    }

    /// <summary>A list: each item in a nested property editor with a Remove button, and an Add button.</summary>
    public class ListEditControl : CompositeEditControl
    {
        protected override void CreateChildControls()
        {
            IList list = Value as IList;
            if (list == null) return;
            for (int i = 0; i < list.Count; i++)
            {
                Controls.Add(new LiteralControl("<div class=\"pvListItem\">"));
                PropertyEditorControl item = new PropertyEditorControl { ID = "item" + i, DataSource = list[i], LocalResourceFile = LocalResourceFile };
                Controls.Add(item);
                item.DataBind();
                LinkButton remove = new LinkButton { ID = "remove" + i, Text = "Remove", CommandArgument = i.ToString(), CausesValidation = false };
                remove.Command += (sender, e) => { list.RemoveAt(int.Parse((string)e.CommandArgument)); Rebuild(); };
                Controls.Add(remove);
                Controls.Add(new LiteralControl("</div>"));
            }
            LinkButton add = new LinkButton { ID = "add", Text = "Add", CausesValidation = false };
            add.Click += (sender, e) => { list.Add(Activator.CreateInstance(list.GetType().GetGenericArguments()[0])); Rebuild(); };
            Controls.Add(add);
        }
    }

    /// <summary>An object's properties in a nested property editor.</summary>
    public class PropertyEditorEditControl : CompositeEditControl
    {
        protected override void CreateChildControls()
        {
            if (Value == null) return;
            PropertyEditorControl editor = new PropertyEditorControl { ID = "properties", DataSource = Value, LocalResourceFile = LocalResourceFile };
            Controls.Add(editor);
            editor.DataBind();
        }
    }

    /// <summary>A text field for one key or value of a dictionary.</summary>
    public class TextEditControl : EditControl
    {
    }

    /// <summary>
    /// A dictionary: a row (key, value) per entry and an empty row that adds one; a row whose key is
    /// emptied is removed. The keys and values are edited by the editors the property's KeyEditor and
    /// ValueEditor attributes name (given the attributes their providers give), else by text fields.
    /// </summary>
    public class DictionaryEditControl : CompositeEditControl
    {
        private readonly List<EditControl[]> rows = new List<EditControl[]>();

        private EditControl CreateEditor(string id, object value, string editorTypeName, Type attributesProviderType)
        {
            EditControl editor = editorTypeName == null ? new TextEditControl() : (EditControl)Pelviza.Services.ReflectionHelper.CreateObject(editorTypeName);
            editor.ID = id;
            editor.Value = value;
            editor.LocalResourceFile = LocalResourceFile;
            if (attributesProviderType != null)
                editor.CustomAttributes = new List<Attribute>(((IAttributesProvider)Activator.CreateInstance(attributesProviderType, true)).GetAttributes()).ToArray();
            editor.ValueChanged += (sender, e) => Update();
            return editor;
        }

        protected override void CreateChildControls()
        {
            IDictionary dictionary = Value as IDictionary;
            if (dictionary == null) return;
            KeyEditorAttribute keyEditor = null;
            ValueEditorAttribute valueEditor = null;
            foreach (object attribute in CustomAttributes ?? new object[0])
            {
                if (attribute is KeyEditorAttribute) keyEditor = (KeyEditorAttribute)attribute;
                if (attribute is ValueEditorAttribute) valueEditor = (ValueEditorAttribute)attribute;
            }
            List<object[]> entries = new List<object[]>();
            foreach (DictionaryEntry entry in dictionary) entries.Add(new[] { entry.Key, entry.Value });
            entries.Add(new object[] { null, null });
            rows.Clear();
            for (int i = 0; i < entries.Count; i++)
            {
                EditControl key = CreateEditor("key" + i, entries[i][0], keyEditor == null ? null : keyEditor.EditorTypeName, keyEditor == null ? null : keyEditor.AttributesProviderType);
                EditControl value = CreateEditor("value" + i, entries[i][1], valueEditor == null ? null : valueEditor.EditorTypeName, valueEditor == null ? null : valueEditor.AttributesProviderType);
                rows.Add(new[] { key, value });
                Controls.Add(new LiteralControl("<div class=\"pvDictionaryItem\">"));
                Controls.Add(key);
                Controls.Add(new LiteralControl(" = "));
                Controls.Add(value);
                Controls.Add(new LiteralControl("</div>"));
            }
        }

        /// <summary>The dictionary again from its rows, as posted.</summary>
        private void Update()
        {
            IDictionary dictionary = (IDictionary)Value;
            Type[] types = dictionary.GetType().GetGenericArguments();
            dictionary.Clear();
            foreach (EditControl[] row in rows)
            {
                string key = Convert.ToString(row[0].Value);
                if (key == "") continue;
                string value = Convert.ToString(row[1].Value);
                dictionary[Convert.ChangeType(key, types[0])] = types[1] == typeof(string) || value != "" ? Convert.ChangeType(value, types[1]) : Activator.CreateInstance(types[1]);
            }
            OnValueChanged(new PropertyEditorEventArgs(Name, Value, Value));
        }
    }

    /// <summary>One value chosen in a selector: the SelectorControl its Selector attribute names, showing and storing the attribute's fields.</summary>
    public class SelectorEditControl : CompositeEditControl
    {
        private ListControl list;

        protected override void CreateChildControls()
        {
            SelectorAttribute selector = null;
            foreach (object attribute in CustomAttributes ?? new object[0]) if (attribute is SelectorAttribute) selector = (SelectorAttribute)attribute;
            list = selector == null ? new DropDownList() : (ListControl)Pelviza.Services.ReflectionHelper.CreateObject(selector.SelectorTypeName);
            list.ID = "selector";
            Controls.Add(list);
            if (selector != null)
            {
                list.DataTextField = selector.DataTextField;
                list.DataValueField = selector.DataValueField;
                list.DataBind();
                if (selector.IncludeNone) list.Items.Insert(0, new ListItem("", ""));
            }
            if (list.Items.FindByValue(StringValue) == null) list.Items.Insert(0, new ListItem(StringValue, StringValue));
            list.SelectedValue = StringValue;
        }

        public override bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            EnsureChildControls();
            string posted = postCollection[list.UniqueID];
            if (posted == null || posted == StringValue) return false;
            OldValue = Value;
            Value = posted;
            return true;
        }
    }
}

namespace Pelviza.DNN.UI.WebControls
{
    /// <summary>The aliases of the current portal.</summary>
    public class PortalAliasSelector : Pelviza.Web.UI.WebControls.SelectorControl<PortalAliasInfo>
    {
        public override IList<PortalAliasInfo> GetEntities()
        {
            return new List<PortalAliasInfo> { PortalController.GetCurrentPortalSettings().PortalAlias };
        }
    }
}
