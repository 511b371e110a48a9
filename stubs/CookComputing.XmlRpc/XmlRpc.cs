// Stand-in for XML-RPC.NET (CookComputing.XmlRpc): an XML-RPC endpoint as an HTTP handler. The service
// reads the posted <methodCall>, finds the method whose XmlRpcMethod attribute (on the class or on an
// interface it implements) names the call, converts the parameters (int, boolean, string, double,
// dateTime.iso8601, base64, struct by member name, array), calls it and writes the <methodResponse>,
// or a <fault> with the code and text of an XmlRpcFaultException.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Text;
using System.Web;
using System.Xml;

namespace CookComputing.XmlRpc
{
    [AttributeUsage(AttributeTargets.Method)]
    public class XmlRpcMethodAttribute : Attribute
    {
        public XmlRpcMethodAttribute() { }
        public XmlRpcMethodAttribute(string method) { Method = method; }
        public string Method { get; set; }
        public string Description { get; set; }
    }

    [AttributeUsage(AttributeTargets.Parameter)]
    public class XmlRpcParameterAttribute : Attribute
    {
        public string Description { get; set; }
    }

    public class XmlRpcFaultException : ApplicationException
    {
        public XmlRpcFaultException(int faultCode, string faultString) : base(faultString)
        {
            FaultCode = faultCode;
            FaultString = faultString;
        }

        public int FaultCode { get; private set; }
        public string FaultString { get; private set; }
    }

    public abstract class XmlRpcService : IHttpHandler
    {
        public HttpContext Context { get; private set; }

        public bool IsReusable { get { return false; } }

        public void ProcessRequest(HttpContext context)
        {
            Context = context;
            context.Response.ContentType = "text/xml";
            if (context.Request.HttpMethod != "POST")
            {
                // A GET gets only a bare HTML list of the method names in this stub, whereas
                // XML-RPC.NET answers a GET with a documentation page that also shows each
                // method's signature and description.
                StringBuilder list = new StringBuilder("<html><body><h2>XML-RPC methods</h2><ul>");
                foreach (string name in Methods().Keys) list.Append("<li>" + HttpUtility.HtmlEncode(name) + "</li>");
                context.Response.ContentType = "text/html";
                context.Response.Write(list.Append("</ul></body></html>").ToString());
                return;
            }
            string response;
            try
            {
                XmlDocument call = new XmlDocument();
                call.Load(context.Request.InputStream);
                string methodName = call.SelectSingleNode("/methodCall/methodName").InnerText.Trim();
                MethodInfo method;
                if (!Methods().TryGetValue(methodName, out method)) throw new XmlRpcFaultException(-32601, "Unsupported method: " + methodName);
                ParameterInfo[] parameters = method.GetParameters();
                XmlNodeList values = call.SelectNodes("/methodCall/params/param/value");
                if (values.Count != parameters.Length) throw new XmlRpcFaultException(-32602, "Wrong number of parameters: " + values.Count + " for " + parameters.Length);
                object[] args = new object[parameters.Length];
                for (int i = 0; i < args.Length; i++) args[i] = Parse((XmlElement)values[i], parameters[i].ParameterType);
                object result;
                try { result = method.Invoke(this, args); }
                catch (TargetInvocationException ex) { throw ex.InnerException; }
                response = "<methodResponse><params><param>" + Write(result, method.ReturnType) + "</param></params></methodResponse>";
            }
            catch (XmlRpcFaultException ex)
            {
                response = Fault(ex.FaultCode, ex.FaultString);
            }
            catch (Exception ex)
            {
                response = Fault(0, ex.Message);
            }
            context.Response.Write("<?xml version=\"1.0\"?>\n" + response);
        }

        private static string Fault(int code, string text)
        {
            return "<methodResponse><fault><value><struct><member><name>faultCode</name><value><int>" + code + "</int></value></member>" +
                "<member><name>faultString</name><value><string>" + SecurityElementEscape(text) + "</string></value></member></struct></value></fault></methodResponse>";
        }

        /// <summary>The methods by their XML-RPC names, from the attributes on the class and on its interfaces.</summary>
        private Dictionary<string, MethodInfo> Methods()
        {
            Dictionary<string, MethodInfo> methods = new Dictionary<string, MethodInfo>();
            Type type = GetType();
            foreach (MethodInfo m in type.GetMethods(BindingFlags.Public | BindingFlags.Instance))
                foreach (XmlRpcMethodAttribute a in m.GetCustomAttributes(typeof(XmlRpcMethodAttribute), true)) methods[a.Method ?? m.Name] = m;
            foreach (Type itf in type.GetInterfaces())
            {
                InterfaceMapping map = type.GetInterfaceMap(itf);
                for (int i = 0; i < map.InterfaceMethods.Length; i++)
                    foreach (XmlRpcMethodAttribute a in map.InterfaceMethods[i].GetCustomAttributes(typeof(XmlRpcMethodAttribute), true))
                        methods[a.Method ?? map.InterfaceMethods[i].Name] = map.TargetMethods[i];
            }
            return methods;
        }

