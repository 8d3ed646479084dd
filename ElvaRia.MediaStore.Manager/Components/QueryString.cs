using System;
using System.Collections.Specialized;

namespace ElvaRia.MediaStore.Manager
{
    /// <summary>
    /// The parameters of a URL's query; values are kept URL-encoded as they stand in the URL.
    /// </summary>
    public class QueryString : NameValueCollection
    {
        public static QueryString FromUrl(string url)
        {
            QueryString parameters = new QueryString();
            int start = url.IndexOf('?');
            if (start < 0)
            {
                return parameters;
            }
            foreach (string pair in url.Substring(start + 1).Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int equals = pair.IndexOf('=');
                if (equals < 0)
                {
                    parameters[pair] = string.Empty;
                }
                else
                {
                    parameters[pair.Substring(0, equals)] = pair.Substring(equals + 1);
                }
            }
            return parameters;
        }
    }
}
