using System.Collections.Generic;
using System.Net;
using System.Text;
using Xunit;

namespace FacebookChat.Tests
{
    [Collection("StandIn")]
    public class RuleTests
    {
        [Fact]
        public void CookiesComeFromSetCookieHeaders()
        {
            var req = (HttpWebRequest)WebRequest.Create("http://127.0.0.1:18090/login.php?login_attempt=1");
            req.Method = "POST";
            // Keeping the redirect unfollowed leaves the login reply itself as the response, so
            // its Set-Cookie headers are the ones parsed.
            req.AllowAutoRedirect = false;
            byte[] body = Encoding.ASCII.GetBytes("email=bob%40example.com&pass=pw");
            using (var st = req.GetRequestStream()) st.Write(body, 0, body.Length);
            var jar = new FacebookCookies();
            jar.ParseCookies((HttpWebResponse)req.GetResponse());
            Assert.Equal("100002", jar.Cookies["c_user"]);
            // The jar's string form is the Cookie header value: c_user, then "; ", then xs as
            // lowercase hex.
            Assert.Matches("^c_user=100002; xs=[0-9a-f]+$", jar.ToString());
        }

        [Fact]
        public void JsonGivesTheTopObject()
        {
            var j = new JSON("for (;;);{\"error\":0, \"list\":[1,{\"b\":\"\\u00e9\\\"\"}],\"d\":1.5,\"t\":true,\"n\":null}");
            Assert.Equal(0L, j.Items["error"]);
            var list = (List<object>)j.Items["list"];
            Assert.Equal("é\"", ((Dictionary<string, object>)list[1])["b"]);
            Assert.Equal(1.5, j.Items["d"]);
            Assert.Equal(true, j.Items["t"]);
            Assert.Null(j.Items["n"]);
            // Text without a complete object gives null Items instead of throwing.
            Assert.Null(new JSON("<html>{\"a\":").Items);
        }

        [Fact]
        public void JsonErrorRule()
        {
            var chat = new FacebookChat("a@example.com", "x");
            Assert.False(chat.CheckJSONForErrors(new JSON("{\"error\":0}")));
            // With no items the check reports an error and sets the message "No JSON items".
            Assert.True(chat.CheckJSONForErrors(new JSON("junk")));
            Assert.Equal("No JSON items", chat.JSONErrorMessage);
            Assert.True(chat.CheckJSONForErrors(new JSON("{\"error\":1357001,\"errorSummary\":\"Not Logged In\",\"errorDescription\":\"Log in\"}")));
            Assert.Contains("1357001", chat.JSONErrorMessage);
        }

        [Fact]
        public void FormValuesAndDtsgAreExtracted()
        {
            string html = "<form><input value=\"a b&c\" type=\"hidden\" name=\"lsd\" /><input name=\"version\" value=\"1\" /></form>";
            // Passing true URL-encodes the value, so "a b&c" becomes "a+b%26c"; the value
            // attribute may come before the name.
            Assert.Equal("a+b%26c", FacebookHTTP.ExtractFormInputValue(ref html, "lsd", true));
            Assert.Equal("1", FacebookHTTP.ExtractFormInputValue(ref html, "version", false));
            Assert.Null(FacebookHTTP.ExtractFormInputValue(ref html, "missing", false));
            Assert.Equal("dt1", FacebookHTTP.ExtractDtsg("Env={user:1,fb_dtsg:\"dt1\",x:2}"));
        }

        [Fact]
        public void PictureSizeIsSwappedInTheFileName()
        {
            var user = new FacebookUser();
            // Only the size letter before ".jpg" changes: _q becomes _n for the large picture and
            // _s for the small one.
            user.SetImage("http://profile.example/v1/q12/1_q.jpg");
            Assert.Equal("http://profile.example/v1/q12/1_n.jpg", user.ProfilePicLargeSrc);
            Assert.Equal("http://profile.example/v1/q12/1_s.jpg", user.ProfilePicSmallSrc);
            // A source without that pattern leaves the derived picture URLs empty.
            user.SetImage("x");
            Assert.Equal("", user.ProfilePicThumbSrc);
        }

        [Fact]
        public void OnlyARealStatusChangeShiftsThePreviousStatus()
        {
            // A new contact starts with Offline as its previous status, and setting Available
            // twice must leave it so.
            var contact = new FacebookContact(1);
            contact._Status = FacebookStatus.Available;
            contact._Status = FacebookStatus.Available;
            Assert.Equal(FacebookStatus.Offline, contact._PreviousStatus);
            contact._Status = FacebookStatus.Away;
            Assert.Equal(FacebookStatus.Available, contact._PreviousStatus);
        }
    }
}
