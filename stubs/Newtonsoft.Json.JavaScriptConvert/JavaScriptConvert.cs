// Stand-in for JavaScriptConvert, the name Json.NET's serializer had before JsonConvert: it hands on
// to JsonConvert of the served Newtonsoft.Json package.
namespace Newtonsoft.Json
{
    public static class JavaScriptConvert
    {
        public static string SerializeObject(object value)
        {
            return JsonConvert.SerializeObject(value);
        }

        public static object DeserializeObject(string value)
        {
            return JsonConvert.DeserializeObject(value);
        }
    }
}
