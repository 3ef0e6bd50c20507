/*
 * Immutable record of one past chat line, holding whether the contact sent it, its text, and its
 * time, which the constructor converts from a Unix timestamp through Unix.Time.FromUnixTimestamp.
 */
using System;
using FacebookChat.Unix;

namespace FacebookChat.Messages
{
    public class HistoryMessage
    {
        readonly string text;
        readonly bool fromContact;
        readonly DateTime time;

        public HistoryMessage(bool IsFromContact, string MessageText, long UnixTime)
        {
            fromContact = IsFromContact;
            text = MessageText;
            time = Unix.Time.FromUnixTimestamp(UnixTime, true);
        }

        public bool FromContact { get { return fromContact; } }
        public DateTime Time { get { return time; } }
        public string MessageText { get { return text; } }
    }
}
