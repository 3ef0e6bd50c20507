using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;

namespace FacebookChat
{
    public class FacebookCookies
    {
        public readonly Dictionary<string, string> Cookies = new Dictionary<string, string>();

        /// <summary>
        /// Reads the raw Set-Cookie headers. Several cookies may share one header, joined by commas,
        /// so a comma splits only where a new name=value follows (not inside an expires date).
        /// </summary>
        public void ParseCookies(HttpWebResponse response)
        {
            string[] headers = response.Headers.GetValues("Set-Cookie");
            if (headers == null) return;
            lock (Cookies)
                foreach (string header in headers)
                    foreach (string cookie in Regex.Split(header, @",(?=\s*[^=;,\s]+=)"))
                    {
                        string pair = cookie.Split(';')[0].Trim();
                        int eq = pair.IndexOf('=');
                        if (eq > 0)
                            Cookies[pair.Substring(0, eq)] = pair.Substring(eq + 1);
                    }
        }

        /// <summary>
        /// The jar as a Cookie header value: "name=value; name2=value2".
        /// </summary>
        public override string ToString()
        {
            lock (Cookies)
                return string.Join("; ", Cookies.Select(c => c.Key + "=" + c.Value));
        }
    }
}
