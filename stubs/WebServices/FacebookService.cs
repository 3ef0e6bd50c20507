// Stands in for Facebook's web site and chat service as the FacebookChat library uses them: sign-in
// (it checks only the passwords given on the command line), the chat popout's form values, the mobile
// profile, visibility, the buddy list, the chat channel's long poll, sending, typing, chat windows,
// status messages, fans, the lite wall and info pages, and placeholder buddy pictures. The library sends every
// https://*.facebook.com address here by path, so paths stand for the sub-domains.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web;

namespace WebServices
{
    public class FacebookService
    {
        // How long a poll is held without news, and how long after its last request a user stays
        // online; after IdleSeconds without sending anything a user shows as idle.
        const int PollSeconds = 5, OnlineSeconds = 12, IdleSeconds = 600;

        public class Account
        {
            public long ID;
            public string Email, Password, Name, Status, StatusOn;
            public bool Visible;
            public DateTime LastSeen, LastAction;
            public readonly List<string> Events = new List<string>();
            public readonly HashSet<long> OpenWindows = new HashSet<long>(), Fans = new HashSet<long>();
            public readonly Dictionary<long, int> Unread = new Dictionary<long, int>();
            public readonly List<string> Wall = new List<string>();
            public string FirstName { get { return Name.Split(' ')[0]; } }
            public bool Online { get { return Visible && (DateTime.UtcNow - LastSeen).TotalSeconds < OnlineSeconds; } }
        }

        class Line { public long From, To, Time; public string Text; }

        public readonly List<Account> Accounts = new List<Account>();
        readonly List<Line> history = new List<Line>();

        /// <summary>
        /// Accounts exist only in this list for the life of the process. Each comes from an
        /// "email:password:name" string, and IDs run from 100001 upward in the order given, whereas
        /// Facebook keeps its accounts across sessions and assigns its own IDs.
        /// </summary>
        public FacebookService(IEnumerable<string> accounts)
        {
            foreach (string a in accounts)
            {
                string[] f = a.Split(new[] { ':' }, 3);
                Accounts.Add(new Account { ID = 100001 + Accounts.Count, Email = f[0], Password = f[1], Name = f[2], LastAction = DateTime.UtcNow });
            }
        }

        static string Q(string s)
        {
            if (s == null) return "null";
            var sb = new StringBuilder("\"");
            foreach (char c in s)
                if (c == '"' || c == '\\') sb.Append('\\').Append(c);
                else if (c < ' ' || c > '~') sb.AppendFormat("\\u{0:x4}", (int)c);
                else sb.Append(c);
            return sb.Append('"').ToString();
        }

        static long Now { get { return (long)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds; } }

        static void Json(HttpListenerContext c, string json)
        {
            Program.Reply(c, "for (;;);" + json, "application/x-javascript; charset=utf-8");
        }

        static void Error(HttpListenerContext c, int code, string summary, string description)
        {
            Json(c, string.Format("{{\"error\":{0},\"errorSummary\":{1},\"errorDescription\":{2},\"payload\":null}}", code, Q(summary), Q(description)));
        }

        Account Find(long id) { return Accounts.FirstOrDefault(a => a.ID == id); }

