// Stands in for the update service (under /update): it serves the update record the program reads at
// start (its Update class as XML), made from --update-build N, --update-download URL,
// --update-whatsnew URL and --update-force true; with no --update-build it offers build 0.
using System.Net;
using System.Security;

namespace WebServices
{
    public class UpdateService
    {
        string build = "0", download = "http://127.0.0.1/MessengerDiscovery.exe", whatsNew = "http://127.0.0.1/whatsnew", force = "false";

        public UpdateService(string[] args)
        {
            for (int i = 0; i + 1 < args.Length; i += 2)
                if (args[i] == "--update-build") build = args[i + 1];
                else if (args[i] == "--update-download") download = args[i + 1];
                else if (args[i] == "--update-whatsnew") whatsNew = args[i + 1];
                else if (args[i] == "--update-force") force = args[i + 1];
        }

        public void Handle(HttpListenerContext context)
        {
            Program.Reply(context, string.Format("<?xml version=\"1.0\" encoding=\"utf-8\"?><Update><VersionBuild>{0}</VersionBuild><DownloadURL>{1}</DownloadURL><WhatsNewURL>{2}</WhatsNewURL><ForceUpdate>{3}</ForceUpdate></Update>",
                build, SecurityElement.Escape(download), SecurityElement.Escape(whatsNew), force), "text/xml");
        }
    }
}
