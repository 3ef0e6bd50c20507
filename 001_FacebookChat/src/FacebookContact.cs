/*
 * Holds one chat contact's numeric ID, display names, thumbnail address and presence status, and
 * treats two contacts as equal whenever their IDs match. The status setter keeps a one-step
 * history in _PreviousStatus, updated only when the new value differs, so assigning the same
 * status twice does not erase the earlier one. The three picture properties all derive sized
 * variants from the single stored thumbnail address through GetImage.
 */
using System.Collections.Generic;

namespace FacebookChat
{
    public class FacebookContact
    {
        internal long iID;
        internal string iName;
        internal string iFirstName;
        internal string iThumbSrc;

        internal FacebookStatus _PreviousStatus;
        FacebookStatus __Status;
        internal FacebookStatus _Status
        {
            get { return __Status; }
            set
            {
                if (__Status != value)
                {
                    // Reads through the getter, so this is the outgoing value of __Status before
                    // it is overwritten.
                    _PreviousStatus = _Status;
                    __Status = value;
                }
            }
        }

        public FacebookContact(long ID)
        {
            iID = ID;
        }

        public long ID { get { return iID; } }
        public FacebookStatus Status { get { return _Status; } }
        public string Name { get { return iName; } }
        public string FirstName { get { return iFirstName; } }

        public string ProfilePicThumbSrc 
        {
            get
            {
                return GetImage(iThumbSrc, "q");
            }
        }

        public string ProfilePicSmallSrc
        {
            get
            {
                return GetImage(iThumbSrc, "s");
            }
        }

        public string ProfilePicLargeSrc
        {
            get
            {
                return GetImage(iThumbSrc, "n");
            }
        }

        /// <summary>
        /// Replaces the first 'q' after the last '/' with imageType, e.g. ".../abc_q.jpg" with "n"
        /// gives ".../abc_n.jpg"; returns empty for null, strings under four characters, or no 'q'
        /// after that slash.
        /// </summary>
        internal static string GetImage(string url, string imageType)
        {
            if (string.IsNullOrEmpty(url) || url.Length < 4)
                return string.Empty;

            int pos = url.LastIndexOf("/") + 1;
            if (pos == -1)
                return string.Empty;

            pos = url.IndexOf('q', pos);
            if (pos == -1)
                return string.Empty;
            
            return url.Remove(pos, 1).Insert(pos, imageType);
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;
            if (!(obj is FacebookContact))
                return false;
            var contact = (FacebookContact)obj;
            return contact.ID == ID;
        }

        public bool Equals(FacebookContact o)
        {
            return o != null && o.ID == ID;
        }

        public override int GetHashCode()
        {
            // Truncates the long ID to 32 bits, so distinct IDs can share a hash, but equal IDs
            // always hash alike as Equals requires.
            return (int)ID;
        }
    }

}
