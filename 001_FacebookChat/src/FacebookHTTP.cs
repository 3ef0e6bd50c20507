/*
 * Builds and runs the client's HTTP traffic: Request rewrites the address through Url, sets
 * browser-like headers and attaches the cookie jar held in FacebookChat.Cookies, SetRequestPost
 * turns a request into a form POST, and ResponseStream unwraps compressed bodies while feeding
 * response cookies back into that same jar. Fetch chains these steps for one call. ExtractDtsg and
 * ExtractFormInputValue pull token values out of returned HTML. Since cookies go out in Request
 * and come back in ResponseStream, responses must be read through ResponseStream for later
 * requests to carry updated cookies.
 */
using System;
using System.Text;
using System.Net;
using System.IO;
using System.IO.Compression;
using System.Web;
using System.Configuration;
using System.Text.RegularExpressions;

/*
 * User Agent info: http://www.useragentstring.com/pages/useragentstring.php?id=118
 * 
 */

namespace FacebookChat
{
    internal class FacebookHTTP
    {
        /// <summary>
        /// With the FacebookBaseUrl setting (e.g. http://127.0.0.1:8090), https://*.facebook.com
        /// (and picture *.fbcdn.net) addresses go to that base instead, keeping their path and query.
        /// </summary>
        internal static string Url(string URL)
        {
            string baseUrl = ConfigurationManager.AppSettings["FacebookBaseUrl"];
            if (string.IsNullOrEmpty(baseUrl)) return URL;
            return Regex.Replace(URL, @"^https?://[^/]*(facebook\.com|fbcdn\.net)", baseUrl.TrimEnd('/'));
        }

        internal static HttpWebRequest Request(string URL)
        {
            URL = Url(URL);
            lock (URL)
            {
                HttpWebRequest request = (HttpWebRequest)HttpWebRequest.Create(URL);
                request.UserAgent = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 6.1; Trident/4.0; .NET CLR 2.0.50727;)";
                request.Accept = "*/*";
                request.Headers.Add(HttpRequestHeader.AcceptEncoding, "gzip,deflate");
                // The cookie header is a snapshot of the shared jar at the moment the request is
                // built.
                request.Headers.Add(HttpRequestHeader.Cookie, FacebookChat.Cookies.ToString());
                // With redirects off, a 3xx answer comes back as the response itself rather than
                // being followed.
                request.AllowAutoRedirect = false;
                request.KeepAlive = false;
                request.Referer = "http://www.facebook.com/presence/popout.php";
                request.ServicePoint.Expect100Continue = false;
                return request;
            }
        }

        /// <summary>
        /// Returns the text between ,fb_dtsg:" and the next ", ; if the marker is absent, or the
        /// closing quote is missing and Substring throws on a negative length, the result is empty.
        /// </summary>
        public static string ExtractDtsg(string html)
        {

            try
            {
                int pos = html.IndexOf(",fb_dtsg:\"");
                if (pos != -1)
                {
                    pos += ",fb_dtsg:\"".Length;
                    int length = html.IndexOf("\",", pos) - pos;
                    return html.Substring(pos, length);
                }
            }
            catch { }

            return string.Empty;
        }
        
        internal static StreamReader ResponseStream(HttpWebResponse response)
        {
            lock (response)
            {
                Stream st = response.GetResponseStream();
                // Picks the decompressor from the Content-Encoding header; any other encoding
                // leaves the raw stream.
                if (response.ContentEncoding.ToLower().Contains("gzip")) st = new GZipStream(st, CompressionMode.Decompress);
                else if (response.ContentEncoding.ToLower().Contains("deflate")) st = new DeflateStream(st, CompressionMode.Decompress);
                // Cookies are taken from the response headers before the body is handed back for
                // reading.
                FacebookChat.Cookies.ParseCookies(response);
                return new StreamReader(st);
            }
        }

        /// <summary>
        /// Writes the body unbuffered, so ContentLength must be set first; any exception, such as
        /// failing to open the request stream, yields false instead of propagating.
        /// </summary>
        internal static bool SetRequestPost(ref HttpWebRequest Request, string PostData)
        {
            lock (Request)
            {
                try
                {
                    Request.AllowWriteStreamBuffering = false;
                    Request.AllowAutoRedirect = false;
                    Request.Method = "POST";
                    Request.ContentType = "application/x-www-form-urlencoded";
                    // ASCIIEncoding turns characters outside ASCII into '?', so post data should
                    // already be URL-encoded.
                    ASCIIEncoding encoding = new ASCIIEncoding();
                    byte[] data = encoding.GetBytes(PostData);
                    Request.ContentLength = data.Length;
                    Stream wstream = Request.GetRequestStream();
                    wstream.Write(data, 0, data.Length);
                    wstream.Close();

                    return true;
                }
                catch{ return false; }
            }
        }

        /// <summary>
        /// GETs the URL, or POSTs the data when there is some, and returns the answer's text.
        /// </summary>
        internal static string Fetch(string URL, string PostData)
        {
            // A null PostData sends a GET; an empty string still sends a POST with an empty body,
            // and errors from GetResponse propagate to the caller.
            HttpWebRequest req = Request(URL);
            req.Timeout = 60000;
            if (PostData != null && !SetRequestPost(ref req, PostData))
                throw new WebException("SetRequestPost failed.");
            using (StreamReader sr = ResponseStream((HttpWebResponse)req.GetResponse()))
                return sr.ReadToEnd();
        }

        /// <summary>
        /// Returns null when the name is missing, the tag has no value attribute before its closing
        /// '&gt;', the closing quote is missing, or anything throws; e.g. &lt;input value="abc"
        /// name="x"&gt; with name "x" gives "abc".
        /// </summary>
        internal static string ExtractFormInputValue(ref string html, string name, bool urlEncode)
        {
            lock (html)
            {
                try
                {
                    int pos = html.IndexOf("name=\"" + name + "\"");
                    if (pos < 0) return null;
                    // Steps back to the start of the tag so the value attribute is found even if
                    // it precedes name; it must stand before the tag's end.
                    pos = html.LastIndexOf("<", pos);
                    int tagEnd = html.IndexOf(">", pos);
                    pos = html.IndexOf("value=\"", pos);
                    if (pos < 0 || pos > tagEnd) return null;
                    // Skips the seven characters of value=" to land on the first character of the
                    // value.
                    pos += 7;
                    int endpos = html.IndexOf("\"", pos);
                    if (endpos < 0) return null;
                    string data = html.Substring(pos, endpos - pos);
                    if(data != null)
                        if(urlEncode) data = HttpUtility.UrlEncode(data);
                    return data;
                }
                catch { return null; }
            }
        }
    }
}
