/*
 * Keeps the buddy list as one map from user ID to contact object, and every read or write of it
 * locks that map. Get finds or creates a contact and fills in any non-empty names, and it is the
 * only place entries are added, so one ID maps to one object. LoadContactsFromServer posts the
 * session values from chat.User and adds each userInfos entry through Get. It then works out each
 * known contact's status from nowAvailableList and raises the change events only after the lock is
 * released. On failure it leaves a reason in chat.ErrorMessageExtended and returns false.
 */
using System.Collections.Generic;
using System.Linq;

namespace FacebookChat
{
    public class FacebookContacts
    {
        readonly FacebookChat chat;
        /// <summary>
        /// Entries are only ever added, never removed, so a contact once seen stays in the map and
        /// later shows as Offline.
        /// </summary>
        readonly Dictionary<long, FacebookContact> contacts = new Dictionary<long, FacebookContact>();

        internal FacebookContacts(FacebookChat Chat)
        {
            chat = Chat;
        }

        /// <summary>
        /// The contact with this ID, or null when the buddy list has never held it.
        /// </summary>
        public FacebookContact this[long ID]
        {
            get
            {
                lock (contacts)
                {
                    FacebookContact contact;
                    return contacts.TryGetValue(ID, out contact) ? contact : null;
                }
            }
        }

        public List<FacebookContact> OnlineList()
        {
            // Away contacts count as online. The result is a new list copied under the lock, so a
            // caller can iterate it while the map changes.
            lock (contacts)
                return contacts.Values.Where(c => c.Status != FacebookStatus.Offline).ToList();
        }

        /// <summary>
        /// Finds or adds the contact; a message can come from someone the list has not shown yet.
        /// </summary>
        internal FacebookContact Get(long ID, string name, string firstName)
        {
            lock (contacts)
            {
                // The indexer takes the same lock again, which does not block because a thread can
                // re-enter a lock it already holds.
                FacebookContact contact = this[ID];
                if (contact == null)
                    contacts[ID] = contact = new FacebookContact(ID);
                // Empty names never overwrite known ones, so callers that pass null names keep the
                // names learned earlier.
                if (!string.IsNullOrEmpty(name)) contact.iName = name;
                if (!string.IsNullOrEmpty(firstName)) contact.iFirstName = firstName;
                return contact;
            }
        }

        /// <summary>
        /// Reads the buddy list: nowAvailableList holds the online IDs with their idle flag "i",
        /// userInfos their names and pictures. A contact missing from the list is offline. Status
        /// changes are raised after the whole list is read, between Begin and Finish.
        /// </summary>
        internal bool LoadContactsFromServer()
        {
            try
            {
                string poststr = string.Format("user={0}&popped_out=true&force_render=true&buddy_list=1&notifications=0&post_form_id={1}&fb_dtsg={2}&post_form_id_source=AsyncRequest&__a=1", chat.User.ID, chat.User.POSTFORM_ID, chat.User.Dtsg);
                JSON j = new JSON(FacebookHTTP.Fetch("https://www.facebook.com/ajax/chat/buddy_list.php", poststr));
                // A true result is treated as a failed load, and its message is kept as the
                // extended error.
                if (chat.CheckJSONForErrors(j))
                {
                    chat.ErrorMessageExtended = "JSON error: " + chat.JSONErrorMessage;
                    return false;
                }
                // A missing key or an unexpected type throws here and ends in the catch below,
                // which returns false.
                var buddyList = (Dictionary<string, object>)((Dictionary<string, object>)j.Items["payload"])["buddy_list"];
                var available = (Dictionary<string, object>)buddyList["nowAvailableList"];
                var infos = (Dictionary<string, object>)buddyList["userInfos"];
                foreach (var info in infos)
                {
                    var user = (Dictionary<string, object>)info.Value;
                    // Object keys arrive as strings, so the ID is parsed; a key that is not a
                    // number throws into the catch.
                    FacebookContact contact = Get(long.Parse(info.Key), user["name"] as string, user["firstName"] as string);
                    // A value that is not a string stores null, while a missing key throws.
                    contact.iThumbSrc = user["thumbSrc"] as string;
                }
                var changed = new List<FacebookContact>();
                lock (contacts)
                    foreach (FacebookContact contact in contacts.Values)
                    {
                        // Contacts absent from nowAvailableList become Offline, including ones
                        // known only from messages.
                        FacebookStatus status = FacebookStatus.Offline;
                        object idle;
                        if (available.TryGetValue(contact.ID.ToString(), out idle))
                            status = true.Equals(((Dictionary<string, object>)idle)["i"]) ? FacebookStatus.Away : FacebookStatus.Available;
                        if (contact._Status != status)
                        {
                            contact._Status = status;
                            changed.Add(contact);
                        }
                    }
                // Nothing changed means no events, so handlers never get an empty Begin/Finish
                // pair.
                if (changed.Count == 0) return true;
                // These events are raised outside the lock, so handlers run without holding the
                // map's lock.
                chat.RaiseContactStatusChangeBegin();
                foreach (FacebookContact contact in changed)
                    chat.RaiseContactStatusChange(contact, contact._PreviousStatus);
                chat.RaiseContactStatusChangeFinish();
                return true;
            }
            catch (System.Exception e)
            {
                chat.ErrorMessageExtended = "Contacts exception: " + e.Message;
                return false;
            }
        }
    }
}
