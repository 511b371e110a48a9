// Stand-in for the vendor's base framework (assembly Pelviza), as far as part 002 calls it: a dictionary
// that goes through XmlSerializer, reflection helpers (create a type by name, list its properties, deep
// copy an object), component-model attributes that describe settings editors, the filter scope operator
// and the generic selector control.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Web.UI.WebControls;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Pelviza
{
    /// <summary>A Dictionary that XmlSerializer can write and read: one item element per entry, holding key and value.</summary>
    [Serializable]
    [XmlRoot("dictionary")]
    public class SerializableDictionary<TKey, TValue> : Dictionary<TKey, TValue>, IXmlSerializable
    {
        public SerializableDictionary() { }
        protected SerializableDictionary(SerializationInfo info, StreamingContext context) : base(info, context) { }

        public XmlSchema GetSchema() { return null; }

        public void ReadXml(XmlReader reader)
        {
            XmlSerializer keys = new XmlSerializer(typeof(TKey)), values = new XmlSerializer(typeof(TValue));
            bool empty = reader.IsEmptyElement;
            reader.Read();
            if (empty) return;
            while (reader.NodeType != XmlNodeType.EndElement)
            {
                if (reader.NodeType != XmlNodeType.Element) { reader.Read(); continue; }
                reader.ReadStartElement("item");
                reader.ReadStartElement("key");
                TKey key = (TKey)keys.Deserialize(reader);
                reader.ReadEndElement();
                reader.ReadStartElement("value");
                TValue value = (TValue)values.Deserialize(reader);
                reader.ReadEndElement();
                reader.ReadEndElement();
                this[key] = value;
                reader.MoveToContent();
            }
            reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter writer)
        {
            XmlSerializer keys = new XmlSerializer(typeof(TKey)), values = new XmlSerializer(typeof(TValue));
            foreach (KeyValuePair<TKey, TValue> entry in this)
            {
                writer.WriteStartElement("item");
                writer.WriteStartElement("key");
                keys.Serialize(writer, entry.Key);
                writer.WriteEndElement();
                writer.WriteStartElement("value");
                values.Serialize(writer, entry.Value);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
        }
    }
}

namespace Pelviza.Services
{
    public static class ReflectionHelper
    {
        /// <summary>A type by its name ("Namespace.Type" or "Namespace.Type, Assembly"), looked up in the application's assemblies.</summary>
        public static Type GetType(string typeName)
        {
            Type type = Type.GetType(typeName, false, true);
            if (type == null && System.Web.Hosting.HostingEnvironment.IsHosted)
                type = System.Web.Compilation.BuildManager.GetType(typeName.Split(',')[0].Trim(), false, true);
            if (type == null)
                foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
                    if ((type = a.GetType(typeName.Split(',')[0].Trim(), false, true)) != null) break;
            if (type == null) throw new TypeLoadException("Type not found: " + typeName);
            return type;
        }

        public static object CreateObject(string typeName)
        {
            return Activator.CreateInstance(GetType(typeName));
        }

        /// <summary>The public instance properties of a type by name.</summary>
        public static Dictionary<string, PropertyInfo> GetPropertiesDictionary(Type type)
        {
            Dictionary<string, PropertyInfo> result = new Dictionary<string, PropertyInfo>(StringComparer.OrdinalIgnoreCase);
            foreach (PropertyInfo p in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
                if (p.GetIndexParameters().Length == 0 && !result.ContainsKey(p.Name)) result[p.Name] = p;
            return result;
        }

        /// <summary>A deep copy, made by writing the object with XmlSerializer and reading it back.</summary>
        public static object CloneObject(object source)
        {
            if (source == null) return null;
            XmlSerializer serializer = new XmlSerializer(source.GetType());
            using (MemoryStream ms = new MemoryStream())
            {
                serializer.Serialize(ms, source);
                ms.Position = 0;
                return serializer.Deserialize(ms);
            }
        }
    }
}

namespace Pelviza.ComponentModel
{
    public enum IconName { Users }

    public enum IconOptions { Normal }

    /// <summary>Marks an enum value that an editor shows as a button with an icon.</summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public class ActionButtonAttribute : Attribute
    {
        public ActionButtonAttribute(IconName iconName, IconOptions iconOptions) { IconName = iconName; IconOptions = iconOptions; }
        public IconName IconName { get; private set; }
        public IconOptions IconOptions { get; private set; }
    }

    /// <summary>Gives the attributes an editor is created with.</summary>
    public interface IAttributesProvider
    {
        IEnumerable<Attribute> GetAttributes();
    }

    /// <summary>The editor of a dictionary's keys: its type name, and the provider of its attributes.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class KeyEditorAttribute : Attribute
    {
        public KeyEditorAttribute(string editorTypeName, Type attributesProviderType) { EditorTypeName = editorTypeName; AttributesProviderType = attributesProviderType; }
        public string EditorTypeName { get; private set; }
        public Type AttributesProviderType { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Property)]
    public class ValueEditorAttribute : Attribute
    {
        public ValueEditorAttribute(string editorTypeName, Type attributesProviderType) { EditorTypeName = editorTypeName; AttributesProviderType = attributesProviderType; }
        public string EditorTypeName { get; private set; }
        public Type AttributesProviderType { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Property)]
    public class OrientationAttribute : Attribute
    {
        public OrientationAttribute(Orientation orientation) { Orientation = orientation; }
        public Orientation Orientation { get; private set; }
    }

    /// <summary>A selector control (by type name) and the fields it shows and stores.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Class, AllowMultiple = true)]
    public class SelectorAttribute : Attribute
    {
        public SelectorAttribute(string selectorTypeName, string dataTextField, string dataValueField, bool includeNone)
        {
            SelectorTypeName = selectorTypeName; DataTextField = dataTextField; DataValueField = dataValueField; IncludeNone = includeNone;
        }
        public string SelectorTypeName { get; private set; }
        public string DataTextField { get; private set; }
        public string DataValueField { get; private set; }
        public bool IncludeNone { get; private set; }
    }
}

namespace Pelviza.Business.Filters
{
    /// <summary>How several filter values combine: all must match.</summary>
    public enum ScopeOperator { All }
}

namespace Pelviza.Web.UI.WebControls
{
    /// <summary>A drop-down list of the entities a subclass gives (GetEntities), bound on DataBind.</summary>
    public abstract class SelectorControl<T> : DropDownList
    {
        public abstract IList<T> GetEntities();

        protected override void OnDataBinding(EventArgs e)
        {
            DataSource = GetEntities();
            base.OnDataBinding(e);
        }
    }
}