        private static object Parse(XmlElement value, Type type)
        {
            XmlElement typed = null;
            foreach (XmlNode n in value.ChildNodes) if (n is XmlElement) { typed = (XmlElement)n; break; }
            string kind = typed == null ? "string" : typed.Name;
            string text = typed == null ? value.InnerText : typed.InnerText;
            object parsed;
            switch (kind)
            {
                case "i4":
                case "int": parsed = int.Parse(text.Trim(), CultureInfo.InvariantCulture); break;
                case "boolean": parsed = text.Trim() == "1"; break;
                case "double": parsed = double.Parse(text.Trim(), CultureInfo.InvariantCulture); break;
                case "dateTime.iso8601": parsed = DateTime.ParseExact(text.Trim(), new[] { "yyyyMMdd'T'HH':'mm':'ss", "yyyyMMdd'T'HH':'mm':'ss'Z'", "yyyy-MM-dd'T'HH':'mm':'ss", "yyyy-MM-dd'T'HH':'mm':'ss'Z'" }, CultureInfo.InvariantCulture, DateTimeStyles.None); break;
                case "base64": parsed = Convert.FromBase64String(text.Trim()); break;
                case "array":
                    {
                        Type element = type.IsArray ? type.GetElementType() : typeof(object);
                        XmlNodeList items = typed.SelectNodes("data/value");
                        Array array = Array.CreateInstance(element, items.Count);
                        for (int i = 0; i < items.Count; i++) array.SetValue(Parse((XmlElement)items[i], element), i);
                        return array;
                    }
                case "struct":
                    {
                        if (type == typeof(object)) type = typeof(Hashtable);
                        object obj = Activator.CreateInstance(type);
                        foreach (XmlElement member in typed.SelectNodes("member"))
                        {
                            string name = member.SelectSingleNode("name").InnerText.Trim();
                            XmlElement v = (XmlElement)member.SelectSingleNode("value");
                            if (obj is Hashtable) { ((Hashtable)obj)[name] = Parse(v, typeof(object)); continue; }
                            FieldInfo f = type.GetField(name, BindingFlags.Public | BindingFlags.Instance);
                            if (f != null) f.SetValue(obj, Parse(v, f.FieldType));
                            else
                            {
                                PropertyInfo p = type.GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
                                if (p != null && p.CanWrite) p.SetValue(obj, Parse(v, p.PropertyType), null);
                            }
                        }
                        return obj;
                    }
                default: parsed = text; break;
            }
            if (type == typeof(object) || type.IsInstanceOfType(parsed)) return parsed;
            if (type == typeof(string)) return Convert.ToString(parsed, CultureInfo.InvariantCulture);
            return Convert.ChangeType(parsed, type, CultureInfo.InvariantCulture);
        }

        private static string Write(object value, Type type)
        {
            if (value == null)
                return type.IsArray ? "<value><array><data></data></array></value>" : "<value><string></string></value>";
            if (value is string) return "<value><string>" + SecurityElementEscape((string)value) + "</string></value>";
            if (value is int || value is short || value is byte) return "<value><int>" + Convert.ToString(value, CultureInfo.InvariantCulture) + "</int></value>";
            if (value is bool) return "<value><boolean>" + ((bool)value ? "1" : "0") + "</boolean></value>";
            if (value is double || value is float || value is decimal) return "<value><double>" + Convert.ToString(value, CultureInfo.InvariantCulture) + "</double></value>";
            if (value is DateTime) return "<value><dateTime.iso8601>" + ((DateTime)value).ToString("yyyyMMdd'T'HH':'mm':'ss", CultureInfo.InvariantCulture) + "</dateTime.iso8601></value>";
            if (value is byte[]) return "<value><base64>" + Convert.ToBase64String((byte[])value) + "</base64></value>";
            if (value is Array)
            {
                StringBuilder a = new StringBuilder("<value><array><data>");
                foreach (object item in (Array)value) a.Append(Write(item, value.GetType().GetElementType()));
                return a.Append("</data></array></value>").ToString();
            }
            StringBuilder s = new StringBuilder("<value><struct>");
            if (value is IDictionary)
                foreach (DictionaryEntry e in (IDictionary)value)
                    s.Append("<member><name>" + SecurityElementEscape(e.Key.ToString()) + "</name>" + Write(e.Value, typeof(object)) + "</member>");
            else
                foreach (FieldInfo f in value.GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
                {
                    object v = f.GetValue(value);
                    if (v != null) s.Append("<member><name>" + f.Name + "</name>" + Write(v, f.FieldType) + "</member>");
                }
            return s.Append("</struct></value>").ToString();
        }

        private static string SecurityElementEscape(string text)
        {
            return System.Security.SecurityElement.Escape(text ?? "");
        }
    }
}
