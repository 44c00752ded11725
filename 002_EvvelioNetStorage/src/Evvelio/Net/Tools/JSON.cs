using System;
using System.Collections;
using System.IO;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Evvelio.Net.Tools
{
    /// <summary>
    /// JSON text to and from plain collections: an object is a Hashtable, an array an ArrayList,
    /// numbers are long or double, true/false are bool, null is null. Backed by Newtonsoft.Json.
    /// </summary>
    public static class JSON
    {
        /// <summary>
        /// Characters beyond ASCII are written as \uXXXX, so the text also fits an HTTP header.
        /// </summary>
        public static string JsonEncode(Hashtable json)
        {
            return JsonConvert.SerializeObject(json, new JsonSerializerSettings { StringEscapeHandling = StringEscapeHandling.EscapeNonAscii });
        }

        /// <summary>
        /// Returns null when the text is not JSON.
        /// </summary>
        public static object JsonDecode(string json)
        {
            try
            {
                // Date-like strings stay strings; callers parse them themselves.
                using (var reader = new JsonTextReader(new StringReader(json)) { DateParseHandling = DateParseHandling.None })
                {
                    return ToPlain(JToken.ReadFrom(reader));
                }
            }
            catch (JsonException)
            {
                return null;
            }
        }

        private static object ToPlain(JToken token)
        {
            switch (token.Type)
            {
                case JTokenType.Object:
                    var table = new Hashtable();
                    foreach (var property in (JObject)token)
                    {
                        table[property.Key] = ToPlain(property.Value);
                    }
                    return table;
                case JTokenType.Array:
                    var list = new ArrayList();
                    foreach (var item in (JArray)token)
                    {
                        list.Add(ToPlain(item));
                    }
                    return list;
                case JTokenType.Null:
                case JTokenType.Undefined:
                    return null;
                default:
                    return ((JValue)token).Value;
            }
        }
    }
}
