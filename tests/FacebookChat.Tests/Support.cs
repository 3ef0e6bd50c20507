/*
 * Test scaffolding: Session signs a FacebookChat in and turns each event into a text line, Peer
 * runs that sign-in in a child mono process of this assembly driven by commands on its standard
 * input, and StandIn starts the web services on port 18090 with Alice and Bob signed in, shared by
 * the "StandIn" collection. Each peer's standard output lines land in a log that tests poll with a
 * regex, checking every 100 ms for up to 25 seconds. Parallel test runs are off for the assembly,
 * since all tests share the one port and the peers' logs.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using FacebookChat;
using FacebookChat.Messages;
using WebServices;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace FacebookChat.Tests
{
    /// <summary>
    /// Signs in and writes every event of the session as a line of text, so that a test in this or
    /// another AppDomain can wait for it.
    /// </summary>
    public static class Session
    {
        /// <summary>
        /// An alternation of the four progress lines that end a sign-in, success or not, e.g.
        /// "progress SignInComplete|progress PasswordInvalid|…".
        /// </summary>
        public static readonly string Done = string.Join("|", new[] { ELogInProgress.SignInComplete, ELogInProgress.PasswordInvalid, ELogInProgress.LogInFailed, ELogInProgress.UnknownError }.Select(p => "progress " + p));

        public static FacebookChat SignIn(string email, string password, List<string> log, bool echo = false)
        {
            Assert.Equal("http://127.0.0.1:18090", ConfigurationManager.AppSettings["FacebookBaseUrl"]);
            var c = new FacebookChat(email, password) { ContactLoadingInterval = 1 };
            // Events arrive on library threads, so the log is locked; echo writes each line to
            // standard output, where the parent Peer reads it.
            Action<string> add = s => { lock (log) { log.Add(s); if (echo) Console.WriteLine(s); } };
            c.LogInProgress += (p, e) => add("progress " + p);
            c.ContactStatusChange += (ct, prev) => add($"status {ct.Name} {prev}>{ct.Status}");
            c.MessageReceived += m => add($"received {m.From.Name} {m.MessageText}");
            c.MessageSent += m => add($"sent {m.To.Name} {m.MessageText} {m.ID}");
            c.MessageFailed += (m, r) => add($"failed {m.MessageText} {r}");
            c.TypingContact += (ct, t) => add($"typing {ct.Name} {t}");
            // Each history message is ">" or "<" plus its text, joined with "|".
            c.MessageHistoryReceived += (ct, ms) => add($"history {ct.ID} " + string.Join("|", ms.Select(m => (m.FromContact ? "<" : ">") + m.MessageText)));
            c.LoggedOut += () => add("loggedout");
            c.ProfileUpdated += () => add($"profile {c.User.StatusUpdate} {c.User.StatusUpdateOn}");
            c.StatusMessageUpdateSucceeded += u => add("statusok " + u.Message);
            // CRLFs are removed so a one-line regex can match the whole wall body.
            c.ContactWallAvailable += (id, h, b) => add($"wall {id} {b.Replace("\r\n", "")}");
            c.ContactInfoAvailable += (id, h, b) => add($"info {id} {b}");
            c.Login();
            // On timeout the failure message holds the log so far and the library's extended
            // error.
            Assert.True(Wait(log, Done), string.Join("\n", log) + c.ErrorMessageExtended);
            // A session left offline, as after a wrong password, skips the channel wait.
            Assert.True(!c.Online || ChannelConnected(c), "channel connected");
            return c;
        }

        /// <summary>
        /// Waits until the session polls its channel: the reconnect after SignInComplete has set the
        /// host. A message the service stores before then comes only as history, not as a message.
        /// </summary>
        public static bool ChannelConnected(FacebookChat c)
        {
            // Reads a private field by reflection, so the name "host" must stay in step with
            // FacebookMessages.
            FieldInfo host = typeof(FacebookMessages).GetField("host", BindingFlags.NonPublic | BindingFlags.Instance);
            return Until(() => host.GetValue(c.Messages) != null);
        }

        public static bool Wait(List<string> log, string pattern, int count = 1)
        {
            // Waits until at least count lines match, so callers can wait for the nth occurrence
            // of a line.
            return Until(() => { lock (log) return log.Count(l => Regex.IsMatch(l, pattern)) >= count; });
        }

        public static bool Until(Func<bool> done)
        {
            // The check runs before the first sleep; after 25 seconds it returns false instead of
            // throwing.
            for (DateTime end = DateTime.Now.AddSeconds(25); DateTime.Now < end; Thread.Sleep(100))
                if (done()) return true;
            return false;
        }
    }

    /// <summary>
    /// A session in a child process running this assembly (the library keeps one cookie jar a
    /// process): it prints its events and takes commands such as "send ID text" or "logout".
    /// </summary>
    public class Peer : IDisposable
    {
        readonly List<string> log = new List<string>();
        readonly Process process;

        public Peer(string email, string password)
        {
            // Runs this assembly's Main with email and password as separate arguments; they are
            // not quoted, so they must hold no spaces.
            process = Process.Start(new ProcessStartInfo("mono", $"\"{typeof(Peer).Assembly.Location}\" {email} {password}") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            // Null Data marks the end of the child's output and is not logged.
            process.OutputDataReceived += (o, e) => { if (e.Data != null) lock (log) log.Add(e.Data); };
            process.BeginOutputReadLine();
            // Main prints "me" only after SignIn returns, so this waits for a finished sign-in.
            Assert.True(Wait("^me "), ToString());
        }

        public static void Main(string[] args)
        {
            var log = new List<string>();
            FacebookChat c = Session.SignIn(args[0], args[1], log, true);
            Console.WriteLine($"me {c.User.ID} {c.User.FirstName}");
            for (string line; (line = Console.ReadLine()) != null;)
            {
                // Splitting into at most three parts keeps the message text whole: "send 100002
                // hello bob" gives "send", "100002" and "hello bob".
                string[] w = line.Split(new[] { ' ' }, 3);
                // Commands with no id, such as "logout", use 0; a non-numeric second word throws.
                long id = w.Length > 1 ? long.Parse(w[1]) : 0;
                // An id not in the buddy list gets a new contact, so sends to unknown ids still
                // reach the library.
                FacebookContact to = c.Contacts[id] ?? new FacebookContact(id);
                Console.WriteLine("cmd " + line);
                switch (w[0])
                {
                    // The ID is printed before sending so a test can match it against the later
                    // sent event.
                    case "send": var m = new SendMessage(to, w[2]); Console.WriteLine("sending " + m.ID); c.Messages.Send(m); break;
                    case "typing": c.Messages.SendTyping(to, true); break;
                    case "ack": c.Messages.Acknowledge(to); break;
                    case "close": c.Messages.CloseWindow(to); break;
                    case "status": c.UpdateStatusMessage(w[2], id); break;
                    case "fan": c.BecomeFan(id); break;
                    case "wall": c.GetContactWall(id); break;
                    case "info": c.GetContactInfo(id); break;
                    case "contacts": c.Contacts.OnlineList().ForEach(o => Console.WriteLine($"online {o.Name} {o.Status} {o.ProfilePicLargeSrc}")); break;
                    // Online is printed right after Logout returns.
                    case "logout": c.Logout(); Console.WriteLine("online " + c.Online); break;
                    case "login": c.Login(); break;
                }
            }
        }

        /// <summary>
        /// Gives the latest matching line; throws if none matches.
        /// </summary>
        public string Line(string pattern) { lock (log) return log.Last(l => Regex.IsMatch(l, pattern)); }
        public void Do(string command) => process.StandardInput.WriteLine(command);
        public bool Wait(string pattern, int count = 1) => Session.Wait(log, pattern, count);
        public override string ToString() { lock (log) return string.Join("\n", log); }
        /// <summary>
        /// The child is killed without logging out.
        /// </summary>
        public void Dispose() => process.Kill();
    }

    [CollectionDefinition("StandIn")]
    public class StandInCollection : ICollectionFixture<StandIn> { }

    /// <summary>
    /// The stand-in on port 18090 (app.config points the library there), with Alice and Bob
    /// signed in.
    /// </summary>
    public class StandIn : IDisposable
    {
        /// <summary>
        /// Each account is "email:password:name"; the tests address Alice as 100001 and Bob as
        /// 100002.
        /// </summary>
        public readonly FacebookService Service = new FacebookService(new[] { "alice@example.com:secret:Alice Smith", "bob@example.com:pw:Bob Jones", "carol@example.com:pw3:Carol King", "dave@example.com:pw4:Dave Brown" });
        readonly HttpListener listener;
        public readonly Peer Alice, Bob;

        public StandIn()
        {
            // The listener must be up before any peer signs in.
            listener = Program.Start(18090, Service);
            Alice = new Peer("alice@example.com", "secret");
            Bob = new Peer("bob@example.com", "pw");
            // Each waits to see the other's status change, so both are signed in and know each
            // other before any test runs.
            Assert.True(Alice.Wait("status Bob Jones"), Alice.ToString());
            Assert.True(Bob.Wait("status Alice Smith"), Bob.ToString());
        }

        /// <summary>
        /// Waits until Alice's account on the stand-in is in the given state.
        /// </summary>
        public bool Until(Func<FacebookService.Account, bool> done)
        {
            // Accounts[0] is Alice's account; it is read while holding the lock on Service.
            return Session.Until(() => { lock (Service) return done(Service.Accounts[0]); });
        }

        public void Dispose()
        {
            // The peers go before the listener stops.
            Alice.Dispose();
            Bob.Dispose();
            listener.Stop();
        }
    }
}
