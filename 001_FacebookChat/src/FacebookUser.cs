/*
 * Holds the signed-in user's login, identity and session form values; the contact and message
 * requests read ID, Dtsg and POSTFORM_ID from it. The picture properties pass the one stored URL,
 * with a size letter, to FacebookContact.GetImage.
 */
namespace FacebookChat
{
    public class FacebookUser
    {
        public string Email;
        public string Password;
        internal long _ID;
        internal string Dtsg;
        internal string POSTFORM_ID;
        internal string _FullName;
        string thumbSrc;

        public long ID { get { return _ID; } }
        public string FullName { get { return _FullName; } }
        /// <summary>
        /// Null or empty names come back unchanged. Otherwise the text before the first space is
        /// returned, so "Ann Lee" gives "Ann" and a single word comes back whole.
        /// </summary>
        public string FirstName { get { return string.IsNullOrEmpty(_FullName) ? _FullName : _FullName.Split(' ')[0]; } }
        /// <summary>
        /// The status message and when it was set, as the profile page shows them.
        /// </summary>
        public string StatusUpdate { get; internal set; }
        public string StatusUpdateOn { get; internal set; }

        public void SetImage(string url)
        {
            thumbSrc = url;
        }

        public string ProfilePicThumbSrc { get { return FacebookContact.GetImage(thumbSrc, "q"); } }
        public string ProfilePicSmallSrc { get { return FacebookContact.GetImage(thumbSrc, "s"); } }
        public string ProfilePicLargeSrc { get { return FacebookContact.GetImage(thumbSrc, "n"); } }
    }
}
