/*
 * Provides two static text helpers: one turns bare line feeds into the platform newline, and one
 * builds a flat JSON object string from a string dictionary, escaping every key and value through
 * the private escape routine. No state is shared between calls.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace ElvaRia.MediaStore.Manager.Helpers
{
    public static class StringHelper
    {
        /// <summary>
        /// Null or empty input gives an empty string, never null.
        /// </summary>
        public static string FormatNewline(string source)
        {
            if(String.IsNullOrEmpty(source))
                return String.Empty;

            // Every "\n" is replaced, including one already preceded by "\r", so where NewLine is
            // "\r\n" an input "\r\n" becomes "\r\r\n".
            return source.Replace("\n", Environment.NewLine);
        }

        /// <summary>
        /// Entries with a null or empty value are left out, and the separator goes only before the
        /// second and later written entries.
        /// </summary>
        public static string GenerateJsonString(Dictionary<string, string> properties)
        {
            string jsonString = "{";

            int cnt = 0;
            // Entry order follows the dictionary's key enumeration, and a null dictionary throws
            // here.
            foreach (string key in properties.Keys)
            {
                if (!String.IsNullOrEmpty(properties[key]))
                {
                    if (cnt > 0)
                    {
                        jsonString += ", ";
                    }

                    // Keys are escaped too. For example, {a:"x", b:""} yields {"a": "x"}.
                    jsonString += String.Format("\"{0}\": \"{1}\"", EscapeJson(key), EscapeJson(properties[key]));
                    cnt++;
                }
            }

            jsonString += "}";
            return jsonString;
        }

        private static string EscapeJson(string s)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char c in s)
            {
                switch (c)
                {
                    case '"': sb.Append("\\\""); break;
                    case '\\': sb.Append("\\\\"); break;
                    case '\n': sb.Append("\\n"); break;
                    case '\r': sb.Append("\\r"); break;
                    case '\t': sb.Append("\\t"); break;
                    default:
                        if (c < 0x20)
                            sb.Append(String.Format("\\u{0:x4}", (int)c));
                        else
                            sb.Append(c);
                        break;
                }
            }
            return sb.ToString();
        }
    }
}