        public void Handle(HttpListenerContext c)
        {
            string path = c.Request.Url.AbsolutePath;
            var form = HttpUtility.ParseQueryString(c.Request.HttpMethod == "POST" ? Program.Body(c) : "");
            if (path == "/login.php") { Login(c, form); return; }
            if (path == "/loginnotify/setup_machine.php") { Program.Reply(c, "<html><body>Name this computer</body></html>"); return; }
            if (path.StartsWith("/pics/"))
            {
                // Every buddy picture is the same flat placeholder.
                byte[] png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAgAAAAICAIAAABLbSncAAAAEUlEQVR4nGOwjpyBFTEMLQkANztLARd3OeIAAAAASUVORK5CYII=");
                c.Response.ContentType = "image/png";
                c.Response.OutputStream.Write(png, 0, png.Length);
                return;
            }

            long uid;
            string header = c.Request.Headers["Cookie"] ?? "";
            Match m = Regex.Match(header, @"(^|;\s*)c_user=(\d+)");
            Account me = m.Success && long.TryParse(m.Groups[2].Value, out uid) ? Find(uid) : null;
            if (me == null)
            {
                Error(c, 1357001, "Not Logged In", "You must log in to see this page.");
                return;
            }
            lock (this) me.LastSeen = DateTime.UtcNow;

            Match page = Regex.Match(path, @"^/p/(\d+)/(info/)?$");
            if (page.Success) { Page(c, Find(long.Parse(page.Groups[1].Value)), page.Groups[2].Success); return; }
            if (path.StartsWith("/x/")) { Poll(c, me, long.Parse(path.Substring(path.LastIndexOf('=') + 1))); return; }

            lock (this)
                switch (path)
                {
                    case "/presence/popout.php":
                        // In this stub fb_dtsg and post_form_id are fixed values, "dt" and "pf"
                        // followed by the user ID, whereas Facebook issues such form values per
                        // session.
                        Program.Reply(c, string.Format("<html><head><script>Env={{user:{0},fb_dtsg:\"dt{0}\",channel:\"channel01\"}};</script></head><body><form><input type=\"hidden\" id=\"post_form_id\" name=\"post_form_id\" value=\"pf{0}\" autocomplete=\"off\" /></form></body></html>", me.ID));
                        break;
                    case "/profile.php":
                        Program.Reply(c, string.Format("<html><body><img src=\"http://profile.ak.fbcdn.net/pics/{2}_q.jpg\" /><div class=\"profile_name\"><strong>{0}</strong></div>{1}</body></html>", HttpUtility.HtmlEncode(me.Name),
                            me.Status == null ? "" : string.Format("<div class=\"status\">{0} <small>{1}</small></div>", HttpUtility.HtmlEncode(me.Status), me.StatusOn), me.ID));
                        break;
                    case "/ajax/chat/settings.php":
                        me.Visible = form["visibility"] == "true";
                        Json(c, "{\"error\":0,\"payload\":null}");
                        break;
                    case "/ajax/chat/buddy_list.php":
                        var online = Accounts.Where(a => a != me && a.Online).ToList();
                        Json(c, "{\"error\":0,\"payload\":{\"buddy_list\":{\"nowAvailableList\":{" +
                            string.Join(",", online.Select(a => string.Format("\"{0}\":{{\"i\":{1}}}", a.ID, (DateTime.UtcNow - a.LastAction).TotalSeconds > IdleSeconds ? "true" : "false"))) +
                            "},\"userInfos\":{" +
                            string.Join(",", online.Select(a => string.Format("\"{0}\":{{\"name\":{1},\"firstName\":{2},\"thumbSrc\":{3}}}", a.ID, Q(a.Name), Q(a.FirstName), Q(string.Format("http://{0}/pics/{1}_q.jpg", c.Request.Url.Authority, a.ID))))) +
                            "}}}}");
                        break;
                    case "/ajax/presence/reconnect.php":
                        Json(c, string.Format("{{\"error\":0,\"payload\":{{\"host\":\"channel01\",\"user_channel\":\"p_{0}\",\"seq\":{1},\"history\":{{", me.ID, me.Events.Count) +
                            string.Join(",", me.OpenWindows.Select(w => string.Format("\"{0}\":[{1}]", w, string.Join(",",
                                history.Where(l => (l.From == w && l.To == me.ID) || (l.From == me.ID && l.To == w)).Select(l => string.Format("{{\"from\":{0},\"to\":{1},\"text\":{2},\"time\":{3}}}", l.From, l.To, Q(l.Text), l.Time)))))) +
                            "}}}");
                        break;
                    case "/ajax/chat/send.php":
                        Account to = Find(long.Parse(form["to"]));
                        if (to == null || !to.Online)
                        {
                            Error(c, 1356003, "Send destination not online", "This person is no longer online.");
                            break;
                        }
                        var line = new Line { From = me.ID, To = to.ID, Text = form["msg_text"], Time = Now };
                        history.Add(line);
                        string item = string.Format("{{\"type\":\"msg\",\"msg\":{{\"text\":{0},\"time\":{1},\"msgID\":{2}}},\"from\":{3},\"to\":{4},\"from_name\":{5},\"from_first_name\":{6},\"to_name\":{7},\"to_first_name\":{8}}}",
                            Q(line.Text), line.Time, form["msg_id"], me.ID, to.ID, Q(me.Name), Q(me.FirstName), Q(to.Name), Q(to.FirstName));
                        me.Events.Add(item);
                        to.Events.Add(item);
                        me.OpenWindows.Add(to.ID);
                        to.OpenWindows.Add(me.ID);
                        int unread;
                        to.Unread.TryGetValue(me.ID, out unread);
                        to.Unread[me.ID] = unread + 1;
                        me.LastAction = DateTime.UtcNow;
                        Monitor.PulseAll(this);
                        Json(c, "{\"error\":0,\"payload\":null}");
                        break;
                    case "/ajax/chat/typ.php":
                        Account typTo = Find(long.Parse(form["to"]));
                        if (typTo != null)
                            typTo.Events.Add(string.Format("{{\"type\":\"typ\",\"st\":{0},\"from\":{1},\"to\":{2}}}", form["typ"], me.ID, typTo.ID));
                        me.LastAction = DateTime.UtcNow;
                        Monitor.PulseAll(this);
                        Json(c, "{\"error\":0,\"payload\":null}");
                        break;
                    case "/ajax/chat/tabs.php":
                        if (form["focus_chat"] != null) me.Unread.Remove(long.Parse(form["focus_chat"]));
                        if (form["close_chat"] != null) me.OpenWindows.Remove(long.Parse(form["close_chat"]));
                        Json(c, "{\"error\":0,\"payload\":null}");
                        break;
                    case "/ajax/updatestatus.php":
                        Account target = Find(long.Parse(form["target_id"] ?? "0")) ?? me;
                        if (string.IsNullOrEmpty(form["status"]))
                        {
                            Error(c, 1346001, "Empty status", "The status message was empty.");
                            break;
                        }
                        if (target == me)
                        {
                            me.Status = form["status"];
                            me.StatusOn = "at " + DateTime.Now.ToString("HH:mm");
                        }
                        target.Wall.Insert(0, string.Format("<li class=\"story\"><strong>{0}</strong> {1}</li>", HttpUtility.HtmlEncode(me.Name), HttpUtility.HtmlEncode(form["status"])));
                        me.LastAction = DateTime.UtcNow;
                        Json(c, "{\"error\":0,\"payload\":null}");
                        break;
                    case "/ajax/pages/fan_status.php":
                        if (form["add"] == "1") me.Fans.Add(long.Parse(form["fbpage_id"]));
                        Json(c, "{\"error\":0,\"payload\":null}");
                        break;
                    default:
                        c.Response.StatusCode = 404;
                        Program.Reply(c, "<html><body>Not found</body></html>");
                        break;
                }
        }

