/*
 * Outgoing message built locally from a recipient and text, stamped at construction with
 * DateTime.Now and an ID drawn from one Random shared by all instances.
 */
using System;

namespace FacebookChat.Messages
{
    public class SendMessage
    {
        readonly string text;
        readonly long id;
        readonly FacebookContact to;
        readonly DateTime time;

        /// <summary>
        /// A single shared generator avoids new instances seeded close together producing matching
        /// sequences.
        /// </summary>
        static Random Random = new Random();

        public SendMessage(FacebookContact To, string MessageText)
        {
            text = MessageText;
            to = To;
            // Next returns a non-negative int below int.MaxValue, so IDs are not guaranteed
            // unique.
            id = Random.Next(); //Fake ID Generate a random ID
            time = DateTime.Now;
        }

        public FacebookContact To { get { return to; } }
        public long ID { get { return id; } }
        public string MessageText { get { return text; } }
    }
}
