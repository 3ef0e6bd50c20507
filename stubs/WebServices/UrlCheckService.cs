// Stands in for the URL checking service of the phishing protection (under /checkurl/): it takes the
// form field url (Base64 of the address) and answers in_database, verified and phish_detail_page
// from a list of known phishing URLs given with --phish URL or --phish-file FILE (one URL a line).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Security;
using System.Text;
using System.Web;

namespace WebServices
{
    public class UrlCheckService
    {
        readonly List<string> phish = new List<string>();

        public UrlCheckService(string[] args)
        {
            for (int i = 0; i + 1 < args.Length; i += 2)
                if (args[i] == "--phish") phish.Add(args[i + 1]);
                else if (args[i] == "--phish-file") phish.AddRange(File.ReadAllLines(args[i + 1]));
        }

        public void Handle(HttpListenerContext context)
        {
            string url = Encoding.ASCII.GetString(Convert.FromBase64String(HttpUtility.ParseQueryString(Program.Body(context))["url"] ?? ""));
            int id = phish.IndexOf(url);
            string detail = string.Format("http://127.0.0.1:{0}/phish_detail.php?phish_id={1}", context.Request.Url.Port, id + 1);
            Program.Reply(context, string.Format("<?xml version=\"1.0\" encoding=\"utf-8\"?><response><results><url0><url>{0}</url><in_database>{1}</in_database>{2}</url0></results></response>",
                SecurityElement.Escape(url), id >= 0 ? "true" : "false",
                id >= 0 ? "<phish_id>" + (id + 1) + "</phish_id><phish_detail_page>" + SecurityElement.Escape(detail) + "</phish_detail_page><verified>true</verified>" : ""), "text/xml");
        }
    }
}
