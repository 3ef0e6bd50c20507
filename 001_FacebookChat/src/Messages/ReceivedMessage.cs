/*
 * Immutable record of an incoming message, pairing the sending contact with the text and the
 * message ID given by the caller.
 */
namespace FacebookChat.Messages
{
    public class ReceivedMessage
    {
        readonly string text;
        readonly long id;
        readonly FacebookContact from;

        public ReceivedMessage(FacebookContact From, string MessageText, long UnixTime, long MessageID)
        {
            text = MessageText;
            from = From;
            id = MessageID;
        }

        public FacebookContact From { get { return from; } }
        public long ID { get { return id; } }
        public string MessageText { get { return text; } }
    }
}