        void Login(HttpListenerContext c, System.Collections.Specialized.NameValueCollection form)
        {
            const string Form = "<html><body><form method=\"post\" action=\"/login.php?login_attempt=1\"><input type=\"hidden\" name=\"version\" value=\"1.0\" /><input type=\"hidden\" value=\"0\" name=\"return_session\" /><input type=\"hidden\" name=\"session_key_only\" value=\"0\" /><input type=\"hidden\" name=\"lsd\" value=\"AbC1\" autocomplete=\"off\" /><input name=\"email\" value=\"\" /><input type=\"password\" name=\"pass\" value=\"\" /></form></body></html>";
            if (c.Request.HttpMethod != "POST")
            {
                Program.Reply(c, Form);
                return;
            }
            Account a;
            lock (this) a = Accounts.FirstOrDefault(x => x.Email == form["email"] && x.Password == form["pass"]);
            if (a == null)
            {
                c.Response.Headers.Add("Set-Cookie", "c_user=deleted; expires=Thu, 01-Jan-1970 00:00:01 GMT; path=/; domain=.facebook.com");
                Program.Reply(c, "<div id=\"error\">Incorrect password. Please re-enter your password.</div>" + Form);
                return;
            }
            c.Response.Headers.Add("Set-Cookie", string.Format("c_user={0}; expires=Fri, 31-Dec-2027 23:59:59 GMT; path=/; domain=.facebook.com", a.ID));
            c.Response.Headers.Add("Set-Cookie", string.Format("xs={0:x}; expires=Fri, 31-Dec-2027 23:59:59 GMT; path=/; domain=.facebook.com; httponly", a.Email.GetHashCode()));
            c.Response.StatusCode = 302;
            c.Response.RedirectLocation = string.Format("http://{0}/loginnotify/setup_machine.php?next=home.php", c.Request.Url.Authority);
            Program.Reply(c, "");
        }

        void Poll(HttpListenerContext c, Account me, long seq)
        {
            DateTime until = DateTime.UtcNow.AddSeconds(PollSeconds);
            string answer = "{\"t\":\"continue\"}";
            lock (this)
            {
                while (me.Events.Count <= seq && DateTime.UtcNow < until)
                    Monitor.Wait(this, Math.Max(0, (int)(until - DateTime.UtcNow).TotalMilliseconds));
                if (me.Events.Count > seq)
                    answer = string.Format("{{\"t\":\"msg\",\"c\":\"p_{0}\",\"seq\":{1},\"ms\":[{2}]}}", me.ID, me.Events.Count, string.Join(",", me.Events.Skip((int)seq)));
                me.LastSeen = DateTime.UtcNow;
            }
            Json(c, answer);
        }

        void Page(HttpListenerContext c, Account who, bool info)
        {
            if (who == null)
            {
                c.Response.StatusCode = 404;
                Program.Reply(c, "<html><body>This page is not available</body></html>");
                return;
            }
            string head = string.Format("<html><head><title>{0}</title></head><body>", HttpUtility.HtmlEncode(who.Name));
            lock (this)
                if (info)
                    Program.Reply(c, head + string.Format("<div class=\"LProfileInfoPane\"><div class=\"name\">{0}</div><div class=\"email\">{1}</div><div class=\"fans\">Fans: {2}</div></div><div class=\"flush\"></div></body></html>",
                        HttpUtility.HtmlEncode(who.Name), HttpUtility.HtmlEncode(who.Email), HttpUtility.HtmlEncode(string.Join(", ", Accounts.Where(a => a.Fans.Contains(who.ID)).Select(a => a.Name)))));
                else
                    Program.Reply(c, head + "<div class=\"LProfileView\"><ul class=\"LStreamView\">" + string.Concat(who.Wall) + "<li class=\"story paginatorDummyStory\"></li></ul></div></body></html>");
        }
    }
}
