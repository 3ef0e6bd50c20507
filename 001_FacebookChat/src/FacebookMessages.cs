using System;
using System.Collections.Generic;
using System.Threading;
using System.Web;
using FacebookChat.Messages;

namespace FacebookChat
{
    public class FacebookMessages
    {
        readonly FacebookChat chat;
        // The channel host and the next sequence number of the long poll, from the reconnect.
        string host;
        long seq;
        static readonly Random Random = new Random();

        internal FacebookMessages(FacebookChat Chat)
        {
            chat = Chat;
        }

        string Post(string url, string poststr)
        {
            return FacebookHTTP.Fetch(url, poststr + string.Format("&post_form_id={0}&fb_dtsg={1}&post_form_id_source=AsyncRequest&__a=1", chat.User.POSTFORM_ID, chat.User.Dtsg));
        }

        /// <summary>
        /// Asks which channel host to poll and from which sequence number. The payload also holds
        /// the history of the chat windows still open, raised as MessageHistoryReceived.
        /// </summary>
        internal MessageReturn ReconnectMessageCheck()
        {
            try
            {
                JSON j = new JSON(Post("https://www.facebook.com/ajax/presence/reconnect.php", "reason=6"));
                if (chat.CheckJSONForErrors(j))
                    return MessageReturn.CheckFailed;
                var payload = (Dictionary<string, object>)j.Items["payload"];
                host = (string)payload["host"];
                seq = (long)payload["seq"];
                foreach (var window in (Dictionary<string, object>)payload["history"])
                {
                    var messages = new List<HistoryMessage>();
                    foreach (Dictionary<string, object> m in (List<object>)window.Value)
                        messages.Add(new HistoryMessage((long)m["from"] != chat.User.ID, (string)m["text"], (long)m["time"]));
                    chat.RaiseMessageHistoryReceived(chat.Contacts.Get(long.Parse(window.Key), null, null), messages);
                }
                return MessageReturn.KeepChecking;
            }
            catch
            {
                return MessageReturn.CheckFailed;
            }
        }

        /// <summary>
        /// One long poll of the channel. The server holds it until something arrives for the user
        /// ("t":"msg" with the items in "ms" and the next "seq") or answers "continue"; "refresh"
        /// asks for a new channel.
        /// </summary>
        internal MessageReturn MessageCheck()
        {
            try
            {
                JSON j = new JSON(FacebookHTTP.Fetch(string.Format("https://0.{0}.facebook.com/x/{1}/false/p_{2}={3}", host, Random.Next(), chat.User.ID, seq), null));
                if (j.Items == null || !j.Items.ContainsKey("t"))
                    return MessageReturn.CheckFailed;
                switch ((string)j.Items["t"])
                {
                    case "continue":
                        return MessageReturn.KeepChecking;
                    case "refresh":
                        return MessageReturn.FindNewChannel;
                    case "msg":
                        break;
                    default:
                        return MessageReturn.CheckFailed;
                }
                seq = (long)j.Items["seq"];
                foreach (Dictionary<string, object> item in (List<object>)j.Items["ms"])
                {
                    long from = (long)item["from"], to = (long)item["to"];
                    if ((string)item["type"] == "typ")
                        chat.RaiseTypingContact(chat.Contacts.Get(from, null, null), (long)item["st"] == 1);
                    else if ((string)item["type"] == "msg")
                    {
                        var msg = (Dictionary<string, object>)item["msg"];
                        // Our own messages come back on the channel with the ID we sent them with.
                        if (from == chat.User.ID)
                            chat.RaiseMessageSent(new SentMessage(chat.Contacts.Get(to, item["to_name"] as string, item["to_first_name"] as string), (string)msg["text"], (long)msg["msgID"]));
                        else
                            chat.RaiseMessageReceived(new ReceivedMessage(chat.Contacts.Get(from, item["from_name"] as string, item["from_first_name"] as string), (string)msg["text"], (long)msg["time"], (long)msg["msgID"]));
                    }
                }
                return MessageReturn.KeepChecking;
            }
            catch
            {
                return MessageReturn.CheckFailed;
            }
        }

        /// <summary>
        /// Sends on a thread-pool thread. A refusal or failure raises MessageFailed; success shows
        /// as the message's echo on the channel (MessageSent).
        /// </summary>
        public void Send(SendMessage message)
        {
            ThreadPool.QueueUserWorkItem(delegate
            {
                try
                {
                    JSON j = new JSON(Post("https://www.facebook.com/ajax/chat/send.php", string.Format("msg_text={0}&msg_id={1}&client_time={2}&to={3}", HttpUtility.UrlEncode(message.MessageText), message.ID, DateTime.UtcNow.Ticks / 10000, message.To.ID)));
                    if (chat.CheckJSONForErrors(j))
                        chat.RaiseMessageFailed(message, j.Items != null && 1356003L.Equals(j.Items["error"]) ? EMessageFailedReason.ContactOffline : EMessageFailedReason.Unknown);
                }
                catch
                {
                    chat.RaiseMessageFailed(message, EMessageFailedReason.Unknown);
                }
            });
        }

        // Typing notices, acknowledgements and window closes are fire-and-forget.
        void Notify(string url, string poststr)
        {
            ThreadPool.QueueUserWorkItem(delegate
            {
                try { Post(url, poststr); }
                catch { }
            });
        }

        public void SendTyping(FacebookContact contact, bool typing)
        {
            Notify("https://www.facebook.com/ajax/chat/typ.php", string.Format("typ={0}&to={1}", typing ? 1 : 0, contact.ID));
        }

        /// <summary>
        /// Marks the contact's messages as read.
        /// </summary>
        public void Acknowledge(FacebookContact contact)
        {
            Notify("https://www.facebook.com/ajax/chat/tabs.php", "focus_chat=" + contact.ID);
        }

        /// <summary>
        /// Closes the chat window with the contact, so its history is no longer sent on reconnect.
        /// </summary>
        public void CloseWindow(FacebookContact contact)
        {
            Notify("https://www.facebook.com/ajax/chat/tabs.php", "close_chat=" + contact.ID);
        }
    }
}
