using System.Text.RegularExpressions;
using Xunit;

namespace FacebookChat.Tests
{
    [Collection("StandIn")]
    public class SessionTests
    {
        readonly StandIn s;
        readonly Peer alice, bob;

        public SessionTests(StandIn standIn)
        {
            s = standIn;
            alice = s.Alice;
            bob = s.Bob;
        }

        [Fact]
        public void SignInFillsProfileAndBuddyList()
        {
            Assert.True(alice.Wait("^me 100001 Alice$"));
            // Bob logged this when the fixture signed Alice in; it stays in his log whatever the
            // test order.
            Assert.True(bob.Wait($"status Alice Smith {FacebookStatus.Offline}>{FacebookStatus.Available}"));
            alice.Do("contacts");
            // The large picture URL ends in _n, the size letter swapped into the service's picture
            // name.
            Assert.True(alice.Wait($"online Bob Jones {FacebookStatus.Available} http://.*/pics/100002_n.jpg"));
        }

        [Fact]
        public void WrongPasswordGivesPasswordInvalid()
        {
            // SignIn counts PasswordInvalid as a finished sign-in, so the child still prints its
            // "me" line and the constructor's wait passes.
            using (var p = new Peer("bob@example.com", "wrong"))
                Assert.True(p.Wait("progress " + ELogInProgress.PasswordInvalid));
        }

        [Fact]
        public void MessagesGoBothWaysWithTyping()
        {
            bob.Do("typing 100001");
            Assert.True(alice.Wait("typing Bob Jones True"));
            bob.Do("send 100001 hi alice");
            Assert.True(alice.Wait("received Bob Jones hi alice"));
            // Other tests' messages print "sending" too: this one is the next such line.
            int sending = Regex.Matches(alice.ToString(), "(?m)^sending ").Count;
            // The count was taken before this send, so the wait below needs one more "sending"
            // line than existed.
            alice.Do("send 100002 hello bob");
            Assert.True(alice.Wait("^sending ", sending + 1));
            // Substring(8) drops "sending ", leaving the ID given to SendMessage; the sent event
            // must carry that same ID.
            Assert.True(alice.Wait("sent Bob Jones hello bob " + alice.Line("^sending ").Substring(8)));
            Assert.True(bob.Wait("received Alice Smith hello bob"));
        }

        [Fact]
        public void MessageToOfflineContactFails()
        {
            // No peer signs in as 100004, so the service treats the contact as offline.
            alice.Do("send 100004 anyone there?");
            // "[?]" keeps the question mark literal in the regex.
            Assert.True(alice.Wait("failed anyone there[?] " + EMessageFailedReason.ContactOffline));
        }

        [Fact]
        public void AcknowledgeMarksMessagesRead()
        {
            bob.Do("send 100001 read me");
            Assert.True(alice.Wait("received Bob Jones read me"));
            // The check reads the service's state for Alice's account, not her client's events, so
            // it proves the request reached the service.
            Assert.True(s.Until(a => a.Unread.ContainsKey(100002)));
            alice.Do("ack 100002");
            Assert.True(s.Until(a => !a.Unread.ContainsKey(100002)));
        }

        [Fact]
        public void CloseWindowEndsTheConversation()
        {
            bob.Do("send 100001 bye");
            Assert.True(alice.Wait("received Bob Jones bye"));
            Assert.True(s.Until(a => a.OpenWindows.Contains(100002)));
            alice.Do("close 100002");
            // On failure the message shows Alice's log.
            Assert.True(s.Until(a => !a.OpenWindows.Contains(100002)), alice.ToString());
        }

        [Fact]
        public void NextSignInGetsHistoryOfOpenWindows()
        {
            bob.Do("send 100001 remember me");
            Assert.True(alice.Wait("received Bob Jones remember me"));
            // A second Alice signs in while the first stays connected; "<" marks a line from the
            // contact, so Bob's message must come back as history of the open window.
            using (var again = new Peer("alice@example.com", "secret"))
                Assert.True(again.Wait("history 100002 .*<remember me"));
        }

        [Fact]
        public void StatusMessageShowsOnProfile()
        {
            // Id 0 updates Alice's own status, which the profile event then shows.
            alice.Do("status 0 is testing");
            Assert.True(alice.Wait("statusok is testing"));
            Assert.True(alice.Wait("profile is testing at "));
        }

        [Fact]
        public void WallShowsWhatWasPostedOnIt()
        {
            // A nonzero id posts on that contact's wall instead.
            alice.Do("status 100002 hi bob");
            Assert.True(alice.Wait("statusok hi bob"));
            alice.Do("wall 100002");
            // The wall line has its CRLFs removed by Session, so this one-line regex spans the
            // whole body.
            Assert.True(alice.Wait("wall 100002 <body class=\"LProfileView\"><ul class=\"LStreamView\">.*Alice Smith</strong> hi bob</li></ul></body>"));
        }

        [Fact]
        public void BecomeFanShowsOnInfoPage()
        {
            alice.Do("fan 100002");
            Assert.True(s.Until(a => a.Fans.Contains(100002)));
            alice.Do("info 100002");
            Assert.True(alice.Wait("info 100002 <body><div id=\"contentWrapper\"><div class=\"LProfileInfoPane\">.*Fans: Alice Smith"));
        }

        [Fact]
        public void LogoutEndsBothThreadsAndContactsGoOffline()
        {
            // Carol is a fresh peer so that logging out and in again leaves the shared Alice and
            // Bob untouched.
            using (var carol = new Peer("carol@example.com", "pw3"))
            {
                Assert.True(alice.Wait($"status Carol King {FacebookStatus.Offline}>{FacebookStatus.Available}"));
                carol.Do("logout");
                Assert.True(carol.Wait("online False"));
                // The first logout raises LoggedOut twice, giving 2 here.
                Assert.True(carol.Wait("loggedout", 2));
                // A Logout during sign-in ends it before SignInComplete; a later Login signs in anew.
                carol.Do("login");
                carol.Do("logout");
                Assert.True(carol.Wait("loggedout", 3));
                // Still one SignInComplete: the interrupted sign-in never reached it.
                Assert.Single(Regex.Matches(carol.ToString(), "progress " + ELogInProgress.SignInComplete));
                carol.Do("login");
                // The second SignInComplete shows the later Login signs in fully.
                Assert.True(carol.Wait("progress " + ELogInProgress.SignInComplete, 2), carol.ToString());
                // The fresh sign-in raises no further LoggedOut.
                Assert.Equal(3, Regex.Matches(carol.ToString(), "loggedout").Count);
            }
            // Any of Carol's logouts or the killed process may give this line; one is enough.
            Assert.True(alice.Wait($"status Carol King {FacebookStatus.Available}>{FacebookStatus.Offline}"));
        }
    }
}
