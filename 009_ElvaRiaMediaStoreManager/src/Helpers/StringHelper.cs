using System;
using System.Collections.Generic;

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

            string copy = source.Replace("\n", Environment.NewLine);
            return copy;
        }

        /// <summary>
        /// Entries with a null or empty value are left out, and the separator goes only before the
        /// second and later written entries.
        /// </summary>
        public static string GenerateJsonString(Dictionary<string, string> properties)
        {
            string jsonString = "{{";

            int cnt = 0;
            foreach (string key in properties.Keys)
            {
                if (!String.IsNullOrEmpty(properties[key]))
                {
                    if (cnt > 0)
                    {
                        jsonString += ", ";
                    }

                    jsonString += String.Format("\"{0}\": \"{1}\"", key, properties[key]);
                    cnt++;
                }
            }

            jsonString += "}}";
            return jsonString;
        }
    }
}
