/*
 * Immutable record of a message that has been sent, pairing the recipient and text with a message
 * ID supplied by the caller rather than generated here.
 */
namespace FacebookChat.Messages
{
    public class SentMessage
    {
        readonly string text;
        readonly long id;
        readonly FacebookContact to;

        public SentMessage(FacebookContact To, string MessageText, long MessageID)
        {
            text = MessageText;
            to = To;
            id = MessageID;
        }

        public FacebookContact To { get { return to; } }
        public long ID { get { return id; } }
        public string MessageText { get { return text; } }
    }
}
